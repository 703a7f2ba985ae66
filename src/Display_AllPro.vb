' Builds the season's all-star teams and shows them. SetAllPro fills glAllProDB(slot, conference)
' for every conference index, with index 0 as the league-wide team. For each one it picks
' offensive linemen, backs, receivers, defenders and special-teams players, ranked by season MVP
' ratings. While one conference is being filled, PutO/PutD record each pick in mUIDO/mUIDD, and
' fFindO/fFindD check those lists so a player cannot take two offensive or two defensive places on
' the same team. fAllInConf limits candidates to one conference when only league-wide ratings are
' read. DisplayAllPro reruns SetAllPro every time, then draws one bordered grid per conference
' from the array.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

Module Display_AllPro
    ''' <summary>
    ''' Conference range set by AllPro_View, or reset by DisplayAllPro(True). It is clamped to the
    ''' last conference index.
    ''' </summary>
    Dim mStart As Integer = 0
    Dim mStop As Integer = 0

    ''' <summary>
    ''' Offensive UIDs already placed on the team being built, in slots 1-14, where 0 means empty.
    ''' SetAllPro re-dimensions this list for each conference, so the no-duplicate rule only applies
    ''' within one conference.
    ''' </summary>
    Private mUIDO() As Integer
    Private mFull As Integer
    ''' <summary>
    ''' Defensive counterpart of mUIDO, with slots 1-12 and 0 meaning empty. It is cleared for each
    ''' conference in the same way.
    ''' </summary>
    Private mUIDD() As Integer
    Private mUIDS() As Integer
    ''' <summary>
    ''' First index is the slot and second is the conference. Slots 1-3 hold the standout picks, 4-8
    ''' the offensive line, 9-17 QB, RBs, WRs and TEs, 18-21 the defensive line, 22-25 linebackers,
    ''' 26-29 defensive backs and 30-33 K, P, KR and PR. Row 0 is never filled.
    ''' </summary>
    Private glAllProDB(,) As c_AllPro

    ''' <summary>
    ''' Writes sP into the first zero slot of 1-14. If every slot is taken, the UID is dropped
    ''' without notice. There is no duplicate check, and PutO(0) only rewrites a zero, so the list
    ''' is unchanged. SetAllPro places at most 5 linemen + 1 QB + 3 RB + 3 WR + 2 TE = 14, which
    ''' exactly fills the list.
    ''' </summary>
    Public Sub PutO(ByVal sP As Integer)
        For X As Integer = 1 To 14
            If mUIDO(X) = 0 Then
                mUIDO(X) = sP
                Exit For
            End If
        Next
    End Sub
    ''' <summary>
    ''' Same first-empty-slot rule over 12 slots. SetAllPro puts at most 4 linemen + 4 linebackers +
    ''' 4 backs = 12 through here.
    ''' </summary>
    Public Sub PutD(ByVal sP As Integer)
        For X As Integer = 1 To 12
            If mUIDD(X) = 0 Then
                mUIDD(X) = sP
                Exit For
            End If
        Next
    End Sub
    ''' <summary>
    ''' Linear search of slots 1-14. Empty slots hold 0, so a call with sP = 0 returns True whenever
    ''' the list is not yet full.
    ''' </summary>
    Public Function fFindO(ByVal sP As Integer) As Boolean
        fFindO = False
        For X As Integer = 1 To 14
            If mUIDO(X) = sP Then
                fFindO = True
                Exit For
            End If
        Next
    End Function
    ''' <summary>
    ''' Linear search of slots 1-12, with the same zero behaviour as fFindO.
    ''' </summary>
    Public Function fFindD(ByVal sP As Integer) As Boolean
        fFindD = False
        For X As Integer = 1 To 12
            If mUIDD(X) = sP Then
                fFindD = True
                Exit For
            End If
        Next
    End Function


    ''' <summary>
    ''' Recomputes glAllProDB through SetAllPro, then rebuilds w_AllPro. Each conference gets a
    ''' bordered three-column grid with a title row, then the offense (MVP row plus 14 slots), the
    ''' defense (MVP row plus 12 slots) and 4 special-teams slots. The wait cursor stays on for the
    ''' whole rebuild and is cleared at the end.
    ''' </summary>
    Public Sub DisplayAllPro(Optional ByVal bStart As Boolean = False)
        Dim wp As WrapPanel

        ' Display AllPro Teams. Each Team in a Conference
        Mouse.OverrideCursor = Cursors.Wait

        ' Must run before any glAllProDB read below. It re-dimensions the array to the current
        ' conference count and creates every c_AllPro, so empty slots read UID 0 rather than
        ' Nothing.
        SetAllPro()

        Dim sP0 As New Point With {.X = 0, .Y = 0}      'Start Point and End Point for linear Gradient
        Dim sp1 As New Point With {.X = 1, .Y = 0}
        ' Every row is ActualHeight / iSize tall. For example, an 800-pixel window gives 20-pixel
        ' rows.
        Dim iSize As Integer = 40

        ' TEAM LOGO
        If glUserOpt.College Then
            ' The heading uses the season year from glGlobal. College mode only changes the
            ' wording.
            glSeasonW.lblAllProName.Content = glGlobal.Year & " All American Teams"
        Else
            glSeasonW.lblAllProName.Content = glGlobal.Year & " All Pro Teams"
        End If

        SetHeader(glSeasonW.bdrAllPro, True, glSeasonW.imgAllProLogo)
        glSeasonW.imgAllProLogo.Tag = "080207"
        glSeasonW.imgAllProLogo.Cursor = Cursors.Hand
        ' Clearing first makes each call replace the previous boxes instead of adding a second
        ' set.
        glSeasonW.w_AllPro.Children.Clear()

        ' bStart resets the range to indexes 0-2. Otherwise the values left by AllPro_View stay.
        ' The box loop below still runs over every conference from 0 to Count - 1, whatever the
        ' range holds.
        If bStart = True Then
            mStart = 0
            mStop = 2
        End If


        ' Clamps the stop index to the last conference. With glConfDB.Count = 2, a stop of 2
        ' becomes 1.
        If mStop > glConfDB.Count - 1 Then mStop = glConfDB.Count - 1

        wp = New WrapPanel

        ' The panel is 90% of the window width and is added to w_AllPro ahead of the conference
        ' boxes.
        wp = New WrapPanel With {.HorizontalAlignment = HorizontalAlignment.Left, .Orientation = Orientation.Horizontal, .Width = glSeasonW.ActualWidth * 0.9}
        glSeasonW.w_AllPro.Children.Add(wp)

        ' jj is both the conference index and the second glAllProDB index. jj = 0 is the
        ' league-wide team.
        For jj As Integer = 0 To glConfDB.Count - 1
            ' Each box gets its own new SolidColorBrush, so setting Opacity to 0.75 on the next
            ' line dims only this box's background.
            Dim OurBdr As New Border With {.VerticalAlignment = VerticalAlignment.Top, .Margin = New Thickness(GetThickness(2)), .Background = New SolidColorBrush(glSkin.Back_D), .BorderBrush = glGlobal.fBrush, .BorderThickness = New Thickness(GetThickness(1))}
            OurBdr.Background.Opacity = 0.75
            Dim OurGrid As New Grid With {.VerticalAlignment = VerticalAlignment.Top}

            ' SetGrid must leave at least three columns, because ColumnDefinitions(0) to (2) are
            ' resized next.
            SetGrid(OurGrid, 1, 3, glSeasonW.ActualHeight / iSize, "192")
            ' Columns split ActualWidth / 3.5 in the ratio 1:5:2 for position, name and team. A
            ' 1400-pixel window gives a 400 base, so the columns are 50, 250 and 100 pixels.
            OurGrid.ColumnDefinitions(0).Width = New GridLength(glSeasonW.ActualWidth / 3.5 * 1 / 8)
            OurGrid.ColumnDefinitions(1).Width = New GridLength(glSeasonW.ActualWidth / 3.5 * 5 / 8)
            OurGrid.ColumnDefinitions(2).Width = New GridLength(glSeasonW.ActualWidth / 3.5 * 2 / 8)

            OurGrid.Margin = New Thickness(GetThickness(2))
            OurBdr.Child = OurGrid

            ' Caps the box at ActualWidth / 3.2, which is 437.5 pixels for a 1400-pixel window, a
            ' little over the 400 the columns take.
            OurGrid.MaxWidth = glSeasonW.ActualWidth / 3.2

            ' ========= ADD GROUP NAME =================================
            Dim sText As String = ""
            ' Index 0 gets the league-wide title. Other indexes use the trimmed conference name,
            ' such as "All-East Team" for a conference named East.
            If jj = 0 Then
                If glUserOpt.College = True Then
                    sText = "All-American Team"
                Else
                    sText = "All-Pro Team"
                End If
            Else
                sText = "All-" & Trim(glConfDB(jj).Name) & " Team"
            End If
            AddGridTB(OurGrid, sText, glGlobal.hbrush, 0, 0, "LB", 18, 1, 5, "", "", 0, 0, 0)


            ' =================================================
            ' DISPLAY OFFENSE
            ' =================================================
            AddGridRow(OurGrid, glSeasonW.ActualHeight / iSize)
            ' AddGridRow appends one row, so Count - 1 is always the row just added. The same
            ' pattern repeats for every line of the box.
            Dim iRow As Integer = OurGrid.RowDefinitions.Count - 1
            AddGridTB(OurGrid, "Offense", glGlobal.hbrush, iRow, 1, "L", 16, 1, 5, "", "", 0, 0, 0)

            ' MVPI is declared inside the conference loop with no initial value, so VB keeps the
            ' value from the previous pass. It is only read when MVPMax > 0, which means it was
            ' set in this pass.
            Dim MVPMax As Integer = 0
            Dim MVPI As Integer
            Dim iUID As Integer

            ' ========= ADD MVP OFFENSE =================================
            For i As Integer = 1 To 14
                ' Offensive slots are i + 3, that is 4-17: linemen first in the order SetAllPro
                ' compacted them, then QB, three RBs, three WRs and two TEs. The highest
                ' SeasonO(0) wins. The strict > keeps the earlier slot on a tie, and a score of 0
                ' or less never wins.
                iUID = glAllProDB(i + 3, jj).UID
                If iUID > 0 Then
                    If glUIDDB(iUID).MVP.SeasonO(0) > MVPMax Then
                        MVPMax = glUIDDB(iUID).MVP.SeasonO(0)
                        MVPI = i
                    End If
                End If
            Next

            ' ADD OFFENSE MVP
            AddGridRow(OurGrid, glSeasonW.ActualHeight / iSize)
            iRow = OurGrid.RowDefinitions.Count - 1
            ' The MVP row has already been appended, so when no one scores above 0 it stays as a
            ' blank line.
            If MVPMax > 0 Then iUID = glAllProDB(MVPI + 3, jj).UID Else iUID = 0

            If iUID > 0 Then
                AddGridTB(OurGrid, "MVP", glGlobal.hbrush, iRow, 0, "C", 16, 1, 1, "", "", 0, 0, 0)
                ' The display name is cName, a space, sName and the fGetPYear suffix. Column 2
                ' then gets fGetTeamP for the same player.
                sText = Trim(glUIDDB(iUID).cName) & " " & Trim(glUIDDB(iUID).sName) & fGetPYear(iUID, False)
                ' In test mode the raw SeasonO(0) score is appended in parentheses, the figure the
                ' MVP choice above was based on.
                If glGlobal.Test Then sText = sText & " (" & Format(glUIDDB(iUID).MVP.SeasonO(0), "") & ")"
                AddGridTB(OurGrid, sText, glGlobal.hbrush, iRow, 1, "L", 16, 1, 1, "", "", 0, 0, 0)
                sText = fGetTeamP(iUID)
                AddGridTB(OurGrid, sText, glGlobal.hbrush, iRow, 2, "L", 16, 1, 1, "", "", 0, 0, 0)
            End If

            ' ADD REST OF OFFENSE
            For i As Integer = 1 To 14
                ' Every one of the 14 slots gets a row even when its UID is 0, so boxes keep a
                ' fixed number of offensive lines. The MVP also appears again in his own slot.
                AddGridRow(OurGrid, glSeasonW.ActualHeight / iSize)
                iRow = OurGrid.RowDefinitions.Count - 1
                iUID = glAllProDB(i + 3, jj).UID
                If iUID > 0 Then
                    AddGridTB(OurGrid, Trim(glAllProDB(i + 3, jj).pos), glGlobal.fBrush, iRow, 0, "C", 16, 1, 1, "", "", 0, 0, 0)
                    sText = Trim(glUIDDB(iUID).cName) & " " & Trim(glUIDDB(iUID).sName) & fGetPYear(iUID, False)
                    If glGlobal.Test Then sText = sText & " (" & Format(glUIDDB(iUID).MVP.SeasonO(0), "") & ")"
                    AddGridTB(OurGrid, sText, glGlobal.fBrush, iRow, 1, "L", 16, 1, 1, "", "", 0, 0, 0)
                    sText = fGetTeamP(iUID)
                    AddGridTB(OurGrid, sText, glGlobal.fBrush, iRow, 2, "L", 16, 1, 1, "", "", 0, 0, 0)
                End If
            Next


            ' =================================================
            ' DISPLAY DEFENSE
            ' =================================================

            AddGridRow(OurGrid, glSeasonW.ActualHeight / iSize)
            iRow = OurGrid.RowDefinitions.Count - 1
            AddGridTB(OurGrid, "Defense", glGlobal.hbrush, iRow, 1, "L", 16, 1, 5, "", "", 0, 0, 0)

            ' ========= ADD MVP DEFENSE =================================
            MVPMax = 0
            ' Defensive slots are i + 17, that is 18-29, judged on SeasonD(0) with the same
            ' strict-greater, first-slot-wins rule as the offense.
            For i As Integer = 1 To 12  'D
                iUID = glAllProDB(i + 17, jj).UID
                If iUID > 0 Then
                    If glUIDDB(iUID).MVP.SeasonD(0) > MVPMax Then
                        MVPMax = glUIDDB(iUID).MVP.SeasonD(0)
                        MVPI = i
                    End If
                End If
            Next


            ' ==================================================
            ' ADD DEFENSE MVP
            AddGridRow(OurGrid, glSeasonW.ActualHeight / iSize)
            iRow = OurGrid.RowDefinitions.Count - 1
            ' MVPMax was reset before the scan, so MVPI from the offense is never used here unless
            ' the defensive scan set it.
            If MVPMax > 0 Then iUID = glAllProDB(MVPI + 17, jj).UID Else iUID = 0

            If iUID > 0 Then
                AddGridTB(OurGrid, "MVP", glGlobal.hbrush, iRow, 0, "C", 16, 1, 1, "", "", 0, 0, 0)
                sText = Trim(glUIDDB(iUID).cName) & " " & Trim(glUIDDB(iUID).sName) & fGetPYear(iUID, False)
                If glGlobal.Test Then sText = sText & " (" & Format(glUIDDB(iUID).MVP.SeasonD(0), "") & ")"
                AddGridTB(OurGrid, sText, glGlobal.hbrush, iRow, 1, "L", 16, 1, 1, "", "", 0, 0, 0)
                sText = fGetTeamP(iUID)
                AddGridTB(OurGrid, sText, glGlobal.hbrush, iRow, 2, "L", 16, 1, 1, "", "", 0, 0, 0)
            End If

            ' ADD REST OF DEFENSE
            For i As Integer = 1 To 12
                ' One row per defensive slot, filled only when the slot holds a UID.
                OurGrid.RowDefinitions.Add(New RowDefinition)
                iRow = OurGrid.RowDefinitions.Count - 1
                iUID = glAllProDB(17 + i, jj).UID
                If iUID > 0 Then
                    AddGridTB(OurGrid, Trim(glAllProDB(i + 17, jj).pos), glGlobal.fBrush, iRow, 0, "C", 16, 1, 1, "", "", 0, 0, 0)
                    sText = Trim(glUIDDB(iUID).cName) & " " & Trim(glUIDDB(iUID).sName) & fGetPYear(iUID, False)

                    If glGlobal.Test Then sText = sText & " (" & Format(glUIDDB(iUID).MVP.SeasonD(0), "") & ")"
                    AddGridTB(OurGrid, sText, glGlobal.fBrush, iRow, 1, "L", 16, 1, 1, "", "", 0, 0, 0)
                    sText = fGetTeamP(iUID)
                    AddGridTB(OurGrid, sText, glGlobal.fBrush, iRow, 2, "L", 16, 1, 1, "", "", 0, 0, 0)
                End If
            Next

            ' =================================================
            ' DISPLAY SPECIAL TEAMS
            ' =================================================

            ' Display Special Teams
            AddGridRow(OurGrid, glSeasonW.ActualHeight / iSize)
            iRow = OurGrid.RowDefinitions.Count - 1
            AddGridTB(OurGrid, "Special Teams", glGlobal.hbrush, iRow, 1, "L", 16, 1, 5, "", "", 0, 0, 0)

            ' ADD REST OF special teams
            For k As Integer = 1 To 4
                AddGridRow(OurGrid, glSeasonW.ActualHeight / iSize)
                iRow = OurGrid.RowDefinitions.Count - 1
                ' Special-teams slots are 29 + k, that is 30-33, in the K, P, KR, PR order
                ' SetAllPro writes.
                iUID = glAllProDB(29 + k, jj).UID
                If iUID > 0 Then
                    AddGridTB(OurGrid, Trim(glAllProDB(k + 29, jj).pos), glGlobal.fBrush, iRow, 0, "C", 16, 1, 1, "", "", 0, 0, 0)
                    sText = Trim(glUIDDB(iUID).cName) & " " & Trim(glUIDDB(iUID).sName) & fGetPYear(iUID, False)

                    If glGlobal.Test Then
                        ' k follows the slot order, so each case appends the matching season
                        ' score. The punter (k = 2) gets no figure.
                        Select Case k
                            Case 1          ' Kicker
                                sText = sText & " (" & Format(glUIDDB(iUID).MVP.SeasonK(0), "") & ")"
                            Case 2
                            Case 3
                                sText = sText & " (" & Format(glUIDDB(iUID).MVP.SeasonKR(0), "") & ")"
                            Case 4
                                sText = sText & " (" & Format(glUIDDB(iUID).MVP.SeasonPR(0), "") & ")"
                        End Select
                    End If

                    AddGridTB(OurGrid, sText, glGlobal.fBrush, iRow, 1, "L", 16, 1, 1, "", "", 0, 0, 0)
                    sText = fGetTeamP(iUID)
                    AddGridTB(OurGrid, sText, glGlobal.fBrush, iRow, 2, "L", 16, 1, 1, "", "", 0, 0, 0)
                End If
            Next

            ' Boxes go straight into w_AllPro after the wrap panel, in conference index order.
            glSeasonW.w_AllPro.Children.Add(OurBdr)

        Next

        ' Clears the override so the normal cursor returns once every box is built.
        Mouse.OverrideCursor = Nothing

    End Sub
    ''' <summary>
    ''' Click handler. It reads a numeric Tag from the sender, picks a block of three conference
    ''' indexes and redraws. Tag 1 gives 1-3 and Tag 2 gives 4-6. With glConfDB.Count = 6 the stop
    ''' of 6 is clamped to 5. Val of a non-numeric Tag is 0, which gives mStart = -2.
    ''' </summary>
    Public Sub AllPro_View(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim swhich As Integer = Val(CType(sender, FrameworkElement).Tag)
        mStart = 1 + ((swhich - 1) * 3)
        mStop = mStart + 2
        If mStop > glConfDB.Count - 1 Then
            mStop = glConfDB.Count - 1
        End If

        ' Called without bStart, so the range just set is kept rather than reset to 0-2.
        DisplayAllPro()
    End Sub

    ''' <summary>
    ''' Returns True only when at least one of the player's first six stat-team slots is set and
    ''' every set slot's team has Conf equal to iConf. A player whose set slots include one team in
    ''' conference 2 and one in conference 3 fails for both.
    ''' </summary>
    Public Function fAllInConf(ByVal iUID As Integer, ByVal iConf As Integer) As Boolean
        Dim iTeam As Integer
        'Verify if all starters have starting as right CONFERENCE
        Dim bre As Boolean = True
        Dim bfound As Boolean = False

        ' StatTeamID marks a slot as used, and StatTeam gives the glTeamDB index checked. The
        ' first mismatch ends the scan.
        For x As Integer = 0 To 5
            If glUIDDB(iUID).StatTeamID(x) > 0 Then
                bfound = True
                iTeam = glUIDDB(iUID).StatTeam(x)
                If glTeamDB(iTeam).Conf <> iConf Then
                    bre = False
                    Exit For
                End If
            End If
        Next

        If bfound = False Then
            For i As Integer = 1 To glDefDB.Count - 1
                If glDefDB(i).UID = iUID Then
                    If glDefDB(i).Team > 0 Then
                        If glTeamDB(glDefDB(i).Team).Conf <> iConf Then
                            bre = False
                            Exit For
                        End If
                    End If
                End If
            Next
        End If

        ' A player with no stat-team slot returns False whatever the roster scan found. Such a
        ' player is therefore never a candidate for a conference team (CONF <> 0) when iConfMax >
        ' 2.
        If bfound = False Then bre = False

        fAllInConf = bre

    End Function

    ''' <summary>
    ''' For each conference index, fills glAllProDB in a fixed order: offensive line, QB, RB, WR,
    ''' TE, defensive line, linebackers, defensive backs, then K, P, KR and PR. Offensive and
    ''' defensive picks go through PutO/PutD right away, so later groups in the same pass skip
    ''' players already placed. UIDList and pRatingList are reshaped for each group. Ratings come
    ''' from glUIDDB MVP arrays, optionally scaled by a team factor.
    ''' </summary>
    Public Sub SetAllPro()
        'Fill in All Pro Array
        'Offense is of 14 players
        Dim strG() As String
        Dim strT As String
        Dim SPots As Integer
        Dim MVP As Single
        Dim iUID As Integer
        Dim i As Integer
        Dim iTemp As Integer
        Dim iCnt As Integer
        Dim k As Integer
        Dim iPos As Integer
        Dim x As Integer
        Dim Max As Integer
        Dim j As Integer
        Dim iLoop As Integer
        Dim iMax As Integer
        Dim TeamID As Integer

        ' Element (0) holds a UID and (1) the best score seen so far. As Integer arrays, they
        ' round Single scores when stored.
        Dim BestQB(1) As Integer
        Dim BestDE(1) As Integer

        ' SET UP TO FIND BEST QB GIVEN HE PLAYS FOR BEST CONFERENCE
        Dim HLOOP(1) As Integer

        Dim iConfMax As Integer
        ' The calculating message stays up until CloseDisplayMessage at the end of the sub.
        ShowDisplayMessage("All-Pro/American", "Calculating....", "")
        ' When iConfMax > 2 (four or more conference indexes), every rating is read from index 1
        ' of the Season arrays and filtered through fAllInConf for CONF <> 0. With three or fewer
        ' indexes, the per-conference value at index CONF is read directly.
        iConfMax = glConfDB.Count - 1

        ' Every slot gets a new c_AllPro, so slots no group fills keep UID 0 and the display can
        ' read them without a null check.
        ReDim glAllProDB(33, glConfDB.Count - 1)

        For j = 0 To 33
            For i = 0 To glConfDB.Count - 1
                glAllProDB(j, i) = New c_AllPro
            Next
        Next


        ' Recode for Offense

        For CONF As Integer = 0 To iConfMax

            '========================================================================
            ' COMPUTE OFFENSE
            ReDim mUIDO(14)     ' The UID of the Offensive Players
            ' Along with mUIDO on the line above, these re-dimensions clear the picked lists to
            ' zeros for every conference. A player can therefore sit on both the league-wide team
            ' (CONF 0) and his own conference's team.
            ReDim mUIDD(12)     ' The UID of the Defense Players
            ReDim mUIDS(4)      ' The UID of the Special Teams Players

            ' The standout trackers restart at zero for each conference, so slots 1-3 only reflect
            ' that conference's picks.
            HLOOP(0) = 0
            BestDE(0) = 0
            BestQB(0) = 0
            HLOOP(1) = 0
            BestDE(1) = 0
            BestQB(1) = 0


            ' ====================================================
            ' Offense
            ' ====================================================
            Dim UIDList(,) As Integer
            ' Holds up to 100000 candidates in column 0, filled from row 1. Row 0 is never used.
            ReDim UIDList(100000, 0)

            Dim pRatingList(,) As Integer
            ' Integer storage rounds each scaled MVP, so 41.6 is kept as 42. The sort and the line
            ' picks compare these rounded values.
            ReDim pRatingList(100000, 0)

            Dim offPosL() As Integer
            ReDim offPosL(1)

            ' xl counts candidates collected and is the last valid row of the three parallel
            ' lists.
            Dim xl As Integer = 0
            For i = 1 To glDefDB.Count - 1
                Dim found As Boolean = True
                ' A UID can appear on several glDefDB rows. This scan of the candidates gathered
                ' so far keeps each UID once. Here found = False means a duplicate.
                For k = 1 To xl
                    If UIDList(k, 0) = glDefDB(i).UID Then
                        found = False
                        Exit For
                    End If
                Next

                If found = True Then
                    iUID = glDefDB(i).UID
                    If iConfMax > 2 Then
                        MVP = glUIDDB(glDefDB(i).UID).MVP.SeasonOL(1)  'conf max >2 means all teams
                        ' Outside the league-wide team, a lineman whose stat teams are not all in
                        ' CONF gets -1 and is dropped by the test below.
                        If fAllInConf(iUID, CONF) = False And CONF <> 0 Then     ' Force Offensive lineman to come from the same conference (play against each other)
                            MVP = -1
                        End If
                    Else
                        MVP = glUIDDB(glDefDB(i).UID).MVP.SeasonOL(CONF)
                    End If


                    If MVP > -1 Then
                        Dim Factor As Single = 1

                        ' College scaling multiplies by SAGSOS / 80. For example, SAGSOS 60 gives
                        ' a factor of 0.75, so an MVP of 40 becomes 30. SAGSOS of 0 or less leaves
                        ' the factor at 1.
                        If glUserOpt.College = True And glUIDDB(glDefDB(i).UID).Team > 0 Then
                            TeamID = glUIDDB(glDefDB(i).UID).Team
                            If glTeamDB(TeamID).SAGSOS > 0 Then
                                Factor = glTeamDB(TeamID).SAGSOS / 80       'Number of teams in Alabama's Conference 
                            End If
                            MVP = MVP * Factor
                        End If


                        ' Only players with an offensive position code and a positive scaled score
                        ' are listed. ReDim Preserve grows offPosL one entry at a time to stay
                        ' parallel with the two fixed-size lists.
                        If glDefDB(i).Def.OffPos > 0 And MVP > 0 Then        'create Array of Ratings
                            xl += 1
                            ReDim Preserve offPosL(xl)
                            UIDList(xl, 0) = iUID
                            pRatingList(xl, 0) = MVP
                            offPosL(xl) = glDefDB(i).Def.OffPos
                        End If
                    End If
                End If
            Next

            ' Bubble sort into descending rating, swapping UID and position along with the rating
            ' so the three lists stay aligned. It stops after a pass with no swap. Equal ratings
            ' never swap, so they keep roster order.
            Do
                Dim fArrange As Boolean = True
                For i = 1 To xl - 1  'rearrange from best to worse
                    If pRatingList(i, 0) < pRatingList(i + 1, 0) Then
                        iTemp = pRatingList(i, 0)
                        pRatingList(i, 0) = pRatingList(i + 1, 0)
                        pRatingList(i + 1, 0) = iTemp
                        iTemp = UIDList(i, 0)
                        UIDList(i, 0) = UIDList(i + 1, 0)
                        UIDList(i + 1, 0) = iTemp
                        iTemp = offPosL(i)
                        offPosL(i) = offPosL(i + 1)
                        offPosL(i + 1) = iTemp
                        fArrange = False
                    End If
                Next
                If fArrange = True Then Exit Do
            Loop

            ' Rows 1-10 are line places: 1 center, 2-3 guards, 4-5 tackles, 6-10 general linemen.
            ' Column 1 holds the UID and column 2 the rating.
            Dim AllOffPlayers(10, 2) As Integer
            iCnt = 0
            For i = 1 To xl

                ' Walks the sorted list from the best player down and stops taking players after
                ' five picks. A player whose position group is full is skipped without counting.
                ' For example, the order T, T, T, G, C takes two tackles, skips the third, then
                ' takes the guard and the center.
                If fFindO(UIDList(i, 0)) = False And iCnt < 5 Then
                    ' Code 8 can only fill the center place. Codes 9-11 fill guard places, 12-14
                    ' tackle places, and 7 fills any of rows 6-10. A highly rated code-7 player
                    ' therefore counts toward the five ahead of a lower-rated center.
                    Select Case offPosL(i)          'determine position : make sure offensive line always remain the same
                        Case 8
                            If AllOffPlayers(1, 1) = 0 Then
                                iCnt += 1
                                AllOffPlayers(1, 1) = UIDList(i, 0)
                                AllOffPlayers(1, 2) = pRatingList(i, 0)
                                PutO(UIDList(i, 0))
                            End If
                        Case 9, 10, 11      ' Guards
                            For k = 2 To 3
                                If AllOffPlayers(k, 1) = 0 Then
                                    iCnt += 1
                                    AllOffPlayers(k, 1) = UIDList(i, 0)
                                    AllOffPlayers(k, 2) = pRatingList(i, 0)
                                    PutO(UIDList(i, 0))
                                    Exit For
                                End If
                            Next
                        Case 12, 13, 14     ' Tackles
                            For k = 4 To 5
                                If AllOffPlayers(k, 1) = 0 Then
                                    iCnt += 1
                                    AllOffPlayers(k, 1) = UIDList(i, 0)
                                    AllOffPlayers(k, 2) = pRatingList(i, 0)
                                    PutO(UIDList(i, 0))
                                    Exit For                                   ' <-- source of problem
                                End If
                            Next
                        Case 7
                            For k = 6 To 10
                                If AllOffPlayers(k, 1) = 0 Then
                                    iCnt += 1
                                    AllOffPlayers(k, 1) = UIDList(i, 0)
                                    AllOffPlayers(k, 2) = pRatingList(i, 0)
                                    PutO(UIDList(i, 0))
                                    Exit For
                                End If
                            Next
                    End Select
                End If
            Next

            ' Filled places are packed into consecutive slots starting at 4, skipping empty rows.
            ' If the center place is empty and G, G, T, T and one code-7 player were taken, slots
            ' 4-8 hold them in that order.
            SPots = 3
            For i = 1 To 10        ' this seem to include the TE

                If AllOffPlayers(i, 1) > 0 Then
                    SPots += 1

                    ' ====================================================================
                    ' ASSIGN OFF POS GROUP OFFENSIVE LINE
                    ' ====================================================================

                    glAllProDB(SPots, CONF).UID = AllOffPlayers(i, 1)

                    iUID = AllOffPlayers(i, 1)
                    ' The label comes from the source row, not the slot. Rows 6-10 are labelled
                    ' OL.
                    Select Case i
                        Case 1      ' Center
                            glAllProDB(SPots, CONF).pos = "C"
                        Case 2, 3      ' Guard
                            glAllProDB(SPots, CONF).pos = "G"
                        Case 4, 5      ' Tackle
                            glAllProDB(SPots, CONF).pos = "T"
                        Case Else
                            glAllProDB(SPots, CONF).pos = "OL"
                    End Select
                End If
            Next


            ' ====================================================================
            ' PROCESS QB
            ' ====================================================================

            ReDim UIDList(4, 3)             ' list of all starter players (UID)
            ' Along with UIDList on the line above, both lists now have rows 0-4 and columns 0-3,
            ' all zero. Row 1 is QB, row 2 RBs, row 3 WRs and row 4 TEs, and the column is the
            ' rank. They stay shared through the TE pass, so later groups see earlier picks.
            ReDim pRatingList(4, 3)         ' rating of each starter

            For i = 1 To glPlayersDB.Count - 1
                Dim bfound As Boolean = True
                ' Skips a player already held anywhere in the skill lists. Exit For only leaves
                ' the inner loop, but bfound stays False once set.
                For x = 0 To 3
                    For k = 0 To 4
                        If UIDList(k, x) = glPlayersDB(i).UID Then
                            bfound = False
                            Exit For
                        End If
                    Next
                Next

                If bfound = True Then
                    With glPlayersDB(i)
                        If .QB.IsQB = True And .RealStatsS(2) > 99 Then

                            ' Determine if starter can be on list depending if best is from the right conference
                            ' if Ncount = 1 then all teams are considered ; no conference
                            iUID = .UID
                            If iConfMax > 2 Then
                                MVP = glUIDDB(.UID).MVP.SeasonO(1)  'conf max >2 means all teams
                                If fAllInConf(iUID, CONF) = False And CONF <> 0 Then     ' Force Offensive lineman to come from the same conference (play against each other)
                                    MVP = -1
                                End If
                            Else
                                MVP = glUIDDB(.UID).MVP.SeasonO(CONF)
                            End If

                            If MVP > -1 Then

                                Dim Factor As Single = 1
                                If glUserOpt.College = True And glUIDDB(.UID).Team > 0 Then
                                    TeamID = glUIDDB(.UID).Team
                                    If glTeamDB(TeamID).SAGSOS > 0 Then
                                        Factor = glTeamDB(TeamID).SAGSOS / 80       'Number of teams in Alabama's Conference 
                                    End If
                                    MVP = MVP * Factor
                                End If

                                ' Keeps a single best QB not already on offense. Because of >=, a
                                ' later player with an equal rating replaces the earlier one. The
                                ' list starts at 0, so a candidate rated exactly 0 can still be
                                ' taken.
                                If fFindO(iUID) = False Then
                                    If MVP >= pRatingList(1, 1) Then
                                        pRatingList(1, 1) = MVP
                                        UIDList(1, 1) = iUID
                                    End If
                                End If
                            End If
                        End If
                    End With

                End If
            Next

            ' Marks the QB as placed before the RB pass, so fFindO keeps him out of later groups.
            ' PutO(0) when no QB qualified changes nothing.
            PutO(UIDList(1, 1))

            '==============================================
            ' PROCESS RB
            '==============================================
            For i = 1 To glPlayersDB.Count - 1
                Dim bfound As Boolean = True
                For x = 0 To 3
                    For k = 0 To 4
                        If UIDList(k, x) = glPlayersDB(i).UID Then
                            bfound = False
                            Exit For
                        End If
                    Next
                Next

                If bfound = True Then
                    With glPlayersDB(i)
                        If .RB.Pos > 0 Then

                            ' Determine if starter can be on list depending if best is from the right conference
                            ' if Ncount = 1 then all teams are considered ; no conference
                            iUID = .UID
                            If iConfMax > 2 Then
                                MVP = glUIDDB(.UID).MVP.SeasonO(1)  'conf max >2 means all teams
                                If fAllInConf(iUID, CONF) = False And CONF <> 0 Then     ' Force Offensive lineman to come from the same conference (play against each other)
                                    MVP = -1
                                End If
                            Else
                                MVP = glUIDDB(.UID).MVP.SeasonO(CONF)
                            End If

                            If MVP > -1 Then

                                Dim Factor As Single = 1
                                If glUserOpt.College = True And glUIDDB(.UID).Team > 0 Then
                                    TeamID = glUIDDB(.UID).Team
                                    If glTeamDB(TeamID).SAGSOS > 0 Then
                                        Factor = glTeamDB(TeamID).SAGSOS / 80       'Number of teams in Alabama's Conference 
                                    End If
                                    MVP = MVP * Factor
                                End If

                                ' Separate check that the player is not already one of the three
                                ' RB ranks.
                                Dim bIn As Boolean = True
                                For iLoop = 1 To 3
                                    If UIDList(2, iLoop) = iUID Then   'this player is already in as a starter do nothing
                                        bIn = False
                                    End If
                                Next
                                If fFindO(iUID) = False And bIn = True Then
                                    ' Insertion into three ranks, each shifting the lower ranks
                                    ' down. With ranks 50, 40, 30, a new 45 gives 50, 45, 40 and
                                    ' the 30 drops out.
                                    If MVP >= pRatingList(2, 1) Then
                                        pRatingList(2, 3) = pRatingList(2, 2)
                                        UIDList(2, 3) = UIDList(2, 2)
                                        pRatingList(2, 2) = pRatingList(2, 1)
                                        UIDList(2, 2) = UIDList(2, 1)
                                        pRatingList(2, 1) = MVP
                                        UIDList(2, 1) = iUID
                                    ElseIf MVP >= pRatingList(2, 2) Then
                                        pRatingList(2, 3) = pRatingList(2, 2)
                                        UIDList(2, 3) = UIDList(2, 2)
                                        pRatingList(2, 2) = MVP
                                        UIDList(2, 2) = iUID
                                    ElseIf MVP >= pRatingList(2, 3) Then       ' Have all 3 best RBs
                                        pRatingList(2, 3) = MVP
                                        UIDList(2, 3) = iUID
                                    End If
                                End If
                            End If
                        End If
                    End With
                End If
            Next

            ' All three ranks are marked. Any rank still 0 adds nothing.
            PutO(UIDList(2, 1))
            PutO(UIDList(2, 2))
            PutO(UIDList(2, 3))

            '==============================================
            ' PROCESS WR
            '==============================================

            For i = 1 To glPlayersDB.Count - 1
                Dim bfound As Boolean = True
                For x = 0 To 3
                    For k = 0 To 4
                        If UIDList(k, x) = glPlayersDB(i).UID Then
                            bfound = False
                            Exit For
                        End If
                    Next
                Next

                If bfound = True Then

                    With glPlayersDB(i)

                        ' The outer gate admits any receiver code. Only code 6 is ranked as a WR
                        ' below.
                        If .Rec.Pos > 0 Then
                            iUID = .UID

                            If iConfMax > 2 Then
                                MVP = glUIDDB(.UID).MVP.SeasonO(1)  'conf max >2 means all teams
                                If fAllInConf(iUID, CONF) = False And CONF <> 0 Then     ' Force Offensive lineman to come from the same conference (play against each other)
                                    MVP = -1
                                End If
                            Else
                                MVP = glUIDDB(.UID).MVP.SeasonO(CONF)
                            End If

                            If MVP > -1 Then

                                Dim Factor As Single = 1
                                If glUserOpt.College = True And glUIDDB(.UID).Team > 0 Then
                                    TeamID = glUIDDB(.UID).Team
                                    If glTeamDB(TeamID).SAGSOS > 0 Then
                                        Factor = glTeamDB(TeamID).SAGSOS / 80       'Number of teams in Alabama's Conference 
                                    End If
                                    MVP = MVP * Factor
                                End If

                                Dim bFin As Boolean = True
                                For x = 1 To 3
                                    If UIDList(3, x) = iUID Then bFin = False
                                Next

                                If fFindO(iUID) = False And bFin = True Then   'He is not found we want a WR

                                    ' Same three-rank insertion as the RBs. With ranks 60, 55, 0,
                                    ' a new 20 fills the third rank.
                                    If .Rec.Pos = 6 Then
                                        If MVP >= pRatingList(3, 1) Then
                                            pRatingList(3, 3) = pRatingList(3, 2)
                                            UIDList(3, 3) = UIDList(3, 2)
                                            pRatingList(3, 2) = pRatingList(3, 1)
                                            UIDList(3, 2) = UIDList(3, 1)
                                            pRatingList(3, 1) = MVP
                                            UIDList(3, 1) = iUID
                                        ElseIf MVP >= pRatingList(3, 2) Then
                                            pRatingList(3, 3) = pRatingList(3, 2)
                                            UIDList(3, 3) = UIDList(3, 2)
                                            pRatingList(3, 2) = MVP
                                            UIDList(3, 2) = iUID
                                        ElseIf MVP >= pRatingList(3, 3) Then    ' Sounds like we have 1 first and 2 seconds and we check on thirds
                                            pRatingList(3, 3) = MVP
                                            UIDList(3, 3) = iUID
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End With
                End If
            Next

            PutO(UIDList(3, 1))
            PutO(UIDList(3, 2))
            PutO(UIDList(3, 3))

            '==============================================
            ' PROCESS TE
            '==============================================

            For i = 1 To glPlayersDB.Count - 1
                Dim bfound As Boolean = True
                For x = 0 To 3
                    For k = 0 To 4
                        If UIDList(k, x) = glPlayersDB(i).UID Then
                            bfound = False
                            Exit For
                        End If
                    Next
                Next

                If bfound = True Then

                    With glPlayersDB(i)

                        If .Rec.Pos > 0 Then
                            iUID = .UID

                            If iConfMax > 2 Then
                                MVP = glUIDDB(.UID).MVP.SeasonO(1)  'conf max >2 means all teams
                                If fAllInConf(iUID, CONF) = False And CONF <> 0 Then     ' Force Offensive lineman to come from the same conference (play against each other)
                                    MVP = -1
                                End If
                            Else
                                MVP = glUIDDB(.UID).MVP.SeasonO(CONF)
                            End If

                            If MVP > -1 Then

                                Dim Factor As Single = 1
                                If glUserOpt.College = True And glUIDDB(.UID).Team > 0 Then
                                    TeamID = glUIDDB(.UID).Team
                                    If glTeamDB(TeamID).SAGSOS > 0 Then
                                        Factor = glTeamDB(TeamID).SAGSOS / 80       'Number of teams in Alabama's Conference 
                                    End If
                                    MVP = MVP * Factor
                                End If


                                Dim bFin As Boolean = True
                                For x = 1 To 2
                                    If UIDList(4, x) = iUID Then bFin = False
                                Next

                                If bFin = True And fFindO(iUID) = False Then

                                    ' Only receiver code 5 is ranked here, in two ranks. With
                                    ' ranks 30, 25, a new 28 gives 30, 28.
                                    If .Rec.Pos = 5 Then
                                        If MVP >= pRatingList(4, 1) Then
                                            pRatingList(4, 2) = pRatingList(4, 1)
                                            UIDList(4, 2) = UIDList(4, 1)
                                            pRatingList(4, 1) = MVP
                                            UIDList(4, 1) = iUID
                                        ElseIf MVP >= pRatingList(4, 2) Then
                                            pRatingList(4, 2) = MVP
                                            UIDList(4, 2) = iUID
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End With
                End If
            Next
            PutO(UIDList(4, 1))
            PutO(UIDList(4, 2))

            '==============================================
            '  Process all of the Offense Players have gathered at this point
            '==============================================
            strT = "QB*RB*RB*RB*WR*WR*WR*TE*TE"
            ' With the Y50 option, the nine skill labels become FL and End instead of WR and TE.
            ' The slots stay the same.
            If glSeasonOpt.Y50 = True Then strT = "QB*RB*RB*RB*FL*FL*FL*End*End"
            ' O Line at pos 4 to 13 and is already arranged..could be added at that time.
            Dim sNum As String = "112122233132334142"
            strG = Split(strT, "*")

            For i = 1 To 9
                ' For i = 3, Mid takes characters 5 and 6 ("22"), so slot 11 gets UIDList(2, 2),
                ' the second RB. Skill players therefore fill slots 9-17 in display order.
                glAllProDB(i + 8, CONF).UID = UIDList(Val(Mid(sNum, 1 + ((i - 1) * 2), 1)), Val(Mid(sNum, 2 + ((i - 1) * 2), 1)))
                iUID = glAllProDB(i + 8, CONF).UID
                If iUID > 0 Then
                    glAllProDB(i + 8, CONF).pos = strG(i - 1)
                    ' The standout trackers compare the unscaled season score. HLOOP and BestQB
                    ' start equal and are updated identically here, so after the offense both name
                    ' the same skill player.
                    If iConfMax > 2 Then

                        If glUIDDB(iUID).MVP.SeasonO(1) > HLOOP(1) Then
                            HLOOP(1) = glUIDDB(iUID).MVP.SeasonO(1)
                            HLOOP(0) = glAllProDB(i + 8, CONF).UID
                        End If

                        If glUIDDB(iUID).MVP.SeasonO(1) > BestQB(1) Then
                            BestQB(1) = glUIDDB(iUID).MVP.SeasonO(1)
                            BestQB(0) = glAllProDB(i + 8, CONF).UID
                        End If
                    Else
                        If glUIDDB(iUID).MVP.SeasonO(CONF) > HLOOP(1) Then
                            HLOOP(1) = glUIDDB(iUID).MVP.SeasonO(CONF)
                            HLOOP(0) = glAllProDB(i + 8, CONF).UID
                        End If

                        If glUIDDB(iUID).MVP.SeasonO(CONF) > BestQB(1) Then
                            BestQB(1) = glUIDDB(iUID).MVP.SeasonO(CONF)
                            BestQB(0) = glAllProDB(i + 8, CONF).UID
                        End If
                    End If
                End If
            Next

            '========================================================================
            ' COMPUTE DEFENSE
            '========================================================================
            ReDim UIDList(100000, 0)
            ' Along with UIDList on the line above, the candidate lists are cleared for the
            ' defensive line. offPosL now holds defensive position codes.
            ReDim pRatingList(100000, 0)
            ReDim offPosL(1)        ' Use as defense position list this time

            xl = 0
            ' Unlike the offensive line, duplicate roster rows are not removed here. fFindD still
            ' blocks a second pick of the same UID, because PutD runs at each pick.
            For i = 1 To glDefDB.Count - 1
                iUID = glDefDB(i).UID
                If iConfMax > 2 Then
                    MVP = glUIDDB(glDefDB(i).UID).MVP.SeasonD(1)  'conf max >2 means all teams
                    If fAllInConf(iUID, CONF) = False And CONF <> 0 Then     ' Force defense to come from the same conference (play against each other)
                        MVP = -1
                    End If
                Else
                    MVP = glUIDDB(glDefDB(i).UID).MVP.SeasonD(CONF)
                End If

                ' Scaling applies only to players with a team. College uses SAGSOS / 80 and other
                ' modes keep a factor of 1 for the line.
                Dim Factor As Single = 1
                If MVP > -1 Then
                    If glUIDDB(glDefDB(i).UID).Team > 0 Then
                        TeamID = glUIDDB(glDefDB(i).UID).Team
                        If glUserOpt.College = True Then
                            If glTeamDB(TeamID).SAGSOS > 0 Then
                                Factor = glTeamDB(TeamID).SAGSOS / 80
                            End If
                        Else
                            Factor = 1
                        End If
                        MVP = MVP * Factor
                    End If


                    ' Only codes 15-17 with a positive scaled score are collected.
                    If glDefDB(i).Def.DefPos > 14 And glDefDB(i).Def.DefPos < 18 And MVP > 0 Then
                        xl += 1
                        ReDim Preserve offPosL(xl)
                        UIDList(xl, 0) = iUID
                        pRatingList(xl, 0) = MVP
                        offPosL(xl) = glDefDB(i).Def.DefPos
                    End If
                End If
            Next


            Do
                Dim fArrange As Boolean = True
                For i = 1 To xl - 1  'rearrange from best to worse
                    If pRatingList(i, 0) < pRatingList(i + 1, 0) Then
                        iTemp = pRatingList(i, 0)
                        pRatingList(i, 0) = pRatingList(i + 1, 0)
                        pRatingList(i + 1, 0) = iTemp
                        iTemp = UIDList(i, 0)
                        UIDList(i, 0) = UIDList(i + 1, 0)
                        UIDList(i + 1, 0) = iTemp
                        iTemp = offPosL(i)
                        offPosL(i) = offPosL(i + 1)
                        offPosL(i + 1) = iTemp
                        fArrange = False
                    End If
                Next
                If fArrange = True Then Exit Do
            Loop


            ' Rows 1-2 are DE places, 3-4 DT, and 5-8 general linemen.
            ReDim AllOffPlayers(8, 2)
            iCnt = 0
            For i = 1 To xl

                ' Up to four picks in rating order. Code 16 fills rows 1-2, 17 fills rows 3-4 and
                ' 15 fills rows 5-8. A player whose group is full is skipped without counting.
                If fFindD(UIDList(i, 0)) = False And iCnt < 4 Then
                    Select Case offPosL(i)          'determine position
                        Case 16
                            For k = 1 To 2          'DE
                                If AllOffPlayers(k, 1) = 0 Then
                                    iCnt += 1
                                    AllOffPlayers(k, 1) = UIDList(i, 0)
                                    AllOffPlayers(k, 2) = pRatingList(i, 0)
                                    PutD(UIDList(i, 0))
                                    Exit For
                                End If
                            Next
                        Case 17
                            For k = 3 To 4
                                If AllOffPlayers(k, 1) = 0 Then
                                    iCnt += 1
                                    AllOffPlayers(k, 1) = UIDList(i, 0)
                                    AllOffPlayers(k, 2) = pRatingList(i, 0)
                                    PutD(UIDList(i, 0))
                                    Exit For                                   ' <-- source of problem
                                End If
                            Next
                        Case 15
                            For k = 5 To 8
                                If AllOffPlayers(k, 1) = 0 Then
                                    iCnt += 1
                                    AllOffPlayers(k, 1) = UIDList(i, 0)
                                    AllOffPlayers(k, 2) = pRatingList(i, 0)
                                    PutD(UIDList(i, 0))
                                    Exit For
                                End If
                            Next
                    End Select
                End If
            Next
            ' Packs the filled places into slots 18-21 and labels them DE, DT or DL by source row.
            SPots = 17
            For i = 1 To 8

                If AllOffPlayers(i, 1) > 0 Then
                    SPots += 1

                    ' ====================================================================
                    ' ASSIGN DEFENSIVE GROUP NAME
                    ' ====================================================================

                    glAllProDB(SPots, CONF).UID = AllOffPlayers(i, 1)
                    iUID = AllOffPlayers(i, 1)

                    Select Case i
                        Case 1, 2
                            glAllProDB(SPots, CONF).pos = "DE"
                        Case 3, 4
                            glAllProDB(SPots, CONF).pos = "DT"
                        Case Else
                            glAllProDB(SPots, CONF).pos = "DL"
                    End Select

                    ' BestDE follows the best unscaled defensive score. BestQB keeps comparing
                    ' defenders against the best offensive score already held, so it ends on the
                    ' best player of either side.
                    If iConfMax > 2 Then

                        If glUIDDB(iUID).MVP.SeasonD(1) > BestDE(1) Then
                            BestDE(1) = glUIDDB(iUID).MVP.SeasonD(1)
                            BestDE(0) = iUID
                        End If

                        If glUIDDB(iUID).MVP.SeasonD(1) > BestQB(1) Then
                            BestQB(1) = glUIDDB(iUID).MVP.SeasonD(1)
                            BestQB(0) = iUID
                        End If
                    Else
                        If glUIDDB(iUID).MVP.SeasonD(CONF) > BestDE(1) Then
                            BestDE(1) = glUIDDB(iUID).MVP.SeasonD(CONF)
                            BestDE(0) = iUID
                        End If

                        If glUIDDB(iUID).MVP.SeasonD(CONF) > BestQB(1) Then
                            BestQB(1) = glUIDDB(iUID).MVP.SeasonD(CONF)
                            BestQB(0) = iUID
                        End If
                    End If

                End If
            Next

            ' ************* SETUP LBS *****************************

            ReDim UIDList(1, 4)
            ' Row 1, columns 1-4, hold the four linebacker ranks.
            ReDim pRatingList(1, 4)

            For i = 1 To glDefDB.Count - 1
                iUID = glDefDB(i).UID
                ' How did Alabama gets a DE as All Pro LB
                If iConfMax > 2 Then
                    MVP = glUIDDB(glDefDB(i).UID).MVP.SeasonD(1)  'conf max >2 means all teams
                    If fAllInConf(iUID, CONF) = False And CONF <> 0 Then     ' Force defense to come from the same conference (play against each other)
                        MVP = -1
                    End If
                Else
                    MVP = glUIDDB(glDefDB(i).UID).MVP.SeasonD(CONF)
                End If

                If MVP > -1 Then

                    Dim Factor As Single = 1
                    ' Outside college mode the factor is the team's standings Pct, so a winning
                    ' record raises a linebacker's standing. If Pct were 0.5, a 40 would become
                    ' 20.
                    If glUIDDB(glDefDB(i).UID).Team > 0 Then
                        TeamID = glUIDDB(glDefDB(i).UID).Team
                        If glUserOpt.College = True Then
                            If glTeamDB(TeamID).SAGSOS > 0 Then
                                Factor = glTeamDB(TeamID).SAGSOS / 80
                            End If
                        Else
                            Factor = glStandingsDB(TeamID).Pct
                        End If
                        MVP = MVP * Factor
                    End If

                    ' Determine if starter can be on list depending if best is from the right conference
                    ' if Ncount = 1 then all teams are considered ; no conference

                    Dim bfound As Boolean = True
                    ' Keeps a player out if he already holds one of the four ranks.
                    For x = 1 To 4
                        If UIDList(1, x) = iUID Then bfound = False
                    Next

                    If bfound = True Then
                        If fFindD(iUID) = False Then
                            iPos = glDefDB(i).Def.DefPos
                            Select Case iPos
                                ' Codes 18-20 go into four ranks with the same shift-down
                                ' insertion used for RBs. A new 70 ahead of 80, 65, 60, 50 gives
                                ' 80, 70, 65, 60.
                                Case 18, 19, 20
                                    ' got an LB
                                    If MVP >= pRatingList(1, 1) Then
                                        pRatingList(1, 4) = pRatingList(1, 3)
                                        UIDList(1, 4) = UIDList(1, 3)
                                        pRatingList(1, 3) = pRatingList(1, 2)
                                        UIDList(1, 3) = UIDList(1, 2)
                                        pRatingList(1, 2) = pRatingList(1, 1)
                                        UIDList(1, 2) = UIDList(1, 1)
                                        pRatingList(1, 1) = MVP
                                        UIDList(1, 1) = iUID
                                    ElseIf MVP >= pRatingList(1, 2) Then
                                        pRatingList(1, 4) = pRatingList(1, 3)
                                        UIDList(1, 4) = UIDList(1, 3)
                                        pRatingList(1, 3) = pRatingList(1, 2)
                                        UIDList(1, 3) = UIDList(1, 2)
                                        pRatingList(1, 2) = MVP
                                        UIDList(1, 2) = iUID
                                    ElseIf MVP >= pRatingList(1, 3) Then
                                        pRatingList(1, 4) = pRatingList(1, 3)
                                        UIDList(1, 4) = UIDList(1, 3)
                                        pRatingList(1, 3) = MVP
                                        UIDList(1, 3) = iUID
                                    ElseIf MVP >= pRatingList(1, 4) Then
                                        pRatingList(1, 4) = MVP
                                        UIDList(1, 4) = iUID
                                    End If
                            End Select
                        End If
                    End If
                End If
            Next

            ' All four linebackers are marked before the backs are chosen, so none can also be
            ' picked as a defensive back.
            PutD(UIDList(1, 1))
            PutD(UIDList(1, 2))
            PutD(UIDList(1, 3))
            PutD(UIDList(1, 4))

            ' Pairs 11, 12, 13, 14 map slots 22-25 to linebacker ranks 1-4.
            sNum = "11121314"
            For i = 1 To 4

                ' Slots 22-25 are written even when a rank is empty, giving UID 0 with pos "LB".
                ' The display skips any slot whose UID is 0.
                glAllProDB(21 + i, CONF).UID = UIDList(Val(Mid(sNum, 1 + ((i - 1) * 2), 1)), Val(Mid(sNum, 2 + ((i - 1) * 2), 1)))
                iUID = glAllProDB(21 + i, CONF).UID
                glAllProDB(21 + i, CONF).pos = "LB"

                If iConfMax > 2 Then

                    If glUIDDB(iUID).MVP.SeasonD(1) > BestDE(1) Then
                        BestDE(1) = glUIDDB(iUID).MVP.SeasonD(1)
                        BestDE(0) = iUID
                    End If

                    If glUIDDB(iUID).MVP.SeasonD(1) > BestQB(1) Then
                        BestQB(1) = glUIDDB(iUID).MVP.SeasonD(1)
                        BestQB(0) = iUID
                    End If
                Else
                    If glUIDDB(iUID).MVP.SeasonD(CONF) > BestDE(1) Then
                        BestDE(1) = glUIDDB(iUID).MVP.SeasonD(CONF)
                        BestDE(0) = iUID
                    End If

                    If glUIDDB(iUID).MVP.SeasonD(CONF) > BestQB(1) Then
                        BestQB(1) = glUIDDB(iUID).MVP.SeasonD(CONF)
                        BestQB(0) = iUID
                    End If
                End If

            Next

            ' ************* SETUP DBS *****************************
            ReDim UIDList(100000, 0)
            ReDim pRatingList(100000, 0)
            ReDim offPosL(1)        ' Use as defense position list this time

            xl = 0
            For i = 1 To glDefDB.Count - 1
                iUID = glDefDB(i).UID
                If iConfMax > 2 Then
                    MVP = glUIDDB(glDefDB(i).UID).MVP.SeasonD(1)  'conf max >2 means all teams
                    If fAllInConf(iUID, CONF) = False And CONF <> 0 Then     ' Force defense to come from the same conference (play against each other)
                        MVP = -1
                    End If
                Else
                    MVP = glUIDDB(glDefDB(i).UID).MVP.SeasonD(CONF)
                End If

                If MVP > -1 Then

                    Dim Factor As Single = 1
                    If glUIDDB(glDefDB(i).UID).Team > 0 Then
                        TeamID = glUIDDB(glDefDB(i).UID).Team
                        If glUserOpt.College = True Then
                            If glTeamDB(TeamID).SAGSOS > 0 Then
                                Factor = glTeamDB(TeamID).SAGSOS / 80
                            End If
                        Else
                            Factor = glStandingsDB(TeamID).Pct
                        End If
                        MVP = MVP * Factor
                    End If

                    ' Codes 21-26 with a positive scaled score are collected for the defensive
                    ' backs.
                    If glDefDB(i).Def.DefPos > 20 And glDefDB(i).Def.DefPos < 27 And MVP > 0 Then
                        xl += 1
                        ReDim Preserve offPosL(xl)
                        UIDList(xl, 0) = iUID
                        pRatingList(xl, 0) = MVP
                        offPosL(xl) = glDefDB(i).Def.DefPos
                    End If
                End If
            Next


            Do
                Dim fArrange As Boolean = True
                For i = 1 To xl - 1  'rearrange from best to worse
                    If pRatingList(i, 0) < pRatingList(i + 1, 0) Then
                        iTemp = pRatingList(i, 0)
                        pRatingList(i, 0) = pRatingList(i + 1, 0)
                        pRatingList(i + 1, 0) = iTemp
                        iTemp = UIDList(i, 0)
                        UIDList(i, 0) = UIDList(i + 1, 0)
                        UIDList(i + 1, 0) = iTemp
                        iTemp = offPosL(i)
                        offPosL(i) = offPosL(i + 1)
                        offPosL(i + 1) = iTemp
                        fArrange = False
                    End If
                Next
                If fArrange = True Then Exit Do
            Loop


            ReDim AllOffPlayers(8, 2)
            iCnt = 0
            For i = 1 To xl

                If fFindD(UIDList(i, 0)) = False And iCnt < 4 Then
                    ' Codes 22-24 fill the two CB places and 25-27 the two safety places. Code 21
                    ' can take any of rows 5-8. Selection stops after four picks.
                    Select Case offPosL(i)          'determine position
                        Case 22, 23, 24     'CB
                            For k = 1 To 2
                                If AllOffPlayers(k, 1) = 0 Then
                                    iCnt += 1
                                    AllOffPlayers(k, 1) = UIDList(i, 0)
                                    AllOffPlayers(k, 2) = pRatingList(i, 0)
                                    PutD(UIDList(i, 0))
                                    Exit For
                                End If
                            Next
                        Case 25, 26, 27             ' Safety
                            For k = 3 To 4
                                If AllOffPlayers(k, 1) = 0 Then
                                    iCnt += 1
                                    AllOffPlayers(k, 1) = UIDList(i, 0)
                                    AllOffPlayers(k, 2) = pRatingList(i, 0)
                                    PutD(UIDList(i, 0))
                                    Exit For                                   ' <-- source of problem
                                End If
                            Next
                        Case 21
                            For k = 5 To 8              ' DB
                                If AllOffPlayers(k, 1) = 0 Then
                                    iCnt += 1
                                    AllOffPlayers(k, 1) = UIDList(i, 0)
                                    AllOffPlayers(k, 2) = pRatingList(i, 0)
                                    PutD(UIDList(i, 0))
                                    Exit For
                                End If
                            Next
                    End Select
                End If
            Next
            ' Packs the filled places into slots 26-29, labelled CB, S or DB.
            SPots = 25
            For i = 1 To 8

                If AllOffPlayers(i, 1) > 0 Then
                    SPots += 1

                    ' ====================================================================
                    ' ASSIGN DEFENSIVE GROUP NAME
                    ' ====================================================================

                    glAllProDB(SPots, CONF).UID = AllOffPlayers(i, 1)
                    iUID = AllOffPlayers(i, 1)

                    Select Case i
                        Case 1, 2
                            glAllProDB(SPots, CONF).pos = "CB"
                        Case 3, 4
                            glAllProDB(SPots, CONF).pos = "S"
                        Case Else
                            glAllProDB(SPots, CONF).pos = "DB"
                    End Select

                    If iConfMax > 2 Then

                        If glUIDDB(iUID).MVP.SeasonD(1) > BestDE(1) Then
                            BestDE(1) = glUIDDB(iUID).MVP.SeasonD(1)
                            BestDE(0) = iUID
                        End If

                        If glUIDDB(iUID).MVP.SeasonD(1) > BestQB(1) Then
                            BestQB(1) = glUIDDB(iUID).MVP.SeasonD(1)
                            BestQB(0) = iUID
                        End If
                    Else
                        If glUIDDB(iUID).MVP.SeasonD(CONF) > BestDE(1) Then
                            BestDE(1) = glUIDDB(iUID).MVP.SeasonD(CONF)
                            BestDE(0) = iUID
                        End If

                        If glUIDDB(iUID).MVP.SeasonD(CONF) > BestQB(1) Then
                            BestQB(1) = glUIDDB(iUID).MVP.SeasonD(CONF)
                            BestQB(0) = iUID
                        End If
                    End If

                End If
            Next

            ' ====================================================================
            ' ADD SPECIAL TEAMS
            ' ====================================================================

            ReDim UIDList(4, 1)
            ' Rows 1-4, column 1, hold the K, P, KR and PR picks. strG supplies the matching
            ' labels for slots 30-33.
            ReDim pRatingList(4, 1)
            strT = "K*P*KR*PR"
            strG = Split(strT, "*")

            ' Find most K attempt
            For i = 1 To glPlayersDB.Count - 1
                iUID = glPlayersDB(i).UID
                ' Any player with field-goal, extra-point or kickoff attempts is a kicker
                ' candidate. fFindO/fFindD are not consulted, so someone already on offense or
                ' defense can also be the kicker.
                If glPlayersDB(i).K.BaseFG_Att + glPlayersDB(i).K.BaseXP_Att + glPlayersDB(i).K.BaseKO_Att > 0 Then
                    If iConfMax > 2 Then
                        MVP = glUIDDB(glPlayersDB(i).UID).MVP.SeasonK(1)  'conf max >2 means all teams
                        If fAllInConf(iUID, CONF) = False And CONF <> 0 Then     ' Force defense to come from the same conference (play against each other)
                            MVP = -1
                        End If
                    Else
                        MVP = glUIDDB(glPlayersDB(i).UID).MVP.SeasonK(CONF)
                    End If

                    If MVP > -1 Then        ' IF Kicker is from the right conference
                        Dim Factor As Single = 1
                        If glUserOpt.College = True And glUIDDB(glPlayersDB(i).UID).Team > 0 Then
                            TeamID = glUIDDB(glPlayersDB(i).UID).Team
                            If glTeamDB(TeamID).SAGSOS > 0 Then
                                Factor = glTeamDB(TeamID).SAGSOS / 80       'Number of teams in Alabama's Conference 
                            End If
                            MVP = MVP * Factor
                        End If

                        ' Keeps the single best scaled kicker rating, with later equal ratings
                        ' replacing earlier ones.
                        If MVP >= pRatingList(1, 1) Then
                            pRatingList(1, 1) = MVP
                            UIDList(1, 1) = iUID
                        End If
                    End If
                End If
            Next

            ' Find most punts
            For i = 1 To glPlayersDB.Count - 1
                iUID = glPlayersDB(i).UID
                If glPlayersDB(i).P.BaseP_Att > 0 Then
                    ' Scans every stat row whose Data(0) is this punter's UID and whose team index
                    ' Data(1) is within glTeamDB. Each matching row is judged on its own.
                    For x = 1 To glPStats.Count - 1
                        If iUID = glPStats(x).Data(0) And glPStats(x).Data(1) <= glTeamDB.Count - 1 Then
                            MVP = 0
                            ' Max starts at 16 and is replaced by glTStatsO(1, team) when the row
                            ' has a team.
                            Max = 16
                            If glPStats(x).Data(1) > 0 Then Max = glTStatsO(1, glPStats(x).Data(1))

                            Dim bQ As Boolean = False
                            ' Qualifies when Data(68) / Max * 10 reaches 25. With Max 16, Data(68)
                            ' of 40 gives exactly 25 and qualifies, while 39 does not.
                            If Max > 0 Then bQ = glPStats(x).Data(68) / Max * 10 >= 25 'Qualified
                            If glPStats(x).Data(1) > 0 Then
                                ' Conference membership here comes from the stat row's team, not
                                ' from fAllInConf.
                                If CONF = 0 Or glTeamDB(glPStats(x).Data(1)).Conf = CONF Then
                                    ' In VB, True is -1, so -bQ is 1 when qualified and 0
                                    ' otherwise. A punter who does not qualify scores 0.
                                    MVP = glPStats(x).Data(108) * -bQ    ' Net Punt Avg.
                                    ' The punting score is written back into glUIDDB SeasonST, at
                                    ' index 1 or CONF by the same rule as the other ratings.
                                    If iConfMax > 2 Then      'no conference
                                        glUIDDB(glPStats(x).Data(0)).MVP.SeasonST(1) = MVP
                                    Else
                                        glUIDDB(glPStats(x).Data(0)).MVP.SeasonST(CONF) = MVP
                                    End If
                                    ' Because of >=, a qualified or even zero-rated punter can be
                                    ' taken, and a later row with an equal score wins.
                                    If MVP >= pRatingList(2, 1) Then
                                        pRatingList(2, 1) = MVP
                                        UIDList(2, 1) = iUID
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If
            Next

            ' Find most kick return...........This is tricky..not enuf info...we will see whats up here
            For i = 1 To glPlayersDB.Count - 1
                iUID = glPlayersDB(i).UID

                If glPlayersDB(i).KR.BaseKR_Att > 0 Then

                    ' -99 marks a player as out. The later test needs MVP > -99 to keep him.
                    If iConfMax > 2 Then
                        MVP = glUIDDB(glPlayersDB(i).UID).MVP.SeasonKR(1)  'conf max >2 means all teams
                        If fAllInConf(iUID, CONF) = False And CONF <> 0 Then     ' Force defense to come from the same conference (play against each other)
                            MVP = -99
                        End If
                    Else
                        MVP = glUIDDB(glPlayersDB(i).UID).MVP.SeasonKR(CONF)
                        ' With three or fewer conference indexes the conference check still
                        ' applies here, unlike the offensive and defensive groups.
                        If fAllInConf(iUID, CONF) = False And CONF <> 0 Then     ' Force defense to come from the same conference (play against each other)
                            MVP = -99
                        End If
                    End If

                    ' A player with no stat row, or whose row has a zero Data(59), is dropped.
                    If glUIDDB(glPlayersDB(i).UID).StatID = 0 Then
                        MVP = -99
                    Else
                        iMax = glUIDDB(glPlayersDB(i).UID).StatID
                        If glPStats(iMax).Data(59) = 0 Then
                            MVP = -99
                        End If
                    End If

                    ' Combines the rating with the stat row. A SeasonKR of 3.5 and Data(60) of 20
                    ' give 3.5 * 10 + 20 = 55 before college scaling.
                    If MVP > -99 And iMax > 0 Then
                        MVP = MVP * 10 + glPStats(iMax).Data(60)
                    End If

                    If MVP > -99 Then
                        Dim Factor As Single = 1
                        If glUserOpt.College = True And glUIDDB(glPlayersDB(i).UID).Team > 0 Then
                            TeamID = glUIDDB(glPlayersDB(i).UID).Team
                            If glTeamDB(TeamID).SAGSOS > 0 Then
                                Factor = glTeamDB(TeamID).SAGSOS / 80       'Number of teams in Alabama's Conference 
                            End If
                            MVP = MVP * Factor
                        End If

                        If MVP >= pRatingList(3, 1) Then
                            pRatingList(3, 1) = MVP
                            UIDList(3, 1) = iUID
                        End If
                    End If
                End If
            Next

            '' Find most punts returned
            For i = 1 To glPlayersDB.Count - 1
                iUID = glPlayersDB(i).UID

                If glPlayersDB(i).PR.BasePR_Att > 0 Then

                    If iConfMax > 2 Then
                        MVP = glUIDDB(glPlayersDB(i).UID).MVP.SeasonPR(1)  'conf max >2 means all teams
                        If fAllInConf(iUID, CONF) = False And CONF <> 0 Then     ' Force defense to come from the same conference (play against each other)
                            MVP = -99
                        End If
                    Else
                        MVP = glUIDDB(glPlayersDB(i).UID).MVP.SeasonPR(CONF)
                        If fAllInConf(iUID, CONF) = False And CONF <> 0 Then     ' Force defense to come from the same conference (play against each other)
                            MVP = -99
                        End If
                    End If

                    ' Same drop rule as the kick returners, using Data(63).
                    If glUIDDB(glPlayersDB(i).UID).StatID = 0 Then
                        MVP = -99
                    Else
                        iMax = glUIDDB(glPlayersDB(i).UID).StatID
                        If glPStats(iMax).Data(63) = 0 Then
                            MVP = -99
                        End If
                    End If


                    If MVP > -99 And iMax > 0 Then
                        ' As with kick returns, ten times the rating plus Data(64). For example, 4
                        ' and 12 give 52.
                        MVP = MVP * 10 + glPStats(iMax).Data(64)
                    End If

                    If MVP > -99 Then
                        Dim Factor As Single = 1
                        If glUserOpt.College = True And glUIDDB(glPlayersDB(i).UID).Team > 0 Then
                            TeamID = glUIDDB(glPlayersDB(i).UID).Team
                            If glTeamDB(TeamID).SAGSOS > 0 Then
                                Factor = glTeamDB(TeamID).SAGSOS / 80       'Number of teams in Alabama's Conference 
                            End If
                            MVP = MVP * Factor
                        End If

                        If MVP >= pRatingList(4, 1) Then
                            pRatingList(4, 1) = MVP
                            UIDList(4, 1) = iUID
                        End If
                    End If
                End If
            Next

            ' Pairs 11, 21, 31, 41 take the single pick from each row, so slots 30-33 get K, P, KR
            ' and PR in the order of strG.
            sNum = "11213141"
            For i = 1 To 4

                glAllProDB(i + 29, CONF).UID = UIDList(Val(Mid(sNum, 1 + ((i - 1) * 2), 1)), Val(Mid(sNum, 2 + ((i - 1) * 2), 1)))
                glAllProDB(i + 29, CONF).pos = strG(i - 1)
            Next
            ' Slot 1 is the best unscaled score of either side, slot 2 the best skill player and
            ' slot 3 the best defender. Linemen are not counted for these, and DisplayAllPro does
            ' not read these three slots.
            glAllProDB(1, CONF).UID = BestQB(0)
            glAllProDB(2, CONF).UID = HLOOP(0)
            glAllProDB(3, CONF).UID = BestDE(0)
        Next CONF

        ' Closes the message opened at the start, after every conference has been filled.
        CloseDisplayMessage()

    End Sub

End Module
