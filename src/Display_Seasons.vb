' Lets the user pick a pro or college season from a modal dialog of clickable names grouped into
' eight columns, then loads the chosen season and checks it against the registration flags.
' DisplaySeasons builds the dialog and stores it in the module field msg; Season_Selection and
' Season_Cancel close that same window, so DisplaySeasons must run first. Season_Selection records
' the pro/college choice and the season name in globals, loads the season, and enters the season
' menu only when fRegisteredSeasonNew accepts the players' codes.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

Module Display_Seasons
    Dim msg As New w_message

    ''' <summary>
    ''' These entry points pass True for pro and False for college to DisplaySeasons; the exhibition
    ''' ones set glUserOpt.College before calling DisplayExhibition.
    ''' </summary>
    Public Sub Select_Pro()
        DisplaySeasons(True)
    End Sub

    Public Sub EX_Pro()
        glUserOpt.College = False
        DisplayExhibition()
    End Sub

    Public Sub EX_College()
        glUserOpt.College = True
        DisplayExhibition()
    End Sub

    Public Sub Select_College()
        DisplaySeasons(False)
    End Sub

    ''' <summary>
    ''' bPro decides which seasons are listed and which tag prefix each entry carries to
    ''' Season_Selection.
    ''' </summary>
    Public Sub DisplaySeasons(ByVal bPro As Boolean)
        ' There is one stack panel per column, indices 0 to 7, matching the eight headers below.
        Dim stk(7) As StackPanel

        msg = New w_message
        With msg
            Dim gd As New Grid

            SetMsgFormat(msg)
            .bdr_message.Child = gd

            gd.Margin = New Thickness(GetThickness(4))

            SetGrid(gd, 6, 8, glSeasonW.ActualHeight / 40, "11111111")
            ' Row 2 holds the scrolling lists, so it is made 28 times the base row height; with an
            ' 800-pixel-tall window the base is 20 and the list row is 560.
            gd.RowDefinitions(2).Height = New GridLength(glSeasonW.ActualHeight / 40 * 28)

            .AllowsTransparency = True
            .Background = New SolidColorBrush(Colors.Transparent)
            .bdr_message.CornerRadius = New CornerRadius(GetThickness(30), GetThickness(30), GetThickness(10), GetThickness(10))
            .bdr_message.Background = GetSkinBrushTBD()

            AddGridTB(gd, "Season Selection", New SolidColorBrush(glSkin.High), 0, 0, "CB", 16, 1, 99, "", "", 0, 0, 0)

            ' The header order fixes the column order: a season with Type 1 lands in column 0, and
            ' one with Type 8 lands under the last header.
            Dim hdr() As String = Split("1930-59*1960-69*1970-89*1990-09*2010-29*Other*User*Exhibition", "*")
            For iCount = 0 To 7
                AddGridTB(gd, hdr(iCount), New SolidColorBrush(glSkin.High), 1, iCount, "LB", 16, 1, 1, "", "", 0, 0, 0)
            Next


            Dim iLocation As Integer = 0
            Dim sv As ScrollViewer
            ' Columns 0 to 6 get a tenth of the window width and column 7 a fifth; at 1000 pixels
            ' wide that is 100 and 200.
            For iCount = 0 To 7
                sv = New ScrollViewer
                sv.VerticalAlignment = VerticalAlignment.Top
                sv.VerticalScrollBarVisibility = ScrollBarVisibility.Auto
                sv.Margin = New Thickness(GetThickness(6))
                Select Case iCount
                    Case 0 To 6
                        sv.Width = glSeasonW.ActualWidth / 10
                        iLocation += glSeasonW.ActualWidth / 10
                    Case Else
                        sv.Width = glSeasonW.ActualWidth / 5
                        iLocation += glSeasonW.ActualWidth / 5
                End Select
                stk(iCount) = New StackPanel
                stk(iCount).Orientation = Orientation.Vertical
                stk(iCount).VerticalAlignment = VerticalAlignment.Top
                Grid.SetRow(sv, 2)
                Grid.SetColumn(sv, iCount)
                gd.Children.Add(sv)
                sv.Content = stk(iCount)
            Next

            For iCount = 0 To glSeasons.Count - 1
                Dim Yrs As String = glSeasons(iCount).Name
                ' Only seasons of the requested kind are listed, and Type 9 is always left out;
                ' every other listed season needs a Type from 1 to 8, or the stk index below falls
                ' outside the array.
                If (glSeasons(iCount).Pro = bPro) And (glSeasons(iCount).Type <> 9) Then
                    ' The markers go into the display text only; the tag keeps the bare name, so
                    ' Season_Selection receives the name without them.
                    If glSeasons(iCount).InP Then Yrs &= " (p)"
                    If glSeasons(iCount).Comp Then Yrs &= " (c)"
                    Dim tbk As New TextBlock
                    tbk.Text = Yrs
                    If bPro Then
                        ' Season_Selection reads this prefix back to set glUserOpt.College; a tag
                        ' starting with COL selects college.
                        tbk.Tag = "PRO:" & glSeasons(iCount).Name
                    Else
                        tbk.Tag = "COL:" & glSeasons(iCount).Name
                    End If
                    tbk.Cursor = Cursors.Hand
                    tbk.TextAlignment = TextAlignment.Left
                    tbk.FontSize = GetFontSize(16, False)
                    tbk.Foreground = New SolidColorBrush(glSkin.Fore)
                    AddHandler tbk.MouseDown, AddressOf Season_Selection
                    stk(glSeasons(iCount).Type - 1).Children.Add(tbk)
                End If
            Next


            Dim stk1 As New StackPanel
            Grid.SetRow(stk1, 4)
            Grid.SetColumnSpan(stk1, 99)
            stk1.Orientation = Orientation.Horizontal
            stk1.HorizontalAlignment = HorizontalAlignment.Center
            gd.Children.Add(stk1)
            stk1.Children.Add(AddButton("Cancel", "", 13, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 15, 1, False, False, False, False, 1, ""))

            .SizeToContent = SizeToContent.WidthAndHeight
        End With
        DimScreen()
        msg.Owner = glSeasonW
        msg.ShowDialog()
    End Sub

    Public Sub Season_Selection(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        ' Split breaks the tag at every colon, and str(1) is only the text between the first and
        ' second colons, so a name containing a colon would be cut short.
        Dim str() As String = Split(sender.Tag, ":")
        ' The picker is closed before loading starts, and the field is cleared to drop the closed
        ' window.
        msg.Close() : msg = Nothing

        glSeasonW.Refresh()
        If str(0) = "COL" Then glUserOpt.College = True Else glUserOpt.College = False

        glGlobal.Year = str(1)

        Mouse.SetCursor(Cursors.Wait)
        If glInternet.Connected Then Internet_SendChat("Setting Up Season")
        ShowDisplayMessage("Loading Season", "Please Wait", "")
        ' The registration check comes after the load and inspects glPlayersDB.
        LoadSaveSeason(True, False)
        If fRegisteredSeasonNew() Then
            glGlobal.Menu = 1
            glGlobal.Weekly = False
            SetSeasonMenu(1)
            CloseDisplayMessage()
            Mouse.SetCursor(Nothing)
        Else
            CloseDisplayMessage()
            ' The wording depends on demo mode, but both failure paths just close the loading
            ' message, show a notice and brighten the screen.
            If glRegister.Demo Then
                RooMessage("Invalid Season", "You are only able to use the original 2011 season in DEMO mode.", "", 2, True)
            Else
                RooMessage("Invalid Season", "You must purchase this season to use it.", "", 2, True)
            End If
            BrightScreen()
        End If
    End Sub

    ''' <summary>
    ''' Scans each player's RegCode from index 1 upward, so entry 0 is never examined, and notes
    ''' which recognized codes occur. It then requires the matching glRegister flag for each code
    ''' found, and returns True only when every one is registered and no unrecognized code appeared.
    ''' </summary>
    Public Function fRegisteredSeasonNew() As Boolean
        Dim bReg As Boolean = True
        Dim bReg1981 As Boolean = False
        Dim bRegCurrent As Boolean = False
        Dim bReg1962 As Boolean = False
        Dim bReg1968 As Boolean = False
        Dim bReg1973 As Boolean = False
        Dim bReg2016 As Boolean = False
        Dim bReg1988 As Boolean = False
        Dim bReg2012 As Boolean = False
        Dim bReg2013 As Boolean = False
        Dim bReg2014 As Boolean = False
        Dim bReg2015 As Boolean = False
        Dim bReg2017 As Boolean = False
        Dim bReg1992 As Boolean = False
        Dim bReg2018 As Boolean = False
        Dim bReg2019 As Boolean = False
        Dim bReg1964 As Boolean = False
        Dim bReg1987 As Boolean = False
        Dim bReg2020 As Boolean = False
        Dim bReg1980 As Boolean = False
        Dim bReg2021 As Boolean = False
        Dim bReg2022 As Boolean = False
        Dim bReg2023 As Boolean = False


        Dim bReg1993 As Boolean = False
        Dim bReg1971 As Boolean = False
        Dim bReg1967 As Boolean = False
        Dim bFail As Boolean = False
        Dim bUnknown As Boolean = False
        For iCount As Integer = 1 To glPlayersDB.Count - 1
            Select Case glPlayersDB(iCount).RegCode
                Case "1981"
                    bReg1981 = True
                    bReg = False
                Case "1964"
                    bReg1964 = True
                    bReg = False
                Case "1987"
                    bReg1987 = True
                    bReg = False
                Case "1980"
                    bReg1980 = True
                    bReg = False
                Case "2020"
                    bReg2020 = True
                    bReg = False
                Case "1982"
                    bRegCurrent = True
                    bReg = False
                Case "2018"
                    bReg2018 = True
                    bReg = False
                Case "2019"
                    bReg2019 = True
                    bReg = False
                Case "1992"
                    bReg1992 = True
                    bReg = False
                Case "1962"
                    bReg1962 = True
                    bReg = False
                Case "1968"
                    bReg1968 = True
                    bReg = False
                Case "2016"
                    bReg2016 = True
                    bReg = False
                Case "1988"
                    bReg1988 = True
                    bReg = False
                Case "2012"
                    bReg2012 = True
                    bReg = False
                Case "2013"
                    bReg2013 = True
                    bReg = False
                Case "2014"
                    bReg2014 = True
                    bReg = False
                Case "2015"
                    bReg2015 = True
                    bReg = False
                Case "2017"
                    bReg2017 = True
                    bReg = False
                Case "1973"
                    bReg1973 = True
                    bReg = False
                Case "2021"
                    bReg2021 = True
                    bReg = False
                Case "2022"
                    bReg2022 = True
                    bReg = False
                Case "2023"
                    bReg2023 = True
                    bReg = False
                Case "1993"
                    bReg1993 = True
                    bReg = False
                Case "1971"
                    bReg1971 = True
                    bReg = False
                Case "1967"
                    bReg1967 = True
                    bReg = False
                ' An empty code is tied to no registration flag, but it still clears bReg, so it
                ' counts as non-demo content in demo mode.
                Case ""
                    bReg = False
                ' DEMO is the only code that leaves bReg untouched; any code not listed sets
                ' bUnknown, which later makes the result False.
                Case "DEMO"
                Case Else
                    bUnknown = True
            End Select
        Next
        If bFail Then Return True
        ' bReg stays True only if every examined code is DEMO, or if there are no players past
        ' index 0. In demo mode, any other code rejects the season: codes DEMO, DEMO and an empty
        ' one give False here.
        If (Not bReg) And glRegister.Demo Then Return False
        ' Outside demo rejection, each code seen needs its own registration flag, and the first
        ' missing one returns False; bRegCurrent is checked against Register1982.
        If bReg1988 And Not glRegister.Register1988 Then Return False
        If bReg2012 And Not glRegister.Register2012 Then Return False
        If bReg2013 And Not glRegister.Register2013 Then Return False
        If bReg2014 And Not glRegister.Register2014 Then Return False
        If bReg2015 And Not glRegister.Register2015 Then Return False
        If bReg1973 And Not glRegister.Register1973 Then Return False
        If bReg2016 And Not glRegister.Register2016 Then Return False
        If bReg1962 And Not glRegister.Register1962 Then Return False
        If bReg1968 And Not glRegister.Register1968 Then Return False
        If bReg2017 And Not glRegister.Register2017 Then Return False
        If bReg1992 And Not glRegister.Register1992 Then Return False
        If bRegCurrent And Not glRegister.Register1982 Then Return False
        If bReg2018 And Not glRegister.Register2018 Then Return False
        If bReg2019 And Not glRegister.Register2019 Then Return False
        If bReg1964 And Not glRegister.Register1964 Then Return False
        If bReg1987 And Not glRegister.Register1987 Then Return False
        If bReg2020 And Not glRegister.Register2020 Then Return False
        If bReg1980 And Not glRegister.Register1980 Then Return False
        If bReg2021 And Not glRegister.Register2021 Then Return False
        If bReg2022 And Not glRegister.Register2022 Then Return False
        If bReg2023 And Not glRegister.Register2023 Then Return False
        If bReg1981 And Not glRegister.Register1981 Then Return False
        If bReg1993 And Not glRegister.Register1993 Then Return False
        If bReg1967 And Not glRegister.Register1967 Then Return False
        If bReg1971 And Not glRegister.Register1971 Then Return False
        ' This check comes after the registrations, so an unrecognized code fails the season even
        ' when every recognized code is registered.
        If bUnknown Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Closes the picker without loading anything and undoes the DimScreen from DisplaySeasons.
    ''' </summary>
    Public Sub Season_Cancel()
        msg.Close()
        msg = Nothing
        BrightScreen()
    End Sub

End Module
