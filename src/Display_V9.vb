' Builds a modal dialog that lists the season subfolders of the user's Import_V9 folder
' (Import_V9C in college mode), lets the user pick one, and runs LegacyLoad for that season or for
' every listed season. ShowV9Conversion scans the folders and fills the combo box and button rows,
' and each selection change stores the chosen folder name in mConvert. The conversion routines
' reuse the shared msg window, swapping its content for a progress grid and setting glGlobal.Year
' and glGlobal.V9Msg before each LegacyLoad. Afterwards they rebuild the selection view with a
' refresh, so ShowV9Conversion must first have created the window.
Imports System.IO
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Module Display_V9
	Private mSeasons As New Collection(Of String)
	Private msg As New w_message
	''' <summary>
	''' Folder names, each followed by "*", e.g. "2019*2020*", so splitting it always yields a
	''' trailing empty element.
	''' </summary>
	Private mAllFiles As String = ""
	Private mConvert As String
	''' <summary>
	''' With bRefresh True the open window is reused: only its content is rebuilt, and styling,
	''' sizing and ShowDialog are skipped.
	''' </summary>
	Public Sub ShowV9Conversion(Optional ByVal bRefresh As Boolean = False)
		mSeasons.Clear()

		Dim whichtype As String = glUserPath & "Import_V9\"
		If glUserOpt.College Then whichtype = glUserPath & "Import_V9C\"
		'Load/Refresh Seasons
		Dim dir As DirectoryInfo = New DirectoryInfo(whichtype)
		Dim folders() As DirectoryInfo = dir.GetDirectories

		For Each folder As DirectoryInfo In folders
			mSeasons.Add(folder.Name)
		Next
		
		' A refresh depends on msg still holding a window, and CloseConvertV9 sets it to Nothing.
		If Not bRefresh Then msg = New w_message
		With msg
			Dim bdr As New Grid : .bdr_message.Child = bdr
			Dim iRow As Integer
			If Not bRefresh Then
				.AllowsTransparency = True : .Background = New SolidColorBrush(Colors.Transparent)
				.bdr_message.CornerRadius = New CornerRadius(GetThickness(30), GetThickness(30), GetThickness(10), GetThickness(10))
				.bdr_message.Background = GetSkinBrushTBF()
			End If
			For iRow = 0 To 4
				Dim row As New RowDefinition : bdr.RowDefinitions.Add(row)
			Next

			AddGridTB(bdr, "Version 9 Season Conversion", New SolidColorBrush(glSkin.High), 0, 0, "CB")

			Dim sp As New StackPanel : Grid.SetRow(sp, 1) : sp.Orientation = Orientation.Horizontal : sp.HorizontalAlignment = Windows.HorizontalAlignment.Center
			bdr.Children.Add(sp)
			If glUserOpt.College Then
				sp.Children.Add(AddButton("Switch to Pro", "0", 103, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 12))

			Else
				sp.Children.Add(AddButton("Switch to College", "0", 103, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 12))
			End If
			Dim sMsg As String = "Select Pro Season to Convert"
			If glUserOpt.College Then sMsg = "Select College Season to Convert"
			AddGridTB(bdr, sMsg, glGlobal.fBrush, 2, 0, "CB")
			Dim cb As ComboBox = GetNewComboBox()
			cb.Background = New SolidColorBrush(glSkin.Back_L) : cb.Margin = New Thickness(2) : cb.FontSize = GetFontSize(16)
			cb.Foreground = Brushes.Black
			Dim cbi As New ComboBoxItem : cb.MinWidth = glSeasonW.ActualWidth / 10
			mAllFiles = ""
			For Each folder As DirectoryInfo In folders
				cbi = New ComboBoxItem
				cbi.FontSize = GetFontSize(16)
				cbi.Margin = New Thickness(2, 2, 5, 2) : cbi.Foreground = Brushes.Black
				cbi.Background = New SolidColorBrush(glSkin.Back_L)
				' The Tag collects names in the same order as the items, so an index into its
				' split matches SelectedIndex.
				cbi.Content = folder.Name : cb.Tag &= folder.Name & "*"
				mAllFiles = mAllFiles & folder.Name & "*"
				cb.Items.Add(cbi)
			Next
			Grid.SetRow(cb, 3) : bdr.Children.Add(cb)
			' The handler is attached before SelectedIndex is set to 0, so mConvert receives the
			' first folder without any user action.
			AddHandler cb.SelectionChanged, AddressOf V9_convert : cb.SelectedIndex = 0
			sp = New StackPanel : Grid.SetRow(sp, 5) : sp.Orientation = Orientation.Horizontal : sp.HorizontalAlignment = Windows.HorizontalAlignment.Center
			bdr.Children.Add(sp)
			sp.Children.Add(AddButton("Convert", "0", 100, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 15))
			sp.Children.Add(AddButton("Cancel", "", 101, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 15))
			sp.Children.Add(AddButton("Convert ALL", "1", 102, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 15))
			If Not bRefresh Then
				.Width = glSeasonW.ActualWidth / 4 : .Height = glSeasonW.ActualHeight / 40 * 9 : .Left = glSeasonW.ActualWidth / 2 - .Width / 2 : .Top = glSeasonW.ActualHeight / 2 - .Height / 2
			End If
		End With
		If Not bRefresh Then msg.Owner = glSeasonW : msg.ShowDialog()

	End Sub

	Private Sub V9_convert(ByVal sender As Object, ByVal e As SelectionChangedEventArgs)
		' A Tag of "A*B*" splits to {"A","B",""}, so SelectedIndex 1 gives "B". The selectedindex
		' lookup is late-bound on sender.
		Dim aTag() As String = Split(CType(sender, FrameworkElement).Tag, "*")
		mConvert = aTag(sender.selectedindex)
	End Sub
	Public Sub CloseConvertV9()
		' After this, the next ShowV9Conversion call must pass bRefresh False so that it creates a
		' new window.
		msg.Close()
		msg = Nothing
	End Sub
	Public Sub SwitchV9()
		' Flips the mode and refreshes, so the folder list is rescanned from the other import
		' folder.
		glUserOpt.College = Not glUserOpt.College : ShowV9Conversion(True)
	End Sub
	Public Sub ActuallyConvertV9()
		With msg : .bdr_message.Child = Nothing
			Dim bdr As New Grid : .bdr_message.Child = bdr
			Dim iRow As Integer
			For iRow = 0 To 4
				Dim row As New RowDefinition : bdr.RowDefinitions.Add(row)
			Next
			AddGridTB(bdr, "Version 9 Season Conversion", New SolidColorBrush(glSkin.High), 0, 0, "CB")

			glGlobal.Year = mConvert
			AddGridTB(bdr, "Converting " & mConvert, glGlobal.fBrush, 1, 0, "CB")
			AddGridTB(bdr, "", glGlobal.fBrush, 2, 0, "CI")
			' Keeps the empty row-2 text block just added, which LegacyLoad can reach through
			' glGlobal.V9Msg.
			glGlobal.V9Msg = bdr.Children(bdr.Children.Count - 1)
			LegacyLoad()
		End With
		' Rescans the folders and restores the selection controls in the same window.
		ShowV9Conversion(True)
	End Sub
	Public Sub ActuallyConvertAll()
		With msg
			Dim aFinia() As String = Split(mAllFiles, "*")
			' The minus one skips the trailing empty element: "A*B*" splits to three elements with
			' UBound 2, so the loop runs over 0 and 1.
			For iConv As Integer = 0 To UBound(aFinia) - 1
				mConvert = aFinia(iConv)
				.bdr_message.Child = Nothing
				Dim bdr As New Grid : .bdr_message.Child = bdr
				Dim iRow As Integer
				For iRow = 0 To 4
					Dim row As New RowDefinition : bdr.RowDefinitions.Add(row)
				Next
				AddGridTB(bdr, "Version 9 Season Conversion", New SolidColorBrush(glSkin.High), 0, 0, "CB")

				glGlobal.Year = mConvert
				AddGridTB(bdr, "Converting " & mConvert, glGlobal.fBrush, 1, 0, "CB")
				AddGridTB(bdr, "", glGlobal.fBrush, 2, 0, "CI")
				glGlobal.V9Msg = bdr.Children(bdr.Children.Count - 1)
				LegacyLoad()

			Next
			
		End With
		ShowV9Conversion(True)
	End Sub
	''' <summary>
	''' FindResource throws if the application has no "virtualizingStackPanel" resource.
	''' </summary>
	Public Function GetNewComboBox() As ComboBox
		Dim cb As New ComboBox
		cb.Margin = New Thickness(2) : cb.FontSize = GetFontSize(16)
		cb.IsEditable = False : cb.HorizontalAlignment = Windows.HorizontalAlignment.Center
		cb.ItemsPanel = Application.Current.FindResource("virtualizingStackPanel")
		Return cb
	End Function
End Module
