' Builds the program's standard clickable button: a rounded WPF Border holding a templated Button,
' coloured from the current skin or a team's colours, with one click handler chosen by a numeric
' code. AddButton is the only entry point. Callers pass the caption, a tag, the handler code and
' the grid placement, then add the returned Border to a Grid, where the row, column and span
' values take effect. The colour flags are checked in a fixed order, so the later ones win. The
' same flags set both the Border's fill and the Button's text colour, which keeps the two matched.
Imports System.Windows.Controls
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Media.Effects


''' <summary>
''' Holds only AddButton; as a Module its members are shared and can be called from any other module
''' without an instance.
''' </summary>
Module Display_WPF
    ''' <summary>
    ''' Returns the outer Border, not the Button, so callers place and size the whole control
    ''' through it. Type picks the click handler; iRow, iCol, colspan and iRowSpan set grid
    ''' placement; a Width of 0 keeps automatic width. Penalty, Red, Highlight and Black override
    ''' the skin colours. Black encodes a team: negative values index the current game's team list,
    ''' positive values are passed on as the team argument, and 0 leaves the skin colours in place.
    ''' </summary>
    Public Function AddButton(ByVal Text As String, ByVal Tag As String, ByVal Type As Integer, Optional ByVal iRow As Integer = 0, Optional ByVal iCol As Integer = 0, Optional ByVal Enabled As Boolean = True, Optional ByVal Highlight As Boolean = False, Optional ByVal Stretch As Boolean = False, Optional ByVal Penalty As Boolean = False, Optional ByVal Opacity As Integer = 1, Optional ByVal Black As Integer = 0, Optional ByVal Width As Integer = 0, Optional ByVal colspan As Integer = 1, Optional ByVal Big As Boolean = False, Optional ByVal Red As Boolean = False, Optional ByVal bMargin As Boolean = False, Optional ByVal Left As Boolean = False, Optional ByVal iRowSpan As Integer = 1, Optional ByVal Tip As String = "") As Border
        ' The Border carries the colours, the rounded corners and the grid position; the Button
        ' sits inside it as its only child.
        Dim BorderTop As New Border
        With BorderTop

            ' The hand cursor is set on the Border so it also shows over the coloured edge around
            ' the Button, not only over the Button itself.
            .Cursor = Input.Cursors.Hand

            .Margin = New Thickness(GetThickness(3), GetThickness(1), GetThickness(3), GetThickness(1)) 'noted because I need to play with this for hi res monitors

            ' bMargin changes the top and bottom value passed to GetThickness from 1 to 4, spacing
            ' stacked buttons further apart; the left and right value of 3 is unchanged.
            If bMargin = True Then .Margin = New Thickness(GetThickness(3), GetThickness(4), GetThickness(3), GetThickness(4)) 'noted because I need to play with this for hi res monitors
            .Opacity = Opacity
            ' The same Tag string is copied onto the Button further down, so either element can be
            ' read for it.
            .Tag = Tag
            ' A tooltip is attached only when a tip text is given and the user has tooltips
            ' switched on in their options; otherwise ToolTip stays unset.
            If Tip <> "" Then
                If glUserOpt.ToolTips = True Then
                    .ToolTip = Display_ToolTips.GetToolTipNew(Tip)
                End If
            End If

            ' These are Grid attached properties: they are stored on the Border now and only take
            ' effect once a caller adds it to a Grid's children. The default of 1 means a single
            ' cell.
            BorderTop.SetValue(Grid.RowSpanProperty, iRowSpan)
            BorderTop.SetValue(Grid.ColumnSpanProperty, colspan)

            ' A Width of 0 (the default) or a negative value leaves the Border to size itself from
            ' its content and alignment.
            If Width > 0 Then .Width = Width

            ' The skin colours are set first so that each colour option below can replace them.
            .Background = GetSkinBrushButton()  'trying to find a workaround to createmethod!
            .BorderBrush = New SolidColorBrush(glSkin.Fore)
            .BorderBrush = New SolidColorBrush(glSkin.Back_L)

            ' The colour options are tested in this order and each one replaces both brushes, so
            ' when several are set the last one wins: Black over Highlight over Red over Penalty.
            ' For example, Red = True together with Highlight = True gives the skin's Yellow
            ' background, not Red.
            If Penalty = True Then
                .BorderBrush = Brushes.White
                .Background = Brushes.Yellow
            End If
            If Red = True Then
                .BorderBrush = Brushes.Yellow
                .Background = New SolidColorBrush(glSkin.Red)
            End If

            If Highlight = True Then
                .BorderBrush = New SolidColorBrush(glSkin.Fore)
                .Background = New SolidColorBrush(glSkin.Yellow)
            End If

            ' A negative Black is a one-based position in the current game's team list. Black = -1
            ' reads TeamID(0) and Black = -2 reads TeamID(1), and that same index is passed as the
            ' second argument. glGlobal.RTSGame must already select a valid entry in glGA, because
            ' the lookup happens here without a check.
            If Black < 0 Then
                .BorderBrush = Library_SAT.GetTeamBrushH(glGA(glGlobal.RTSGame).TeamID(-Black - 1), -Black - 1)
                .Background = Library_SAT.GetTeamBrushB(glGA(glGlobal.RTSGame).TeamID(-Black - 1), -Black - 1)
            End If
            ' A positive Black is passed directly as the team argument, with a fixed second
            ' argument of 1.
            If Black > 0 Then
                .BorderBrush = GetTeamBrushH(Black, 1)
                .Background = GetTeamBrushB(Black, 1)
            End If

            ' The border thickness is applied after the colour choice and is the same for every
            ' variant.
            .BorderThickness = New Thickness(GetThickness(2))

            ' Alignment starts centred. Left and then Stretch may override it, so Stretch wins if
            ' both flags are set.
            .HorizontalAlignment = Windows.HorizontalAlignment.Center

            .VerticalAlignment = Windows.VerticalAlignment.Center

            If Left = True Then .HorizontalAlignment = Windows.HorizontalAlignment.Left

            If Stretch = True Then .HorizontalAlignment = Windows.HorizontalAlignment.Stretch

            ' Rounded corners together with pixel snapping keep the thin coloured edge sharp
            ' instead of blurred across device pixels.
            .CornerRadius = New CornerRadius(4)

            .SnapsToDevicePixels = True

            ' Row and column are set on the Border, not the Button, because the Border is the
            ' child the Grid will see.
            Grid.SetRow(BorderTop, iRow)
            Grid.SetColumn(BorderTop, iCol)
        End With


        ' The Button supplies the text, the font and the click event; its look comes from the
        ' named template instead of the default button chrome.
        Dim b As New Button
        With b

            ' Both flags start off, so neither Enter nor Escape activates the button by default.
            ' Only handler code -99 with Tag "6", and code 130, turn IsDefault back on below.
            .IsCancel = False
            .IsDefault = False
            ' FindResource searches upward from the Button. Because the Button has no parent yet,
            ' the lookup reaches application-level resources, and a missing key raises an
            ' exception instead of returning Nothing.
            .Template = b.FindResource("GlassButton_Black")

            ' The Button's own fill is transparent, leaving the Border's brush behind it as the
            ' visible colour.
            .Background = Brushes.Transparent
            .Foreground = New SolidColorBrush(glSkin.Fore)

            ' The text colour follows the same option order as the Border, so each variant gets a
            ' foreground that suits its background: black text on the yellow Penalty fill, white
            ' on Red, and the skin's dark back colour on Highlight.
            If Penalty = True Then
                .Foreground = Brushes.Black
            End If
            If Red = True Then
                .Foreground = Brushes.White
            End If
            If Highlight = True Then
                .Foreground = New SolidColorBrush(glSkin.Back_VD)
            End If

            ' Team decoding works as it does for the Border: Black = -3 reads TeamID(2) and passes
            ' index 2.
            If Black < 0 Then
                .Foreground = GetTeamBrushF(glGA(glGlobal.RTSGame).TeamID(-Black - 1), -Black - 1)
            End If
            If Black > 0 Then
                .Foreground = GetTeamBrushF(Black, 1)
            End If

            ' The base size of 14 goes through GetFontSize instead of being set directly, so every
            ' button made here sizes its text the same way.
            .FontSize = GetFontSize(14, False)

            .FontWeight = FontWeights.Bold
            .VerticalAlignment = Windows.VerticalAlignment.Center

            .Content = Text
            ' The Button becomes the Border's single child; this is what makes the returned Border
            ' show and respond to clicks.
            BorderTop.Child = b
            ' Each click handler receives the Button as its sender. This copy of Tag is what a
            ' handler can read to tell apart buttons that share it, as the Tag "6" check for code
            ' -99 relies on.
            b.Tag = Tag
            BorderTop.Opacity = 0.9
        End With

        ' Type attaches exactly one click handler. Each code appears in only one Case, so the
        ' order of the cases does not change which handler is chosen, and "Case Is = n" behaves
        ' the same as "Case n". A Type with no matching Case still returns a fully styled button,
        ' but with no Click handler, so pressing it does nothing.
        Select Case Type

            ' Code 2599 is checked first, but it is compared like every other case; its place in
            ' the list has no effect on dispatch.
            Case 2599
                AddHandler b.Click, AddressOf Display_Enc_Setup.Enc_Rename

            Case Is = -1000
                AddHandler b.Click, AddressOf Print_Dialogs.Print_Button

            Case Is = -999
                AddHandler b.Click, AddressOf Display_EditSchedule.Edit_Schedule_Delete

            Case -101 'contact add
                AddHandler b.Click, AddressOf Internet_Display.ContactAdd_Click

            Case -100 'edit contact
                AddHandler b.Click, AddressOf Display_EditContacts.ContactEdit_Click

            Case Is = -99
                AddHandler b.Click, AddressOf Internet_Display.Internet_Click
                ' Every -99 button shares Internet_Click. Only the one whose Tag is "6" becomes
                ' the default, so pressing Enter fires that one.
                If Tag = "6" Then b.IsDefault = True

            ' Negative codes (-1000 to -1) are ordinary cases like the positive ones; the sign has
            ' no meaning to the Select.
            Case Is = -1
                AddHandler b.Click, AddressOf Display_About.About_Close

            Case Is = 1
                AddHandler b.Click, AddressOf Display_Options.Global_Store

            Case Is = 2
                AddHandler b.Click, AddressOf Display_Options.BaseOptions_Click

            Case Is = 3
                AddHandler b.Click, AddressOf Engine_Playcall.PlayCall_Confirm

            Case Is = 4
                AddHandler b.Click, AddressOf Engine_DiceStuff.DiceInput_Click

            Case Is = 5
                AddHandler b.Click, AddressOf Stadium_Tables.ShowTable

            Case Is = 6
                AddHandler b.Click, AddressOf Stadium_Penalty.Penalty_Click

            Case Is = 7
                AddHandler b.Click, AddressOf Engine_CW.CW_Click

            Case Is = 8
                AddHandler b.Click, AddressOf Stadium_ShowTeam.CWScoreboard_Click

            Case Is = 9
                AddHandler b.Click, AddressOf Stadium_ShowTeam.AIOff_Click

            Case Is = 10
                AddHandler b.Click, AddressOf Stadium_ShowTeam.AIDef_Click

            Case Is = 11
                AddHandler b.Click, AddressOf Engine_DiceStuff.Scenario_OK

            Case Is = 12
                AddHandler b.Click, AddressOf Engine_Playcall.NextPlay_Click

            Case Is = 13
                AddHandler b.Click, AddressOf Display_Seasons.Season_Cancel

            ' Codes 14, 15 and 29 to 34 all route to Stadium_Toss handlers, even though their
            ' numbers are not adjacent.
            Case Is = 14
                AddHandler b.Click, AddressOf Stadium_Toss.Toss_Click

            Case Is = 15
                AddHandler b.Click, AddressOf Stadium_Toss.Toss2_Click

            Case Is = 16
                AddHandler b.Click, AddressOf Engine_AutoPlay.APG_Click

            Case Is = 17
                AddHandler b.Click, AddressOf Stadium_ShowTeam.Kick_Click

            Case Is = 18
                AddHandler b.Click, AddressOf Display_EditSchedule.Edit_Schedule_Confirm

            Case Is = 19
                AddHandler b.Click, AddressOf Display_EditSchedule.Edit_Schedule_Cancel

            Case Is = 20
                AddHandler b.Click, AddressOf Commentary_Main.BuildCommentary

            Case Is = 21
                AddHandler b.Click, AddressOf Display_SeasonTools.SeasonTools_Close

            Case Is = 22
                AddHandler b.Click, AddressOf Display_SeasonTools.backup

            Case Is = 23
                AddHandler b.Click, AddressOf Display_SeasonTools.Restore

            Case Is = 24
                AddHandler b.Click, AddressOf Display_SeasonTools.Season_Copy

            Case Is = 25
                AddHandler b.Click, AddressOf Display_SeasonTools.Season_Rename

            Case Is = 26
                AddHandler b.Click, AddressOf Display_SeasonTools.Season_Delete

            Case Is = 27
                AddHandler b.Click, AddressOf Display_SeasonTools.Season_Delete_Confirm

            Case Is = 28
                AddHandler b.Click, AddressOf Display_SeasonTools.Season_Delete_Cancel

            Case Is = 29
                AddHandler b.Click, AddressOf Stadium_Toss.AIToss_Click

            Case Is = 30
                AddHandler b.Click, AddressOf Stadium_Toss.StartToss_Click

            Case Is = 31
                AddHandler b.Click, AddressOf Stadium_Toss.EditWeather_Click

            Case Is = 32
                AddHandler b.Click, AddressOf Stadium_Toss.EditWeather_Change

            Case Is = 33
                AddHandler b.Click, AddressOf Stadium_Toss.EditWeather_Cancel

            Case Is = 34
                AddHandler b.Click, AddressOf Stadium_Toss.Game_Cancel

            Case Is = 35
                AddHandler b.Click, AddressOf Stadium_Game_Preview.Preview_Stats_Click

            Case Is = 36
                AddHandler b.Click, AddressOf Display_Exhibition.Ex_GO

            Case Is = 37
                AddHandler b.Click, AddressOf Display_Exhibition.Ex_Cancel

            Case Is = 38
                AddHandler b.Click, AddressOf Library_messages.Msg_Click

            Case Is = 39
                AddHandler b.Click, AddressOf DisplayTB_Div.cmdOrder_Click

            Case Is = 40
                AddHandler b.Click, AddressOf DisplayTB_Div.cmdOrderDef_Click

            Case Is = 41
                AddHandler b.Click, AddressOf Display_TB_WC.cmdOrderWC_Click

            Case Is = 42
                AddHandler b.Click, AddressOf Display_TB_WC.cmdOrderWCDef_Click

            Case Is = 43
                AddHandler b.Click, AddressOf Display_SeasonTools.cmdStadiumEdit_Click

            Case Is = 44
                AddHandler b.Click, AddressOf Display_SeasonTools.cmdStadiumNew_Click

            Case Is = 45
                AddHandler b.Click, AddressOf Display_EditStadium.Stadium_Go_Click

            Case Is = 46
                AddHandler b.Click, AddressOf Display_EditStadium.Stadium_Cancel_Click

            Case Is = 47
                AddHandler b.Click, AddressOf Display_Team_Edit.Team_Edit

            Case Is = 48
                AddHandler b.Click, AddressOf Display_Team_Edit.Team_Edit_Save

            Case Is = 49
                AddHandler b.Click, AddressOf Display_Team_Edit.Team_Edit_Cancel

            Case Is = 50
                AddHandler b.Click, AddressOf Display_BoxScore.Boxclose

            Case Is = 51
                AddHandler b.Click, AddressOf Display_Team_Edit.cmdTeamStadiumNew_Click

            Case Is = 52
                AddHandler b.Click, AddressOf Display_Team_Edit.cmdTeamForeground_Click

            Case Is = 53
                AddHandler b.Click, AddressOf Display_Leaders.LeaderTop10

            Case Is = 54
                AddHandler b.Click, AddressOf Display_Team_Edit.cmdTeamBackground_Click

            Case Is = 55
                AddHandler b.Click, AddressOf Display_Team_Edit.TeamAvgLoad

            Case Is = 56
                AddHandler b.Click, AddressOf Display_Team_Edit.TeamCalcDef

            Case Is = 57
                AddHandler b.Click, AddressOf Display_Team_PlayerEdit.PlayerQBPos

            Case Is = 58
                AddHandler b.Click, AddressOf Display_Team_PlayerEdit.Player_Edit_Save

            Case Is = 59
                AddHandler b.Click, AddressOf Display_Team_PlayerEdit.Player_Edit_SaveNew

            Case Is = 60
                AddHandler b.Click, AddressOf Display_Team_PlayerEdit.Player_Delete

            Case Is = 61
                AddHandler b.Click, AddressOf Display_Team_PlayerEdit.Player_Edit_Cancel

            Case Is = 62
                AddHandler b.Click, AddressOf Display_SeasonTools.Season_Creation_Click

            Case Is = 63
                AddHandler b.Click, AddressOf Create_Display_FreeFormat.Free_Format_Click

            Case Is = 64
                AddHandler b.Click, AddressOf Create_Display_SeasonCreation.Season_Creation_OK_Click

            Case Is = 65
                AddHandler b.Click, AddressOf Create_TourneyDraw.Tourney_Draw_Click

            Case Is = 66
                AddHandler b.Click, AddressOf Display_SeasonTools.Season_Edit_Click

            Case Is = 67
                AddHandler b.Click, AddressOf Create_Display_Playoff.Playoff_OK_Click

            Case Is = 68
                AddHandler b.Click, AddressOf RTS_Setup.RTS_Start_Click

            Case Is = 69
                AddHandler b.Click, AddressOf Create_Display_Playoff.PlayoffStadium_Click

            Case Is = 70
                AddHandler b.Click, AddressOf Display_Team.NewPlayer_Click

            Case Is = 71
                AddHandler b.Click, AddressOf Display_TeamRoster.RecalcKey_Click

            Case Is = 72
                AddHandler b.Click, AddressOf Stadium_RTSInProgress.RTSAction

            Case Is = 73
                AddHandler b.Click, AddressOf Display_Draft_Tools.TeamFile_Edit

            Case Is = 74
                AddHandler b.Click, AddressOf Display_Draft_Tools.TeamFile_Create

            Case Is = 75
                AddHandler b.Click, AddressOf Display_Draft_Tools.TeamFile_Amend

            Case Is = 76
                AddHandler b.Click, AddressOf Display_Draft_Tools.TeamFile_View

            Case Is = 77
                AddHandler b.Click, AddressOf Display_Draft_Tools.DraftPool_Edit

            Case Is = 78
                AddHandler b.Click, AddressOf Display_Draft_Tools.DraftPool_Create

            Case Is = 79
                AddHandler b.Click, AddressOf Draft_DisplayPool.DraftPool_Stuff

            Case Is = 80
                AddHandler b.Click, AddressOf Display_Draft.Draft_Start_Click

            Case Is = 81
                AddHandler b.Click, AddressOf Display_Draft_Tools.Setup_Draft

            Case Is = 82
                AddHandler b.Click, AddressOf Create_AutoPlayoff.PlayoffAP_Create

            Case Is = 83
                AddHandler b.Click, AddressOf Display_EditPlayoff.EditPlayoffTeam_Click

            Case Is = 84
                AddHandler b.Click, AddressOf Display_Draft.RandomDraft_Click

            Case Is = 85
                AddHandler b.Click, AddressOf Display_Draft.Draft_Cancel

            Case Is = 86
                AddHandler b.Click, AddressOf Draft_Display_Main.Draft_ALLAI_Click

            Case Is = 87
                AddHandler b.Click, AddressOf Draft_Display_Main.Draft_Button_Click

            Case Is = 88
                ' Code 88 also pins the Button to the top of its Border, overriding the centred
                ' vertical alignment set earlier.
                AddHandler b.Click, AddressOf Draft_Display_Main.Draft_Pos_Click
                b.VerticalAlignment = VerticalAlignment.Top

            Case Is = 89
                AddHandler b.Click, AddressOf Display_TeamRoster.Draft_team_Return

            Case Is = 90
                AddHandler b.Click, AddressOf Display_Draft_Tools.Draft_Edit_Start

            Case Is = 91
                AddHandler b.Click, AddressOf Draft_Finish.Draft_Options_Click

            Case Is = 92
                AddHandler b.Click, AddressOf Draft_Review.Draft_Review_CLose

            Case Is = 93
                AddHandler b.Click, AddressOf Draft_Review.Draft_Review_View

            Case Is = 94
                AddHandler b.Click, AddressOf Display_Draft_Tools.Roll_Season_Click

            Case Is = 95
                AddHandler b.Click, AddressOf Display_Draft_Tools.Supplemental_Draft_Click

            Case Is = 96
                AddHandler b.Click, AddressOf Display_SingleTeam.ST_Colors_Click

            Case Is = 97
                AddHandler b.Click, AddressOf Display_SingleTeam.ST_Start_Click

            Case Is = 98
                AddHandler b.Click, AddressOf Engine_Playcall.PlayCall_Options

            Case Is = 99
                AddHandler b.Click, AddressOf Display_Draft_Tools.ST_Begin

            Case Is = 100
                AddHandler b.Click, AddressOf Display_SeasonTools.ActuallyConvertV9_New

            Case Is = 101
                AddHandler b.Click, AddressOf Display_V9.CloseConvertV9

            Case Is = 102
                AddHandler b.Click, AddressOf Display_SeasonTools.ActuallyConvertAll_New

            Case Is = 103
                AddHandler b.Click, AddressOf Display_V9.SwitchV9

            Case Is = 104
                AddHandler b.Click, AddressOf Engine_Playcall.Kickoff_Click

            Case Is = 105
                AddHandler b.Click, AddressOf Engine_Playcall.Punt_Click

            Case Is = 106
                AddHandler b.Click, AddressOf Engine_Playcall.PuntOpt_Click

            Case Is = 107
                AddHandler b.Click, AddressOf Engine_Playcall.PuntReturn_Click

            Case Is = 108
                AddHandler b.Click, AddressOf Display_SeasonTools.ConvertTeams

            Case Is = 109
                AddHandler b.Click, AddressOf Display_Team_PlayerEdit.OL_Quick

            Case Is = 110
                AddHandler b.Click, AddressOf Display_Team_PlayerEdit.DL_Quick

            Case Is = 111
                AddHandler b.Click, AddressOf Display_TeamRoster.DraftTrade_Click

            Case Is = 112
                AddHandler b.Click, AddressOf Display_MasterUpdate.MasterUpdate

            Case Is = 113
                AddHandler b.Click, AddressOf Display_MasterUpdate.ActualMasterUpdate

            Case Is = 114
                AddHandler b.Click, AddressOf Display_SeasonTools.MasterRestore

            Case Is = 115
                AddHandler b.Click, AddressOf Display_MasterUpdate.MasterRestore_Cancel

            Case Is = 116
                AddHandler b.Click, AddressOf Display_Team_FullEdit.TEStadiumChange_Click

            Case Is = 117
                AddHandler b.Click, AddressOf Display_Game_Film.GameFilmButtons

            Case Is = 118
                AddHandler b.Click, AddressOf Display_AddSchedule.Add_Schedule_Click

            Case Is = 119
                AddHandler b.Click, AddressOf Display_AP.Insert_Week

            Case Is = 120
                AddHandler b.Click, AddressOf Display_Draft_Tools.Delete_Pool

            Case Is = 121
                AddHandler b.Click, AddressOf Display_Options.Season_Button_Clicked

            Case Is = 122
                AddHandler b.Click, AddressOf Display_SeasonTools.V9Files_Clicked

            Case Is = 123
                AddHandler b.Click, AddressOf Display_Trades.TradeButton_Clicked

            Case Is = 124
                AddHandler b.Click, AddressOf Display_Trades.ActualTrade_Clicked

            Case Is = 125
                AddHandler b.Click, AddressOf Create_Season_From_File.CreateSeasonFromFile

            Case Is = 126
                AddHandler b.Click, AddressOf Display_Output.HTMLOutput_Click

            Case Is = 127
                AddHandler b.Click, AddressOf Display_TeamRoster.Team_Export

            Case Is = 128
                AddHandler b.Click, AddressOf Display_Team_Edit.TeamEdit_Template

            Case Is = 129
                AddHandler b.Click, AddressOf Display_SingleTeam.STDRaft_Template

            Case Is = 130
                AddHandler b.Click, AddressOf RTS_ShowScores.RTS_ToGame
                ' Code 130 always becomes the default button, so pressing Enter in its window
                ' fires RTS_ToGame.
                b.IsDefault = True

            Case Is = 131
                AddHandler b.Click, AddressOf Display_Output.PrintOutput_Click

            Case Is = 132
                AddHandler b.Click, AddressOf Display_Enc_Setup.EncCreate

            Case Is = 133
                AddHandler b.Click, AddressOf Display_Enc_Setup.EncLoad

            Case Is = 134
                ' Codes 132 to 135, 226 to 228 and 2599 all route to Display_Enc_Setup or
                ' Display_Enc_Options handlers, spread across widely separated numbers.
                AddHandler b.Click, AddressOf Display_Enc_Options.EncOptions

            Case Is = 135
                AddHandler b.Click, AddressOf Display_Enc_Setup.EncUpdate

            Case Is = 226
                AddHandler b.Click, AddressOf Display_Enc_Setup.Enc_Delete

            Case Is = 227
                AddHandler b.Click, AddressOf Display_Enc_Setup.Enc_Delete_Confirm

            Case Is = 228
                AddHandler b.Click, AddressOf Display_Enc_Setup.Enc_Delete_Cancel

            Case Is = 333
                ' Code 333 sits between the 220s and the 200s in the list; as with all the other
                ' codes, its position does not matter.
                AddHandler b.Click, AddressOf Display_About.GetUserDirectory

            Case Is = 202
                AddHandler b.Click, AddressOf Stadium_ShowTeam.ChangeTeam_Click

            Case Is = 203
                AddHandler b.Click, AddressOf Stadium_ShowTeam.OLD_Click

            Case Is = 206
                AddHandler b.Click, AddressOf Stadium_ShowTeam.ADJ_Click

            Case 205
                AddHandler b.Click, AddressOf Stadium_ShowTeam.GamePC_Click

            Case 207
                AddHandler b.Click, AddressOf Stadium_ShowTeam.PC_Click

            Case 208
                AddHandler b.Click, AddressOf Engine_DiceStuff.Scenario_Click

            Case 209
                AddHandler b.Click, AddressOf Stadium_Game_Preview.Preview_Click

            Case 210
                AddHandler b.Click, AddressOf Engine_AutoWatch.AW_Click

            Case 211
                AddHandler b.Click, AddressOf Engine_AutoWatch.AW_Stop

            Case 212
                AddHandler b.Click, AddressOf Display_Team_FullEdit.TE_HomeColor_Click

            Case Is = 213
                AddHandler b.Click, AddressOf Stadium_Save.Game_Save

            Case Is = 300
                AddHandler b.Click, AddressOf Display_Options.TestSpeech

            Case Is = 500
                AddHandler b.Click, AddressOf Game_AutoPlay.AP_Click

            Case Is = 911
                AddHandler b.Click, AddressOf Display_Reset.Reset_Click

            Case Is = 912
                AddHandler b.Click, AddressOf Display_Reset.Reset_Yes

            Case Is = 913
                AddHandler b.Click, AddressOf Display_Reset.Reset_No

            Case Is = 914
                AddHandler b.Click, AddressOf Display_Reset.Refresh_Click

            Case Is = 915
                AddHandler b.Click, AddressOf Display_Schedule.AutoPlayoff_Click

            Case Is = 916
                AddHandler b.Click, AddressOf Display_Schedule.AddGame_Click

            Case Is = 917
                AddHandler b.Click, AddressOf Display_EditPlayoff.EditPlayoff

            Case Is = 918
                AddHandler b.Click, AddressOf Display_EditPlayoff.EditPlayoff_Click

            Case Is = 919
                AddHandler b.Click, AddressOf Display_ImportSchedule.ImportSchedule_Click

            Case Is = 920
                AddHandler b.Click, AddressOf Display_Optimize.ActuallyOptimize_Click

            Case Is = 921
                AddHandler b.Click, AddressOf Display_AllStar.AllStar_Click

            Case Is = 922
                AddHandler b.Click, AddressOf Help_Show.Help_Close_Click

            Case Is = 923
                AddHandler b.Click, AddressOf Display_AddTeam.Add_Team

            Case Is = 924
                AddHandler b.Click, AddressOf Display_AddTeam.Add_Team_Click

            Case Is = 925
                AddHandler b.Click, AddressOf Display_AP.Delete_Week

            Case Is = 926
                AddHandler b.Click, AddressOf Display_Optimize.ChangeDate_Click

            Case Is = 997
                AddHandler b.Click, AddressOf Stadium_Defense.DefPCOpt_Click

            Case Is = 998
                AddHandler b.Click, AddressOf Stadium_Defense.DefPC_Click
                ' Code 998 also gives the Button a top margin inside its Border, so it sits lower
                ' than buttons from other codes; the left, right and bottom margins stay 0.
                b.Margin = New Thickness(0, GetThickness(4), 0, 0)

            Case Is = 999
                AddHandler b.Click, AddressOf Stadium_ShowTeam.Key_Click

            Case Is = 1000
                AddHandler b.Click, AddressOf Stadium_Defense.Def_Set_Click

            Case Is = 2000
                AddHandler b.Click, AddressOf Display_Player_Screen.Player_Close

            Case Is = 9000
                AddHandler b.Click, AddressOf Register.Register_Click


        End Select

        b = Nothing

        ' The caller receives a fully wired Border and must add it to a panel before it appears.
        ' Only a Grid applies the row, column and span values set above.
        Return BorderTop

    End Function
End Module
