' Builds the box-score panel of the season window for the game held in glGA(glGlobal.RTSGame), and
' handles its buttons and tabs. BoxScore_Click loads a game into slot 0 and calls DisplayBoxscore,
' which draws the header, then the option strip, then the detail area. Tab clicks set mOption and
' redraw through DisplayBoxDetail, which picks the recap, box, drives, play-by-play or writeup
' view. Boxclose saves a changed writeup and returns to the screen recorded in glGlobal.BoxFrom.
' The views share mOption, mStatOption, mBoxWidth and mCanEdit, so DisplayBoxscore must run before
' any click handler redraws part of the panel.
Imports System
Imports Microsoft.VisualBasic
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Threading
Imports System.Windows.Input
Imports System.Windows.Automation

Partial Module Display_BoxScore
	''' <summary>
	''' Snapshots of the writeup header and body taken just after loading. Boxclose compares the
	''' live values with them and saves only when either one has changed.
	''' </summary>
	Private mOldHeader, mOldWriteup As String
	Private mCanEdit As Boolean   'True if trying to edit a game
	Private Property fGetArchiveMVPString As String
	''' <summary>
	''' First field of the clicked element's "a:b" tag, stored by BoxScore_Click.
	''' </summary>
	Private mWhich As Int32 = 0

	''' <summary>
	''' Opens a game's box score from a clickable element whose Tag has the form "x:id". The second
	''' field is the game passed to fLoad_GA. The panel opens on the BOX view, and editing of the
	''' writeup is turned on.
	''' </summary>
	Sub BoxScore_Click(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
		e.Handled = True

		' The Tag is split on ":". Both fields go through Val, so a missing or non-numeric field
		' becomes 0.
		Dim s() As String = Split(CType(sender, FrameworkElement).Tag, ":")
		mWhich = Val(s(0))

		'game archive
		glGlobal.RTSGame = 0	'need to recreate, as screws up with new box score

		mCanEdit = True

		' The snapshot and the display happen only when loading succeeds. On failure the panel
		' stays as it was, but mCanEdit is already True.
		If fLoad_GA(Val(s(1)), True, 0) = True Then
			mOldHeader = glGA(0).Writeup_Header
			mOldWriteup = glGA(0).Writeup_Body

			DisplayBoxscore(1)
			' Screen 20 shows the box score inside the season window by swapping its box-score and
			' player panels. Every other screen goes through HideShow(6).
			If glGlobal.LastScreen = 20 Then
				glSeasonW.dp_boxscore.Visibility = Visibility.Visible
				glSeasonW.dp_Player.Visibility = Visibility.Hidden
			Else
				HideShow(6)
			End If
		End If
	End Sub
	''' <summary>
	''' Handles the option-strip buttons, choosing by their Tag text. The tags must match the ones
	''' DisplayBoxOptions assigns: "Close", "Film", "EMail", "HTML" and "PRINT".
	''' </summary>
	Sub Boxclose(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
		Select Case CType(sender, FrameworkElement).Tag
			Case "Close"
				' Saves only when editing is on and the header or body differs from its snapshot.
				' For example, typing a word into the body and closing calls Save_GA_New(False)
				' once. Closing without changes writes nothing.
				If mCanEdit = True Then
					If mOldHeader <> glGA(glGlobal.RTSGame).Writeup_Header Or mOldWriteup <> glGA(glGlobal.RTSGame).Writeup_Body Then
						Save_GA_New(False)
					End If
				End If
				mCanEdit = False
				' Undoes BoxScore_Click's reset of RTSGame to 0, so a running game's screens read
				' their own slot again.
				If glRTS.InProgress = True Then glGlobal.RTSGame = glRTS.ThisGame
				If glGlobal.LastScreen = 20 Then
					glSeasonW.dp_boxscore.Visibility = Visibility.Hidden
					glSeasonW.dp_Player.Visibility = Visibility.Visible
				Else
					' Returns to the screen recorded in BoxFrom. Values 4 to 6 go to the stadium
					' menu and 1 goes to the season menu. Any value not listed leaves the screen
					' as it is.
					Select Case glGlobal.BoxFrom
						Case 4, 5, 6 : SetStadiumMenu(1)
						Case 1 : SetSeasonMenu(1)
						Case 3 : HideShow(3)
						Case 10 : HideShow(10)
						Case 12 : HideShow(12)
						Case 19 : HideShow(19)
						Case 27 : HideShow(27)
						Case 24 : HideShow(24)
						Case 31 : HideShow(31)
						Case 30 : HideShow(30)
						Case 32 : HideShow(32)
					End Select
				End If
			Case "Film"
				SetupGameFilm()
			Case "EMail"
				SendEMail()
			Case "HTML"
				HTMLBoxScore()
			Case "PRINT"
				QueryPrintScorecard("0")
		End Select
	End Sub
	''' <summary>
	''' Writes the box score to an HTML game file. The user is first asked whether to include
	''' play-by-play. Sections are written between OpenHTMLGameFile and CloseHTMlGameFile in a fixed
	''' order: scoring summary, drive charts, team stats, individual offense, then optionally
	''' play-by-play.
	''' </summary>
	Sub HTMLBoxScore()

		RooMessage("HTML Output", "Include Play by Play", "", 4, True)

		OpenHTMLGameFile("")
		HTMLMatchScoringSummaryDB(False)
		HTMLMatchDriveChartsDB()
		HTMLMatchTeamStatsDB()
		HTMLIndOffense()

		' The prompt's answer is read back from glGlobal.MessageReturn. Only 1 adds the
		' play-by-play section.
		If glGlobal.MessageReturn = 1 Then
			HTMLShowPBP()
		End If

		CloseHTMlGameFile()

	End Sub

#Region "Box Detail"
	''' <summary>
	''' Selected stat menu for each team's column in the BOX view: 0 offense, 1 defense, 2 special
	''' teams, 3 team. Index 0 is the first team and index 1 the second.
	''' </summary>
	Private mStatOption(1) As Int32
	Private mBoxWidth As Int32 = 1000 'width of panel with boxscore in it
	Private mOption As Int32 = 0   'what view of boxscore is showing
	''' <summary>
	''' Builds the whole box-score panel. The order matters: the width is chosen first because the
	''' header, menus and summary all size from mBoxWidth. mOption must be set before
	''' DisplayBoxOptions so that the matching tab is drawn as selected.
	''' </summary>
	Sub DisplayBoxscore(Optional ByVal iOption As Int32 = 0)
		' Windows at least 1200 wide get an 1100-wide panel. Narrower windows get 1000.
		If glSeasonW.ActualWidth >= 1200 Then mBoxWidth = 1100 Else mBoxWidth = 1000

		glSeasonW.dp_boxscore.Width = mBoxWidth
		glSeasonW.bdr_BoxDetail.Padding = New Thickness(GetThickness(3))
		glSeasonW.bdr_BoxDetail.Background = New SolidColorBrush(glSkin.Fore)
		glSeasonW.bdr_BoxDetail.Width = mBoxWidth
		glSeasonW.g_BoxDetail.Margin = New Thickness(GetThickness(3), 0, GetThickness(3), 0)
		glSeasonW.sv_BoxDetail.Background = New SolidColorBrush(glSkin.Back_D)

		DisplayBoxHeader()

		mOption = iOption ' iOption = 0 : recap, 1 : box, 2 : drives, 3 : pbp, 4 : writeup
		DisplayBoxOptions()

		'show detail
		DisplayBoxDetail()

		glSeasonW.dp_boxscore.Background = New SolidColorBrush(glSkin.Back_SD)
	End Sub
	''' <summary>
	''' Redraws only the detail area for the current mOption. Any value outside 0 to 4 leaves the
	''' old content in place.
	''' </summary>
	Sub DisplayBoxDetail()
		glSeasonW.sv_BoxDetail.Background = New SolidColorBrush(glSkin.Back_D)

		Select Case mOption
			Case 0 : DisplayBoxRecap()
			' Entering the BOX view always resets both teams' stat menus to OFFENSE.
			' BoxStats_Click calls DisplayBoxSummary directly, so a menu choice made inside the
			' view survives until the view is re-entered.
			Case 1
				mStatOption(0) = 0
				mStatOption(1) = 0
				DisplayBoxSummary()
			Case 2 : DisplayBoxDrive()
			Case 3 : DisplayPBP()
			Case 4 : DisplayBoxWriteup()
		End Select
	End Sub
	''' <summary>
	''' Shows two editable text boxes, for the writeup header and the body. Each keystroke is
	''' written straight into glGA(glGlobal.RTSGame) by the TextChanged handlers. Nothing is saved
	''' here; Boxclose does the saving.
	''' </summary>
	Sub DisplayBoxWriteup()
		With glSeasonW.g_BoxDetail
			.Children.Clear()

			glSeasonW.sv_BoxDetail.Background = New SolidColorBrush(glSkin.Back_SD)

			SetGrid(glSeasonW.g_BoxDetail, 2, 1, 0, "1")
			Dim mB As TextBox = GetTextBox()
			With mB
				.Margin = New Thickness(GetThickness(18))
				.Width = 800
				.HorizontalAlignment = Windows.HorizontalAlignment.Center
				.HorizontalContentAlignment = Windows.HorizontalAlignment.Center
				.FontWeight = FontWeights.Bold
				.Foreground = glGlobal.hbrush
				' The handler is attached before the initial Text is assigned. Setting the text
				' therefore fires it once and writes back the same value, which leaves the
				' snapshot comparison unchanged.
				AddHandler .TextChanged, AddressOf Writeup_Header_Changed
				.Text = glGA(glGlobal.RTSGame).Writeup_Header
			End With
			glSeasonW.g_BoxDetail.Children.Add(mB)
			mB = GetTextBox()
			With mB
				Grid.SetRow(mB, 1)
				.Width = 800
				.AcceptsReturn = True
				.TextWrapping = TextWrapping.Wrap
				.HorizontalAlignment = Windows.HorizontalAlignment.Center
				.HorizontalContentAlignment = Windows.HorizontalAlignment.Left
				.Foreground = glGlobal.fBrush
				' The body box takes half of the window's current height.
				.Height = glSeasonW.ActualHeight / 2
				AddHandler .TextChanged, AddressOf Writeup_Body_Changed
				.Text = glGA(glGlobal.RTSGame).Writeup_Body
			End With
			glSeasonW.g_BoxDetail.Children.Add(mB)
		End With
	End Sub
	''' <summary>
	''' Copies the header box's text into the game record. sender is late-bound, so this relies on
	''' it being a TextBox with a text property.
	''' </summary>
	Private Sub Writeup_Header_Changed(ByVal sender As Object, ByVal e As System.Windows.Controls.TextChangedEventArgs)
		e.Handled = True
		glGA(glGlobal.RTSGame).Writeup_Header = sender.text
	End Sub
	Private Sub Writeup_Body_Changed(ByVal sender As Object, ByVal e As System.Windows.Controls.TextChangedEventArgs)
		e.Handled = True
		glGA(glGlobal.RTSGame).Writeup_Body = sender.text
	End Sub

	''' <summary>
	''' Draws the BOX view in three columns: the first team's stats on the left, the scoring summary
	''' in the middle and the second team's stats on the right. Each team column has its own menu
	''' strip driven by mStatOption.
	''' </summary>
	Sub DisplayBoxSummary()
		'show summary info
		Dim sv As ScrollViewer
		With glSeasonW.g_BoxDetail
			.Children.Clear()
			glSeasonW.sv_BoxDetail.Background = New SolidColorBrush(glSkin.Back_SD)
			SetGrid(glSeasonW.g_BoxDetail, 2, 3, 0, "111")

			'show box summary details

			Dim sp As StackPanel = New StackPanel
			' One menu strip per team, placed in column 0 or column 2. Each tab's name is the
			' option digit followed by the team digit, so "21" means SPECIAL for the second team.
			' BoxStats_Click splits that name back apart.
			For Option1 As Int32 = 0 To 1
				'create horizontal menu strip
				sp = New StackPanel
				sp.Orientation = Orientation.Horizontal
				With sp
					.Margin = New Thickness(GetThickness(4), GetThickness(4), GetThickness(4), 0)
					.HorizontalAlignment = Windows.HorizontalAlignment.Left
					.Children.Clear()
					Dim s() As String = Split("OFFENSE:DEFENSE:SPECIAL:TEAM", ":")
					' Four tabs share a third of the panel. For example, 1000 / 3.2 / 4 = 78.125
					' becomes 78 when stored as an integer, and 1100 gives 86.
					Dim iWidth As Int32 = mBoxWidth / 3.2 / 4
					For count1 As Int32 = 0 To UBound(s)
						'create border with label, give name that ZType denotes which menu, and count denotes which option, save menus for deletion later
						.Children.Add(MenuBorder(Format(count1) & Format(Option1), s(count1), count1 = mStatOption(Option1), "BOXSTATS", iWidth, 0, True))
					Next
				End With
				Grid.SetColumn(sp, Option1 * 2)
				glSeasonW.g_BoxDetail.Children.Add(sp)
			Next
			sp = New StackPanel
			sp.Orientation = Orientation.Horizontal
			With sp
				.Margin = New Thickness(0)
				.Children.Clear()
				.HorizontalAlignment = Windows.HorizontalAlignment.Center
				Dim s() As String = Split("SCORING SUMMARY", ":")
				For count1 As Int32 = 0 To UBound(s)
					'create border with label, give name that ZType denotes which menu, and count denotes which option, save menus for deletion later
					.Children.Add(MenuBorder("SMALL", s(count1), True, "", 0, 0, False))
				Next
			End With
			Grid.SetColumn(sp, 1)
			glSeasonW.g_BoxDetail.Children.Add(sp)

			'create the two team stat panels
			For Team As Int32 = 0 To 1
				sv = New ScrollViewer
				With sv
					' Stat and scorecard panels are capped at 28/40, which is 70% of the window
					' height, and scroll vertically beyond that.
					.MaxHeight = glSeasonW.ActualHeight / 40 * 28
					.HorizontalAlignment = Windows.HorizontalAlignment.Stretch
					.VerticalAlignment = Windows.VerticalAlignment.Top
					.VerticalScrollBarVisibility = ScrollBarVisibility.Auto
					.VerticalScrollBarVisibility = ScrollBarVisibility.Auto
					.Background = New SolidColorBrush(glSkin.Back_D)

					'subgrid for team stats
					Dim g As Grid = New Grid
					g.Margin = New Thickness(GetThickness(3), 0, GetThickness(3), 0)
					.Content = g
					Grid.SetColumn(sv, Team * 2)
					Grid.SetRow(sv, 1)
					glSeasonW.g_BoxDetail.Children.Add(sv)
					' The team's stats fill a subgrid that lives inside its own scroll viewer, so
					' each column scrolls on its own.
					DisplayBoxStats(g, Team)
				End With
			Next

			'create scorecard. Need to create scrollviewer for grid since too large to fit onto screen
			sv = New ScrollViewer
			With sv
				.MaxHeight = glSeasonW.ActualHeight / 40 * 28
				.HorizontalAlignment = Windows.HorizontalAlignment.Stretch
				.VerticalAlignment = Windows.VerticalAlignment.Top
				.Margin = New Thickness(GetThickness(8), 0, GetThickness(8), 0)
				.VerticalScrollBarVisibility = ScrollBarVisibility.Auto
				.VerticalScrollBarVisibility = ScrollBarVisibility.Auto
				.Background = New SolidColorBrush(glSkin.Back_D)

				'subgrid for scorecard box
				Dim g As Grid = New Grid
				g.Margin = New Thickness(GetThickness(3), 0, GetThickness(3), 0)
				.Content = g
				Grid.SetColumn(sv, 1)
				Grid.SetRow(sv, 1)
				' Scorecard layout: column 0 holds the team logo, column 1 the score badge (its
				' width reset to 2.2 stars), and column 2 the description and score text.
				SetGrid(g, 0, 3, 0, "228")
				g.ColumnDefinitions(1).Width = New GridLength(2.2, GridUnitType.Star)
				glSeasonW.g_BoxDetail.Children.Add(sv)

				With glGA(glGlobal.RTSGame)
					Dim iQtr As Int32 = 0
					Dim s As String = ""
					Dim fwhite As New SolidColorBrush(glSkin.Fore)
					Dim bwhite As New SolidColorBrush(glSkin.High)

					Dim iR As Int32 = glSeasonW.g_BoxDetail.RowDefinitions.Count - 1
					' Scoring plays start at index 1 of GAScoreline. Each one adds three rows: the
					' time and description, the running score, and a spacer one eightieth of the
					' window high.
					For counter As Int32 = 1 To .GAScoreline.Count - 1
						With .GAScoreline(counter)
							'keep track of quarters with time
							If .Qtr > iQtr Then
								'create line header for new quarter
								iQtr = .Qtr
								s = fGetTH(iQtr) & " Quarter"
								If iQtr > 4 Then s = "Overtime"
								AddGridRow(g, 0)
								iR += 1
								AddGridBorderLine(g, g.RowDefinitions.Count - 1, 0, 3, 0)
								AddGridTB(g, s, bwhite, g.RowDefinitions.Count - 1, 0, "C", 16, 1, 5, "", "", 0, 0, 0)
							End If

							'create scoreline
							s = ""
							' The game clock is shown as minutes and seconds, except for college
							' overtime periods, which have no clock. For example, a QTime of 754
							' gives Int(754/60) = 12 and 754 - 720 = 34, so "12:34 ".
							If Not (glUserOpt.College And .Qtr > 4) Then
								s = Format(Int(.QTime / 60), "#0") & ":"
								s &= Format(.QTime - Int(.QTime / 60) * 60, "00") & " "
							End If
							Dim RTB As Run = New Run(s)
							SetRunFormat(RTB, "B", False, 0, "", 14)
							Dim RTB2 As Run = New Run(.Desc)
							SetRunFormat(RTB2, "", False, 0, "", 14)
							s = ""
							' Descriptions containing "safety", "blocked" or "return" get no drive
							' suffix. For a drive of 8 plays and 75 yards with a DTime of 252, the
							' suffix is " ( 8-75, 4:12 )". In college overtime the ", " is
							' replaced with ")", giving " ( 8-75)".
							If InStr(LCase(.Desc), "safety") = 0 And InStr(LCase(.Desc), "blocked") = 0 And InStr(LCase(.Desc), "return") = 0 Then
								If .Plays > 0 Or InStr(.Desc, "kickoff return") <> 0 Then
									If .Plays > 0 Then
										s &= " ( " & Format(.Plays) & "-" & Format(.Yds) & ", "
									Else
										If Not (glUserOpt.College And .Qtr > 4) Then s &= " ( "
									End If
									If Not (glUserOpt.College And .Qtr > 4) Then
										s &= Format(Int(.DTime / 60), "#0") & ":"
										s &= Format(.DTime - Int(.DTime / 60) * 60, "00") & " )"
									Else
										s = Replace(s, ", ", ")")
									End If
								End If
							End If
							AddGridRow(g, 0)
							AddGridTB(g, "", fwhite, g.RowDefinitions.Count - 1, 2, "LW", 14, 1, 1, "", "", 0, 0, 0)
							' AddGridTB adds the text block as the grid's last child. It is
							' fetched back so the bold time run and the plain description run can
							' be placed inside it.
							Dim tmp2 As TextBlock = g.Children(g.Children.Count - 1)
							tmp2.Inlines.Add(RTB)
							tmp2.Inlines.Add(RTB2)

							Dim score As String = ""
							' The leading team's name comes first with its score. For example,
							' scores 14 and 10 give the first team's name then "14-10", while 7
							' and 7 give "Tied 7-7".
							If .Score(0) > .Score(1) Then
								score = fGetYearName(glGA(glGlobal.RTSGame).TeamID(0)) & " " & Format(.Score(0)) & "-" & Format(.Score(1))
							ElseIf .Score(0) < .Score(1) Then
								score = fGetYearName(glGA(glGlobal.RTSGame).TeamID(1)) & " " & Format(.Score(1)) & "-" & Format(.Score(0))
							Else
								score = "Tied " & Format(.Score(0)) & "-" & Format(.Score(1))
							End If

							'create td/score border
							Dim SBorder As Border = New Border
							With SBorder
								.Background = GetSkinBrushTBD()
								.BorderBrush = New SolidColorBrush(glSkin.Back_L)
								.BorderThickness = New Thickness(GetThickness(3))
								.CornerRadius = New CornerRadius(GetThickness(8))
								.Margin = New Thickness(GetThickness(5))

								' The badge defaults to TD. The checks run in order and later
								' matches override earlier ones, so a two-point flag shows "2P"
								' even if the description also mentions a field goal.
								Dim cDesc As String = "TD"
								If InStr(LCase(glGA(glGlobal.RTSGame).GAScoreline(counter).Desc), "field goal") > 0 Then cDesc = "FG"
								If InStr(LCase(glGA(glGlobal.RTSGame).GAScoreline(counter).Desc), "safety") > 0 Then cDesc = "S"
								If glGA(glGlobal.RTSGame).GAScoreline(counter).PT2 = True Then cDesc = "2P"

								AddBorderTB(SBorder, cDesc, glGlobal.hbrush, "CBMO", 20, "", "", 0, 0, 0)
								Grid.SetRow(SBorder, g.RowDefinitions.Count - 1)
								Grid.SetColumn(SBorder, 1)
								' The logo comes from the scoring team's ID. When the lookup
								' returns an empty path, no image is added and the logo cell stays
								' empty.
								Dim Path As String = fGetTeamLogo(glGA(glGlobal.RTSGame).TeamID(glGA(glGlobal.RTSGame).GAScoreline(counter).Team), False)
								If Path <> "" Then AddGridImage(g, Path, g.RowDefinitions.Count - 1, 0, 1, 1, glSeasonW.ActualHeight / 30, 0)
							End With
							SBorder.HorizontalAlignment = HorizontalAlignment.Stretch
							SBorder.VerticalAlignment = VerticalAlignment.Center
							g.Children.Add(SBorder)

							AddGridRow(g, 0)
							AddGridTB(g, score, bwhite, g.RowDefinitions.Count - 1, 2, "LWB", 14, 1, 1, "", "", 0, 0, 0)
							AddGridRow(g, glSeasonW.ActualHeight / 80)
						End With
					Next
				End With
			End With
		End With

	End Sub

	''' <summary>
	''' Appends a scoring-summary table to g_BoxDetail, with the team in column 0, the clock in
	''' column 1, the description in column 2 and the two running scores in columns 3 and 4. A
	''' quarter header row also repeats both teams' short names above the score columns. The
	''' drive-suffix and clock rules match the scorecard in DisplayBoxSummary.
	''' </summary>
	Sub ShowBoxScoring()
		With glGA(glGlobal.RTSGame)
			Dim iQtr As Int32 = 0
			Dim s As String = ""
			Dim fwhite As New SolidColorBrush(glSkin.Fore)
			Dim bwhite As New SolidColorBrush(glSkin.High)

			' iR follows the grid's last row index, so each AddGridRow is paired with an iR += 1
			' to keep the text in step with the rows added.
			Dim iR As Int32 = glSeasonW.g_BoxDetail.RowDefinitions.Count - 1
			AddGridRow(glSeasonW.g_BoxDetail, glSeasonW.ActualHeight / 40)
			iR += 1
			AddGridTB(glSeasonW.g_BoxDetail, "SCORING SUMMARY", bwhite, iR, 0, "CB", 18, 1, 5, "", "", 0, 0, 0)
			For counter As Int32 = 1 To .GAScoreline.Count - 1
				AddGridRow(glSeasonW.g_BoxDetail, glSeasonW.ActualHeight / 40)
				iR += 1

				With .GAScoreline(counter)
					'keep track of quarters with time
					If .Qtr > iQtr Then
						'create line header for new quarter
						iQtr = .Qtr
						s = fGetTH(iQtr) & " Quarter"
						If iQtr > 4 Then s = "Overtime"
						AddGridLine(glSeasonW.g_BoxDetail, False)
						iR += 1
						AddGridRow(glSeasonW.g_BoxDetail, glSeasonW.ActualHeight / 40)
						AddGridTB(glSeasonW.g_BoxDetail, s, bwhite, iR, 0, "C", 16, 1, 5, "", "", 0, 0, 0)
						AddGridTB(glSeasonW.g_BoxDetail, fGetYearNameS(glGA(glGlobal.RTSGame).TeamID(0)), bwhite, iR, 3, "C", 16, 1, 1, "", "", 0, 0, 0)
						AddGridTB(glSeasonW.g_BoxDetail, fGetYearNameS(glGA(glGlobal.RTSGame).TeamID(1)), bwhite, iR, 4, "C", 16, 1, 1, "", "", 0, 0, 0)
						iR += 1
					End If

					'create scoreline
					s = .Desc
					If InStr(LCase(s), "safety") = 0 And InStr(LCase(s), "blocked") = 0 And InStr(LCase(s), "return") = 0 Then
						If .Plays > 0 Or InStr(s, "kickoff return") <> 0 Then
							If .Plays > 0 Then
								s &= " ( " & Format(.Plays) & "-" & Format(.Yds) & ", "
							Else
								If Not (glUserOpt.College And .Qtr > 4) Then s &= " ( "
							End If
							If Not (glUserOpt.College And .Qtr > 4) Then
								s &= Format(Int(.DTime / 60), "#0") & ":"
								s &= Format(.DTime - Int(.DTime / 60) * 60, "00") & " )"
							Else
								s = Replace(s, ", ", ")")
							End If
						End If
					End If
					AddGridTB(glSeasonW.g_BoxDetail, fGetYearNameS(glGA(glGlobal.RTSGame).TeamID(.Team)), fwhite, iR, 0, "C", 16, 1, 1, "", "", 0, 0, 0)
					If Not (glUserOpt.College And .Qtr > 4) Then
						Dim time As String = Format(Int(.QTime / 60), "#0") & ":"
						time &= Format(.QTime - Int(.QTime / 60) * 60, "00")
						AddGridTB(glSeasonW.g_BoxDetail, time, fwhite, iR, 1, "C", 16, 1, 1, "", "", 0, 0, 0)
					End If
					AddGridTB(glSeasonW.g_BoxDetail, Format(.Score(0)), fwhite, iR, 3, "C", 16, 1, 1, "", "", 0, 0, 0)
					AddGridTB(glSeasonW.g_BoxDetail, Format(.Score(1)), fwhite, iR, 4, "C", 16, 1, 1, "", "", 0, 0, 0)
					AddGridTB(glSeasonW.g_BoxDetail, s, fwhite, iR, 2, "L", 16, 1, 1, "", "", 0, 0, 0)
				End With
			Next
			AddGridRow(glSeasonW.g_BoxDetail, glSeasonW.ActualHeight / 40)
			AddGridLine(glSeasonW.g_BoxDetail, False)
			iR += 1
		End With
	End Sub
	''' <summary>
	''' Lists each team's players who were out before the game, as a single wrapped line such as
	''' "first team: None, second team: name (pos), name (pos)". The title goes in the grid's
	''' current last row, and the list goes in a new row spanning five columns.
	''' </summary>
	Sub ShowBoxUnavailable()
		'quick list of missing players
		Dim tb As TextBlock = New TextBlock
		With tb
			.TextWrapping = TextWrapping.Wrap
			.TextAlignment = TextAlignment.Center
		End With

		AddGridTB(glSeasonW.g_BoxDetail, "UNAVAILABLE", New SolidColorBrush(glSkin.High), glSeasonW.g_BoxDetail.RowDefinitions.Count - 1, 0, "CB", 18, 1, 5, "", "", 0, 0, 0)
		AddGridRow(glSeasonW.g_BoxDetail, glSeasonW.ActualHeight / 40)
		tb.HorizontalAlignment = HorizontalAlignment.Center
		Grid.SetRow(tb, glSeasonW.g_BoxDetail.RowDefinitions.Count - 1)
		Grid.SetColumnSpan(tb, 5)
		glSeasonW.g_BoxDetail.Children.Add(tb)

		Dim RTB As Run = New Run
		With glGA(glGlobal.RTSGame)
			For Team As Int32 = 0 To 1
				Dim parr(0) As Int32 : Dim pcount As Int32 = 0
				RTB = New Run(fGetYearNameS(.TeamID(Team)))
				SetRunFormat(RTB, "", True, 0, "", 16)
				tb.Inlines.Add(RTB)
				RTB = New Run(": ")
				SetRunFormat(RTB, "", False, 0, "", 16)
				tb.Inlines.Add(RTB)
				' Inj_PreGame holds fixed 4-character player IDs back to back. For example, an
				' 8-character string gives two IDs, taken from characters 1 to 4 and 5 to 8. parr
				' is filled from index 1.
				For counter As Int32 = 1 To Len(.Inj_PreGame(Team)) / 4
					Dim ip As Int32 = Val(Mid(.Inj_PreGame(Team), 1 + (counter - 1) * 4, 4))
					pcount += 1
					ReDim Preserve parr(pcount)
					parr(pcount) = ip
				Next

				If pcount = 0 Then
					RTB = New Run("None")
					SetRunFormat(RTB, "", False, 0, "", 16)
					tb.Inlines.Add(RTB)
				Else
					For count2 As Int32 = 1 To pcount
						'insert number for non-starters
						Dim N As Int32 = 0
						Dim s As String = ""
						' The player's position for this team is found by trying four sources in
						' order: offensive cross-reference slots 0 to 5, then defensive slots,
						' then a search of glPlayersDB by team and both name parts, then the same
						' search of glDefDB. If none matches, N stays 0 and s stays empty.
						For j As Int32 = 0 To 5
							If glUIDDB(parr(count2)).CrossOT(j) = .TeamID(Team) Then
								N = glUIDDB(parr(count2)).CrossOP(j)
								s = Trim(glUIDDB(parr(count2)).Name) & " (" & fGetPosStringO(N) & ")"
								Exit For
							End If
						Next
						If N = 0 Then
							For j As Int32 = 0 To 5
								If glUIDDB(parr(count2)).CrossDT(j) = .TeamID(Team) Then
									N = glUIDDB(parr(count2)).CrossDP(j)
									s = Trim(glUIDDB(parr(count2)).Name) & " (" & fGetPosStringD(N) & ")"
									Exit For
								End If
							Next
						End If
						If N = 0 Then
							For j As Int32 = 1 To glPlayersDB.Count - 1
								If glPlayersDB(j).Team = .TeamID(Team) And glPlayersDB(j).sName = glUIDDB(parr(count2)).sName And glPlayersDB(j).cName = glUIDDB(parr(count2)).cName Then
									N = j
									s = Trim(glUIDDB(parr(count2)).Name) & " (" & fGetPosStringO(N) & ")"
									Exit For
								End If
							Next
						End If
						If N = 0 Then
							For j As Int32 = 1 To glDefDB.Count - 1
								If glDefDB(j).Team = .TeamID(Team) And glDefDB(j).sName = glUIDDB(parr(count2)).sName And glDefDB(j).cName = glUIDDB(parr(count2)).cName Then
									N = j
									s = Trim(glUIDDB(parr(count2)).Name) & " (" & fGetPosStringD(N) & ")"
									Exit For
								End If
							Next
						End If
						If count2 > 1 Then s = ", " & s
						RTB = New Run(s)
						' Each name run carries the text "1:" followed by the player ID, passed to
						' SetRunFormat.
						SetRunFormat(RTB, "", False, 1, "1:" & Format(parr(count2)), 16)
						tb.Inlines.Add(RTB)
					Next
				End If
				' A comma separates the first team's list from the second team's.
				If Team = 0 Then
					RTB = New Run(", ")
					SetRunFormat(RTB, "", False, 0, "", 16)
					tb.Inlines.Add(RTB)
				End If
			Next
		End With
		AddGridRow(glSeasonW.g_BoxDetail, glSeasonW.ActualHeight / 40)
		AddGridLine(glSeasonW.g_BoxDetail, False)
		AddGridRow(glSeasonW.g_BoxDetail, glSeasonW.ActualHeight / 40)
	End Sub
	''' <summary>
	''' Lists players injured during the game for each team, writing "None" for a team with no
	''' entries. The title and list are placed on the second-to-last row of g_BoxDetail, so they
	''' depend on the rows left by the step before.
	''' </summary>
	Sub ShowBoxInjured()
		Dim tb As TextBlock = New TextBlock
		With tb
			.TextWrapping = TextWrapping.Wrap
			.TextAlignment = TextAlignment.Center
			.HorizontalAlignment = HorizontalAlignment.Center
		End With
		AddGridTB(glSeasonW.g_BoxDetail, "IN-GAME INJURIES", New SolidColorBrush(glSkin.High), glSeasonW.g_BoxDetail.RowDefinitions.Count - 2, 0, "CB", 18, 1, 5, "", "", 0, 0, 0)
		AddGridRow(glSeasonW.g_BoxDetail, glSeasonW.ActualHeight / 40)
		Grid.SetRow(tb, glSeasonW.g_BoxDetail.RowDefinitions.Count - 2)
		Grid.SetColumnSpan(tb, 5)
		glSeasonW.g_BoxDetail.Children.Add(tb)
		Dim RTB As Run = New Run
		With glGA(glGlobal.RTSGame)
			For counter As Int32 = 0 To 1
				Dim bComma As Boolean = False
				RTB = New Run(fGetYearNameS(.TeamID(counter)))
				SetRunFormat(RTB, "", True, 0, "", 16)
				tb.Inlines.Add(RTB)
				RTB = New Run(": ")
				SetRunFormat(RTB, "", False, 0, "", 16)
				tb.Inlines.Add(RTB)
				' Inj_Game holds 7-character records: a 4-digit player ID, a 2-digit value and a
				' 1-digit flag. For example, record 2 begins at character 8 with its ID, its value
				' is at characters 12 and 13, and its flag at 14. Only records whose flag is 1 are
				' listed.
				For counter2 As Int32 = 1 To Len(.Inj_Game(counter)) / 7
					Dim ip As Int32 = Val(Mid(.Inj_Game(counter), 1 + (counter2 - 1) * 7, 4))
					Dim iw As Int32 = Val(Mid(.Inj_Game(counter), 5 + (counter2 - 1) * 7, 2))
					Dim ie As Int32 = Val(Mid(.Inj_Game(counter), 7 + (counter2 - 1) * 7, 1))
					If ie = 1 Then
						Dim N As Int32 = 0
						Dim s As String = ""
						For j As Int32 = 0 To 5
							If glUIDDB(ip).CrossOT(j) = .TeamID(counter) Then
								N = glUIDDB(ip).CrossOP(j)
								s = Trim(glUIDDB(ip).Name) & " (" & fGetPosStringO(N) & ")"
								Exit For
							End If
						Next
						If N = 0 Then
							For j As Int32 = 0 To 5
								If glUIDDB(ip).CrossDT(j) = .TeamID(counter) Then
									N = glUIDDB(ip).CrossDP(j)
									s = Trim(glUIDDB(ip).Name) & " (" & fGetPosStringD(N) & ")"
									Exit For
								End If
							Next
						End If
						' bComma starts False for each team. It adds a separator before every
						' listed name after the first, and it also decides whether "None" is
						' written.
						If bComma = True Then s = ", " & s
						RTB = New Run(s)
						SetRunFormat(RTB, "", False, 1, "1:" & Format(ip), 16)
						tb.Inlines.Add(RTB)
						bComma = True
					End If
				Next
				If bComma = False Then
					RTB = New Run("None")
					SetRunFormat(RTB, "", False, 0, "", 16)
					tb.Inlines.Add(RTB)
				End If
				If counter = 0 Then
					RTB = New Run(", ")
					SetRunFormat(RTB, "", False, 0, "", 16)
					tb.Inlines.Add(RTB)
				End If
			Next
		End With
	End Sub
	''' <summary>
	''' Rebuilds the tab strip and buttons. The tab whose index equals mOption is drawn as selected.
	''' WRITEUP, the last tab, appears only while editing is on. Each button's tag matches a case in
	''' Boxclose.
	''' </summary>
	Sub DisplayBoxOptions()
		With glSeasonW.stk_BoxOptions
			.Margin = New Thickness(0, GetThickness(8), 0, 0)
			.Children.Clear()
			.Width = mBoxWidth
			.HorizontalAlignment = HorizontalAlignment.Stretch

			Dim s() As String
			s = Split("RECAP:BOX:DRIVES:PBP:WRITEUP", ":")
			For count As Int32 = 0 To UBound(s)
				If count <> UBound(s) Or mCanEdit = True Then
					'create border with label, give name that ZType denotes which menu, and count denotes which option, save menus for deletion later
					.Children.Add(MenuBorder(Format(count), s(count), count = mOption, "BOXOPT", mBoxWidth * 0.45 / 5, 0, False))
				End If
			Next
			' Film is offered only when FilmHeader has more than one entry.
			If glGA(glGlobal.RTSGame).FilmHeader.Count > 1 Then
				.Children.Add(AddButton(" Film ", "Film", 50, 0, 0, True, False, False, False, 1, 0, 0, 1, False, False, False, False, 1, ""))
			End If
			' EMail, HTML and PRINT appear only for games whose schedule entry is archived.
			If glScheduleDB(glGA(glGlobal.RTSGame).id).Archived = True Then
				.Children.Add(AddButton(" EMail ", "EMail", 50, 0, 0, True, False, False, False, 1, 0, 0, 1, False, False, False, False, 1, ""))
				.Children.Add(AddButton(" HTML ", "HTML", 50, 0, 0, True, False, False, False, 1, 0, 0, 1, False, False, False, False, 1, ""))
				.Children.Add(AddButton(" PRINT ", "PRINT", 50, 0, 0, True, False, False, False, 1, 0, 0, 1, False, False, False, False, 1, ""))
			End If
			.Children.Add(AddButton(" Close ", "Close", 50, 0, 0, True, False, False, False, 1, 0, 0, 1, False, False, False, False, 1, ""))

		End With
	End Sub
	''' <summary>
	''' A tab's Tag is its index, 0 to 4. The strip is rebuilt first so the highlight moves, then
	''' the detail area is redrawn for the new view.
	''' </summary>
	Sub BoxOptions_Click(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
		e.Handled = True
		mOption = Val(CType(sender, FrameworkElement).Tag)
		DisplayBoxOptions()
		DisplayBoxDetail()
	End Sub
	''' <summary>
	''' The tab name has two digits: the left one is the menu option (0 to 3) and the right one is
	''' the team (0 or 1). For example, "31" sets the second team's column to TEAM, then the whole
	''' BOX view is redrawn.
	''' </summary>
	Sub BoxStats_Click(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
		e.Handled = True
		Dim option1 As Int32 = Val(Right(CType(sender, FrameworkElement).Tag, 1))
		Dim which As Int32 = Val(Left(CType(sender, FrameworkElement).Tag, 1))
		mStatOption(option1) = which
		DisplayBoxSummary()
	End Sub
	''' <summary>
	''' Builds the header across a 1024-wide grid with columns in the ratio 2:3:2. Each team's name,
	''' logo and total score sit on its own side, and the middle column holds the line score above
	''' an info box with attendance, stadium, weather and date.
	''' </summary>
	Sub DisplayBoxHeader()
		'box score header
		'*****************************************************************************************
		'create team logos/scores

		glSeasonW.stk_BoxHeader.Children.Clear()
		glSeasonW.stk_BoxHeader.HorizontalAlignment = HorizontalAlignment.Center

		Dim bG As Grid = New Grid
		glSeasonW.stk_BoxHeader.Children.Add(bG)
		SetGrid(bG, 2, 1, 0, "1")
		Dim gM As Grid = New Grid
		bG.Children.Add(gM)
		Grid.SetRow(gM, 1)
		gM.Width = 1024
		SetGrid(gM, 1, 3, 0, "232")

		'add scores/standings
		Dim bd As Border = New Border
		' Team 0 goes in column 0 and team 1 in column 2. Inside each card the score goes in
		' column 1 - Team, so team 0 shows the logo then the score, and team 1 shows the score
		' then the logo. This keeps both scores toward the center.
		For Team As Int32 = 0 To 1
			Dim sp As StackPanel = New StackPanel
			sp.Orientation = Orientation.Vertical
			sp.Margin = New Thickness(GetThickness(5))
			Grid.SetColumn(sp, Team * 2)
			gM.Children.Add(sp)
			sp.HorizontalAlignment = HorizontalAlignment.Stretch
			bd = New Border
			sp.Children.Add(bd)
			bd.Height = glSeasonW.ActualHeight / 40
			bd.CornerRadius = New CornerRadius(GetThickness(15), GetThickness(15), 0, 0)
			bd.Background = GetSkinBrushTBD()
			bd.Child = AddBorderLabel(fGetYearName(glGA(glGlobal.RTSGame).TeamID(Team)), False, 20)
			bd = New Border
			sp.Children.Add(bd)
			bd.CornerRadius = New CornerRadius(0, 0, GetThickness(8), GetThickness(8))
			bd.Background = New SolidColorBrush(glSkin.Back_D)
			Dim g As Grid = New Grid
			SetGrid(g, 2, 2, 0, "11")
			bd.Child = g
			Dim logo As String = fGetTeamLogo(glGA(glGlobal.RTSGame).TeamID(Team), False)
			If logo <> "" Then AddGridImage(g, logo, 0, Team, 1, 1, glSeasonW.ActualHeight / 20, 0)
			bd = New Border
			g.Children.Add(bd)
			bd.Background = Brushes.Transparent
			' Row 0 of Pts holds the game total. Rows 1 to 4 hold the quarters.
			bd.Child = AddBorderLabel(Format(glGA(glGlobal.RTSGame).Pts(0, Team)), False, 48)
			Grid.SetColumn(bd, 1 - Team)
		Next
		'add line score
		Dim spg As StackPanel = New StackPanel
		bd = New Border
		Grid.SetColumn(spg, 1)
		gM.Children.Add(spg)
		spg.Children.Add(bd)
		gM = New Grid
		bd.Child = gM
		bd.Margin = New Thickness(GetThickness(5))
		gM.Background = Brushes.Transparent
		' The line score has three rows (heading and two teams) and seven columns: Team, quarters
		' 1 to 4, OT and T. The team column is four times as wide as the others.
		SetGrid(gM, 3, 7, glSeasonW.ActualHeight / 40, "4111111")
		Dim fBrush As New SolidColorBrush(glSkin.Fore)
		With glScheduleDB(glGA(glGlobal.RTSGame).id)
			' When the schedule entry has no overtime, the OT column is collapsed to zero width
			' instead of being removed, so the column indices stay the same.
			If .OT = False Then gM.ColumnDefinitions(5).Width = New GridLength(0)
			AddGridTB(gM, "Team", fBrush, 0, 0, "L", 16, 1, 1, "", "", 0, 0, 0)
			For count1 As Int32 = 1 To 4
				AddGridTB(gM, Format(count1), fBrush, 0, count1, "C", 16, 1, 1, "", "", 0, 0, 0)
			Next
			AddGridTB(gM, "OT", fBrush, 0, 5, "C", 16, 1, 1, "", "", 0, 0, 0)
			AddGridTB(gM, "T", fBrush, 0, 6, "C", 16, 1, 1, "", "", 0, 0, 0)
			For count1 As Int32 = 0 To 1
				AddGridTB(gM, fGetYearName(.t(count1)), fBrush, count1 + 1, 0, "L", 16, 1, 1, "", "", 0, 0, 0)
				Dim count3 As Int32 = 4
				' Only quarters already reached are filled. For example, during the 2nd quarter
				' only columns 1 and 2 get values.
				If glGA(glGlobal.RTSGame).Quarter < count3 Then count3 = glGA(glGlobal.RTSGame).Quarter
				For count2 As Int32 = 1 To count3
					AddGridTB(gM, Format(glGA(glGlobal.RTSGame).Pts(count2, count1)), fBrush, count1 + 1, count2, "C", 16, 1, 1, "", "", 0, 0, 0)
				Next
				If glGA(glGlobal.RTSGame).OT = True Then
					' Overtime points are the total minus quarters 1 to 4. For example, a total of
					' 27 with quarters 7, 3, 7 and 7 gives 3 in OT.
					AddGridTB(gM, Format(glGA(glGlobal.RTSGame).Pts(0, count1) -
									 glGA(glGlobal.RTSGame).Pts(1, count1) -
									 glGA(glGlobal.RTSGame).Pts(2, count1) -
									 glGA(glGlobal.RTSGame).Pts(3, count1) -
									 glGA(glGlobal.RTSGame).Pts(4, count1)), fBrush, count1 + 1, 5, "C", 16, 1, 1, "", "", 0, 0, 0)
				End If
				AddGridTB(gM, Format(glGA(glGlobal.RTSGame).Pts(0, count1)), fBrush, count1 + 1, 6, "C", 16, 1, 1, "", "", 0, 0, 0)
			Next

			bd = New Border
			spg.Children.Add(bd)
			gM = New Grid
			bd.Child = gM
			bd.Margin = New Thickness(GetThickness(5))
			bd.CornerRadius = New CornerRadius(GetThickness(20), GetThickness(20), 0, 0)
			bd.Background = New SolidColorBrush(glSkin.Back_D)
			gM.Background = Brushes.Transparent
			SetGrid(gM, 3, 2, glSeasonW.ActualHeight / 40, "11")
			fBrush = New SolidColorBrush(glSkin.Fore)
			If glGA(glGlobal.RTSGame).Attendance > 0 Then AddGridTB(gM, "  Attendance: " & Format(glGA(glGlobal.RTSGame).Attendance), fBrush, 0, 0, "L", 16, 1, 1, "", "", 0, 0, 0)
			' College and professional games look up the stadium name in separate tables.
			If glUserOpt.College = True Then
				AddGridTB(gM, glStadiumsCDB(.Stadium).Name & "  ", fBrush, 0, 1, "R", 16, 1, 1, "", "", 0, 0, 0)
			Else
				AddGridTB(gM, glStadiumsPDB(.Stadium).Name & "  ", fBrush, 0, 1, "R", 16, 1, 1, "", "", 0, 0, 0)
			End If
			AddGridTB(gM, fGetWeather(glGA(glGlobal.RTSGame).id), fBrush, 1, 0, "C", 16, 1, 2, "", "", 0, 0, 0)
			' The date reads as day name, month name and day number, with " (N)" added for night
			' games.
			Dim ddate As DateTime = fGetScheduleDate(glGA(glGlobal.RTSGame).id)
			Dim s As String = fGetDayName(ddate.DayOfWeek) & ", " & fGetMonthName(ddate.Month) & " " & Format(ddate.Day)
			If glScheduleDB(glGA(glGlobal.RTSGame).id).Night = True Then s &= " (N)"
			AddGridTB(gM, s, fBrush, 2, 0, "C", 16, 1, 2, "", "", 0, 0, 0)
		End With
	End Sub
	''' <summary>
	''' Builds the RECAP view on a 1:1:9:1:1 five-column grid. The steps run in a fixed order:
	''' offensive leaders, team comparison, defensive leaders, MVP, unavailable players and in-game
	''' injuries. Each step appends rows to the bottom, so the sections stack in this order.
	''' </summary>
	Sub DisplayBoxRecap()
		With glSeasonW.g_BoxDetail
			.Children.Clear()
			SetGrid(glSeasonW.g_BoxDetail, 1, 5, glSeasonW.ActualHeight / 40, "11911")
			glSeasonW.g_BoxDetail.HorizontalAlignment = HorizontalAlignment.Stretch
		End With


		Dim iRW As Int32 = glSeasonW.g_BoxDetail.RowDefinitions.Count - 1
		AddGridRow(glSeasonW.g_BoxDetail, glSeasonW.ActualHeight / 40)
		' Leader cards are one 3.4th of the panel width each.
		ShowTopPerformers(glSeasonW.g_BoxDetail, glSeasonW.dp_boxscore.Width / 3.4, False)

		ShowRecapSummary(glSeasonW.g_BoxDetail, True)

		AddGridRow(glSeasonW.g_BoxDetail, glSeasonW.ActualHeight / 40)
		ShowTopPerformersDef(glSeasonW.g_BoxDetail, glSeasonW.dp_boxscore.Width / 3.4, False)


		AddGridRow(glSeasonW.g_BoxDetail, glSeasonW.ActualHeight / 40)
		AddGridLine(glSeasonW.g_BoxDetail, False)

		ShowGameMVP(glSeasonW.g_BoxDetail)

		AddGridRow(glSeasonW.g_BoxDetail, glSeasonW.ActualHeight / 40)
		AddGridLine(glSeasonW.g_BoxDetail, False)

		ShowBoxUnavailable()


		ShowBoxInjured()
	End Sub
	''' <summary>
	''' Adds a team-comparison table in a new last row of gM, spanning all of its columns. The first
	''' team's values go in column 0, the labels in column 1 and the second team's values in column
	''' 2. Box selects a 16-point font and adds the row itself; otherwise 20 points are used and the
	''' caller must already have a row ready.
	''' </summary>
	Sub ShowRecapSummary(gM As Grid, ByVal Box As Boolean)
		Dim gx As Grid = New Grid
		If Box = True Then AddGridRow(gM, 0)
		gx.Width = 512
		Dim fs As Int32 = 16
		If Box = False Then fs = 20
		gx.HorizontalAlignment = HorizontalAlignment.Center
		Dim eSize As Single = 1
		' Fifteen rows. Rows 2, 6, 8 and 12 are halved to act as spacers between stat groups.
		SetGrid(gx, 15, 3, glSeasonW.ActualHeight / 40 * eSize, "121")
		gx.RowDefinitions(2).Height = New GridLength(glSeasonW.ActualHeight / 80 * eSize)
		gx.RowDefinitions(6).Height = New GridLength(glSeasonW.ActualHeight / 80 * eSize)
		gx.RowDefinitions(8).Height = New GridLength(glSeasonW.ActualHeight / 80 * eSize)
		gx.RowDefinitions(12).Height = New GridLength(glSeasonW.ActualHeight / 80 * eSize)
		Grid.SetRow(gx, gM.RowDefinitions.Count - 1)
		Grid.SetColumnSpan(gx, 99)
		gM.Children.Add(gx)
		AddGridTB(gx, "1st Downs", glGlobal.fBrush, 1, 1, "C", fs, 1, 1, "", "", 0, 0, 0)
		AddGridTB(gx, "Passing", glGlobal.fBrush, 3, 1, "C", fs, 1, 1, "", "", 0, 0, 0)
		AddGridTB(gx, "Rushing", glGlobal.fBrush, 4, 1, "C", fs, 1, 1, "", "", 0, 0, 0)
		AddGridTB(gx, "Total Net Yds", glGlobal.fBrush, 5, 1, "C", fs, 1, 1, "", "", 0, 0, 0)
		AddGridTB(gx, "Return Yardage", glGlobal.fBrush, 7, 1, "C", fs, 1, 1, "", "", 0, 0, 0)
		AddGridTB(gx, "Penalties", glGlobal.fBrush, 9, 1, "C", fs, 1, 1, "", "", 0, 0, 0)
		AddGridTB(gx, "Sacks", glGlobal.fBrush, 10, 1, "C", fs, 1, 1, "", "", 0, 0, 0)
		AddGridTB(gx, "Turnovers", glGlobal.fBrush, 11, 1, "C", fs, 1, 1, "", "", 0, 0, 0)
		AddGridTB(gx, "Possession", glGlobal.fBrush, 13, 1, "C", fs, 1, 1, "", "", 0, 0, 0)
		AddGridTB(gx, "Avg Start", glGlobal.fBrush, 14, 1, "C", fs, 1, 1, "", "", 0, 0, 0)

		With glGA(glGlobal.RTSGame)
			' In each column, the better of the two values is drawn with the highlight brush. A
			' tie highlights neither, since GetBestBrush needs a strict greater-than.
			For counter As Int32 = 0 To 1
				Dim iV1 As Int32 = .GATeam(22, counter)
				Dim iV2 As Int32 = .GATeam(22, 1 - counter)
				Dim strS As String = Format(iV1)

				Dim bestBrush As Brush = GetBestBrush(iV1, iV2)

				AddGridTB(gx, fGetYearName(.TeamID(counter)), glGlobal.fBrush, 0, counter * 2, "CBU", fs, 1, 1, "", "", 0, 0, 0)
				AddGridTB(gx, strS, bestBrush, 1, counter * 2, "C", fs, 1, 1, "", "", 0, 0, 0)

				'passing yds
				If glUserOpt.College = True Then
					iV1 = .GAStats(counter).Data(4)
					iV2 = .GAStats(1 - counter).Data(4)
				Else
					iV1 = .GAStats(counter).Data(4) - .GAStats(counter).Data(9)
					iV2 = .GAStats(1 - counter).Data(4) - .GAStats(1 - counter).Data(9)
				End If
				strS = Format(iV1)

				bestBrush = GetBestBrush(iV1, iV2)

				AddGridTB(gx, strS, bestBrush, 3, counter * 2, "C", fs, 1, 1, "", "", 0, 0, 0)

				'rush yards
				iV1 = .GAStats(counter).Data(11)
				iV2 = .GAStats(1 - counter).Data(11)
				strS = Format(iV1)

				bestBrush = GetBestBrush(iV1, iV2)

				AddGridTB(gx, strS, bestBrush, 4, counter * 2, "C", fs, 1, 1, "", "", 0, 0, 0)

				If glUserOpt.College = True Then
					iV1 = .GAStats(counter).Data(11) + .GAStats(counter).Data(4)
					iV2 = .GAStats(1 - counter).Data(11) + .GAStats(1 - counter).Data(4)
				Else
					iV1 = .GAStats(counter).Data(11) + .GAStats(counter).Data(4) - .GAStats(counter).Data(9)
					iV2 = .GAStats(1 - counter).Data(11) + .GAStats(1 - counter).Data(4) - .GAStats(1 - counter).Data(9)
				End If
				strS = Format(iV1)

				bestBrush = GetBestBrush(iV1, iV2)

				AddGridTB(gx, strS, bestBrush, 5, counter * 2, "C", fs, 1, 1, "", "", 0, 0, 0)

				'return yardage
				iV1 = .GAStats(counter).Data(21) + .GAStats(counter).Data(60) + .GAStats(counter).Data(64)
				iV2 = .GAStats(1 - counter).Data(21) + .GAStats(1 - counter).Data(60) + .GAStats(1 - counter).Data(64)
				strS = Format(iV1)

				bestBrush = GetBestBrush(iV1, iV2)

				AddGridTB(gx, strS, bestBrush, 7, counter * 2, "C", fs, 1, 1, "", "", 0, 0, 0)

				iV1 = .GATeam(19, counter)
				iV2 = .GATeam(19, 1 - counter)
				strS = Format(iV1) & " - " & Format(.GATeam(20, counter))

				' For penalties, sacks and turnovers the arguments are swapped, so the team with
				' fewer gets the highlight. For example, 5 penalties against 8 highlights the 5.
				bestBrush = GetBestBrush(iV2, iV1)

				AddGridTB(gx, strS, bestBrush, 9, counter * 2, "C", fs, 1, 1, "", "", 0, 0, 0)

				'sacks
				iV1 = .GAStats(counter).Data(8)
				iV2 = .GAStats(1 - counter).Data(8)
				strS = Format(iV1) & " - " & Format(.GAStats(counter).Data(9))

				bestBrush = GetBestBrush(iV2, iV1)

				AddGridTB(gx, strS, bestBrush, 10, counter * 2, "C", fs, 1, 1, "", "", 0, 0, 0)

				'fumbles/KR INT
				iV1 = .GAStats(counter).Data(16) + .GAStats(counter).Data(7)
				iV2 = .GAStats(1 - counter).Data(16) + .GAStats(1 - counter).Data(7)
				strS = Format(iV1)

				bestBrush = GetBestBrush(iV2, iV1)

				AddGridTB(gx, strS, bestBrush, 11, counter * 2, "C", fs, 1, 1, "", "", 0, 0, 0)


				strS = Format(Int(.GATeam(21, counter) / 60), "#0")
				strS &= ":"
				strS &= Format(.GATeam(21, counter) - Int(.GATeam(21, counter) / 60) * 60, "00")

				bestBrush = GetBestBrush(.GATeam(21, counter), .GATeam(21, 1 - counter))

				'time of pos
				AddGridTB(gx, strS, bestBrush, 13, counter * 2, "C", fs, 1, 1, "", "", 0, 0, 0)

				'average drive start
				Dim D1(1) As Int32
				Dim D2(1) As Int32

				' Both teams' drive averages are rebuilt on every pass, because each team's cell
				' compares its own average with the other team's. Drives with a start of 0 are
				' left out.
				For counter2 As Int32 = 1 To .GADrive.Count - 1
					With .GADrive(counter2)
						If .DriveBegan > 0 Then
							D2(.Team) += .DriveBegan
							D1(.Team) += 1
						End If
					End With
				Next

				' Integer averaging: starts of 20, 25 and 36 sum to 81, and 81 / 3 = 27 shows as
				' "Own 27". An average of 60 shows "Opp 40", and exactly 50 shows "50".
				If D1(0) > 0 Then D2(0) /= D1(0)
				If D1(1) > 0 Then D2(1) /= D1(1)

				If D1(counter) > 0 Then
					If D2(counter) > 0 Then
						If D2(counter) < 50 Then
							strS = "Own " & Format(D2(counter))
						ElseIf D2(counter) = 50 Then
							strS = "50"
						Else
							strS = "Opp " & Format(100 - D2(counter))
						End If
						bestBrush = GetBestBrush(D2(counter), D2(1 - counter))
						AddGridTB(gx, strS, bestBrush, 14, counter * 2, "C", fs, 1, 1, "", "", 0, 0, 0)
					End If
				End If

			Next
		End With
	End Sub
	''' <summary>
	''' Returns the highlight brush only when the first value is strictly greater. Callers choose
	''' the argument order to decide whether more or less is better.
	''' </summary>
	Function GetBestBrush(i1 As Single, i2 As Single) As System.Windows.Media.Brush
		If i1 > i2 Then
			Return New SolidColorBrush(glSkin.High)
		Else
			Return New SolidColorBrush(glSkin.Fore)
		End If
	End Function
	''' <summary>
	''' Adds a centered MVP card a third of the window wide in a new row. The card is drawn only
	''' when the schedule entry names an MVP; otherwise it stays empty. Column 1 holds the title,
	''' name, team and a description built from fGetMVPString plus the winning-score text, and the
	''' player picture spans column 0.
	''' </summary>
	Sub ShowGameMVP(g As Grid)
		'game MVP
		Dim bd As Border = New Border
		Grid.SetColumnSpan(bd, 5)
		AddGridRow(g, 0)
		Grid.SetRow(bd, g.RowDefinitions.Count - 1)
		g.Children.Add(bd)
		bd.HorizontalAlignment = HorizontalAlignment.Center
		bd.Background = GetSkinBrushTB()
		Dim g2 As Grid = New Grid
		bd.Child = g2
		bd.Width = glSeasonW.ActualWidth / 3
		g2.Margin = New Thickness(GetThickness(3))
		Dim fBrush As New SolidColorBrush(glSkin.Fore)
		With glGA(glGlobal.RTSGame)
			SetGrid(g2, 6, 2, glSeasonW.ActualHeight / 40, "13")
			If glScheduleDB(glGA(glGlobal.RTSGame).id).MVP > 0 Then
				Dim s As String = "Most Valuable Player"
				AddGridTB(g2, s, glGlobal.hbrush, 0, 1, "CB", 16, 1, 4, "", "", 0, 0, 0)
				s = fGetPlayerNameY(glScheduleDB(glGA(glGlobal.RTSGame).id).MVP)
				AddGridTB(g2, s, glGlobal.fBrush, 1, 1, "CB", 16, 1, 4, "", "", 0, 0, 0)
				s = "(" & Trim(glTeamDB(.TeamID(.MVP.MVPTeam)).AKA) & ")"
				AddGridTB(g2, s, glGlobal.fBrush, 2, 1, "CB", 16, 1, 4, "", "", 0, 0, 0)
				s = fGetMVPString(.id) & fGetGAArchiveScore()
				AddGridTB(g2, s, glGlobal.fBrush, 3, 1, "CW", 14, 3, 4, "", "", 0, 0, 0)

				Dim Path As String = fGetPPic(glScheduleDB(glGA(glGlobal.RTSGame).id).MVP, glGA(glGlobal.RTSGame).TeamID(.MVP.MVPTeam))
				If Path <> "" Then AddGridImage(g2, Path, 1, 0, 5, 1, 0, 0)
			End If
		End With
	End Sub
	''' <summary>
	''' Describes the MVP's winning score for games whose GAS quarter is 3 or later; earlier games
	''' get an empty string. The checks run in order (field goal, touchdown, passer, safety), so a
	''' later match replaces an earlier one. For example, when the MVP is the passer, the text
	''' becomes "Winning N yd Touchdown pass to" followed by the receiver.
	''' </summary>
	Function fGetGAArchiveScore() As String
		fGetGAArchiveScore = ""

		Dim TS As String = ""
		Dim RS As String = ""
		With glGA(glGlobal.RTSGame)
			If .GAS.Qtr < 3 Then Exit Function

			If .GAS.fg = glScheduleDB(.id).MVP Then
				TS = "Winning " & Format(.MVP.MVPStats(25)) & " yd Field Goal"
			End If
			If .GAS.TD = glScheduleDB(.id).MVP Then
				TS = "Winning " & Format(.MVP.MVPStats(25)) & " yd Touchdown"
				If .GAS.QB > 0 Then
					TS &= " pass from "
					TS &= Trim(glUIDDB(.GAS.QB).cName) & " " & Trim(glUIDDB(.GAS.QB).sName) & fGetPYear(.GAS.QB, False)
				End If
			End If
			If .GAS.QB = glScheduleDB(.id).MVP Then
				TS = "Winning " & Format(.MVP.MVPStats(25)) & " yd Touchdown"
				TS &= " pass to "
				TS &= Trim(glUIDDB(.GAS.TD).cName) & " " & Trim(glUIDDB(.GAS.TD).sName) & fGetPYear(.GAS.TD, False)
			End If
			If .GAS.Safety = glScheduleDB(.id).MVP Then
				TS = "Winning Safety"
			End If

			' The time from fGetThisTime is appended after a period, followed by " OT" for
			' quarters past 4 or by the quarter's ordinal otherwise.
			If TS <> "" Then
				TS &= ". " & fGetThisTime(.GAS.Sec)
				If .GAS.Qtr > 4 Then
					TS &= " OT"
				Else
					TS &= " " & fGetTH(.GAS.Qtr)
				End If
			End If

			fGetGAArchiveScore = TS

		End With
	End Function
	''' <summary>
	''' Adds three leader cards (passing, rushing, receiving) in a horizontal strip on row 1 of g.
	''' When bStadium is set, every font is one point smaller.
	''' </summary>
	Sub ShowTopPerformers(g As Grid, w As Int32, Optional bStadium As Boolean = False)
		Dim bd As Border = New Border
		Grid.SetColumnSpan(bd, 5)
		Grid.SetRow(bd, 1)
		g.Children.Add(bd)
		bd.HorizontalAlignment = HorizontalAlignment.Center
		Dim sp As StackPanel = New StackPanel
		sp.Orientation = Orientation.Horizontal
		bd.Child = sp
		Dim fBrush As New SolidColorBrush(glSkin.Fore)
		Dim [iS] As Int32 = 0
		If bStadium = True Then [iS] = -1
		With glGA(glGlobal.RTSGame)
			For count1 As Int32 = 1 To 3
				Dim g1 As Grid = New Grid
				With g1
					.Width = w
					.Margin = New Thickness(GetThickness(3), GetThickness(3), GetThickness(3), GetThickness(3))
					.Background = GetSkinBrushTB()
					sp.Children.Add(g1)
					SetGrid(g1, 5, 5, glSeasonW.ActualHeight / 40, "21111")

					'allows for verticalspacing to be correct
					g1.RowDefinitions(2).Height = New GridLength(glSeasonW.ActualHeight / 20)

					Dim s() As String = Split("Passing:Rushing:Receiving", ":")
					AddGridTB(g1, UCase(s(count1 - 1)), fBrush, 0, 1, "CB", 18 + [iS], 1, 4, "", "", 0, 0, 0)

					'find highest value for whichever stat
					Dim iValue As Int32 = 0
					Dim iNumb As Int32 = 0
					' Player rows start at index 2 of GAStats. The comparison is strict, so on
					' equal values the earlier row wins. If nobody has a positive value, the card
					' shows only its title.
					For counter As Int32 = 2 To glGA(glGlobal.RTSGame).GAStats.Count - 1
						Select Case count1
							Case 1
								If glGA(glGlobal.RTSGame).GAStats(counter).Data(4) > iValue Then
									iValue = glGA(glGlobal.RTSGame).GAStats(counter).Data(4)
									iNumb = counter
								End If
							Case 2
								If glGA(glGlobal.RTSGame).GAStats(counter).Data(11) > iValue Then
									iValue = glGA(glGlobal.RTSGame).GAStats(counter).Data(11)
									iNumb = counter
								End If
							Case 3
								If glGA(glGlobal.RTSGame).GAStats(counter).Data(79) > iValue Then
									iValue = glGA(glGlobal.RTSGame).GAStats(counter).Data(79)
									iNumb = counter
								End If
						End Select
					Next
					If iValue > 0 Then
						With glGA(glGlobal.RTSGame).GAStats(iNumb)
							Dim s2 As String = ""
							AddGridTB(g1, glUIDDB(.Data(0)).dName, glGlobal.hbrush, 1, 1, "CB", 16 + [iS], 1, 4, "", "", 0, 0, 0)

							' Ippt is the player's row in glPlayersDB for the team that recorded
							' the stat, and 0 if no row matches. It is used to label non-standard
							' leaders, for example a rushing leader with no RB position becomes
							' QB, TE or WR.
							Dim Ippt As Int32 = 0
							For counter As Int32 = 1 To glPlayersDB.Count - 1
								If glPlayersDB(counter).UID = .Data(0) And glPlayersDB(counter).Team = glGA(glGlobal.RTSGame).TeamID(.Data(1)) Then
									Ippt = counter
									Exit For
								End If
							Next
							Select Case count1
								Case 1
									s2 = "QB"
								Case 2
									s2 = "RB"
									If glPlayersDB(Ippt).RB.Pos = 0 Then
										s2 = "QB"
										If glPlayersDB(Ippt).Rec.Pos = 5 Then s2 = "TE"
										If glPlayersDB(Ippt).Rec.Pos = 6 Then s2 = "WR"
									End If
								Case 3
									s2 = "WR"
									If glPlayersDB(Ippt).Rec.Pos = 5 Then s2 = "TE"
									If glPlayersDB(Ippt).Rec.Pos = 0 Then
										s2 = "RB"
										If glPlayersDB(Ippt).RB.Pos = 0 Then s2 = "QB"
									End If
							End Select
							AddGridTB(g1, s2, fBrush, 2, 1, "CB", 26 + [iS], 1, 2, "", "", 0, 0, 0)
							Dim Path As String = fGetTeamLogo(glGA(glGlobal.RTSGame).TeamID(.Data(1)), False)
							If Path <> "" Then AddGridImage(g1, Path, 2, 3, 1, 2, glSeasonW.ActualHeight / 20, 0)
							Dim PPath As String = fGetPPic(.Data(0), glGA(glGlobal.RTSGame).TeamID(.Data(1)))
							If PPath <> "" Then AddGridImage(g1, PPath, 0, 0, 5, 1, 0, 0)
							Select Case count1
								Case 1 : s = Split("CP/AT:YDS:TD:INT", ":")
								Case 2 : s = Split("ATT:YDS:TD:LG", ":")
								Case 3 : s = Split("REC:YDS:TD:LG", ":")
							End Select
							' Row 3 holds the four column headings and row 4 the values. For
							' example, a passer with Data(3) = 18 and Data(2) = 27 shows "18/27"
							' under CP/AT.
							For count2 As Int32 = 1 To 4
								AddGridTB(g1, s(count2 - 1), fBrush, 3, count2, "C", 16 + [iS], 1, 1, "", "", 0, 0, 0)
							Next
							Select Case count1
								Case 1
									s(0) = Format(.Data(3)) & "/" & Format(.Data(2))
									s(1) = Format(.Data(4))
									s(2) = Format(.Data(6))
									s(3) = Format(.Data(7))
								Case 2
									s(0) = Format(.Data(10))
									s(1) = Format(.Data(11))
									s(2) = Format(.Data(13))
									s(3) = Format(.Data(12))
								Case 3
									s(0) = Format(.Data(78))
									s(1) = Format(.Data(79))
									s(2) = Format(.Data(81))
									s(3) = Format(.Data(80))
							End Select
							For count2 As Int32 = 1 To 4
								AddGridTB(g1, s(count2 - 1), New SolidColorBrush(glSkin.High), 4, count2, "C", 16 + [iS], 1, 1, "", "", 0, 0, 0)
							Next
						End With
					End If
				End With
			Next
		End With
	End Sub
	''' <summary>
	''' Fills one team's stat column in the BOX view according to that team's menu choice. Offense,
	''' defense and special teams stack player blocks through ShowIndStats. TEAM switches the grid
	''' to a two-column label and value list.
	''' </summary>
	Sub DisplayBoxStats(g As Grid, iT As Int32)

		'g is grid where stuff will be displayed

		SetGrid(g, 1, 5, glSeasonW.ActualHeight / 40, "31111")
		g.HorizontalAlignment = HorizontalAlignment.Stretch
		Select Case mStatOption(iT)
			Case 0
				'offense
				ShowIndStats(g, iT, "PASSING:CP/AT:YDS:TD:INT", 2, "-01004006007", 0)
				ShowIndStats(g, iT, "RUSHING:ATT:YDS:TD:LG", 10, "010011013012", 11)
				ShowIndStats(g, iT, "RECEIVING:REC:YDS:TD:LG", 78, "078079081080", 79)
			Case 1
				'defense
				ShowIndStats(g, iT, "INTERCEPTIONS:NO:YDS:TD:LG", 20, "020021022023", 21)
				ShowIndStats(g, iT, "DEFENSE:TKL:AST:SACK", -11, "028032024", 0)
			Case 2
				'special
				ShowIndStats(g, iT, "KICKOFF RETURNS:NO:AVG:TD:LG", 59, "059-05061062", 60)
				ShowIndStats(g, iT, "PUNT RETURNS:NO:AVG:TD:LG", 63, "063-06065066", 64)
				ShowIndStats(g, iT, "KICKING:FG:LG:XP:PTS", -9, "-07050-08-09", 0)
				ShowIndStats(g, iT, "PUNTING:NO:AVG:IN20:LG", 69, "068-10075071", 68)
			Case 3
				'team
				SetGrid(g, 0, 2, glSeasonW.ActualHeight / 40, "42")
				g.HorizontalAlignment = HorizontalAlignment.Stretch
				ShowTeamBoxStats(g, iT, "FIRST DOWNS", 22, True)
				ShowTeamBoxStats(g, iT, "Rushing", 12, False)
				ShowTeamBoxStats(g, iT, "Passing", 13, False)
				ShowTeamBoxStats(g, iT, "Penalty", 14, False)
				ShowTeamBoxStats(g, iT, "THIRD DOWN EFFICIENCY", 1000, True)
				ShowTeamBoxStats(g, iT, "FOURTH DOWN EFFICIENCY", 1001, True)
				ShowTeamBoxStats(g, iT, "TOTAL NET YARDS", 1002, True)
				ShowTeamBoxStats(g, iT, "Total Plays", 1003, False)
				ShowTeamBoxStats(g, iT, "Avg. Gain/Play", 1004, False)
				ShowTeamBoxStats(g, iT, "NET YARDS RUSHING", -11, True)
				ShowTeamBoxStats(g, iT, "Total Rushing Plays", -10, False)
				ShowTeamBoxStats(g, iT, "Avg. Gain/Rush", 1005, False)
				ShowTeamBoxStats(g, iT, "NET YARDS PASSING", 1006, True)
				ShowTeamBoxStats(g, iT, "Times Sacked", 1007, False)
				ShowTeamBoxStats(g, iT, "Gross Yards Passing", -4, False)
				ShowTeamBoxStats(g, iT, "PASS COMP-ATT-INT", 1008, True)
				ShowTeamBoxStats(g, iT, "Avg. Gain/Pass", 1009, False)
				ShowTeamBoxStats(g, iT, "KICKOFFS - TOUCHBACKS", 1010, True)
				ShowTeamBoxStats(g, iT, "PUNTS (NO-Avg)", 1011, True)
				ShowTeamBoxStats(g, iT, "Blocked", 56, False)
				ShowTeamBoxStats(g, iT, "Net Avg.", 1012, False)
				ShowTeamBoxStats(g, iT, "TOTAL RETURN YARDAGE", 1013, True)
				ShowTeamBoxStats(g, iT, "Punt Returns", 1014, False)
				ShowTeamBoxStats(g, iT, "Kickoff Returns", 1015, False)
				ShowTeamBoxStats(g, iT, "Interception Returns", 1016, False)
				ShowTeamBoxStats(g, iT, "PENALTIES", 1017, True)
				ShowTeamBoxStats(g, iT, "FUMBLES (No.-Lost)", 1018, True)
				ShowTeamBoxStats(g, iT, "TOUCHDOWNS", 1019, True)
				ShowTeamBoxStats(g, iT, "Rushing", -13, False)
				ShowTeamBoxStats(g, iT, "Passing", -6, False)
				ShowTeamBoxStats(g, iT, "Interceptions", -22, False)
				ShowTeamBoxStats(g, iT, "Kickoff Returns", -61, False)
				ShowTeamBoxStats(g, iT, "Punt Returns", -65, False)
				ShowTeamBoxStats(g, iT, "EXTRA POINTS (Made-Att)", 1020, True)
				ShowTeamBoxStats(g, iT, "FIELD GOALS (Made-Att)", 1021, True)
				' The red zone line appears only for archived games.
				If glScheduleDB(glGA(glGlobal.RTSGame).id).Archived = True Then
					ShowTeamBoxStats(g, iT, "RED ZONE EFFICIENCY", 1022, True)
				End If
				ShowTeamBoxStats(g, iT, "TIME OF POSSESSION", 1023, True)
			Case Else
		End Select

	End Sub
	''' <summary>
	''' Adds one label and value row to the team list. UL draws the label with the highlight brush
	''' and underlines the row, marking a section heading. A Stat of 0 leaves the value empty.
	''' </summary>
	Sub ShowTeamBoxStats(g As Grid, iT As Int32, Header As String, Stat As Int32, UL As Boolean)
		Dim f As Media.Brush = New SolidColorBrush(glSkin.Fore)
		If UL = True Then f = New SolidColorBrush(glSkin.High)
		g.RowDefinitions.Add(New RowDefinition)
		AddGridTB(g, Header, f, g.RowDefinitions.Count - 1, 0, "LM", 15, 1, 1, "", "", 0, 0, 0)
		If UL = True Then AddGridBorderLine(g, g.RowDefinitions.Count - 1, 0, 2, 0)

		Dim avg As Single = 0
		Dim s As String = ""
		If Stat <> 0 Then
			If Stat > 999 Then
				'custom value
				Dim jp As Int32, jp2 As Int32
				Select Case Stat
					Case 1000
						' Ratio entries append a percentage only when the attempt count is above
						' 0. For example, 5 of 12 gives "5/12 (42%)", since the format turns
						' 0.4167 into 42%.
						s = Format(glGA(glGlobal.RTSGame).GATeam(16, iT)) & "/" & Format(glGA(glGlobal.RTSGame).GATeam(15, iT))
						If glGA(glGlobal.RTSGame).GATeam(15, iT) > 0 Then s &= " (" & Format(glGA(glGlobal.RTSGame).GATeam(16, iT) / glGA(glGlobal.RTSGame).GATeam(15, iT), "###0%") & ")"
					Case 1001
						s = Format(glGA(glGlobal.RTSGame).GATeam(18, iT)) & "/" & Format(glGA(glGlobal.RTSGame).GATeam(17, iT))
						If glGA(glGlobal.RTSGame).GATeam(17, iT) > 0 Then s &= " (" & Format(glGA(glGlobal.RTSGame).GATeam(18, iT) / glGA(glGlobal.RTSGame).GATeam(17, iT), "###0%") & ")"
					Case 1002
						s = Format(glGA(glGlobal.RTSGame).GAStats(iT).Data(4) + glGA(glGlobal.RTSGame).GAStats(iT).Data(11) - glGA(glGlobal.RTSGame).GAStats(iT).Data(9))
						If glUserOpt.College = True Then s = Format(glGA(glGlobal.RTSGame).GAStats(iT).Data(4) + glGA(glGlobal.RTSGame).GAStats(iT).Data(11))
					Case 1003
						s = Format(glGA(glGlobal.RTSGame).GAStats(iT).Data(2) + glGA(glGlobal.RTSGame).GAStats(iT).Data(8) + glGA(glGlobal.RTSGame).GAStats(iT).Data(10))
						If glUserOpt.College = True Then s = Format(glGA(glGlobal.RTSGame).GAStats(iT).Data(2) + glGA(glGlobal.RTSGame).GAStats(iT).Data(10))
					Case 1004
						' Plays are pass attempts plus Data(8) plus rushes, and yards are passing
						' plus rushing less Data(9). For example, 350 yards over 70 plays gives
						' "5.0". With no plays the value stays empty.
						jp = glGA(glGlobal.RTSGame).GAStats(iT).Data(2) + glGA(glGlobal.RTSGame).GAStats(iT).Data(8) + glGA(glGlobal.RTSGame).GAStats(iT).Data(10)
						jp2 = glGA(glGlobal.RTSGame).GAStats(iT).Data(4) + glGA(glGlobal.RTSGame).GAStats(iT).Data(11) - glGA(glGlobal.RTSGame).GAStats(iT).Data(9)
						If jp > 0 Then s = Format(jp2 / jp, "##.0")
					Case 1005
						'total rushing yds/total rush attempts
						jp = glGA(glGlobal.RTSGame).GAStats(iT).Data(10)
						jp2 = glGA(glGlobal.RTSGame).GAStats(iT).Data(11)
						If jp > 0 Then s = Format(jp2 / jp, "##.0")
					Case 1006
						s = Format(glGA(glGlobal.RTSGame).GAStats(iT).Data(4) - glGA(glGlobal.RTSGame).GAStats(iT).Data(9))
						If glUserOpt.College = True Then s = Format(glGA(glGlobal.RTSGame).GAStats(iT).Data(4))
					Case 1007
						s = Format(glGA(glGlobal.RTSGame).GAStats(iT).Data(8)) & " / " & Format(glGA(glGlobal.RTSGame).GAStats(iT).Data(9))
					Case 1008
						s = Format(glGA(glGlobal.RTSGame).GAStats(iT).Data(3)) & " - " & Format(glGA(glGlobal.RTSGame).GAStats(iT).Data(2)) & " - " & Format(glGA(glGlobal.RTSGame).GAStats(iT).Data(7))
					Case 1009
						jp = glGA(glGlobal.RTSGame).GAStats(iT).Data(2) + glGA(glGlobal.RTSGame).GAStats(iT).Data(8)
						jp2 = glGA(glGlobal.RTSGame).GAStats(iT).Data(4) - glGA(glGlobal.RTSGame).GAStats(iT).Data(9)
						If glUserOpt.College = True Then
							jp = glGA(glGlobal.RTSGame).GAStats(iT).Data(2)
							jp2 = glGA(glGlobal.RTSGame).GAStats(iT).Data(4)
						End If
						If jp > 0 Then s = Format(jp2 / jp, "##.0")
					Case 1010
						s = Format(glGA(glGlobal.RTSGame).GAStats(iT).Data(53)) & " - " & Format(glGA(glGlobal.RTSGame).GAStats(iT).Data(55))
					Case 1011 'punt
						s = Format(glGA(glGlobal.RTSGame).GAStats(iT).Data(68))
						jp = glGA(glGlobal.RTSGame).GAStats(iT).Data(68)
						jp2 = glGA(glGlobal.RTSGame).GAStats(iT).Data(69)
						If jp > 0 Then s &= " - " & Format(jp2 / jp, "##.0")
					Case 1012
						jp = glGA(glGlobal.RTSGame).GAStats(iT).Data(68)
						jp2 = glGA(glGlobal.RTSGame).GAStats(iT).Data(69) - glGA(glGlobal.RTSGame).GAStats(iT).Data(70)
						If jp > 0 Then s = Format(jp2 / jp, "##.0")
					Case 1013
						s = Format(glGA(glGlobal.RTSGame).GAStats(iT).Data(21) + glGA(glGlobal.RTSGame).GAStats(iT).Data(64) + glGA(glGlobal.RTSGame).GAStats(iT).Data(60))
					Case 1014
						s = Format(glGA(glGlobal.RTSGame).GAStats(iT).Data(63)) & " - " & Format(glGA(glGlobal.RTSGame).GAStats(iT).Data(64))
					Case 1015
						s = Format(glGA(glGlobal.RTSGame).GAStats(iT).Data(59)) & " - " & Format(glGA(glGlobal.RTSGame).GAStats(iT).Data(60))
					Case 1016
						s = Format(glGA(glGlobal.RTSGame).GAStats(iT).Data(20)) & " - " & Format(glGA(glGlobal.RTSGame).GAStats(iT).Data(21))
					Case 1017
						s = Format(glGA(glGlobal.RTSGame).GATeam(19, iT)) & " - " & Format(glGA(glGlobal.RTSGame).GATeam(20, iT))
					Case 1018
						s = Format(glGA(glGlobal.RTSGame).GAStats(iT).Data(15)) & " - " & Format(glGA(glGlobal.RTSGame).GAStats(iT).Data(16))
					Case 1019
						jp = glGA(glGlobal.RTSGame).GAStats(iT).Data(6) 'passing
						jp += glGA(glGlobal.RTSGame).GAStats(iT).Data(13) 'rushing
						' Touchdowns add eight GAStats columns together. The labelled ones are
						' passing, rushing, interception returns, kickoff returns and punt
						' returns.
						jp += glGA(glGlobal.RTSGame).GAStats(iT).Data(19)
						jp += glGA(glGlobal.RTSGame).GAStats(iT).Data(27)
						jp += glGA(glGlobal.RTSGame).GAStats(iT).Data(22) 'interception returns
						jp += glGA(glGlobal.RTSGame).GAStats(iT).Data(58)
						jp += glGA(glGlobal.RTSGame).GAStats(iT).Data(61) 'kickoff returns
						jp += glGA(glGlobal.RTSGame).GAStats(iT).Data(65) 'punt returns
						s = Format(jp)
					Case 1020
						s = Format(glGA(glGlobal.RTSGame).GAStats(iT).Data(49)) & " - " & Format(glGA(glGlobal.RTSGame).GAStats(iT).Data(48))
					Case 1021
						s = Format(glGA(glGlobal.RTSGame).GAStats(iT).Data(37)) & " - " & Format(glGA(glGlobal.RTSGame).GAStats(iT).Data(36))
					Case 1022 'rz
						s = Format(glGA(glGlobal.RTSGame).GATeam(164, iT)) & "/" & Format(glGA(glGlobal.RTSGame).GATeam(161, iT))
						If glGA(glGlobal.RTSGame).GATeam(161, iT) > 0 Then s &= " (" & Format(glGA(glGlobal.RTSGame).GATeam(164, iT) / glGA(glGlobal.RTSGame).GATeam(161, iT), "###0%") & ")"
					Case 1023
						' Seconds are shown as minutes and seconds. For example, 1823 gives 30
						' minutes and 1823 - 1800 = 23, so "30:23".
						s = Format(Int(glGA(glGlobal.RTSGame).GATeam(21, iT) / 60), "#0")
						s &= ":"
						s &= Format(glGA(glGlobal.RTSGame).GATeam(21, iT) - Int(glGA(glGlobal.RTSGame).GATeam(21, iT) / 60) * 60, "00")
				End Select
			Else
				If Stat < 0 Then
					s = Format(glGA(glGlobal.RTSGame).GAStats(iT).Data(0 - Stat))
				Else
					s = Format(glGA(glGlobal.RTSGame).GATeam(Stat, iT))
				End If
			End If
		End If
		AddGridTB(g, s, f, g.RowDefinitions.Count - 1, 1, "R", 15, 1, 1, "", "", 0, 0, 0)

	End Sub

	''' <summary>
	''' Sorts each team's entries in descending order of istat with a bubble sort over indices 1 to
	''' iNOP(team). The player indices in ip are swapped alongside, so the two arrays stay paired.
	''' The comparison is strict, so equal values keep their GAStats order.
	''' </summary>
	Sub SortStats(ByRef ip(,) As Int32, ByRef istat(,) As Int32, iNOP() As Int32)
		For count1 As Int32 = 0 To 1
			Dim bDone As Boolean = True
			Do
				bDone = True
				For count2 As Int32 = 1 To iNOP(count1) - 1
					If istat(count2, count1) < istat(count2 + 1, count1) Then
						Dim ia As Int32 = istat(count2, count1)
						istat(count2, count1) = istat(count2 + 1, count1)
						istat(count2 + 1, count1) = ia
						ia = ip(count2, count1)
						ip(count2, count1) = ip(count2 + 1, count1)
						ip(count2 + 1, count1) = ia
						bDone = False
					End If
				Next
			Loop Until bDone = True
		Next
	End Sub
	''' <summary>
	''' One stat block for team iT on the last row of g: the header, then every player of the team
	''' whose qualifying value is above 0, highest first. iQual is a GAStats column, or -9 for
	''' kicking (points and attempts) and -11 for tackles, assists and sacks together. iSort is the
	''' column to rank on, 0 meaning the qualifying value.
	''' </summary>
	Sub ShowIndStats(g As Grid, iT As Int32, Header As String, iQual As Int32, Stats As String, iSort As Int32)
		Dim iNOP(1) As Int32
		Dim n As Int32 = glGA(glGlobal.RTSGame).GAStats.Count
		' Both arrays have n + 1 rows so that 1-based indexing can hold every player row of either
		' team.
		Dim iP(n, 1) As Int32, iStat(n, 1) As Int32
		' Rows 0 and 1 of GAStats are the team totals, so players start at 2.
		For counter As Int32 = 2 To n - 1
			With glGA(glGlobal.RTSGame).GAStats(counter)
				Dim t As Int32 = CInt(.Data(1))
				' Only rows whose team field is 0 or 1 are counted. Both teams are collected even
				' though only team iT is displayed, because SortStats and iNOP work on both.
				If t = 0 Or t = 1 Then
					Dim q As Single
					Select Case iQual
						Case -9 : q = GetKPts(counter) + .Data(36) + .Data(48)
						Case -11 : q = .Data(28) + .Data(32) + .Data(24)
						Case Else : q = .Data(iQual)
					End Select
					If q > 0 Then
						iNOP(t) += 1
						iP(iNOP(t), t) = counter
						If iSort > 0 Then iStat(iNOP(t), t) = CInt(.Data(iSort)) Else iStat(iNOP(t), t) = CInt(q)
					End If
				End If
			End With
		Next
		SortStats(iP, iStat, iNOP)
		' The header takes the grid's last row; ShowIndBoxStats leaves a spacer and a fresh last row
		' for the next block.
		SetBoxStatHeader(g, Header)
		' One row is added for each listed player of team iT, below the header row.
		' ShowIndBoxStats fills them at iRow + 1 onward.
		Dim iRow As Int32 = g.RowDefinitions.Count - 1
		For counter As Int32 = 1 To iNOP(iT)
			AddGridRow(g, glSeasonW.ActualHeight / 40)
		Next
		ShowIndBoxStats(g, iT, iP, iNOP, Stats, iRow)
	End Sub
	''' <summary>
	''' Writes one row per listed player: the name in column 0, then one right-aligned value per
	''' 3-character code in Stats. Negative codes choose computed values, such as -5 for the kickoff
	''' return average. Any other code reads that GAStats column directly. In test mode Data(88) is
	''' shown in brackets after the name.
	''' </summary>
	Sub ShowIndBoxStats(g As Grid, iT As Int32, iP(,) As Int32, iNOP() As Int32, Stats As String, iRow As Int32)
		'display all guys who had stats for this team, from QB on down
		Dim f As Media.Brush = New SolidColorBrush(glSkin.Fore)
		For count1 As Int32 = 1 To iNOP(iT)
			With glGA(glGlobal.RTSGame).GAStats(iP(count1, iT))
				Dim iC As Int32 = 0
				Dim s As String = glUIDDB(.Data(0)).dName
				If glGlobal.Test = True Then s &= " (" & Format(.Data(88)) & ")"
				AddGridTB(g, s, f, iRow + count1, 0 + iC, "LM", 15, 1, 1, "", "", 0, 0, 0)
				For count2 As Int32 = 1 To Len(Stats) / 3
					' Val handles the sign, so "-05" gives -5 and "061" gives 61. A Stats string
					' of length 12 gives four value columns.
					Dim ia As Int32 = Val(Mid(Stats, 1 + (count2 - 1) * 3, 3))
					Dim s2 As String = ""
					Select Case ia
						Case -1 : s2 = Format(.Data(3)) & "/" & Format(.Data(2))
						Case -2 : s2 = Format(GetQBRating(iP(count1, iT)), "##0")
						Case -3 : s2 = Format(GetRushAvg(iP(count1, iT)), "##0.0")
						Case -4 : s2 = Format(GetRecAvg(iP(count1, iT)), "##0.0")
						Case -5 : s2 = Format(GetKRAvg(iP(count1, iT)), "##0.0")
						Case -6 : s2 = Format(GetPRAvg(iP(count1, iT)), "##0.0")
						Case -7 : s2 = Format(.Data(37)) & "/" & Format(.Data(36))
						Case -8 : s2 = Format(.Data(49)) & "/" & Format(.Data(48))
						Case -9 : s2 = Format(GetKPts(iP(count1, iT)), "##0")
						Case -10 : s2 = Format(GetPGAvg(iP(count1, iT)), "##0.0")
						Case Else : s2 = .Data(ia)
					End Select
					AddGridTB(g, s2, f, iRow + count1, count2 + iC, "R", 15, 1, 1, "", "", 0, 0, 0)
				Next
			End With
		Next
		' Two rows are added: a spacer, and the empty last row that the next block's header will
		' take.
		AddGridRow(g, glSeasonW.ActualHeight / 40)
		AddGridRow(g, glSeasonW.ActualHeight / 40)
	End Sub
	''' <summary>
	''' Splits a header such as "RUSHING:ATT:YDS:TD:LG" into a left-aligned title in column 0 and
	''' right-aligned headings in columns 1 to 4 on the grid's last row. An underline then spans
	''' every column used.
	''' </summary>
	Sub SetBoxStatHeader(g As Grid, Header As String)
		'split header string and create headings for each of the stats
		Dim s() As String = Split(Header, ":")
		AddGridTB(g, s(0), New SolidColorBrush(glSkin.High), g.RowDefinitions.Count - 1, 0, "LM", 14, 1, 1, "", "", 0, 0, 0)
		For counter As Int32 = 1 To UBound(s)
			AddGridTB(g, s(counter), New SolidColorBrush(glSkin.High), g.RowDefinitions.Count - 1, counter, "R", 14, 1, 1, "", "", 0, 0, 0)
		Next
		AddGridBorderLine(g, g.RowDefinitions.Count - 1, 0, UBound(s) + 1, 0)
	End Sub
	''' <summary>
	''' Turns a 0 to 100 field position, measured from team iT's own goal, into text. For example,
	''' 35 gives the team's short name followed by 35, and 70 gives the opponent's short name
	''' followed by 30. When both teams share a short name, "Own" and "OPP" are used instead, so the
	''' two sides can still be told apart.
	''' </summary>
	Function fGetDriveYL(ByVal iT As Int32, ByVal YL As Int32) As String
		Dim s As String = ""
		Dim YN1 As Int32 = glGA(glGlobal.RTSGame).TeamID(iT)
		Dim YN2 As Int32 = glGA(glGlobal.RTSGame).TeamID(1 - iT)
		If YL < 50 Then
			If fGetYearNameS(YN1) = fGetYearNameS(YN2) Then
				s = "Own" & Format(YL)
			Else
				s = fGetYearNameS(YN1) & Format(YL)
			End If
		ElseIf YL = 50 Then
			s = "50"
		Else
			If fGetYearNameS(YN1) = fGetYearNameS(YN2) Then
				s = "OPP" & Format(100 - YL)
			Else
				s = fGetYearNameS(YN2) & Format(100 - YL)
			End If
		End If
		fGetDriveYL = s
	End Function

	''' <summary>
	''' Builds the play-by-play view on an eight-column grid whose last column is widened to 26
	''' stars for the play text. It adds a quarter heading at each quarter change and a coloured
	''' possession heading at each change of team. Play rows are drawn by ShowPBPDetail.
	''' </summary>
	Sub DisplayPBP()
		With glSeasonW.g_BoxDetail
			.Children.Clear()
			SetGrid(glSeasonW.g_BoxDetail, 1, 8, glSeasonW.ActualHeight / 40, "21113139")
			glSeasonW.g_BoxDetail.HorizontalAlignment = HorizontalAlignment.Stretch
			glSeasonW.g_BoxDetail.ColumnDefinitions(7).Width = New GridLength(26, GridUnitType.Star)
		End With

		Dim ip As Int32 = glSeasonW.ActualHeight / 40

		Dim fBrush As New SolidColorBrush(glSkin.Fore)
		Dim hBrush As New SolidColorBrush(glSkin.High)
		Dim s As String = ""
		Dim iR As Int32 = 0
		With glGA(glGlobal.RTSGame)
			For counter As Int32 = 1 To .GAPBP.Count - 1
				' The first entry always opens with "1st QUARTER" on row 0, which SetGrid has
				' already created. Later headings need a new row.
				If counter = 1 Then
					AddGridTB(glSeasonW.g_BoxDetail, "1st QUARTER", hBrush, 0, 0, "CB", 16, 1, 8, "", "", 0, 0, 0)
					iR += 1
				Else
					If .GAPBP(counter).Qtr <> .GAPBP(counter - 1).Qtr Then
						s = fGetTH(.GAPBP(counter).Qtr) & " QUARTER"
						' Any quarter past 4 is labelled "OVERTIME"; other quarters use fGetTH.
						If .GAPBP(counter).Qtr > 4 Then s = "OVERTIME"
						AddGridRow(glSeasonW.g_BoxDetail, ip)
						AddGridTB(glSeasonW.g_BoxDetail, s, hBrush, iR, 0, "CB", 16, 1, 8, "", "", 0, 0, 0)
						iR += 1
					End If
				End If

				' A possession heading such as "team at 12:34" is added before the first entry,
				' whenever the team changes, and on the first play of an overtime period, using
				' that team's colours.
				If counter = 1 Or .GAPBP(counter).Team <> .GAPBP(counter - 1).Team Or .GAPBP(counter).OT1stPlay = True Then
					AddGridRow(glSeasonW.g_BoxDetail, ip)
					Dim tstr As String = Format(Int(.GAPBP(counter).Time / 60), "#0") & ":" & Format(.GAPBP(counter).Time - Int(.GAPBP(counter).Time / 60) * 60, "00")
					AddGridBorder(glSeasonW.g_BoxDetail, GetTeamBrushB(.TeamID(.GAPBP(counter).Team), .GAPBP(counter).Team), iR, 0, 1, 8, False)
					AddGridTB(glSeasonW.g_BoxDetail, "  " & fGetYearName(.TeamID(.GAPBP(counter).Team)) & " at " & tstr, GetTeamBrushF(.TeamID(.GAPBP(counter).Team), .GAPBP(counter).Team), iR, 0, Format(.GAPBP(counter).Team) & "LB", 16, 1, 7, "", "", 0, 0, 0)
					iR += 1
				End If

				' Only entries with a play number above 0, or with a fumbled snap, get a detail
				' row. iR is passed in as the next row to fill.
				If glGA(glGlobal.RTSGame).GAPBP(counter).Play > 0 Or glGA(glGlobal.RTSGame).GAPBP(counter).FumbledSnap = True Then ShowPBPDetail(iR, glGA(glGlobal.RTSGame).GAPBP(counter))
			Next
		End With
	End Sub

	''' <summary>
	''' Builds the drive chart side by side. The first team uses columns 0 to 6, column 7 is a gap,
	''' and the second team uses columns 8 to 14. Row 1 holds the names and row 2 the headings;
	''' drives start at row 3, and a totals row goes at the bottom.
	''' </summary>
	Sub DisplayBoxDrive()
		With glSeasonW.g_BoxDetail
			.Children.Clear()
			SetGrid(glSeasonW.g_BoxDetail, 1, 15, glSeasonW.ActualHeight / 40, "222221312222213")
			glSeasonW.g_BoxDetail.HorizontalAlignment = HorizontalAlignment.Stretch
		End With

		Dim fBrush As New SolidColorBrush(glSkin.Fore)
		Dim hBrush As New SolidColorBrush(glSkin.High)
		Dim iP As Int32 = glSeasonW.ActualHeight / 40

		With glGA(glGlobal.RTSGame)
			'add team names
			For counter As Int32 = 0 To 1
				AddGridTB(glSeasonW.g_BoxDetail, fGetYearName(.TeamID(counter)), System.Windows.Media.Brushes.White, 1, counter * 8, Format(counter) & "CB", 16, 1, 7, "", "", 0, 0, 0)
			Next

			Dim s() As String = Split("CLOCK*TOP*START*PLAYS*YARDS", "*")
			AddGridRow(glSeasonW.g_BoxDetail, iP)
			AddGridRow(glSeasonW.g_BoxDetail, iP)
			For counter As Int32 = 0 To UBound(s)
				AddGridTB(glSeasonW.g_BoxDetail, s(counter), hBrush, 2, counter, "C", 16, 1, 1, "", "", 0, 0, 0)
				AddGridTB(glSeasonW.g_BoxDetail, s(counter), hBrush, 2, counter + 8, "C", 16, 1, 1, "", "", 0, 0, 0)
			Next
			AddGridTB(glSeasonW.g_BoxDetail, "RESULT", hBrush, 2, 6, "L", 16, 1, 1, "", "", 0, 0, 0)
			AddGridTB(glSeasonW.g_BoxDetail, "RESULT", hBrush, 2, 14, "L", 16, 1, 1, "", "", 0, 0, 0)

			'drives per team
			Dim TmpD(100, 1) As Object
			Dim TmpC(1) As Object
			Dim DriveNRows As Int32 = 0

			' Drive indices are grouped by team in order of play. The row count is the larger
			' team's drive count, so the shorter column leaves empty rows.
			For counter As Int32 = 1 To .GADrive.Count - 1
				With .GADrive(counter)
					TmpC(.Team) += 1
					TmpD(TmpC(.Team), .Team) = counter
				End With
			Next
			DriveNRows = TmpC(0)
			If TmpC(1) > DriveNRows Then DriveNRows = TmpC(1)

			For counter As Int32 = 1 To DriveNRows
				AddGridRow(glSeasonW.g_BoxDetail, iP)
			Next

			Dim ts As String = ""
			' Running totals per team: index 1 is possession time, 2 is the sum of start
			' positions, 3 is plays, 4 is yards, and 5 counts drives with a known start.
			Dim D1Data(5, 1) As Int32

			For counter As Int32 = 0 To 1
				Dim CRow As Int32 = 2
				For counter3 As Int32 = 1 To TmpC(counter)
					' The row advances even for college overtime drives, which are skipped whole
					' and left out of the totals.
					CRow += 1
					With .GADrive(TmpD(counter3, counter))
						If Not (glUserOpt.College And .Qtr > 4) Then
							ts = Format(Int(.StartTime / 60), "#0") & ":"
							ts &= Format(.StartTime - Int(.StartTime / 60) * 60, "00")

							' When a drive's quarter differs from the team's previous drive, a
							' line is drawn above its row, spanning the team's seven columns.
							If counter3 <> 1 Then
								If .Qtr <> glGA(glGlobal.RTSGame).GADrive(TmpD(counter3 - 1, counter)).Qtr Then
									'must be a new quarter so leave lines
									AddGridBorderLine(glSeasonW.g_BoxDetail, CRow - 1, 0 + counter * 8, 7, 10)
								End If
							End If

							AddGridTB(glSeasonW.g_BoxDetail, ts, fBrush, CRow, 0 + counter * 8, "C", 16, 1, 1, "", "", 0, 0, 0)

							D1Data(1, counter) += .TimePoss

							D1Data(3, counter) += .NoOfPlays
							D1Data(4, counter) += .YardsGained
							If .DriveBegan > 0 Then D1Data(2, counter) += .DriveBegan : D1Data(5, counter) += 1

							If Not (glUserOpt.College And .Qtr > 4) Then
								ts = Format(Int(.TimePoss / 60), "#0") & ":"
								ts &= Format(.TimePoss - Int(.TimePoss / 60) * 60, "00")
								AddGridTB(glSeasonW.g_BoxDetail, ts, fBrush, CRow, 1 + counter * 8, "C", 16, 1, 1, "", "", 0, 0, 0)
							End If

							If .DriveBegan > 0 Then
								AddGridTB(glSeasonW.g_BoxDetail, fGetDriveYL(counter, .DriveBegan), fBrush, CRow, 2 + counter * 8, "C", 16, 1, 1, "", "", 0, 0, 0)
								AddGridTB(glSeasonW.g_BoxDetail, Format(.NoOfPlays), fBrush, CRow, 3 + counter * 8, "C", 16, 1, 1, "", "", 0, 0, 0)

								ts = Format(.YardsGained)
								If .Result = 0 And .YardsGained = 0 And glScheduleDB(glGA(glGlobal.RTSGame).id).Archived = False Then
									'fix games where yards lost is not tracked
									ts = glGame(glGlobal.RTSGame).YardLine - .DriveBegan
									D1Data(4, counter) += ts
								End If
								AddGridTB(glSeasonW.g_BoxDetail, ts, fBrush, CRow, 4 + counter * 8, "C", 16, 1, 1, "", "", 0, 0, 0)

								If .D1 > 0 Then AddGridTB(glSeasonW.g_BoxDetail, "RZ", hBrush, CRow, 5 + counter * 8, "L", 16, 1, 1, "", "", 0, 0, 0)

							End If
							' Results are looked up at Result + 1, so -1 gives "TurnoverTD", 0
							' gives a blank, 1 gives "Touchdown" and 2 gives "Field Goal".
							' Touchdowns and field goals are drawn with the highlight brush.
							s = Split("TurnoverTD* *Touchdown*Field Goal*Missed FG*Interception*Fumble*Punt*End of Half*" &
									  "End of Game*Safety*Downs*Ret-Fumble*End of Reg.*End of Game*Blocked Punt*" &
									  "Blocked FG*OSK Lost*Return-TD", "*")
							Select Case .Result
								Case 1, 2
									AddGridTB(glSeasonW.g_BoxDetail, s(.Result + 1), hBrush, CRow, 6 + counter * 8, "L", 16, 1, 1, "", "", 0, 0, 0)
								Case Else
									AddGridTB(glSeasonW.g_BoxDetail, s(.Result + 1), fBrush, CRow, 6 + counter * 8, "L", 16, 1, 1, "", "", 0, 0, 0)
							End Select
						End If
					End With
				Next
			Next
			AddGridRow(glSeasonW.g_BoxDetail, iP)

			'do team average lines
			For counter As Int32 = 0 To 1
				' Totals go on the last row. Possession time is summed, for example 1823 seconds
				' shows "30:23". The average start uses integer division: starts summing to 81
				' over 3 drives gives 27, shown through fGetDriveYL.
				Dim crow As Int32 = glSeasonW.g_BoxDetail.RowDefinitions.Count - 1
				ts = Format(Int(D1Data(1, counter) / 60), "#0") & ":"
				ts &= Format(D1Data(1, counter) - Int(D1Data(1, counter) / 60) * 60, "00")
				AddGridTB(glSeasonW.g_BoxDetail, ts, hBrush, crow, 1 + counter * 8, "C", 16, 1, 1, "", "", 0, 0, 0)
				If D1Data(5, counter) > 0 Then
					D1Data(2, counter) /= D1Data(5, counter)
					If D1Data(2, counter) > 0 Then
						ts = fGetDriveYL(counter, D1Data(2, counter))
						AddGridTB(glSeasonW.g_BoxDetail, ts, hBrush, crow, 2 + counter * 8, "C", 16, 1, 1, "", "", 0, 0, 0)

					End If
				End If
				AddGridTB(glSeasonW.g_BoxDetail, Format(D1Data(3, counter)), hBrush, crow, 3 + counter * 8, "C", 16, 1, 1, "", "", 0, 0, 0)
				AddGridTB(glSeasonW.g_BoxDetail, Format(D1Data(4, counter)), hBrush, crow, 4 + counter * 8, "C", 16, 1, 1, "", "", 0, 0, 0)
			Next
		End With
	End Sub
#End Region

End Module
