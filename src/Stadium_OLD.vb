' Builds a line-strength view for one team in the live game. An offensive-line section and three
' defensive sections (line, linebackers, backs) are laid out on the shared g_OtherStuff grid, and
' each section gets starter cards from ShowOLDPlayer and a one-line list of backups. While it
' draws, ShowOLD sums each rating category through AddD into H. The team totals from glTeamDB
' minus those sums give the amount lost to injury, and AddOLDCircle draws both numbers as badges.
' A shared Added array stops a starter, or a backup already listed, from being listed again in a
' later backup scan.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Module Stadium_OLD
    ''' <summary>
    ''' Returns player iP's rating for category iW only when his KeyPos entry for that category is
    ''' positive, and 0 otherwise. Categories 1 to 4 and 6 map to RunOff, PROff, RunDef, PCDef and
    ''' LPCDef. Categories 5 and 7, and any other index, fall through the Select and return 0 even
    ''' for a key player, so ShowOLD sums sacks and interceptions separately.
    ''' </summary>
    Function AddD(iW As Integer, iP As Integer, iT As Integer) As Integer
        'This function essentially checks if a given player at a given 
        'position is a starter and returns value if so.
        Dim CurP As c_DefDB = glGame(glGlobal.RTSGame).Players(iT).Players(iP).Def
        Dim ret As Integer = 0
        If CurP.KeyPos(iW) > 0 Then
            Select Case iW
                Case 1 : ret = CurP.RunOff
                Case 2 : ret = CurP.PROff
                Case 3 : ret = CurP.RunDef
                Case 4 : ret = CurP.PCDef
                Case 6 : ret = CurP.LPCDef
            End Select
        End If
        CurP = Nothing
        Return ret
    End Function
    ''' <summary>
    ''' iT selects the team inside the current game (glGlobal.RTSGame). g_OtherStuff is set up as a
    ''' 40-row, 7-column grid. Cards and backup text sit in columns 1 to 5, and the rating badges
    ''' sit in columns 0 and 6. Each section owns about ten rows: headers on rows 1, 11, 21 and 31,
    ''' and backup lines on rows 9, 19, 29 and 39.
    ''' </summary>
    Sub ShowOLD(ByVal iT As Integer)
        Dim CurG As c_Game = glGame(glGlobal.RTSGame)

        CurG.StadiumShowing = 2
        MakeSureNoPreview()

        Dim TotalString As String
        ' One flag per roster slot, indexed like Players. Starters are flagged before each backup
        ' scan so they are not listed again as backups, and a backup flagged in one section is
        ' skipped by every later scan.
        Dim Added(CurG.Players(iT).Players.Count - 1) As Boolean
        ' H(k) accumulates ratings per AddD category k. Slots 5 and 7 are filled near the end from
        ' sacks and interceptions, and slot 0 is unused.
        Dim H(7) As Integer

        ' CirD scales with the stadium height. For example, a height of 810 gives 20, so row 0
        ' becomes 30 pixels tall.
        Dim CirD As Single = CSng(glGlobal.StadiumHeight / 40.5)

        ClearPCGrid(True)

        Dim TN As String = fGetYearName(CurG.Teams(iT).ID)

        glSeasonW.bdr_playcall.Margin = New Thickness(GetThickness(3), 0, GetThickness(3), 0)

        glSeasonW.bdr_playcall.Padding = New Thickness(0)


        SetGrid(glSeasonW.g_OtherStuff, 40, 7, 0, "1111111")

        glSeasonW.g_OtherStuff.RowDefinitions(0).Height = New GridLength(CirD * 1.5, GridUnitType.Pixel)
        ShowPCButtons(True)

        AddGridTB(glSeasonW.g_OtherStuff, TN & " OFFENSIVE LINE", glGlobal.hbrush, 1, 0, "C", 17, 1, 99)


        Dim I As Integer = 1
        ' OLStarters holds roster indexes for slots 1 to 5. An injured starter still gets a card
        ' and is flagged as added, but his ratings stay out of H, and that gap is what later
        ' produces the INJ badge.
        For I = 1 To 5
            If CurG.Players(iT).Players(CurG.Teams(iT).OLStarters(I)).InjNew_Inj = False Then
                H(1) += AddD(1, CurG.Teams(iT).OLStarters(I), iT)
                H(2) += AddD(2, CurG.Teams(iT).OLStarters(I), iT)
            End If
            Added(CurG.Teams(iT).OLStarters(I)) = True
            ' These cards go straight into the outer grid at row 2, columns 1 to 5, and
            ' ShowOLDPlayer gives each a span of 7 rows, so the backup text on row 9 sits just
            ' below them.
            ShowOLDPlayer(glSeasonW.g_OtherStuff, iT, CurG.Teams(iT).OLStarters(I), 2, I, 1)
        Next I


        TotalString = ""
        ' The scan starts at index 1, so roster slot 0 is never listed as a backup. Any KeyOff
        ' player not already flagged joins the list and adds to both offensive-line sums.
        For I = 1 To CurG.Players(iT).Players.Count - 1
            With CurG.Players(iT).Players(I)
                'The next line is for rows with data for #Backup...
                If Added(I) = False Then
                    If .Def.KeyOff = True Then
                        If TotalString = "" Then
                            TotalString = "Backups: "
                        Else
                            TotalString = TotalString & ", "
                        End If
                        H(1) += AddD(1, I, iT)
                        H(2) += AddD(2, I, iT)

                        Added(I) = True
                        ' Example entry: a player rated 12 for run and 9 for pass adds "Name 12r /
                        ' 9p", with a comma before every entry after the first.
                        TotalString = TotalString & glUIDDB(.UID).dName & " " & Format(.Def.RunOff) & "r / " & Format(.Def.PROff) & "p"
                    End If
                End If
            End With
        Next I

        AddGridTB(glSeasonW.g_OtherStuff, TotalString, glGlobal.fBrush, 9, 1, "CI", 15, 1, 5)

        ' Row 10 gets only half a star share, leaving a smaller gap between the offensive block
        ' and the defensive blocks.
        glSeasonW.g_OtherStuff.RowDefinitions(10).Height = New GridLength(0.5, GridUnitType.Star)

        '*************************************************************************

        Dim Rw As Integer = 11
        AddGridTB(glSeasonW.g_OtherStuff, TN & " DEFENSIVE LINE", glGlobal.hbrush, Rw, 0, "C", 17, 1, 99)

        ' Each defensive section nests its own grid on the row after its header, spanning 7 rows
        ' and columns 1 to 5. The grid has one column per formation slot, so the formation count
        ' decides how many cards share that width; for example, a DLFormation of 4 gives four
        ' equal columns.
        Dim gTemp As New Grid
        gTemp.Margin = New Thickness(0)

        SetGrid(gTemp, 7, CurG.Teams(iT).DLFormation, 0, "111111")

        Grid.SetRow(gTemp, Rw + 1)
        Grid.SetRowSpan(gTemp, 7)
        Grid.SetColumnSpan(gTemp, 5)
        Grid.SetColumn(gTemp, 1)
        glSeasonW.g_OtherStuff.Children.Add(gTemp)


        For I = 1 To CurG.Teams(iT).DLFormation
            Added(CurG.Teams(iT).DLStarters(I)) = True
            If CurG.Players(iT).Players(CurG.Teams(iT).DLStarters(I)).InjNew_Inj = False Then
                H(3) += AddD(3, CurG.Teams(iT).DLStarters(I), iT)
            End If
            ShowOLDPlayer(gTemp, iT, (CurG.Teams(iT).DLStarters(I)), 0, I - 1, 2)
        Next I

        TotalString = ""
        For I = 1 To CurG.Players(iT).Players.Count - 1
            With CurG.Players(iT).Players(I)
                'The next line is for rows with data for #Backup...
                If Added(I) = False Then
                    ' A defensive-line backup is a defensive key player with DefPos 15, 16 or 17
                    ' and a positive KeyPos(3). Each one adds only to the run-defence sum H(3).
                    If .Def.KeyDef = True And (.Def.DefPos > 14 And .Def.DefPos < 18) And .Def.KeyPos(3) > 0 Then
                        If TotalString = "" Then
                            TotalString = "Backups: "
                        Else
                            TotalString = TotalString & ", "
                        End If
                        Added(I) = True
                        H(3) += AddD(3, I, iT)
                        TotalString = TotalString & glUIDDB(.UID).dName & " R:" & Format(.Def.RunDef) & " S:" & Format(.Def.SackDef)
                    End If
                End If
            End With
        Next I

        AddGridTB(glSeasonW.g_OtherStuff, TotalString, glGlobal.fBrush, 19, 1, "CI", 15, 1, 5)

        '**************************************************************************

        Rw = 21
        AddGridTB(glSeasonW.g_OtherStuff, TN & " LINEBACKERS", glGlobal.hbrush, Rw, 0, "C", 17, 1, 99)

        gTemp = New Grid
        gTemp.Margin = New Thickness(0)

        SetGrid(gTemp, 7, CurG.Teams(iT).LBFormation, 0, "111111")

        Grid.SetRow(gTemp, Rw + 1)
        Grid.SetRowSpan(gTemp, 7)
        Grid.SetColumnSpan(gTemp, 5)
        Grid.SetColumn(gTemp, 1)
        glSeasonW.g_OtherStuff.Children.Add(gTemp)


        For I = 1 To CurG.Teams(iT).LBFormation
            Added(CurG.Teams(iT).LBStarters(I)) = True
            If CurG.Players(iT).Players(CurG.Teams(iT).LBStarters(I)).InjNew_Inj = False Then
                H(3) += AddD(3, CurG.Teams(iT).LBStarters(I), iT)
                H(4) += AddD(4, CurG.Teams(iT).LBStarters(I), iT)
            End If
            ShowOLDPlayer(gTemp, iT, (CurG.Teams(iT).LBStarters(I)), 0, I - 1, 3)
        Next I

        TotalString = ""
        For I = 1 To CurG.Players(iT).Players.Count - 1
            With CurG.Players(iT).Players(I)
                'The next line is for rows with data for #Backup...
                If Added(I) = False Then
                    ' A linebacker backup has DefPos 18 to 20 and a key entry in category 3 or 4.
                    ' Both sums are called, but AddD returns 0 for whichever category has no
                    ' positive KeyPos.
                    If .Def.KeyDef = True And (.Def.DefPos > 17 And .Def.DefPos < 21) And (.Def.KeyPos(3) > 0 Or .Def.KeyPos(4) > 0) Then
                        If TotalString = "" Then
                            TotalString = "Backups: "
                        Else
                            TotalString = TotalString & ", "
                        End If
                        Added(I) = True
                        H(3) += AddD(3, I, iT)
                        H(4) += AddD(4, I, iT)
                        TotalString = TotalString & glUIDDB(.UID).dName & " R:" & Format(.Def.RunDef) & " P:" & Format(.Def.PCDef) & " S:" & Format(.Def.SackDef)
                    End If
                End If
            End With
        Next I

        AddGridTB(glSeasonW.g_OtherStuff, TotalString, glGlobal.fBrush, 29, 1, "CI", 15, 1, 5)


        '**************************************************************************

        Rw = 31
        AddGridTB(glSeasonW.g_OtherStuff, TN & " DEFENSIVE BACKS", glGlobal.hbrush, Rw, 0, "C", 17, 1, 99)

        gTemp = New Grid
        gTemp.Margin = New Thickness(0)

        SetGrid(gTemp, 7, CurG.Teams(iT).DBFormation, 0, "111111")

        Grid.SetRow(gTemp, Rw + 1)
        Grid.SetRowSpan(gTemp, 7)
        Grid.SetColumnSpan(gTemp, 5)
        Grid.SetColumn(gTemp, 1)
        glSeasonW.g_OtherStuff.Children.Add(gTemp)


        For I = 1 To CurG.Teams(iT).DBFormation
            Added(CurG.Teams(iT).DBStarters(I)) = True
            If CurG.Players(iT).Players(CurG.Teams(iT).DBStarters(I)).InjNew_Inj = False Then
                H(4) += AddD(4, CurG.Teams(iT).DBStarters(I), iT)
                H(6) += AddD(6, CurG.Teams(iT).DBStarters(I), iT)
            End If
            ShowOLDPlayer(gTemp, iT, (CurG.Teams(iT).DBStarters(I)), 0, I - 1, 4)
        Next I

        TotalString = ""
        For I = 1 To CurG.Players(iT).Players.Count - 1
            With CurG.Players(iT).Players(I)
                'The next line is for rows with data for #Backup...
                If Added(I) = False Then
                    ' A defensive-back backup is any defensive key player with DefPos above 20 and
                    ' a key entry in category 4 or 6.
                    If .Def.KeyDef = True And .Def.DefPos > 20 And (.Def.KeyPos(4) > 0 Or .Def.KeyPos(6) > 0) Then
                        If TotalString = "" Then
                            TotalString = "Backups: "
                        Else
                            TotalString = TotalString & ", "
                        End If
                        Added(I) = True
                        H(4) += AddD(4, I, iT)
                        H(6) += AddD(6, I, iT)
                        TotalString = TotalString & glUIDDB(.UID).dName & " P:" & Format(.Def.PCDef) & " PL:" & Format(.Def.LPCDef)
                    End If
                End If
            End With
        Next I

        AddGridTB(glSeasonW.g_OtherStuff, TotalString, glGlobal.fBrush, 39, 1, "CI", 15, 1, 5)
        ' Each Hurt value is the team total minus the counted sum. For example, a DefRun of 30
        ' with H(3) at 24 gives 6, which is drawn as a red INJ badge. A difference of zero or less
        ' draws no badge.
        Dim Hurt(7) As Integer
        Hurt(1) = glTeamDB(CurG.Teams(iT).ID).OffRun - H(1)
        Hurt(2) = glTeamDB(CurG.Teams(iT).ID).OffPR - H(2)
        Hurt(3) = glTeamDB(CurG.Teams(iT).ID).DefRun - H(3)
        Hurt(4) = glTeamDB(CurG.Teams(iT).ID).DefPC - H(4)
        Hurt(6) = glTeamDB(CurG.Teams(iT).ID).DefLPC - H(6)

        ' Each badge block uses rows counted from Rw: the label on Rw, the value circle spanning
        ' Rw+1 and Rw+2, the INJ label on Rw+3 and the injured circle from Rw+4.
        Rw = 4
        AddGridTB(glSeasonW.g_OtherStuff, "OL RUN", glGlobal.fBrush, Rw, 0, "CB", 18, 1, 1)
        AddOLDCircle(H(1), Rw + 1, 0, 2, iT, False)
        If Hurt(1) > 0 Then
            AddGridTB(glSeasonW.g_OtherStuff, "INJ", glGlobal.fBrush, Rw + 3, 0, "CB", 18, 1, 1)
            AddOLDCircle(Hurt(1), Rw + 4, 0, 2, iT, True)
        End If

        Rw = 4
        AddGridTB(glSeasonW.g_OtherStuff, "OL PASS", glGlobal.fBrush, Rw, 6, "CB", 18, 1, 1)
        AddOLDCircle(H(2), Rw + 1, 6, 2, iT, False)
        If Hurt(2) > 0 Then
            AddGridTB(glSeasonW.g_OtherStuff, "INJ", glGlobal.fBrush, Rw + 3, 6, "CB", 18, 1, 1)
            AddOLDCircle(Hurt(2), Rw + 4, 6, 2, iT, True)
        End If

        Rw = 19
        AddGridTB(glSeasonW.g_OtherStuff, "DEF RUN", glGlobal.fBrush, Rw, 0, "CB", 18, 1, 1)
        AddOLDCircle(H(3), Rw + 1, 0, 2, iT, False)
        If Hurt(3) > 0 Then
            AddGridTB(glSeasonW.g_OtherStuff, "INJ", glGlobal.fBrush, Rw + 3, 0, "CB", 18, 1, 1)
            AddOLDCircle(Hurt(3), Rw + 4, 0, 2, iT, True)
        End If

        Rw = 29
        AddGridTB(glSeasonW.g_OtherStuff, "DEF PC", glGlobal.fBrush, Rw, 0, "CB", 18, 1, 1)
        AddOLDCircle(H(4), Rw + 1, 0, 2, iT, False)
        If Hurt(4) > 0 Then
            AddGridTB(glSeasonW.g_OtherStuff, "INJ", glGlobal.fBrush, Rw + 3, 0, "CB", 18, 1, 1)
            AddOLDCircle(Hurt(4), Rw + 4, 0, 2, iT, True)
        End If

        Rw = 34
        AddGridTB(glSeasonW.g_OtherStuff, "DEF LPC", glGlobal.fBrush, Rw, 6, "CB", 18, 1, 1)
        AddOLDCircle(H(6), Rw + 1, 6, 2, iT, False)
        If Hurt(6) > 0 Then
            AddGridTB(glSeasonW.g_OtherStuff, "INJ", glGlobal.fBrush, Rw + 3, 6, "CB", 18, 1, 1)
            AddOLDCircle(Hurt(6), Rw + 4, 6, 2, iT, True)
        End If


        '--------------SACKS AND INTS
        Dim p As c_PlayerStats
        ' AddD yields 0 for categories 5 and 7, so they are summed here instead. The loop covers
        ' every healthy roster player from index 1, starters or not, whose KeyPos(7) or KeyPos(5)
        ' equals exactly 1.
        For I = 1 To CurG.Players(iT).Players.Count - 1
            p = CurG.Players(iT).Players(I)
            If p.InjNew_Inj = False Then
                If p.Def.KeyPos(7) = 1 Then
                    H(7) += p.Def.IntDef
                End If
                If p.Def.KeyPos(5) = 1 Then
                    H(5) += p.Def.SackDef
                End If
            End If
            p = Nothing
        Next I

        Hurt(5) = glTeamDB(CurG.Teams(iT).ID).DefSack - H(5)
        Hurt(7) = glTeamDB(CurG.Teams(iT).ID).DefInt - H(7)

        Rw = 15
        AddGridTB(glSeasonW.g_OtherStuff, "DEF SACK", glGlobal.fBrush, Rw, 6, "CB", 18, 1, 1)
        AddOLDCircle(H(5), Rw + 1, 6, 2, iT, False)
        If Hurt(5) > 0 Then
            AddGridTB(glSeasonW.g_OtherStuff, "INJ", glGlobal.fBrush, Rw + 3, 6, "CB", 18, 1, 1)
            AddOLDCircle(Hurt(5), Rw + 4, 6, 2, iT, True)
        End If

        ' Rw becomes 22, which puts the interception block in column 6 below the sack block that
        ' starts on row 15.
        Rw = Rw + 7
        AddGridTB(glSeasonW.g_OtherStuff, "DEF INT", glGlobal.fBrush, Rw, 6, "CB", 18, 1, 1)
        AddOLDCircle(H(7), Rw + 1, 6, 2, iT, False)
        If Hurt(7) > 0 Then
            AddGridTB(glSeasonW.g_OtherStuff, "INJ", glGlobal.fBrush, Rw + 3, 6, "CB", 18, 1, 1)
            AddOLDCircle(Hurt(7), Rw + 4, 6, 2, iT, True)
        End If

        CurG = Nothing

        ' The panels swap only after the whole view has been built.
        glSeasonW.bdr_playcall.Visibility = Visibility.Collapsed
        glSeasonW.bdr_OtherStuff.Visibility = Visibility.Visible

    End Sub
    ''' <summary>
    ''' Draws one numeric badge on g_OtherStuff at iRow and iCol, spanning iRowSpan rows. Its size
    ''' follows the window height rather than the row: one fortieth of ActualHeight times 1.8, or
    ''' times 1.4 for an injured badge. At 800 pixels that gives 36 or 28 pixels, and because width
    ''' equals height, the radius-18 corners make the 36-pixel badge round. Injured badges use the
    ''' skin's foreground and red colours, and other badges use the brushes for the team id that
    ''' glGA holds for iT.
    ''' </summary>
    Sub AddOLDCircle(ByVal iPV As Integer, ByVal iRow As Integer, ByVal iCol As Integer, ByVal iRowSpan As Integer, iT As Integer, bInj As Boolean)
        Dim B As New Border
        Grid.SetRow(B, iRow)
        Grid.SetColumn(B, iCol)
        Grid.SetRowSpan(B, iRowSpan)
        glSeasonW.g_OtherStuff.Children.Add(B)

        Dim T As New TextBlock
        With B
            .CornerRadius = New CornerRadius(18)
            .Height = ((glSeasonW.ActualHeight / 40) * 1.8)
            If bInj = True Then .Height = ((glSeasonW.ActualHeight / 40) * 1.4)
            .Width = .Height
            .BorderThickness = New Thickness(GetThickness(2))
            If bInj = True Then
                .BorderBrush = New SolidColorBrush(glSkin.Fore)
                .Background = New SolidColorBrush(glSkin.Red)
            Else
                .BorderBrush = GetTeamBrushH(glGA(glGlobal.RTSGame).TeamID(iT), iT)
                .Background = GetTeamBrushB(glGA(glGlobal.RTSGame).TeamID(iT), iT)
            End If
            .Child = T
        End With

        With T
            If bInj = True Then
                .Foreground = New SolidColorBrush(glSkin.Fore)
            Else
                .Foreground = GetTeamBrushF(glGA(glGlobal.RTSGame).TeamID(iT), iT)
            End If
            .TextAlignment = TextAlignment.Center
            .HorizontalAlignment = HorizontalAlignment.Center
            .VerticalAlignment = VerticalAlignment.Center
            .FontSize = GetFontSize(20, False)
            If bInj = True Then .FontSize = GetFontSize(20, False)
            .FontWeight = FontWeights.Bold
            .Text = Format(iPV)
        End With
    End Sub
    ''' <summary>
    ''' Builds one player card in grid gB at iRow and iCol, spanning 7 rows. iWhich picks the stats
    ''' shown: 1 shows RunOff and PROff with stars from Star(0); 2 shows RunDef and SackDef; 3 shows
    ''' RunDef, PCDef and SackDef; 4 shows PCDef and LPCDef. Cases 2 to 4 take their stars from
    ''' Star(1). Any other value leaves the stat line empty and adds no stars.
    ''' </summary>
    Sub ShowOLDPlayer(ByVal gB As Grid, ByVal iT As Integer, ByVal ID As Integer, ByVal iRow As Integer, ByVal iCol As Integer, ByVal iWhich As Integer)
        Dim CurG As c_Game = glGame(glGlobal.RTSGame)

        Dim Name As String = fGetNameP(CurG.Players(iT).Players(ID).UID)
        Dim H(1) As Integer
        Dim IsHurt As Boolean = CurG.Players(iT).Players(ID).InjNew_Inj ' hurt = True, else false.

        Dim UID As Integer = CurG.Players(iT).Players(ID).UID
        Dim PG As String = fGetPPic(UID, glGA(glGlobal.RTSGame).TeamID(iT))
        Dim s As String = fGetPosStringD(CurG.Players(iT).Players(ID).DefID)
        '------------------------------------------------------
        Select Case iWhich
            Case 1 : H(0) = CurG.Players(iT).Players(ID).Def.RunOff : H(1) = CurG.Players(iT).Players(ID).Def.PROff
                ' A star value of 1 appends one asterisk and 2 appends two. A trailing asterisk
                ' later switches the position text to the highlight brush.
                If CurG.Players(iT).Players(ID).Def.Star(0) = 1 Then s &= "*"
                If CurG.Players(iT).Players(ID).Def.Star(0) = 2 Then s &= "**"
            Case 2 : H(0) = CurG.Players(iT).Players(ID).Def.RunDef : H(1) = 0
                If CurG.Players(iT).Players(ID).Def.Star(1) = 1 Then s &= "*"
                If CurG.Players(iT).Players(ID).Def.Star(1) = 2 Then s &= "**"
            Case 3 : H(0) = CurG.Players(iT).Players(ID).Def.RunDef : H(1) = CurG.Players(iT).Players(ID).Def.PCDef
                If CurG.Players(iT).Players(ID).Def.Star(1) = 1 Then s &= "*"
                If CurG.Players(iT).Players(ID).Def.Star(1) = 2 Then s &= "**"
            Case 4 : H(0) = CurG.Players(iT).Players(ID).Def.PCDef : H(1) = CurG.Players(iT).Players(ID).Def.LPCDef
                If CurG.Players(iT).Players(ID).Def.Star(1) = 1 Then s &= "*"
                If CurG.Players(iT).Players(ID).Def.Star(1) = 2 Then s &= "**"
        End Select
        '------------------------------------------------------
        Dim b As New Border
        ' Card width is one fifteenth of the window width, for example 100 pixels in a 1500-pixel
        ' window, whatever the column width.
        b.Width = glSeasonW.ActualWidth / 2 / 7.5
        b.HorizontalAlignment = HorizontalAlignment.Center
        b.BorderBrush = glGlobal.fBrush
        b.Margin = New Thickness(GetThickness(0))
        b.SnapsToDevicePixels = True
        b.BorderThickness = New Thickness(GetThickness(2))
        b.CornerRadius = New CornerRadius(GetThickness(5))
        Grid.SetRow(b, iRow)

        Grid.SetRowSpan(b, 7)
        Grid.SetColumn(b, iCol)


        If IsHurt = True Then
            ' An injured player's card stays in place but is drawn at 40 percent opacity.
            b.Opacity = 0.4
        End If

        gB.Children.Add(b)

        Dim pg1 As New Grid
        'CENTER STACK PANEL IN THE BORDER-----------------------------
        pg1.Margin = New Thickness(0)
        ' The inner grid has 8 rows: the name in rows 0 and 1, the picture in rows 2 to 5 when a
        ' path exists, the position in row 6 and the stats in row 7.
        SetGrid(pg1, 8, 1, 0, "1")

        b.Child = pg1

        pg1.HorizontalAlignment = HorizontalAlignment.Stretch
        'NAME---------------------
        AddGridTB(pg1, Name, glGlobal.fBrush, 0, 0, "CW", 15, 2, 1)
        'PIC----------------------------------------------
        If PG <> "" Then
            AddGridImage(pg1, PG, 2, 0, 4, 1, 0, 0)
        End If
        '----POSITION
        If Right(s, 1) = "*" Then
            AddGridTB(pg1, s, glGlobal.hbrush, 6, 0, "CBW", 16, 1, 1)
        Else
            AddGridTB(pg1, s, glGlobal.fBrush, 6, 0, "CBW", 16, 1, 1)
        End If

        Dim TempS As String = ""
        Select Case iWhich
            Case 1 : TempS = Format(H(0)) & "r / " & Format(H(1)) & "p"
            ' Case 2 ignores H(1) and formats sacks straight from the record, for example "7r /
            ' 3s".
            Case 2 : TempS = Format(H(0)) & "r / " & Format(CurG.Players(iT).Players(ID).Def.SackDef) & "s"
            Case 3 : TempS = Format(H(0)) & " / " & Format(H(1)) & " / " & Format(CurG.Players(iT).Players(ID).Def.SackDef) & "s"
            Case 4 : TempS = Format(H(0)) & "p / " & Format(H(1)) & "lp"
        End Select

        AddGridTB(pg1, TempS, glGlobal.fBrush, 7, 0, "CW", 16, 1, 1)

        CurG = Nothing

    End Sub
End Module
