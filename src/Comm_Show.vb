''' <summary>
''' Turns commentary templates into finished play-by-play lines for the current game,
''' glGame(glGlobal.RTSGame). ShowComm finds a run of glCommD entries by file and section and
''' derives a styling code from the section name. It hands each entry to ActuallyShowComm, which
''' replaces *TOKEN* placeholders using the name, coach, yardage and field-position helpers here.
''' The finished text goes both to the game's Comm list and to glGA's FilmComm list. fGetDef and
''' fGetCommSacker write their chosen players back into .Play, so later tokens in the same play
''' reuse them instead of drawing again.
''' </summary>
Module Comm_Show

    ''' <summary>
    ''' Shows one commentary item. sFileName is a folder-and-file key split on the backslash, and
    ''' sSection names the entry; GetCommIndex turns the pair into a starting index in glCommD.
    ''' sMisc fills *MISC*, and sQB or sWR point the running-back tokens at the quarterback or
    ''' receiver. The code j computed below goes to ActuallyShowComm as sPen and there becomes the
    ''' line colour.
    ''' </summary>
    Public Sub ShowComm(ByVal sFileName As String, ByVal sSection As String, Optional ByVal sMisc As String = "", Optional ByVal sQB As Boolean = False, Optional ByVal sWR As Boolean = False)
        Dim j As Integer
        Dim sStore As String, id As Integer
        With glGame(glGlobal.RTSGame)
            ' Commentary is skipped only when the game's ShowComm flag is off and there is either
            ' no game film to record or a preview is running. With film on and no preview, the
            ' text is still built so that it can go into FilmComm.
            If .ShowComm = False And (glSeasonOpt.GameFilm = False Or glGlobal.Preview) Then Exit Sub

            ' GetCoach may append "-Coach" to sSection by reference, so it must run before the
            ' lookup and before the section tests below, which include "4thDown-Coach" and the
            ' "-Coach" forced-timeout names.
            GetCoach(sSection)
            Dim tFileName() As String = Split(sFileName, "\")
            ' tFileName(0) is the part before the backslash and tFileName(1) the part after it;
            ' GetCommIndex returns 0 when the triple matches nothing.
            id = GetCommIndex(tFileName(0), tFileName(1), sSection)
            ' A missing entry is reported through CommError, but the sub carries on and reads
            ' glCommD from index 0.
            If id = 0 Then
                CommError("Comm Error: " & tFileName(0) & ", " & tFileName(1) & "," & sSection)
            End If

            ' j is the styling code. Positive values are outcome colours (1 penalty, 2 stats or
            ' DD, 3 defence, 4 the listed END and clutch sections, 99 flag highlight). Negative
            ' values are -1 for fumbles, -2 for the listed D1, 4thDown and 3rd-down sections, -3
            ' for timeouts and -6 for safeties. The tests run in order, so the last one that
            ' matches decides.
            j = 0

            ' The file-based codes compare the whole sFileName as passed in, not the split parts.
            If sFileName = "Penalty" Then j = 1
            If sFileName = "Stats\Stats" Or sFileName = "DD" Then j = 2	'Offence Result
            If sFileName = "Defense\Defense" Then j = 3
            'these should be 1st down things but we want read out every time
            If sSection = "41END" Or sFileName = "Clutch\Clutch" Then j = 4

            ' Each of these sections forces 4, the same as the END and clutch test just above.
            If sSection = "41ENDGO" Then j = 4
            If sSection = "41ENDGOHOME" Then j = 4

            If sSection = "4ShortEND" Then j = 4
            If sSection = "4MediumEND" Then j = 4
            If sSection = "4LongEND" Then j = 4

            ' Flag gets 99, which ActuallyShowComm turns into the highlight colour -1.
            If sSection = "Flag" Then j = 99

            ' Fumble sections use -1, and ActuallyShowComm then adds .Play.FX to the return yards.
            ' Because j is reset to 0 after the first line, this applies to the first line of the
            ' run only.
            If sSection = "FumbLoss" Then j = -1
            If sSection = "FumbNoGain" Then j = -1
            If sSection = "FumbGain" Then j = -1
            ' These sections use -2, which ActuallyShowComm turns into colour -2. Like -1, it
            ' styles only the first line of the run.
            If sSection = "D1" Then j = -2
            If sSection = "D1Goal" Then j = -2
            If sSection = "4thDown-Coach" Then j = -2 ' Defense forced by not scoring on 4th down...

            If sSection = "4thDown" Then j = -2
            If sSection = "3rdShortJust" Then j = -2 ' Defense forced by not scoring on 3rd down
            If sSection = "3rdLong" Then j = -2 ' Defense forced by not scoring on 3rd down
            ' Timeout sections keep -3 on every line of the run. After the loop, SetFilmColor(-3)
            ' is called.
            If sSection = "TimeOut" Then j = -3
            If sSection = "TimeOut1st" Then j = -3
            If sSection = "TimeOut2nd" Then j = -3
            If sSection = "TimeOutLast" Then j = -3
            If sSection = "TimeOut1stInj" Then j = -3
            If sSection = "TimeOut2ndInj" Then j = -3
            If sSection = "TimeOutLastInj" Then j = -3
            If sSection = "ForcedTO" Then j = -3
            If sSection = "ForcedTO-Coach" Then j = -3
            If sSection = "ForcedTODef" Then j = -3
            If sSection = "ForcedTODef-Coach" Then j = -3
            ' The safety tests compare in upper case, so any capitalisation of these section names
            ' matches. The RUN\RUNSAFETY file test is case-insensitive in the same way.
            If UCase(sSection) = "SAF" Then j = -6
            If UCase(sSection) = "SAFETY" Then j = -6
            If UCase(sSection) = "TRIPSAF" Then j = -6
            If UCase(sSection) = "OLCATCHYDSSAF" Then j = -6
            If UCase(sSection) = "QBCATCHYDSSAF" Then j = -6
            If UCase(sSection) = "QBBOBBLERUNSAF" Then j = -6
            If UCase(sFileName) = "RUN\RUNSAFETY" Then j = -6
            If sSection = "D1GOAL" Then j = j

            ' fstore keeps the loop going while the next glCommD entry belongs to the same item.
            Dim fstore As Boolean = True
            Do
                sStore = glCommD(id).Des
                If sQB = True Then sStore = Replace(sStore, "*RB", "*QB")
                If sWR = True Then sStore = Replace(sStore, "*RB", "*WR")

                ' Time is stored in tenths, so a Time of 15 becomes a delay of 1.5.
                ActuallyShowComm(sStore, sMisc, j, glCommD(id).Sound, CSng(glCommD(id).Time / 10))
                ' -1 and -2 style only the first line of a run. -3 and -6 are kept, so every line
                ' and the film colour after the loop use them.
                If j < 0 And j <> -6 And j <> -3 Then j = 0

                ' A run is the consecutive entries from the starting index up to, but not
                ' including, the next entry whose No is 1, or up to the end of glCommD. Example:
                ' entries 40 (No 1), 41 (No 2) and 42 (No 1) show 40 and 41 only.
                id = id + 1
                If id > glCommD.Count - 1 Then
                    fstore = False
                Else
                    If glCommD(id).No = 1 Then fstore = False
                End If
            Loop Until fstore = False
            ' Safety runs also set NewSpeech to 5 on the game after colouring the film.
            If j = -6 Then
                SetFilmColor(-6)
                .NewSpeech = 5
            End If
            If j = -3 Then SetFilmColor(-3)
            If j < 0 Then j = 0
        End With
    End Sub

    ''' <summary>
    ''' Chooses a coach-attributed variant of some sections by appending "-Coach" to sSection in
    ''' place. For each listed section, the variant is used only when fIsCoach accepts the relevant
    ''' team and fRand(3, 2) returns 1. Other sections pass through unchanged. Callers then look up
    ''' the changed name, so each "-Coach" section has to exist in the commentary data or
    ''' GetCommIndex finds nothing.
    ''' </summary>
    Public Sub GetCoach(ByRef sSection As String)
        With glGame(glGlobal.RTSGame)
            Select Case sSection
                Case "Punt"
                    ' Punts check the team that had the ball before the play (OldPoss), and pooch
                    ' punts never take the coach variant.
                    If fIsCoach(.Teams(.OldPoss).ID, .OldPoss, True) = True And .PoochPunt = False Then
                        If fRand(3, 2) = 1 Then
                            sSection = sSection & "-Coach"
                        End If
                    End If

                Case "4thDownTD"
                    ' The 4thDownTD, 4thDown and ForcedTO sections check the team now in
                    ' possession.
                    If fIsCoach(.Teams(.Poss).ID, .Poss, True) = True Then
                        If fRand(3, 2) = 1 Then
                            sSection = sSection & "-Coach"
                        End If
                    End If
                Case "4thDown"
                    If fIsCoach(.Teams(.Poss).ID, .Poss, True) = True Then
                        If fRand(3, 2) = 1 Then
                            sSection = sSection & "-Coach"
                        End If
                    End If

                Case "ForcedTO"
                    If fIsCoach(.Teams(.Poss).ID, .Poss, True) = True Then
                        If fRand(3, 2) = 1 Then
                            sSection = sSection & "-Coach"
                        End If
                    End If
                Case "ForcedTODef"
                    ' ForcedTODef checks the other team, 1 - Poss, since the two team indexes are
                    ' 0 and 1.
                    If fIsCoach(.Teams(1 - .Poss).ID, 1 - .Poss, True) Then
                        If fRand(3, 2) = 1 Then
                            sSection = sSection & "-Coach"
                        End If
                    End If
                Case "DummyNo"
                    ' DummyNo, DummyYes and TOInsideRZ pass False as fIsCoach's third argument,
                    ' unlike the sections above.
                    If fIsCoach(.Teams(1 - .Poss).ID, 1 - .Poss, False) Then
                        If fRand(3, 2) = 1 Then
                            sSection = sSection & "-Coach"
                        End If
                    End If
                Case "DummyYes"
                    If fIsCoach(.Teams(1 - .Poss).ID, 1 - .Poss, False) Then
                        If fRand(3, 2) = 1 Then
                            sSection = sSection & "-Coach"
                        End If
                    End If
                Case "TOInsideRZ"
                    If fIsCoach(.Teams(1 - .Poss).ID, 1 - .Poss, False) Then
                        If fRand(3, 2) = 1 Then
                            sSection = sSection & "-Coach"
                        End If
                    End If
            End Select
        End With
    End Sub

    ''' <summary>
    ''' Builds first name, a space and surname for player pID of team index tID, without trimming
    ''' either part. ActuallyShowComm uses it for most full-name tokens.
    ''' </summary>
    Public Function pFullName(ByVal pID As Integer, ByVal tID As Integer) As String
        With glGame(glGlobal.RTSGame)
            pFullName = .Players(tID).Players(pID).cName & " " & .Players(tID).Players(pID).sName
        End With
    End Function

    ''' <summary>
    ''' Surname only, untrimmed, from the same roster lookup.
    ''' </summary>
    Public Function pSurname(ByVal pID As Integer, ByVal tID As Integer) As String
        With glGame(glGlobal.RTSGame)
            pSurname = .Players(tID).Players(pID).sName
        End With
    End Function

    ''' <summary>
    ''' On play 19 this returns .Play.Player. Otherwise it returns the player index of the
    ''' picked back with the highest RB.OptionF. If no picked back has an OptionF above 0, it uses
    ''' the highest RB.RPG instead. It returns 0 when neither pass finds anyone.
    ''' </summary>
    Public Function fGetWildcatRB() As Integer
        Dim c As Integer, rID As Integer, bID As Integer
        With glGame(glGlobal.RTSGame)
            fGetWildcatRB = 0

            If .Play.ThisPlay = 19 Then
                fGetWildcatRB = .Play.Player
            Else
                ' bID holds the best score seen so far. The first pass raises bID only when it
                ' also sets the result, so reaching the second pass means bID is still 0 and the
                ' RPG pass starts from scratch. Both loops start at 1, so RBNos(0) is never read.
                For c = 1 To .Teams(.Poss).RBNos.Count - 1
                    rID = .Teams(.Poss).RBNos(c)
                    With .Players(.Poss).Players(rID)
                        If .PickedRB = True Then
                            ' The strict greater-than test means ties keep the earlier listed
                            ' back. A back with OptionF of 0 or less is never chosen in this pass.
                            If .RB.OptionF > bID Then
                                bID = .RB.OptionF
                                fGetWildcatRB = rID
                            End If
                        End If
                    End With
                Next
                If fGetWildcatRB > 0 Then Exit Function

                For c = 1 To .Teams(.Poss).RBNos.Count - 1
                    rID = .Teams(.Poss).RBNos(c)
                    With .Players(.Poss).Players(rID)
                        If .PickedRB = True Then
                            If .RB.RPG > bID Then
                                bID = .RB.RPG
                                fGetWildcatRB = rID
                            End If
                        End If
                    End With
                Next
            End If
        End With
    End Function

    ''' <summary>
    ''' Returns a coach name for team index sT in style sW. Style 1 gives "Coach " plus surname, 2
    ''' gives first name and surname, and 3 gives a short form. Offline, any other sW leaves the
    ''' text empty, which then becomes "the coach". Online, any other sW returns an empty string.
    ''' </summary>
    Public Function fGetCoachN(ByVal sT As Integer, ByVal sW As Integer, Optional ByVal sOff As Boolean = True) As String
        Dim c As Integer, w As Integer, d As Integer, g As Integer, HcN As String
        With glGame(glGlobal.RTSGame)
            HcN = ""
            ' In an online game the name comes from the connection details: the client's name for
            ' the client's team and the server's name for any other team.
            If glInternet.Connected = True Then
                If glInternet.ClientTeam = sT Then
                    Select Case sW
                        Case 1
                            HcN = "Coach " & Trim(glInternet.ClientsName)
                        Case 2
                            HcN = Trim(glInternet.ClientcName) & " " & Trim(glInternet.ClientsName)
                        Case 3
                            ' Online style 3 is the first letter of the first name, a dot and the
                            ' surname, with no space between them.
                            HcN = Left(Trim(glInternet.ClientcName), 1) & "." & Trim(glInternet.ClientsName)
                    End Select
                Else
                    Select Case sW
                        Case 1
                            HcN = "Coach " & Trim(glInternet.ServersName)
                        Case 2
                            HcN = Trim(glInternet.ServercName) & " " & Trim(glInternet.ServersName)
                        Case 3
                            HcN = Left(Trim(glInternet.ServercName), 1) & "." & Trim(glInternet.ServersName)
                    End Select
                End If
            Else
                ' GetTeamGames fills d, which is then compared with each coach slot's CoachIN and
                ' CoachOUT to find who is in charge.
                GetTeamGames(d, g, .Teams(sT).ID, 0)
                ' Scans the three coach slots and takes the first one whose CoachIN is at most d,
                ' whose CoachOUT is 0 or at least d, and whose CoachC is not blank. Example:
                ' CoachIN {0, 0, 9}, CoachOUT {8, 0, 0} and d = 10. Slot 0 ended at 8, slot 1 is
                ' open-ended, so slot 1 is used.
                For c = 0 To 2
                    If glTeamDB(.Teams(sT).ID).CoachIN(c) <= d Then
                        If glTeamDB(.Teams(sT).ID).CoachOUT(c) = 0 Or glTeamDB(.Teams(sT).ID).CoachOUT(c) >= d Then
                            If Trim(glTeamDB(.Teams(sT).ID).CoachC(c)) <> "" Then
                                Select Case sW
                                    Case 1
                                        HcN = "Coach " & Trim(glTeamDB(.Teams(sT).ID).CoachS(c))
                                    Case 2
                                        HcN = Trim(glTeamDB(.Teams(sT).ID).CoachC(c)) & " " & Trim(glTeamDB(.Teams(sT).ID).CoachS(c))
                                    Case 3
                                        ' Offline style 3 uses the stored CoachN field as it
                                        ' stands.
                                        HcN = Trim(glTeamDB(.Teams(sT).ID).CoachN(c))
                                End Select
                                Exit For
                            End If
                        End If
                    End If
                Next
                ' For a team flagged ControlNew, the user's own coach name from glUserOpt replaces
                ' the database coach when the Coach option is on and CoachC is not blank.
                If glTeamDB(.Teams(sT).ID).ControlNew = True Then
                    If glUserOpt.Coach And Trim(glUserOpt.CoachC) <> "" Then
                        Select Case sW
                            Case 1
                                HcN = "Coach " & Trim(glUserOpt.CoachS)
                            Case 2
                                HcN = Trim(glUserOpt.CoachC) & " " & Trim(glUserOpt.CoachS)
                            Case 3
                                HcN = Trim(glUserOpt.CoachN)
                        End Select
                    End If
                End If

                ' A bare "Coach" left by an empty surname, or an empty result, falls back to "the
                ' coach", so offline callers never get empty text.
                If Trim(HcN) = "Coach" Or Trim(HcN) = "" Then
                    HcN = "the coach"
                End If
            End If
        End With
        fGetCoachN = HcN
    End Function

    ''' <summary>
    ''' Works like fGetCoachN with a single style. When sW is True the result is "Coach " plus
    ''' surname. When sW is False nothing is built, giving "" online and "the coach" offline.
    ''' </summary>
    Public Function fGetCoachNew(ByVal sT As Integer, ByVal sW As Boolean, ByVal bOverRide As Boolean) As String
        Dim c As Integer, w As Integer, d As Integer, g As Integer, HcN As String

        With glGame(glGlobal.RTSGame)
            HcN = ""

            If glInternet.Connected = True Then
                If glInternet.ClientTeam = sT Then
                    Select Case sW
                        Case True
                            HcN = "Coach " & Trim(glInternet.ClientsName)
                    End Select
                Else
                    Select Case sW
                        Case True
                            HcN = "Coach " & Trim(glInternet.ServersName)
                    End Select
                End If
            Else
                GetTeamGames(d, g, .Teams(sT).ID, 0)

                For c = 0 To 2
                    If glTeamDB(.Teams(sT).ID).CoachIN(c) <= d Then
                        If glTeamDB(.Teams(sT).ID).CoachOUT(c) = 0 Or glTeamDB(.Teams(sT).ID).CoachOUT(c) >= d Then
                            If Trim(glTeamDB(.Teams(sT).ID).CoachC(c)) <> "" Then
                                Select Case sW
                                    Case True
                                        HcN = "Coach " & Trim(glTeamDB(.Teams(sT).ID).CoachS(c))
                                End Select
                                Exit For
                            End If
                        End If
                    End If
                Next

                ' The user-coach override here needs the Coach option on, a non-blank CoachC and
                ' ControlNew, all tested at once. fGetCoachN makes the same checks in two steps.
                If glUserOpt.Coach And (Trim(glUserOpt.CoachC) <> "") And glTeamDB(.Teams(sT).ID).ControlNew = True Then
                    Select Case sW
                        Case True
                            HcN = "Coach " & Trim(glUserOpt.CoachS)
                    End Select
                End If

                If Trim(HcN) = "Coach" Or Trim(HcN) = "" Then HcN = "the coach"
            End If
        End With

        fGetCoachNew = HcN
    End Function

    ''' <summary>
    ''' The offensive position checks read Def.OffPos for player sP of team sT. fAmIOffC accepts 8,
    ''' fAmIOffG 9 to 11, fAmIOffT 12 to 14, and fAmIOffLine only 7.
    ''' </summary>
    Public Function fAmIOffC(ByVal sP As Integer, ByVal sT As Integer) As Boolean
        fAmIOffC = False
        If glGame(glGlobal.RTSGame).Players(sT).Players(sP).Def.OffPos = 8 Then fAmIOffC = True
    End Function

    Public Function fAmIOffG(ByVal sP As Integer, ByVal sT As Integer) As Boolean
        fAmIOffG = False
        If glGame(glGlobal.RTSGame).Players(sT).Players(sP).Def.OffPos > 8 And glGame(glGlobal.RTSGame).Players(sT).Players(sP).Def.OffPos < 12 Then fAmIOffG = True
    End Function

    Public Function fAmIOffT(ByVal sP As Integer, ByVal sT As Integer) As Boolean
        fAmIOffT = False
        If glGame(glGlobal.RTSGame).Players(sT).Players(sP).Def.OffPos > 11 And glGame(glGlobal.RTSGame).Players(sT).Players(sP).Def.OffPos < 15 Then fAmIOffT = True
    End Function

    Public Function fAmIOffLine(ByVal sP As Integer, ByVal sT As Integer) As Boolean
        fAmIOffLine = False
        If glGame(glGlobal.RTSGame).Players(sT).Players(sP).Def.OffPos = 7 Then fAmIOffLine = True
    End Function

    ''' <summary>
    ''' The defensive checks read Def.DefPos. fAmIDE accepts 16, fAmIDT 17, fAmIDL 1 to 17 (so ends
    ''' and tackles also pass), fAmILB 18 to 20, fAmICB 22 to 24, fAmIS 25 to 27, and fAmIDB
    ''' anything above 20.
    ''' </summary>
    Public Function fAmIDE(ByVal sP As Integer, ByVal sT As Integer) As Boolean
        fAmIDE = False
        If glGame(glGlobal.RTSGame).Players(sT).Players(sP).Def.DefPos = 16 Then fAmIDE = True
    End Function

    Public Function fAmIDT(ByVal sP As Integer, ByVal sT As Integer) As Boolean
        fAmIDT = False
        If glGame(glGlobal.RTSGame).Players(sT).Players(sP).Def.DefPos = 17 Then fAmIDT = True
    End Function

    Public Function fAmIDL(ByVal sP As Integer, ByVal sT As Integer) As Boolean
        fAmIDL = False
        ' A DefPos of 0 fails this test, matching the DefPos > 0 filter fGetDef applies before
        ' calling it.
        If glGame(glGlobal.RTSGame).Players(sT).Players(sP).Def.DefPos < 18 And glGame(glGlobal.RTSGame).Players(sT).Players(sP).Def.DefPos > 0 Then fAmIDL = True
    End Function

    Public Function fAmILB(ByVal sP As Integer, ByVal sT As Integer) As Boolean
        fAmILB = False
        If glGame(glGlobal.RTSGame).Players(sT).Players(sP).Def.DefPos > 17 And glGame(glGlobal.RTSGame).Players(sT).Players(sP).Def.DefPos < 21 Then fAmILB = True
    End Function

    Public Function fAmICB(ByVal sP As Integer, ByVal sT As Integer) As Boolean
        fAmICB = False
        If glGame(glGlobal.RTSGame).Players(sT).Players(sP).Def.DefPos > 21 And glGame(glGlobal.RTSGame).Players(sT).Players(sP).Def.DefPos < 25 Then fAmICB = True
    End Function

    Public Function fAmIS(ByVal sP As Integer, ByVal sT As Integer) As Boolean
        fAmIS = False
        If glGame(glGlobal.RTSGame).Players(sT).Players(sP).Def.DefPos > 24 And glGame(glGlobal.RTSGame).Players(sT).Players(sP).Def.DefPos < 28 Then fAmIS = True
    End Function

    Public Function fAmIDB(ByVal sP As Integer, ByVal sT As Integer) As Boolean
        fAmIDB = False
        ' Any DefPos above 20 passes, including 21, which neither fAmILB nor fAmICB accepts.
        If glGame(glGlobal.RTSGame).Players(sT).Players(sP).Def.DefPos > 20 Then fAmIDB = True
    End Function

    ''' <summary>
    ''' Returns a name for a player in group sNo and stores the choice in a .Play.DefPlayer slot.
    ''' Groups 1, 9, 10 and 11 use fAmIOffLine, fAmIOffC, fAmIOffG and fAmIOffT on OldPoss and share
    ''' slot 1. Groups 2, 5 and 6 use fAmIDL, fAmIDE and fAmIDT and share slot 2. Group 3 uses
    ''' fAmILB with slot 3. Groups 4, 7 and 8 use fAmIDB, fAmICB and fAmIS and share slot 4. sFull
    ''' gives first name plus surname, otherwise the surname only.
    ''' </summary>
    Public Function fGetDef(ByVal sNo As Integer, ByVal sFull As Boolean)
        ' pOcc and OP are parallel lists filled from index 1, holding each candidate's player
        ' index and its weight. Each list has room for 80 candidates.
        Dim occ As Integer, c As Integer, pOcc(80) As Integer, occT As Integer
        Dim Tnum As Integer, Dnum As Integer, test As Integer
        Dim OP(80) As Integer, fd As Boolean
        fGetDef = ""
        With glGame(glGlobal.RTSGame)
            Select Case sNo
                Case 1, 9, 10, 11
                    occ = .Play.DefPlayer(1)
                Case 2, 5, 6
                    occ = .Play.DefPlayer(2)
                Case 3
                    occ = .Play.DefPlayer(3)
                Case 4, 7, 8
                    occ = .Play.DefPlayer(4)
            End Select

            ' If the group's slot already holds a player for this play, that player is reused.
            ' This way the full-name and surname tokens, and later lines of the same play, all
            ' name the same person.
            If occ > 0 Then
                Select Case sNo
                    Case 1, 9, 10, 11
                        With .Players(.OldPoss).Players(occ)
                            If sFull = True Then
                                fGetDef = Trim(.cName) & " " & Trim(.sName)
                            Else
                                fGetDef = Trim(.sName)
                            End If
                        End With
                    Case Else
                        With .Players(1 - .OldPoss).Players(occ)
                            If sFull = True Then
                                fGetDef = Trim(.cName) & " " & Trim(.sName)
                            Else
                                fGetDef = Trim(.sName)
                            End If
                        End With
                End Select
                ' Group 9 names the team's stored Center whenever one is set, overriding the
                ' stored slot.
                If sNo = 9 And .Teams(.OldPoss).Center > 0 Then
                    With .Players(.OldPoss).Players(.Teams(.OldPoss).Center)
                        If sFull = True Then
                            fGetDef = Trim(.cName) & " " & Trim(.sName)
                        Else
                            fGetDef = Trim(.sName)
                        End If
                    End With
                End If
            Else
                ' occT counts candidates and Tnum sums their weights. Both start at 0, and Tnum
                ' restarts for the fallback pass.
                occT = 0
                Tnum = 0

                ' With no stored player, every uninjured player who fits the group becomes a
                ' candidate. Each is weighted 1 + 3 * (Starter + Star), using index 0 for offence
                ' and 1 for defence. Example: Starter 1 and Star 0 give 4, Starter 1 and Star 1
                ' give 7, and neither gives 1.
                Select Case sNo
                    Case 1, 9, 10, 11
                        For c = 1 To .Players(.OldPoss).Players.Count - 1
                            With .Players(.OldPoss).Players(c)
                                If .InjNew_Inj = False Then
                                    If .Def.OffPos > 0 Then
                                        fd = False
                                        Select Case sNo
                                            Case 1
                                                If fAmIOffLine(c, glGame(glGlobal.RTSGame).OldPoss) = True Then fd = True
                                            Case 9
                                                If fAmIOffC(c, glGame(glGlobal.RTSGame).OldPoss) = True Then fd = True
                                            Case 10
                                                If fAmIOffG(c, glGame(glGlobal.RTSGame).OldPoss) = True Then fd = True
                                            Case 11
                                                If fAmIOffT(c, glGame(glGlobal.RTSGame).OldPoss) = True Then fd = True
                                        End Select

                                        If fd = True Then
                                            occT = occT + 1 : pOcc(occT) = c
                                            OP(occT) = 1 + 3 * (.Def.Starter(0) + .Def.Star(0))
                                            Tnum = Tnum + OP(occT)
                                        End If
                                    End If
                                End If
                            End With
                        Next
                        ' If the exact offensive group is empty, the scan is repeated with
                        ' fAmIOffLine alone. For group 1 this repeats the same test.
                        If occT = 0 Then
                            Tnum = 0
                            For c = 1 To .Players(.OldPoss).Players.Count - 1
                                With .Players(.OldPoss).Players(c)
                                    If .InjNew_Inj = False Then
                                        If .Def.OffPos > 0 Then
                                            fd = False
                                            If fAmIOffLine(c, glGame(glGlobal.RTSGame).OldPoss) = True Then fd = True

                                            If fd = True Then
                                                occT = occT + 1 : pOcc(occT) = c
                                                OP(occT) = 1 + 3 * (.Def.Starter(0) + .Def.Star(0))
                                                Tnum = Tnum + OP(occT)
                                            End If
                                        End If
                                    End If


                                End With
                            Next
                        End If

                    Case Else
                        ' Defensive candidates come from the team without the ball on this play, 1
                        ' - OldPoss, and need a DefPos above 0.
                        For c = 1 To .Players(1 - .OldPoss).Players.Count - 1
                            With .Players(1 - .OldPoss).Players(c)
                                If .InjNew_Inj = False Then
                                    ' Defenders whose UID matches the stored sacker, or the
                                    ' fallback from fGetCommSacker, are left out of the draw.
                                    If .UID <> glGame(glGlobal.RTSGame).Play.CommSackPlayerUID Then
                                        If .UID <> glGame(glGlobal.RTSGame).Play.CommSackDummyUID Then
                                            If .Def.DefPos > 0 Then
                                                fd = False
                                                Select Case sNo
                                                    Case 2
                                                        If fAmIDL(c, 1 - glGame(glGlobal.RTSGame).OldPoss) = True Then fd = True
                                                    Case 5
                                                        If fAmIDE(c, 1 - glGame(glGlobal.RTSGame).OldPoss) = True Then fd = True
                                                    Case 6
                                                        If fAmIDT(c, 1 - glGame(glGlobal.RTSGame).OldPoss) = True Then fd = True
                                                    Case 3
                                                        If fAmILB(c, 1 - glGame(glGlobal.RTSGame).OldPoss) = True Then fd = True
                                                    Case 4
                                                        If fAmIDB(c, 1 - glGame(glGlobal.RTSGame).OldPoss) = True Then fd = True
                                                    Case 7
                                                        If fAmICB(c, 1 - glGame(glGlobal.RTSGame).OldPoss) = True Then fd = True
                                                    Case 8
                                                        If fAmIS(c, 1 - glGame(glGlobal.RTSGame).OldPoss) = True Then fd = True
                                                End Select
                                                ' Corner candidates for whom fCoveringAnother is
                                                ' true are dropped, in both passes.
                                                If sNo = 7 Then
                                                    If fCoveringAnother(c) Then fd = False
                                                End If

                                                If fd = True Then
                                                    occT = occT + 1 : pOcc(occT) = c
                                                    OP(occT) = 1 + 3 * (.Def.Starter(1) + .Def.Star(1))
                                                    Tnum = Tnum + OP(occT)
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End With
                        Next
                        ' Fallback for an empty defensive group. Groups 5 and 6 widen to any
                        ' fAmIDL player, and groups 7 and 8 widen to any fAmIDB player. For groups
                        ' 2, 3 and 4 no case matches, so the list stays empty.
                        If occT = 0 Then
                            Tnum = 0
                            For c = 1 To .Players(1 - .OldPoss).Players.Count - 1
                                With .Players(1 - .OldPoss).Players(c)
                                    If .InjNew_Inj = False Then
                                        If .UID <> glGame(glGlobal.RTSGame).Play.CommSackPlayerUID Then
                                            If .UID <> glGame(glGlobal.RTSGame).Play.CommSackDummyUID Then
                                                If .Def.DefPos > 0 Then
                                                    fd = False
                                                    Select Case sNo
                                                        Case 5, 6
                                                            If fAmIDL(c, 1 - glGame(glGlobal.RTSGame).OldPoss) = True Then fd = True
                                                        Case 7, 8
                                                            If fAmIDB(c, 1 - glGame(glGlobal.RTSGame).OldPoss) = True Then fd = True
                                                    End Select
                                                    If sNo = 7 Then
                                                        If fCoveringAnother(c) Then fd = False
                                                    End If


                                                    If fd = True Then
                                                        occT = occT + 1 : pOcc(occT) = c
                                                        OP(occT) = 1 + 3 * (.Def.Starter(1) + .Def.Star(1))
                                                        Tnum = Tnum + OP(occT)
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End With
                            Next
                        End If

                End Select

                ' With no candidate at all, a generic phrase is returned and the slot is left
                ' unset. Groups 10 and 11 pick left or right with fRand(2, 2).
                If occT = 0 Then
                    Select Case sNo
                        Case 1
                            fGetDef = "an offensive lineman"
                        Case 9
                            fGetDef = "the center"
                        Case 10
                            If glInternet.Connected = True Then IRN("Def Guard")
                            If fRand(2, 2) = 1 Then
                                fGetDef = "the left guard"
                            Else
                                fGetDef = "the right guard"
                            End If
                        Case 11
                            If glInternet.Connected = True Then IRN("Def tackle")
                            If fRand(2, 2) = 1 Then
                                fGetDef = "the left tackle"
                            Else
                                fGetDef = "the right tackle"
                            End If
                        Case 2
                            fGetDef = "a defensive lineman"
                        Case 5
                            fGetDef = "the defensive end"
                        Case 6
                            fGetDef = "the defensive tackle"
                        Case 3
                            fGetDef = "the linebacker"
                        Case 7
                            fGetDef = "the cornerback"
                        Case 8
                            fGetDef = "the safety"
                        Case 4
                            fGetDef = "the defensive back"
                    End Select
                Else
                    IRN("Def Player Get")
                    ' Weighted draw: Dnum from fRand(Tnum, 2) is matched against running totals of
                    ' the weights. Example: weights 4, 1 and 7 give Tnum 12. A Dnum of 6 passes
                    ' the totals 4 and 5 and stops at 12, so the third candidate is chosen. A
                    ' higher weight covers more values of Dnum.
                    Dnum = fRand(Tnum, 2)
                    Tnum = 0
                    Select Case sNo
                        Case 1, 9, 10, 11
                            For c = 1 To occT
                                Tnum = Tnum + OP(c)
                                If Dnum <= Tnum Then
                                    With .Players(.OldPoss).Players(pOcc(c))
                                        If sFull = True Then
                                            fGetDef = Trim(.cName) & " " & Trim(.sName)
                                        Else
                                            fGetDef = Trim(.sName)
                                        End If
                                    End With
                                    Exit For
                                End If
                            Next
                        Case Else
                            For c = 1 To occT
                                Tnum = Tnum + OP(c)
                                If Dnum <= Tnum Then
                                    With .Players(1 - .OldPoss).Players(pOcc(c))
                                        If sFull = True Then
                                            fGetDef = Trim(.cName) & " " & Trim(.sName)
                                        Else
                                            fGetDef = Trim(.sName)
                                        End If
                                    End With
                                    Exit For
                                End If
                            Next
                    End Select

                    ' After Exit For, c still points at the chosen candidate, so pOcc(c) is saved
                    ' in the group's slot. Later calls for any group sharing that slot reuse the
                    ' saved player.
                    Select Case sNo
                        Case 1, 9, 10, 11
                            .Play.DefPlayer(1) = pOcc(c)
                        Case 2, 5, 6
                            .Play.DefPlayer(2) = pOcc(c)
                        Case 3
                            .Play.DefPlayer(3) = pOcc(c)
                        Case 4, 7, 8
                            .Play.DefPlayer(4) = pOcc(c)
                    End Select

                    ' This is the same Center override as above. It runs after the slot is saved,
                    ' so the slot keeps the drawn lineman while the returned text names the
                    ' Center.
                    If sNo = 9 And .Teams(.OldPoss).Center > 0 Then
                        With .Players(.OldPoss).Players(.Teams(.OldPoss).Center)
                            If sFull = True Then
                                fGetDef = Trim(.cName) & " " & Trim(.sName)
                            Else
                                fGetDef = Trim(.sName)
                            End If
                        End With
                    End If
                End If
            End If
        End With
    End Function

    ''' <summary>
    ''' Names a defender to credit with a sack, drawn from the team without the ball, 1 - Poss. sPos
    ''' selects the position check: 2 fAmIDL, 5 fAmIDE, 3 fAmILB, 8 fAmIS. Players are weighted by
    ''' Def.SackNum, and the choice is stored in CommSackPlayer and its UID. sU capitalises a
    ''' generic phrase. InterNetOverRide selects fRand's second argument and, when connected, clears
    ''' the stored sack fields afterwards.
    ''' </summary>
    Public Function fGetCommSacker(ByVal sPos As Integer, ByVal sU As Boolean, ByVal InterNetOverRide As Boolean) As String
        Dim c As Integer, RSackNo As Integer, TotSackNo As Integer, gid As Integer, Tcount As Integer
        Dim sackno As Integer, fd As Boolean, os As Integer

        fGetCommSacker = ""
        Tcount = 0

        With glGame(glGlobal.RTSGame)
            ' The loop draws at most twice. It stops after the second pass, or as soon as the
            ' chosen player's game stat Data(24) is below 3.
            Do
                RSackNo = 0
                For c = 1 To .Players(1 - .Poss).Players.Count - 1
                    ' Each pass counts only players who are neither injured nor flagged NoDef, and
                    ' who pass the position check for sPos.
                    If .Players(1 - .Poss).Players(c).InjNew_Inj = False And .Players(1 - .Poss).Players(c).NoDef = False Then
                        fd = False
                        If sPos = 2 Then
                            If fAmIDL(c, 1 - .Poss) = True Then fd = True
                        End If
                        If sPos = 5 Then
                            If fAmIDE(c, 1 - .Poss) = True Then fd = True
                        End If
                        If sPos = 3 Then
                            If fAmILB(c, 1 - .Poss) = True Then fd = True
                        End If
                        If sPos = 8 Then
                            If fAmIS(c, 1 - .Poss) = True Then fd = True
                        End If
                        If fd = True Then
                            If .Players(1 - .Poss).Players(c).Def.SackNum > 0 Then RSackNo = RSackNo + .Players(1 - .Poss).Players(c).Def.SackNum
                        End If
                    End If
                Next
                Tcount = Tcount + 1

                ' With no sack totals there is no draw, and sackno keeps its previous value (0 on
                ' the first pass). The walk below then stops at the first eligible player.
                If RSackNo > 0 Then
                    If InterNetOverRide = False Then
                        IRN("CommSacker")
                        sackno = fRand(RSackNo, 1)
                    Else
                        sackno = fRand(RSackNo, 2)
                    End If
                End If

                ' The second scan walks the same players with a running total and stops at the
                ' first whose total reaches sackno. Example: SackNum 3, 0 and 5 sum to 8. A sackno
                ' of 4 passes the totals 3 and 3 and stops at the third player.
                RSackNo = 0
                For c = 1 To .Players(1 - .Poss).Players.Count - 1
                    If .Players(1 - .Poss).Players(c).InjNew_Inj = False And .Players(1 - .Poss).Players(c).NoDef = False Then
                        fd = False
                        If sPos = 2 Then
                            If fAmIDL(c, 1 - .Poss) = True Then fd = True
                        End If
                        If sPos = 5 Then
                            If fAmIDE(c, 1 - .Poss) = True Then fd = True
                        End If
                        If sPos = 3 Then
                            If fAmILB(c, 1 - .Poss) = True Then fd = True
                        End If
                        If sPos = 8 Then
                            If fAmIS(c, 1 - .Poss) = True Then fd = True
                        End If
                        If fd = True Then
                            If .Players(1 - .Poss).Players(c).Def.SackNum > 0 Then RSackNo = RSackNo + .Players(1 - .Poss).Players(c).Def.SackNum
                            ' A player with no sacks adds nothing to the total, but can still be
                            ' picked when sackno is 0.
                            If RSackNo >= sackno Then
                                .Play.CommSackPlayer = c
                                .Play.CommSackPlayerUID = .Players(1 - .Poss).Players(c).UID
                                Exit For
                            End If
                        End If
                    End If
                Next

                ' A StatID of 0 leaves os at 0, which ends the loop.
                gid = .Players(1 - .Poss).Players(.Play.CommSackPlayer).StatID
                os = 0

                If gid > 0 Then
                    os = CInt(glGA(glGlobal.RTSGame).GAStats(gid).Data(24))
                End If

            Loop Until Tcount = 2 Or os < 3

            ' When no player was stored, positions 2 and 3 get a generic phrase. Positions 5 and 8
            ' borrow a name from fGetDef groups 2 and 4, record that player as the dummy sacker,
            ' and clear the fGetDef slot. A later defensive-line or back token then draws afresh,
            ' with the dummy left out.
            If .Play.CommSackPlayer = 0 Then
                Select Case sPos
                    Case 2
                        fGetCommSacker = "a defensive lineman"
                    Case 3
                        fGetCommSacker = "a linebacker"
                    Case 5
                        fGetCommSacker = fGetDef(2, True)
                        ' The dummy's UID is kept so fGetDef excludes that player from later
                        ' draws.
                        .Play.CommSackDummy = .Play.DefPlayer(2)
                        .Play.CommSackDummyUID = .Players(1 - .Poss).Players(.Play.CommSackDummy).UID
                        .Play.DefPlayer(2) = 0
                    Case 8
                        fGetCommSacker = fGetDef(4, True)
                        .Play.CommSackDummy = .Play.DefPlayer(4)
                        .Play.CommSackDummyUID = .Players(1 - .Poss).Players(.Play.CommSackDummy).UID
                        .Play.DefPlayer(4) = 0
                End Select
                If sU = True Then
                    ' Mid$ used as a statement overwrites the first character in place with its
                    ' upper-case form.
                    Mid$(fGetCommSacker, 1, 1) = UCase(Mid$(fGetCommSacker, 1, 1))
                End If
            Else
                fGetCommSacker = Trim(.Players(1 - .Poss).Players(.Play.CommSackPlayer).cName) & " " & Trim(.Players(1 - .Poss).Players(.Play.CommSackPlayer).sName)
            End If

            ' Online with the override set, the sack choice is cleared after use, so the next call
            ' draws again.
            If glInternet.Connected = True And InterNetOverRide = True Then
                .Play.CommSackDummy = 0
                .Play.CommSackDummyUID = 0
                .Play.CommSackPlayer = 0
                .Play.CommSackPlayerUID = 0
            End If

        End With
    End Function

    ''' <summary>
    ''' Queues fixed text with no token replacement, colour 0 and sound 0, on both the game's Comm
    ''' list and the film list. It is skipped only when the game is auto-playing, not being viewed,
    ''' and no game film is kept.
    ''' </summary>
    Public Sub StraightComm(ByVal sDes As String, Optional ByVal sDelay As Integer = 0, Optional ByVal sColour As Integer = 0)
        With glGame(glGlobal.RTSGame)
            If .AutoPlay = True And .Viewing = False And glSeasonOpt.GameFilm = False Then Exit Sub
            ' The new entry is the last item, so Count - 1 addresses it here and in the film copy.
            .Comm.Add(New c_CommDetail)
            .Comm(.Comm.Count - 1).Store = sDes
            With .Comm(.Comm.Count - 1)
                .Colour = 0
                .Delay = sDelay
                .Sound = 0
            End With

            ' The film entry takes the colour just set on the Comm entry, plus the same text and
            ' delay.
            glGA(glGlobal.RTSGame).FilmComm.Add(New c_FilmComm)
            With glGA(glGlobal.RTSGame).FilmComm(glGA(glGlobal.RTSGame).FilmComm.Count - 1)
                .GF_Colour = glGame(glGlobal.RTSGame).Comm(glGame(glGlobal.RTSGame).Comm.Count - 1).Colour
                .GF_Sound = 0
                .GFDelay = 0
                .Store = sDes
                .GF_Sound = 0
                .GFDelay = sDelay
            End With
        End With
    End Sub

    ''' <summary>
    ''' Expands every *TOKEN* in sDes and queues the result. sMisc fills *MISC*, sPen is ShowComm's
    ''' styling code and becomes the colour, sSound goes through fConvertSound, and sDelay is stored
    ''' unchanged. Each token is checked with InStr before replacing. Replace changes every
    ''' occurrence, so a token used twice gets the same text both times.
    ''' </summary>
    Public Sub ActuallyShowComm(ByVal sDes As String, ByVal sMisc As String, ByVal sPen As Integer, ByVal sSound As Integer, ByVal sDelay As Single)
        Dim BP As String, BPT As String, CP As String, CPT As String, RP As String, RPT As String
        Dim c As Integer, d As Integer, e As Integer, o As Integer, j As Integer, k As Integer, m As Integer, n As Integer
        Dim dummy(10) As Integer, ToGo As Integer, ReturnYards As Integer, f(), g As String
        Dim statline As Integer
        Dim tReturnYards As Integer, tTeamBP As String, tTeamCP As String, tTeamRP As String
        Dim lTo As Integer, tUID As Integer
        tReturnYards = 0

        With glGame(glGlobal.RTSGame)

            ' ToGo is a local copy, clamped below so the distance never runs past the goal line.
            ToGo = .ToGo
            ' ReturnYards starts as the play's return yards. The steps below adjust it for fumbles
            ' before *RYDS*, *RYDS-* or *RYDS+* use it.
            ReturnYards = .Play.ReturnYds

            ' Fumble styling (-1) adds .Play.FX to the yards those tokens report.
            If sPen = -1 Then ReturnYards = ReturnYards + .Play.FX

            ' Under college rules, when a fumble was recovered by a different player, the
            ' adjustment is added if the ball was lost and subtracted if not. This result replaces
            ' the FX sum above.
            If glUserOpt.College = True And glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Fumble = True Then
                If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayerRec <> glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayer Then
                    ReturnYards = .Play.ReturnYds + .Play.FumbleYardsAdjust
                    If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumbleLost = True Then
                        ReturnYards = .Play.ReturnYds + .Play.FumbleYardsAdjust
                    Else
                        ReturnYards = .Play.ReturnYds - .Play.FumbleYardsAdjust
                    End If
                End If
            End If
            ' Example: YardLine 95 and ToGo 10 give a local ToGo of 5, while .ToGo itself is
            ' unchanged.
            If .ToGo + .YardLine > 99 Then ToGo = 100 - .YardLine
            'making sure yards to go is not more than needed for a TD

            o = .OldPoss : d = 1 - o
            ' o is the team that had the ball on this play and d is the other team. d is reused
            ' later for token positions, so any use of d as a team must come before the *OPP*
            ' block. ChangeYL fills the field-position tokens before anything else.
            ChangeYL(sDes)


            ' The distance to the end zone is 100 - YardLine, or "1 yard" from the 99 or beyond.
            If InStr(sDes, "*TDYDS*") <> 0 Then
                If .YardLine < 99 Then
                    sDes = Replace(sDes, "*TDYDS*", Format(100 - .YardLine, "") & " yards")
                Else
                    sDes = Replace(sDes, "*TDYDS*", "1 yard")
                End If

            End If
            If InStr(sDes, "*FGYDS*") <> 0 Then

                ' When fGetFGPct(50) returns -1, the distance is 80 - YardLine; otherwise the
                ' returned value and YardLine are both taken from 100. The result is then rounded
                ' to a multiple of 5. Example: -1 at YardLine 62 gives 18, and 18 / 5 = 3.6 rounds
                ' to 4, so the text is 20 yards. Results of 1 or less read "1 yard".
                e = fGetFGPct(50)
                If e = -1 Then
                    e = 80 - .YardLine
                Else
                    e = 100 - e - .YardLine
                End If
                e = Math.Round(e / 5, 0) * 5
                If e > 1 Then
                    sDes = Replace(sDes, "*FGYDS*", Format(e, "") & " yards")
                Else
                    sDes = Replace(sDes, "*FGYDS*", "1 yard")
                End If
            End If
            ' *QBO* uses the current .QB of Poss on the OldPoss roster. *QBS* and *QBN* use
            ' .Play.VeryOriginalQB of OldPoss. *QBINJ* and *QBINJS* use the current .QB of Poss.
            If InStr(sDes, "*QBO*") <> 0 Then sDes = Replace(sDes, "*QBO*", pSurname(.QB(.Poss), .OldPoss))
            If InStr(sDes, "*QBS*") <> 0 Then sDes = Replace(sDes, "*QBS*", pSurname(.Play.VeryOriginalQB, .OldPoss))
            ' The pooch-kick tokens look the player up in glUIDDB by .Play.PoochUID rather than
            ' through a team roster.
            If InStr(sDes, "*QKN*") <> 0 Then sDes = Replace(sDes, "*QKN*", Trim(glUIDDB(.Play.PoochUID).cName) & " " & Trim(glUIDDB(.Play.PoochUID).sName))
            If InStr(sDes, "*QKS*") <> 0 Then sDes = Replace(sDes, "*QKS*", Trim(glUIDDB(.Play.PoochUID).sName))
            If InStr(sDes, "*QBN*") <> 0 Then sDes = Replace(sDes, "*QBN*", pFullName(.Play.VeryOriginalQB, .OldPoss)) 'This is the scrambling QB!
            If InStr(sDes, "*QBINJ*") <> 0 Then
                sDes = Replace(sDes, "*QBINJ*", pFullName(.QB(.Poss), .Poss))
                Debug.Print("Qtr: " & glGA(glGlobal.RTSGame).Quarter & ", Sec: " & glGame(glGlobal.RTSGame).Seconds)
            End If
            If InStr(sDes, "*QBINJS*") <> 0 Then sDes = Replace(sDes, "*QBINJS*", pSurname(.QB(.Poss), .Poss))
            If InStr(sDes, "*RBS*") <> 0 Then
                ' On play 17, the running-back tokens name the OldPoss quarterback instead of
                ' .Play.Player.
                If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = 17 Then
                    sDes = Replace(sDes, "*RBS*", pSurname(.QB(.OldPoss), .OldPoss))
                Else
                    sDes = Replace(sDes, "*RBS*", pSurname(.Play.Player, .OldPoss))
                End If
            End If
            If InStr(sDes, "*RBN*") <> 0 Then
                If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = 17 Then
                    sDes = Replace(sDes, "*RBN*", pFullName(.QB(.OldPoss), .OldPoss))
                Else
                    sDes = Replace(sDes, "*RBN*", pFullName(.Play.Player, .OldPoss))
                End If
            End If
            ' The wildcat tokens call fGetWildcatRB each time they are found.
            If InStr(sDes, "*RWN*") <> 0 Then sDes = Replace(sDes, "*RWN*", pFullName(fGetWildcatRB(), o))
            If InStr(sDes, "*RWS*") <> 0 Then sDes = Replace(sDes, "*RWS*", pSurname(fGetWildcatRB(), o))
            If InStr(sDes, "*BBS*") <> 0 Then sDes = Replace(sDes, "*BBS*", pSurname(.Play.BBPlayer, o))
            ' In the coach tokens, C, N and S map to fGetCoachN styles 1, 2 and 3. P means the
            ' team in possession, and O or D the other team. The final Boolean is passed as
            ' fGetCoachN's sOff.
            If InStr(sDes, "*CoachCP*") <> 0 Then sDes = Replace(sDes, "*CoachCP*", fGetCoachN(.Poss, 1, True))
            If InStr(sDes, "*CoachNP*") <> 0 Then sDes = Replace(sDes, "*CoachNP*", fGetCoachN(.Poss, 2, True))
            If InStr(sDes, "*CoachSP*") <> 0 Then sDes = Replace(sDes, "*CoachSP*", fGetCoachN(.Poss, 3, True))
            If InStr(sDes, "*CoachCO*") <> 0 Then sDes = Replace(sDes, "*CoachCO*", fGetCoachN(1 - .Poss, 1, True))
            If InStr(sDes, "*CoachNO*") <> 0 Then sDes = Replace(sDes, "*CoachNO*", fGetCoachN(1 - .Poss, 2, True))
            If InStr(sDes, "*CoachSO*") <> 0 Then sDes = Replace(sDes, "*CoachSO*", fGetCoachN(1 - .Poss, 3, True))
            If InStr(sDes, "*CoachCD*") <> 0 Then sDes = Replace(sDes, "*CoachCD*", fGetCoachN(1 - .Poss, 1, False))
            If InStr(sDes, "*CoachND*") <> 0 Then sDes = Replace(sDes, "*CoachND*", fGetCoachN(1 - .Poss, 2, False))
            If InStr(sDes, "*CoachSD*") <> 0 Then sDes = Replace(sDes, "*CoachSD*", fGetCoachN(1 - .Poss, 3, False))

            ' The old-possession variants use fGetCoachNew on OldPoss or its opponent. For all
            ' four tokens, the Boolean passed is computed from OldPoss's AIOff and AIDef flags.
            If InStr(sDes, "*CoachOldPC*") <> 0 Then sDes = Replace(sDes, "*CoachOldPC*", fGetCoachNew(.OldPoss, True, .Teams(.OldPoss).AIOff = False And .Teams(.OldPoss).AIDef = False))
            If InStr(sDes, "*CoachOldP*") <> 0 Then sDes = Replace(sDes, "*CoachOldP*", fGetCoachNew(.OldPoss, True, .Teams(.OldPoss).AIOff = False And .Teams(.OldPoss).AIDef = False))
            If InStr(sDes, "*CoachOldOC*") <> 0 Then sDes = Replace(sDes, "*CoachOldOC*", fGetCoachNew(1 - .OldPoss, True, .Teams(.OldPoss).AIOff = False And .Teams(.OldPoss).AIDef = False))
            If InStr(sDes, "*CoachOldO*") <> 0 Then sDes = Replace(sDes, "*CoachOldO*", fGetCoachNew(1 - .OldPoss, True, .Teams(.OldPoss).AIOff = False And .Teams(.OldPoss).AIDef = False))

            ' The current-possession variants compute the Boolean from the same team whose name is
            ' returned.
            If InStr(sDes, "*CoachPC*") <> 0 Then sDes = Replace(sDes, "*CoachPC*", fGetCoachNew(.Poss, True, .Teams(.Poss).AIOff = False And .Teams(.Poss).AIDef = False))
            If InStr(sDes, "*CoachP*") <> 0 Then sDes = Replace(sDes, "*CoachP*", fGetCoachNew(.Poss, True, .Teams(.Poss).AIOff = False And .Teams(.Poss).AIDef = False))
            If InStr(sDes, "*CoachOC*") <> 0 Then sDes = Replace(sDes, "*CoachOC*", fGetCoachNew(1 - .Poss, True, .Teams(1 - .Poss).AIOff = False And .Teams(1 - .Poss).AIDef = False))
            If InStr(sDes, "*CoachO*") <> 0 Then sDes = Replace(sDes, "*CoachO*", fGetCoachNew(1 - .Poss, True, .Teams(1 - .Poss).AIOff = False And .Teams(1 - .Poss).AIDef = False))

            ' *FBN* names the first picked back with RB.Pos 2 who is not the ball carrier. If
            ' there is none, the token survives and the next line replaces it with "The Full
            ' Back".
            If InStr(sDes, "*FBN*") <> 0 Then
                For c = 1 To .Teams(o).RBNos.Count - 1
                    n = .Teams(o).RBNos(c)
                    With .Players(o).Players(n)
                        If .PickedRB = True Then
                            If .RB.Pos = 2 And n <> glGame(glGlobal.RTSGame).Play.Player Then
                                sDes = Replace(sDes, "*FBN*", pFullName(n, o))
                                Exit For
                            End If
                        End If
                    End With
                Next
            End If

            If InStr(sDes, "*FBN*") <> 0 Then sDes = Replace(sDes, "*FBN*", "The Full Back")
            ' *TEN* takes the picked receiver with Rec.Pos 5, other than the ball carrier, who has
            ' the highest Rec.PRR. Ties keep the first one found. A PRR of 0 is never chosen,
            ' which leaves the generic "The Tight End".
            If InStr(sDes, "*TEN*") <> 0 Then
                Dim tTE As Integer = 0, tPRR As Integer = 0
                For e = 1 To .Teams(o).RecNos.Count - 1
                    n = .Teams(o).RecNos(e)
                    With .Players(o).Players(n)
                        If .PickedRec = True Then
                            If .Rec.Pos = 5 And n <> glGame(glGlobal.RTSGame).Play.Player Then
                                If .Rec.PRR > tPRR Then tTE = n : tPRR = .Rec.PRR
                            End If
                        End If
                    End With
                Next
                If tTE > 0 Then sDes = Replace(sDes, "*TEN*", pFullName(tTE, o))
            End If
            If InStr(sDes, "*TEN*") <> 0 Then sDes = Replace(sDes, "*TEN*", "The Tight End")
            If InStr(sDes, "*BBN*") <> 0 Then
                ' A blocking-back slot whose player has UID 0 reads as "The Blocking Back".
                If .Players(o).Players(.Play.BBPlayer).UID = 0 Then
                    sDes = Replace(sDes, "*BBN*", "The Blocking Back")
                Else
                    sDes = Replace(sDes, "*BBN*", pFullName(.Play.BBPlayer, o))
                End If
            End If
            If InStr(sDes, "*WRN*") <> 0 Then sDes = Replace(sDes, "*WRN*", pFullName(.Play.Player, o))
            If InStr(sDes, "*WRS*") <> 0 Then sDes = Replace(sDes, "*WRS*", pSurname(.Play.Player, o))
            ' The lateral and block tokens read from Poss, not o, so they name players of the team
            ' in possession after the play.
            If InStr(sDes, "*LATS*") <> 0 Then sDes = Replace(sDes, "*LATS*", pSurname(.Play.LateralPlayer, .Poss))
            If InStr(sDes, "*LATN*") <> 0 Then sDes = Replace(sDes, "*LATN*", pFullName(.Play.LateralPlayer, .Poss))
            ' The kicker tokens use the kickoff, extra-point and general kicker slots of o. The
            ' return tokens *PRN*, *PRS*, *KRN* and *KRS* use .Play.Player on the other team, d.
            If InStr(sDes, "*KON*") <> 0 Then sDes = Replace(sDes, "*KON*", pFullName(.KOKick(o), o))
            If InStr(sDes, "*KOS*") <> 0 Then sDes = Replace(sDes, "*KOS*", pSurname(.KOKick(o), o))
            If InStr(sDes, "*PATN*") <> 0 Then sDes = Replace(sDes, "*PATN*", pFullName(.PATKick(o), o))
            If InStr(sDes, "*PATS*") <> 0 Then sDes = Replace(sDes, "*PATS*", pSurname(.PATKick(o), o))
            If InStr(sDes, "*KN*") <> 0 Then sDes = Replace(sDes, "*KN*", pFullName(.Kick(o), o))
            If InStr(sDes, "*KS*") <> 0 Then sDes = Replace(sDes, "*KS*", pSurname(.Kick(o), o))
            If InStr(sDes, "*PRN*") <> 0 Then sDes = Replace(sDes, "*PRN*", pFullName(.Play.Player, d))
            If InStr(sDes, "*PRS*") <> 0 Then sDes = Replace(sDes, "*PRS*", pSurname(.Play.Player, d))
            If InStr(sDes, "*SDCBN*") <> 0 Then sDes = Replace(sDes, "*SDCBN*", pFullName(.Play.SDCB, d))
            If InStr(sDes, "*SDCBS*") <> 0 Then sDes = Replace(sDes, "*SDCBS*", pSurname(.Play.SDCB, d))
            ' Lineman and defender tokens go through fGetDef. The full-name and surname tokens of
            ' a group share one slot, so they name the same player.
            If InStr(sDes, "*TN*") <> 0 Then sDes = Replace(sDes, "*TN*", fGetDef(11, True))
            If InStr(sDes, "*TS*") <> 0 Then sDes = Replace(sDes, "*TS*", fGetDef(11, False))
            If InStr(sDes, "*CBN*") <> 0 Then sDes = Replace(sDes, "*CBN*", fGetDef(7, True))
            If InStr(sDes, "*CBS*") <> 0 Then sDes = Replace(sDes, "*CBS*", fGetDef(7, False))
            If InStr(sDes, "*CN*") <> 0 Then sDes = Replace(sDes, "*CN*", fGetDef(9, True))
            If InStr(sDes, "*CS*") <> 0 Then sDes = Replace(sDes, "*CS*", fGetDef(9, False))
            If InStr(sDes, "*GN*") <> 0 Then sDes = Replace(sDes, "*GN*", fGetDef(10, True))
            If InStr(sDes, "*GS*") <> 0 Then sDes = Replace(sDes, "*GS*", fGetDef(10, False))
            If InStr(sDes, "*DTN*") <> 0 Then sDes = Replace(sDes, "*DTN*", fGetDef(6, True))
            If InStr(sDes, "*DTS*") <> 0 Then sDes = Replace(sDes, "*DTS*", fGetDef(6, False))
            If InStr(sDes, "*DEN*") <> 0 Then sDes = Replace(sDes, "*DEN*", fGetDef(5, True))
            If InStr(sDes, "*DES*") <> 0 Then sDes = Replace(sDes, "*DES*", fGetDef(5, False))
            ' When SafToDef is set, *SN* becomes "a defender" instead of drawing a safety. *SS*
            ' below has no such check.
            If InStr(sDes, "*SN*") <> 0 Then  'should always be a fixed name
                If .Play.SafToDef = True Then
                    sDes = Replace(sDes, "*SN*", "a defender")
                Else
                    sDes = Replace(sDes, "*SN*", fGetDef(8, True))
                End If
            End If
            If InStr(sDes, "*SS*") <> 0 Then sDes = Replace(sDes, "*SS*", fGetDef(8, False))
            If InStr(sDes, "*FRN*") <> 0 Then sDes = Replace(sDes, "*FRN*", fGetFRN)
            ' The sack tokens pass True for the Internet override. A token starting at character 3
            ' asks for capitals, which only affects the generic phrase.
            If InStr(sDes, "*SACKLB*") <> 0 Then sDes = Replace(sDes, "*SACKLB*", fGetCommSacker(3, InStr(sDes, "*SACKLB*") = 3, True))
            If InStr(sDes, "*SACKS*") <> 0 Then sDes = Replace(sDes, "*SACKS*", fGetCommSacker(8, InStr(sDes, "*SACKS*") = 3, True))
            ' The tackler and pass-defender tokens name defenders of 1 - o. A Player_PD of 0 reads
            ' "a defender".
            If InStr(sDes, "*TKLN*") <> 0 Then sDes = Replace(sDes, "*TKLN*", pFullName(.Play.Player_Tackle, 1 - o))
            If InStr(sDes, "*PDN*") <> 0 Then  'should always be a fixed name
                If .Play.Player_PD = 0 Then
                    sDes = Replace(sDes, "*PDN*", "a defender")
                Else
                    sDes = Replace(sDes, "*PDN*", pFullName(.Play.Player_PD, 1 - o))
                End If
            End If
            If InStr(sDes, "*PDS*") <> 0 Then  'should always be a fixed name
                If .Play.Player_PD = 0 Then
                    sDes = Replace(sDes, "*PDS*", "a defender")
                Else
                    sDes = Replace(sDes, "*PDS*", pSurname(.Play.Player_PD, 1 - o))
                End If
            End If
            If InStr(sDes, "*TKLS*") <> 0 Then sDes = Replace(sDes, "*TKLS*", pSurname(.Play.Player_Tackle, 1 - o))
            ' *SACKC* prefers the player already stored by fGetCommSacker, then the fallback
            ' dummy, and only then draws a new player from fAmIDL.
            If InStr(sDes, "*SACKC*") <> 0 Then
                If .Play.CommSackPlayer > 0 Then
                    sDes = Replace(sDes, "*SACKC*", pSurname(.Play.CommSackPlayer, 1 - o))
                Else
                    If .Play.CommSackDummy > 0 Then
                        sDes = Replace(sDes, "*SACKC*", pSurname(.Play.CommSackDummy, 1 - o))
                    Else
                        sDes = Replace(sDes, "*SACKC*", fGetCommSacker(2, InStr(sDes, "*SACKC*") = 3, True))
                    End If

                End If
            End If

            If InStr(sDes, "*FRS*") <> 0 Then sDes = Replace(sDes, "*FRS*", fGetFRS)
            If InStr(sDes, "*LBN*") <> 0 Then sDes = Replace(sDes, "*LBN*", fGetDef(3, True))

            If InStr(sDes, "*LBS*") <> 0 Then sDes = Replace(sDes, "*LBS*", fGetDef(3, False))
            If InStr(sDes, "*KRN*") <> 0 Then sDes = Replace(sDes, "*KRN*", pFullName(.Play.Player, d))
            If InStr(sDes, "*KRS*") <> 0 Then sDes = Replace(sDes, "*KRS*", pSurname(.Play.Player, d))
            If InStr(sDes, "*PN*") <> 0 Then
                ' On play 22, or when PuntInj is set, the punt tokens name the kicker rather than
                ' the punter.
                If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = 22 Or .Play.PuntInj = True Then
                    sDes = Replace(sDes, "*PN*", pFullName(.Kick(o), o))
                Else
                    sDes = Replace(sDes, "*PN*", pFullName(.Punt(o), o))
                End If
            End If
            If InStr(sDes, "*PS*") <> 0 Then
                If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = 22 Or .Play.PuntInj = True Then
                    sDes = Replace(sDes, "*PS*", pSurname(.Kick(o), o))
                Else
                    sDes = Replace(sDes, "*PS*", pSurname(.Punt(o), o))
                End If
            End If
            If InStr(sDes, "*INTN*") <> 0 Then
                ' PlayerInt may be stored as a negative number; the sign is dropped to get the
                ' player index.
                If .Play.PlayerInt > 0 Then
                    sDes = Replace(sDes, "*INTN*", pFullName(.Play.PlayerInt, d))
                Else
                    sDes = Replace(sDes, "*INTN*", pFullName(-.Play.PlayerInt, d))
                End If
            End If

            If InStr(sDes, "*INTS*") <> 0 Then
                If .Play.PlayerInt > 0 Then
                    sDes = Replace(sDes, "*INTS*", pSurname(.Play.PlayerInt, d))
                Else
                    sDes = Replace(sDes, "*INTS*", pSurname(-.Play.PlayerInt, d))
                End If
            End If

            If InStr(sDes, "*BLKN*") <> 0 Then sDes = Replace(sDes, "*BLKN*", pFullName(.Play.BlockPlayer, .Poss))
            If InStr(sDes, "*BLKS*") <> 0 Then sDes = Replace(sDes, "*BLKS*", pSurname(.Play.BlockPlayer, .Poss))
            ' *AINT* picks an uninjured defender weighted by Def.IntNum. Example: IntNum 2, 0 and
            ' 3 sum to 5. A draw of 3 passes the totals 2 and 2 and stops at the third player. If
            ' nothing matches, j stays 0 and player index 0 is named.
            If InStr(sDes, "*AINT*") <> 0 Then
                For c = 1 To .Players(d).Players.Count - 1
                    If .Players(d).Players(c).InjNew_Inj = False Then m = m + .Players(d).Players(c).Def.IntNum
                Next

                IRN("Comm Player AINT")
                ' The walk below uses the same uninjured filter as the total, so its running sum
                ' lines up with m.
                e = fRand(m, 2)
                m = 0
                For c = 1 To .Players(d).Players.Count - 1
                    If .Players(d).Players(c).InjNew_Inj = False Then
                        m = m + .Players(d).Players(c).Def.IntNum
                        If e <= m Then
                            j = c : Exit For
                        End If
                    End If
                Next
                sDes = Replace(sDes, "*AINT*", pSurname(j, d))
            End If
            ' The sack tokens carry their own leading space, so templates put them straight after
            ' a word. With no PlayerSack, *SACK* and *SACKBY* disappear, while *SACKDEF* reads " a
            ' defender".
            If InStr(sDes, "*SACK*") <> 0 Then
                If .Play.PlayerSack > 0 Then
                    sDes = Replace(sDes, "*SACK*", " " & pFullName(.Play.PlayerSack, d))
                Else
                    sDes = Replace(sDes, "*SACK*", "")
                End If
            End If

            If InStr(sDes, "*SACKBY*") <> 0 Then
                If .Play.PlayerSack > 0 Then
                    sDes = Replace(sDes, "*SACKBY*", " by " & pFullName(.Play.PlayerSack, d))
                Else
                    sDes = Replace(sDes, "*SACKBY*", "")
                End If
            End If

            If InStr(sDes, "*SACKDEF*") <> 0 Then
                If .Play.PlayerSack > 0 Then
                    sDes = Replace(sDes, "*SACKDEF*", " " & pFullName(.Play.PlayerSack, d))
                Else
                    sDes = Replace(sDes, "*SACKDEF*", " a defender")
                End If
            End If

            ' *DIST* and *DISTG* are only replaced when *DOWN* is present. *DIST* becomes "Goal"
            ' when YardLine plus the unclamped .ToGo passes 99, and the clamped distance
            ' otherwise. *DISTG* always gives the clamped number. Example: YardLine 95 with ToGo
            ' 10 gives "Goal".
            If InStr(sDes, "*DOWN*") <> 0 Then
                sDes = Replace(sDes, "*DOWN*", fGetTH(.Down))
                If .YardLine + .ToGo > 99 Then
                    sDes = Replace(sDes, "*DIST*", "Goal")
                Else
                    sDes = Replace(sDes, "*DIST*", Format(ToGo, ""))
                End If

                sDes = Replace(sDes, "*DISTG*", Format(ToGo, ""))
            End If
            ' Yard lines below 0 are in the end zone, and the absolute value gives the depth. -1
            ' reads "1 yard".
            If InStr(sDes, "*EZY*") <> 0 Then
                If .YardLine = -1 Then
                    sDes = Replace(sDes, "*EZY*", "1 yard")
                Else
                    sDes = Replace(sDes, "*EZY*", Math.Abs(.YardLine) & " yards")
                End If
            End If
            ' The depth comes from fRand(4, 2). A value of 1 reads "1 yard", and any other value
            ' reads "N yards".
            If InStr(sDes, "*DUMMYEZY*") <> 0 Then
                IRN("Comm DUMMYEZY")
                e = fRand(4, 2)
                If e = 1 Then
                    sDes = Replace(sDes, "*DUMMYEZY*", "1 yard")
                Else
                    sDes = Replace(sDes, "*DUMMYEZY*", Format(e, "") & " yards")
                End If

            End If

            ' *RYDS-* states a loss as a positive amount. Below -2 it gives "N yards", and -2 and
            ' -1 each pick one of three wordings. Example: ReturnYards -5 gives "5 yards".
            If InStr(sDes, "*RYDS-*") <> 0 Then
                Select Case ReturnYards
                    Case Is < -2
                        BPT = Format(-ReturnYards, "") & " yards"
                    Case -2
                        IRN("Comm RYDS-")
                        Select Case fRand(3, 2)
                            Case 1
                                BPT = "a couple of yards"
                            Case 2
                                BPT = "two yards"
                            Case 3
                                BPT = "2 yards"
                        End Select
                    Case -1
                        IRN("Comm RYDS-")
                        Select Case fRand(3, 2)
                            Case 1
                                BPT = "a yard"
                            Case 2
                                BPT = "one yard"
                            Case 3
                                BPT = "1 yard"
                        End Select
                End Select
                sDes = Replace(sDes, "*RYDS-*", BPT)
            End If

            ' *RYDS+* builds "a N yard", using "an" for numbers spoken with a leading vowel sound:
            ' 8, 11, 18 and 80 to 89. Example: 18 gives "an 18 yard", or "An 18 yard" when the
            ' token starts at character 3.
            If InStr(sDes, "*RYDS+*") <> 0 Then
                Select Case ReturnYards
                    Case 8, 11, 18
                        BPT = "n " & Format(ReturnYards, "") & " yard"
                    Case 80 To 89
                        BPT = "n " & Format(ReturnYards, "") & " yard"
                    Case Else
                        BPT = " " & Format(ReturnYards, "") & " yard"
                End Select
                If InStr(sDes, "*RYDS+*") = 3 Then
                    sDes = Replace(sDes, "*RYDS+*", "A" & BPT)
                Else
                    sDes = Replace(sDes, "*RYDS+*", "a" & BPT)
                End If
            End If

            ' A lateral of exactly 1 gives the bare word "yard", and other values give "N yards".
            If InStr(sDes, "*LATYDS*") <> 0 Then
                Select Case glGA(glGlobal.RTSGame).GAPBP(.PBPNo).LateralYds
                    Case 1
                        BPT = "yard"
                    Case Else
                        BPT = Format(glGA(glGlobal.RTSGame).GAPBP(.PBPNo).LateralYds, "") & " yards"
                End Select
                sDes = Replace(sDes, "*LATYDS*", BPT)
            End If

            ' *RYDS* describes a gain or loss. YardAdded 2 adds one yard and says "about", and
            ' YardAdded 1 says "about" with the same number. Example: 7 yards with YardAdded 2
            ' gives "about 8 yards", and -8 gives "an 8 yard loss".
            If InStr(sDes, "*RYDS*") <> 0 Then
                Select Case ReturnYards
                    Case Is < -2
                        ' Losses of more than 2 yards take "an" for 8, 11 and 18 and "a"
                        ' otherwise.
                        If ReturnYards = -8 Or ReturnYards = -11 Or ReturnYards = -18 Then
                            BPT = "an " & Format(-ReturnYards, "") & " yard loss"
                        Else
                            BPT = "a " & Format(-ReturnYards, "") & " yard loss"
                        End If
                    Case -2
                        IRN("Comm RYDS")
                        Select Case fRand(3, 2)
                            Case 1
                                BPT = "a loss of a couple"
                            Case 2
                                BPT = "a loss of two yards"
                            Case 3
                                BPT = "a 2 yard loss"
                        End Select
                    Case -1
                        IRN("Comm RYDS-")
                        Select Case fRand(3, 2)
                            Case 1
                                BPT = "a loss of a yard"
                            Case 2
                                BPT = "a loss of one"
                            Case 3
                                BPT = "a one yard loss"
                        End Select

                    ' Zero yards with any YardAdded above 0 reads "about 1 yard"; otherwise every
                    ' wording is "0 yards".
                    Case 0
                        If .Play.YardAdded > 0 Then
                            IRN("Comm RYDS-")
                            Select Case fRand(3, 2)
                                Case 1
                                    BPT = "about 1 yard"
                                Case 2
                                    BPT = "about a yard"
                                Case 3
                                    BPT = "about one yard"
                            End Select
                        Else
                            IRN("Comm RYDS-")
                            Select Case fRand(3, 2)
                                Case 1
                                    BPT = "0 yards"
                                Case 2
                                    BPT = "0 yards"
                                Case 3
                                    BPT = "0 yards"
                            End Select
                        End If
                    ' For one yard, YardAdded 2 reads as about two, YardAdded 1 as about one, and
                    ' otherwise plain one yard.
                    Case 1
                        If .Play.YardAdded = 2 Then
                            IRN("Comm RYDS-")
                            Select Case fRand(3, 2)
                                Case 1
                                    BPT = "about 2 yards"
                                Case 2
                                    BPT = "about two yards"
                                Case 3
                                    BPT = "around a couple of yards"
                            End Select
                        Else
                            If .Play.YardAdded = 1 Then
                                IRN("Comm RYDS-")
                                Select Case fRand(3, 2)
                                    Case 1
                                        BPT = "about 1 yard"
                                    Case 2
                                        BPT = "about a yard"
                                    Case 3
                                        BPT = "about one yard"
                                End Select
                            Else
                                IRN("Comm RYDS-")
                                Select Case fRand(3, 2)
                                    Case 1
                                        BPT = "1 yard"
                                    Case 2
                                        BPT = "1 yard"
                                    Case 3
                                        BPT = "one yard"
                                End Select
                            End If

                        End If
                    ' For two yards, YardAdded 2 reads as about three, YardAdded 1 as about two,
                    ' and otherwise a couple.
                    Case 2
                        If .Play.YardAdded = 2 Then
                            IRN("Comm RYDS-")
                            Select Case fRand(3, 2)
                                Case 1
                                    BPT = "about 3 yards"
                                Case 2
                                    BPT = "about three yards"
                                Case 3
                                    BPT = "around three yards"
                            End Select
                        Else
                            If .Play.YardAdded = 1 Then
                                IRN("Comm RYDS-")
                                Select Case fRand(3, 2)
                                    Case 1
                                        BPT = "about 2 yards"
                                    Case 2
                                        BPT = "about two yards"
                                    Case 3
                                        BPT = "around a couple of yards"
                                End Select
                            Else
                                IRN("Comm RYDS-")
                                Select Case fRand(3, 2)
                                    Case 1
                                        BPT = "2 yards"
                                    Case 2
                                        BPT = "a couple of yards"
                                    Case 3
                                        BPT = "two yards"
                                End Select
                            End If
                        End If
                    ' Above 2 yards the absolute value is shown, with one added first when
                    ' YardAdded is 2.
                    Case Else
                        If .Play.YardAdded = 2 Then
                            BPT = "about " & Format(Math.Abs(ReturnYards + 1), "") & " yards"
                        Else
                            If .Play.YardAdded = 1 Then
                                BPT = "about " & Format(Math.Abs(ReturnYards), "") & " yards"
                            Else
                                BPT = Format(Math.Abs(ReturnYards), "") & " yards"
                            End If
                        End If
                End Select

                sDes = Replace(sDes, "*RYDS*", BPT)
            End If

            ' PassLength 1 to 4 names the depth. For 5, the name depends on .Play.PlayNumber being
            ' 4, 5 or 6.
            If InStr(sDes, "*PT*") <> 0 Then
                Select Case .Play.PassLength
                    Case 1
                        BPT = "Long pass"
                    Case 2
                        BPT = "Medium long pass"
                    Case 3
                        BPT = "Medium pass"
                    Case 4
                        BPT = "Medium Short pass"
                    Case 5
                        Select Case .Play.PlayNumber
                            Case 4
                                BPT = "Screen Pass"
                            Case 5
                                BPT = "Flare Pass"
                            Case 6
                                BPT = "Quick Toss"
                        End Select
                End Select

                sDes = Replace(sDes, "*PT*", BPT)
            End If
            ' *ARBN* picks one of the offence's backs. e comes from fRand(Formation(o, 1), 2) and
            ' indexes .RB(o, e). A back with RB.Pos 1 is swapped for the other of slots 1 and 2
            ' when Formation(o, 1) is above 1. In a wildcat formation, the back returned by
            ' fGetWildcatRB is swapped out the same way. Example: with two backs, if slot 1 has
            ' RB.Pos 1, e becomes 2.
            If InStr(sDes, "*ARBN*") <> 0 Then
                If glInternet.Connected = True Then
                    IRN("Comm ARBN")
                End If
                e = fRand(.Formation(o, 1), 2)
                If .Players(o).Players(.RB(o, e)).RB.Pos = 1 Then
                    If .Formation(o, 1) > 1 Then
                        If e = 1 Then
                            e = 2
                        Else
                            e = 1
                        End If
                    End If
                End If
                If .WildCat = True Then
                    If fGetWildcatRB() = .RB(o, e) Then
                        If e = 2 Then
                            e = 1
                        Else
                            e = 2
                        End If
                    End If
                End If

                BP = Trim(.Players(o).Players(.RB(o, e)).cName) & " " & Trim(.Players(o).Players(.RB(o, e)).sName)
                sDes = Replace(sDes, "*ARBN*", BP)
            End If
            ' *ARBS* uses the same selection as *ARBN* but draws again, so the two tokens in one
            ' line may name different backs.
            If InStr(sDes, "*ARBS*") <> 0 Then
                If glInternet.Connected = True Then
                    IRN("Comm ARBS")
                End If
                e = fRand(.Formation(o, 1), 2)
                If .Players(o).Players(.RB(o, e)).RB.Pos = 1 Then
                    If .Formation(o, 1) > 1 Then
                        If e = 1 Then
                            e = 2
                        Else
                            e = 1
                        End If
                    End If
                End If
                If .WildCat = True Then
                    If fGetWildcatRB() = .RB(o, e) Then
                        If e = 2 Then
                            e = 1
                        Else
                            e = 2
                        End If
                    End If
                End If

                BP = Trim(.Players(o).Players(.RB(o, e)).sName)
                sDes = Replace(sDes, "*ARBS*", BP)
            End If
            ' *OBYL* passes YardLine plus the play's ReturnYds to fGetYL.
            If InStr(sDes, "*OBYL*") <> 0 Then sDes = Replace(sDes, "*OBYL*", fGetYL(.YardLine + .Play.ReturnYds))

            ' *YDS* uses .Play.ReturnYds directly, without the FX or fumble adjustments made to
            ' ReturnYards above. Example: 6 yards with YardAdded 1 gives "for a gain of about 6
            ' yards".
            If InStr(sDes, "*YDS*") <> 0 Then
                Select Case .Play.ReturnYds
                    Case Is < -1
                        sDes = Replace(sDes, "*YDS*", "for a loss of " & Format(-.Play.ReturnYds, "") & " yards")
                    Case -1
                        sDes = Replace(sDes, "*YDS*", "for a loss of a yard")
                    ' Zero yards with YardAdded 1 or 2 still reads "for about a yard".
                    Case 0
                        If .Play.YardAdded = 2 Then
                            sDes = Replace(sDes, "*YDS*", "for about a yard")
                        Else
                            If .Play.YardAdded = 1 Then
                                sDes = Replace(sDes, "*YDS*", "for about a yard")
                            Else
                                sDes = Replace(sDes, "*YDS*", "for no gain")
                            End If
                        End If
                    ' For one yard, YardAdded 2 says about 2, YardAdded 1 about a yard, and
                    ' otherwise a 1 yard gain.
                    Case 1
                        If .Play.YardAdded = 2 Then
                            sDes = Replace(sDes, "*YDS*", "for about 2 yards")
                        Else
                            If .Play.YardAdded = 1 Then
                                sDes = Replace(sDes, "*YDS*", "for about a yard")
                            Else
                                sDes = Replace(sDes, "*YDS*", "for a 1 yard gain")
                            End If
                        End If
                    Case Else

                        If glInternet.Connected = True Then IRN("Comm YDS")
                        ' When fRand(4, 2) returns 1, the unit " yards" is left off.
                        If fRand(4, 2) = 1 Then
                            If .Play.YardAdded = 2 Then
                                sDes = Replace(sDes, "*YDS*", "for a gain of about " & Format(.Play.ReturnYds + 1, ""))
                            Else
                                If .Play.YardAdded = 1 Then
                                    sDes = Replace(sDes, "*YDS*", "for a gain of about " & Format(.Play.ReturnYds, ""))
                                Else
                                    sDes = Replace(sDes, "*YDS*", "for a gain of " & Format(.Play.ReturnYds, ""))
                                End If
                            End If
                        Else
                            If .Play.YardAdded = 2 Then
                                sDes = Replace(sDes, "*YDS*", "for a gain of about " & Format(.Play.ReturnYds + 1, "") & " yards")
                            Else
                                If .Play.YardAdded = 1 Then
                                    sDes = Replace(sDes, "*YDS*", "for a gain of about " & Format(.Play.ReturnYds, "") & " yards")
                                Else
                                    sDes = Replace(sDes, "*YDS*", "for a gain of " & Format(.Play.ReturnYds, "") & " yards")
                                End If
                            End If
                        End If
                End Select
            End If

            ' *LY* phrases the lateral yards from the play-by-play record for this play.
            If InStr(sDes, "*LY*") <> 0 Then

                Select Case glGA(glGlobal.RTSGame).GAPBP(.PBPNo).LateralYds
                    Case Is < -1
                        sDes = Replace(sDes, "*LY*", "a loss of " & Format(-glGA(glGlobal.RTSGame).GAPBP(.PBPNo).LateralYds, "") & " yards")
                    Case -1
                        sDes = Replace(sDes, "*LY*", "a loss of a yard")
                    Case 0
                        sDes = Replace(sDes, "*LY*", "no gain")
                    Case 1
                        sDes = Replace(sDes, "*LY*", "a yard")
                    Case Else
                        sDes = Replace(sDes, "*LY*", Format(glGA(glGlobal.RTSGame).GAPBP(.PBPNo).LateralYds, "") & " yards")
                End Select
            End If
            ' ReturnYards is overwritten here with the play-by-play fumble yards. Under college
            ' rules it gets the same lost or kept adjustment as above, using the play-by-play
            ' FumbleYardsAdjust.
            If InStr(sDes, "*FYDS*") <> 0 Then
                ReturnYards = glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumbleYds

                If glUserOpt.College = True Then
                    If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayerRec <> glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayer Then
                        If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumbleLost = True Then
                            ReturnYards = glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumbleYds + glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumbleYardsAdjust
                        Else
                            ReturnYards = glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumbleYds - glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumbleYardsAdjust
                        End If
                    End If
                End If
                Select Case ReturnYards
                    Case Is < -1
                        sDes = Replace(sDes, "*FYDS*", "after a loss of " & Format(-ReturnYards, "") & " yards")
                    Case -1
                        sDes = Replace(sDes, "*FYDS*", "after a loss of a yard")
                    Case 0
                        sDes = Replace(sDes, "*FYDS*", "after no gain")
                    Case 1
                        sDes = Replace(sDes, "*FYDS*", "after a 1 yard gain")
                    Case Else
                        sDes = Replace(sDes, "*FYDS*", "after a gain of " & Format(ReturnYards, "") & " yards")
                End Select
            End If

            ' Team tokens use the nickname when fRand(100, 2) is at or below glOptions.NickNames,
            ' or when NickAll is set. The nickname gets "the", or "The" when the token starts at
            ' character 3, and fParseString makes the following verb plural. Otherwise the AKA is
            ' used as is. A YearGame adds a quote mark and the year from fGetYearRight. *OPP* and
            ' *POS* follow Poss.
            If InStr(sDes, "*OPP*") <> 0 Then
                If glInternet.Connected = True Then IRN("  ")
                If fRand(100, 2) <= glOptions.NickNames Or .Teams(1 - .Poss).NickAll = True Then
                    ' From here on, d holds the token's position, not the defending team.
                    d = InStr(sDes, "*OPP*")
                    ' fParseString has to run before the token is replaced, because it reads the
                    ' text just after the token's end at d + 5.
                    sDes = fParseString(sDes, d, 5)
                    If .YearGame = True Then
                        If d = 3 Then
                            sDes = Replace(sDes, "*OPP*", "The '" & fGetYearRight(.Teams(1 - .Poss).Year, 2, 1 - .Poss) & " " & glTeamDB(.Teams(1 - .Poss).ID).Nickname)
                        Else

                            sDes = Replace(sDes, "*OPP*", "the '" & fGetYearRight(.Teams(1 - .Poss).Year, 2, 1 - .Poss) & " " & Trim(glTeamDB(.Teams(1 - .Poss).ID).Nickname))
                        End If

                    Else
                        If d = 3 Then
                            sDes = Replace(sDes, "*OPP*", "The " & Trim(glTeamDB(.Teams(1 - .Poss).ID).Nickname))
                        Else
                            sDes = Replace(sDes, "*OPP*", "the " & Trim(glTeamDB(.Teams(1 - .Poss).ID).Nickname))
                        End If

                    End If
                Else
                    If .YearGame = True Then
                        sDes = Replace(sDes, "*OPP*", "'" & fGetYearRight(.Teams(1 - .Poss).Year, 2, 1 - .Poss) & " " & Trim(glTeamDB(.Teams(1 - .Poss).ID).AKA))
                    Else
                        sDes = Replace(sDes, "*OPP*", Trim(glTeamDB(.Teams(1 - .Poss).ID).AKA))
                    End If

                End If
            End If
            If InStr(sDes, "*POS*") <> 0 Then
                If glInternet.Connected = True Then
                    IRN("Comm POS")
                End If
                ' *POS* repeats the *OPP* rules for the team in possession, but takes the year
                ' from glTeamDB rather than from the Teams entry.
                If fRand(100, 2) <= glOptions.NickNames Or .Teams(.Poss).NickAll = True Then
                    d = InStr(sDes, "*POS*")
                    sDes = fParseString(sDes, d, 5)
                    If .YearGame = True Then
                        If d = 3 Then
                            sDes = Replace(sDes, "*POS*", "The '" & fGetYearRight(CInt(glTeamDB(.Teams(.Poss).ID).Year), 2, .Poss) & " " & Trim(glTeamDB(.Teams(.Poss).ID).Nickname))
                        Else
                            sDes = Replace(sDes, "*POS*", "the '" & fGetYearRight(CInt(glTeamDB(.Teams(.Poss).ID).Year), 2, .Poss) & " " & Trim(glTeamDB(.Teams(.Poss).ID).Nickname))
                        End If
                    Else
                        If d = 3 Then
                            sDes = Replace(sDes, "*POS*", "The " & Trim(glTeamDB(.Teams(.Poss).ID).Nickname))
                        Else
                            sDes = Replace(sDes, "*POS*", "the " & Trim(glTeamDB(.Teams(.Poss).ID).Nickname))
                        End If
                    End If
                Else
                    If .YearGame = True Then
                        sDes = Replace(sDes, "*POS*", "'" & fGetYearRight(CInt(glTeamDB(.Teams(.Poss).ID).Year), 2, .Poss) & " " & Trim(glTeamDB(.Teams(.Poss).ID).AKA))
                    Else
                        sDes = Replace(sDes, "*POS*", Trim(glTeamDB(.Teams(.Poss).ID).AKA))
                    End If
                End If
            End If

            'Added OPPN for Nicknames
            If InStr(sDes, "*OPPN*") <> 0 Then sDes = Replace(sDes, "*OPPN*", Trim(glTeamDB(.Teams(1 - .Poss).ID).Nickname))

            'Added POSN for Nicknames
            If InStr(sDes, "*POSN*") <> 0 Then sDes = Replace(sDes, "*POSN*", Trim(glTeamDB(.Teams(.Poss).ID).Nickname))

            ' *OPPO* and *POSO* follow o (OldPoss) and pass a token length of 6 to fParseString.
            If InStr(sDes, "*OPPO*") <> 0 Then
                If glInternet.Connected = True Then
                    IRN("Comm OPPO")
                End If
                If fRand(100, 2) <= glOptions.NickNames Or .Teams(1 - o).NickAll = True Then
                    d = InStr(sDes, "*OPPO*")
                    sDes = fParseString(sDes, d, 6)
                    If .YearGame = True Then
                        If d = 3 Then
                            sDes = Replace(sDes, "*OPPO*", "The '" & fGetYearRight(CInt(glTeamDB(.Teams(1 - o).ID).Year), 2, 1 - o) & " " & Trim(glTeamDB(.Teams(1 - o).ID).Nickname))
                        Else
                            sDes = Replace(sDes, "*OPPO*", "the '" & fGetYearRight(CInt(glTeamDB(.Teams(1 - o).ID).Year), 2, 1 - o) & " " & Trim(glTeamDB(.Teams(1 - o).ID).Nickname))
                        End If
                    Else
                        If d = 3 Then
                            sDes = Replace(sDes, "*OPPO*", "The " & Trim(glTeamDB(.Teams(1 - o).ID).Nickname))
                        Else
                            sDes = Replace(sDes, "*OPPO*", "the " & Trim(glTeamDB(.Teams(1 - o).ID).Nickname))
                        End If
                    End If
                Else
                    If .YearGame = True Then
                        sDes = Replace(sDes, "*OPPO*", "'" & fGetYearRight(CInt(glTeamDB(.Teams(1 - o).ID).Year), 2, 1 - o) & " " & Trim(glTeamDB(.Teams(1 - o).ID).AKA))
                    Else
                        sDes = Replace(sDes, "*OPPO*", Trim(glTeamDB(.Teams(1 - o).ID).AKA))
                    End If
                End If
            End If

            If InStr(sDes, "*POSO*") <> 0 Then
                If glInternet.Connected = True Then
                    IRN("Comm POSO")
                End If
                If fRand(100, 2) <= glOptions.NickNames Or .Teams(o).NickAll = True Then
                    d = InStr(sDes, "*POSO*")
                    sDes = fParseString(sDes, d, 6)
                    If .YearGame = True Then
                        If d = 3 Then
                            sDes = Replace(sDes, "*POSO*", "The '" & fGetYearRight(CInt(glTeamDB(.Teams(o).ID).Year), 2, o) & " " & Trim(glTeamDB(.Teams(o).ID).Nickname))
                        Else
                            sDes = Replace(sDes, "*POSO*", "the '" & fGetYearRight(CInt(glTeamDB(.Teams(o).ID).Year), 2, o) & " " & Trim(glTeamDB(.Teams(o).ID).Nickname))
                        End If
                    Else
                        If d = 3 Then
                            sDes = Replace(sDes, "*POSO*", "The " & Trim(glTeamDB(.Teams(o).ID).Nickname))
                        Else
                            sDes = Replace(sDes, "*POSO*", "the " & Trim(glTeamDB(.Teams(o).ID).Nickname))
                        End If
                    End If
                Else
                    If .YearGame = True Then
                        sDes = Replace(sDes, "*POSO*", "'" & fGetYearRight(CInt(glTeamDB(.Teams(o).ID).Year), 2, o) & " " & Trim(glTeamDB(.Teams(o).ID).AKA))
                    Else
                        sDes = Replace(sDes, "*POSO*", Trim(glTeamDB(.Teams(o).ID).AKA))
                    End If
                End If
            End If

            ' The bare nickname tokens are replaced without "the" and without any verb change.
            If InStr(sDes, "*OPPNO*") <> 0 Then sDes = Replace(sDes, "*OPPNO*", Trim(glTeamDB(.Teams(1 - o).ID).Nickname))
            If InStr(sDes, "*POSNO*") <> 0 Then sDes = Replace(sDes, "*POSNO*", Trim(glTeamDB(.Teams(o).ID).Nickname))

            ' Final clean-up: *MISC* is filled, "s's" becomes "s'", and " Jr." is removed wherever
            ' it appears.
            sDes = Replace(sDes, "*MISC*", sMisc)
            sDes = Replace(sDes, "s's", "s'")
            sDes = Replace(sDes, " Jr.", "")
            ' Mid$ as a statement overwrites the first three characters only when they are exactly
            ' lower-case "the".
            If Mid(sDes, 1, 3) = "the" Then Mid$(sDes, 1, 3) = "The"
            ' Blank results are not queued. Otherwise the text goes to the Comm list with a colour
            ' from sPen: -2 stays -2, 1 and -1 become 0, 2 and 3 become 2, 4 becomes 3, 5 becomes
            ' 4, and 99 becomes -1. -3, 0 and any other value keep 0.
            If Trim(sDes) <> "" Then
                .Comm.Add(New c_CommDetail)
                .Comm(.Comm.Count - 1).Store = sDes
                With .Comm(.Comm.Count - 1)
                    .Colour = 0
                    Select Case sPen
                        Case -2
                            .Colour = -2		'white fade to grey
                        Case -3
                            'Plain ...nothing happens
                        Case -1, 1
                            .Colour = 0	'White
                        Case 2
                            .Colour = 2	'Black
                        Case 3
                            .Colour = 2 	'Black
                        Case 4
                            .Colour = 3	'Dark teal fade to grey
                        Case 5
                            .Colour = 4	'Dark Pink fade to grey
                        Case 99 'Normally white but for COL fade it's red
                            .Colour = -1	'Hilite
                        Case 0
                            'Normally ..nothing happens but in GoalPost filming we need to ensure the comm is recorded
                            'eg Turnover Comm is played later in the GoalPost filming ...but will not have been recorded
                    End Select
                    ' Delay is stored unchanged, and Sound is converted by fConvertSound.
                    .Delay = sDelay
                    .Sound = fConvertSound(sSound)
                End With

                ' The film copy takes the Comm entry's colour and the same text, converted sound
                ' and delay.
                glGA(glGlobal.RTSGame).FilmComm.Add(New c_FilmComm)
                With glGA(glGlobal.RTSGame).FilmComm(glGA(glGlobal.RTSGame).FilmComm.Count - 1)
                    .GF_Colour = glGame(glGlobal.RTSGame).Comm(glGame(glGlobal.RTSGame).Comm.Count - 1).Colour
                    .GF_Sound = 0
                    .GFDelay = 0
                    .Store = sDes
                    .GF_Sound = fConvertSound(sSound)
                    .GFDelay = sDelay
                End With
            End If
        End With

    End Sub

    ''' <summary>
    ''' Names the fumble recoverer by looking up the play-by-play FumblePlayerRec in glUIDDB;
    ''' fGetFRS gives the surname only.
    ''' </summary>
    Public Function fGetFRN() As String
        fGetFRN = Trim(glUIDDB(glGA(glGlobal.RTSGame).GAPBP(glGame(glGlobal.RTSGame).PBPNo).FumblePlayerRec).cName) & " " & Trim(glUIDDB(glGA(glGlobal.RTSGame).GAPBP(glGame(glGlobal.RTSGame).PBPNo).FumblePlayerRec).sName)
    End Function

    Public Function fGetFRS() As String
        fGetFRS = Trim(glUIDDB(glGA(glGlobal.RTSGame).GAPBP(glGame(glGlobal.RTSGame).PBPNo).FumblePlayerRec).sName)
    End Function

    ''' <summary>
    ''' Replaces the field-position tokens in sDes by reference. Yard lines count from the offence's
    ''' own goal. Under 50 is its own half and 50 is midfield. Over 50 is named from the other side
    ''' as 100 minus the line. Past 99 or below 1 is the end zone. Team labels are built first for
    ''' Poss (TeamBA, TeamOA) and for OldPoss (tTeamBA, tTeamOA).
    ''' </summary>
    Public Sub ChangeYL(ByRef sDes As String)
        Dim DYL As String, CP As String, iA As Integer, TeamBA As String, TeamOA As String
        Dim tTeamBA As String, tTeamOA As String
        With glGame(glGlobal.RTSGame)

            TeamBA = Trim(glTeamDB(.Teams(.Poss).ID).AKA)
            TeamOA = Trim(glTeamDB(.Teams(1 - .Poss).ID).AKA)
            If .YearGame = True Then
                TeamBA = "'" & fGetYearRight(CInt(glTeamDB(.Teams(.Poss).ID).Year), 2, .Poss) & " " & Trim(glTeamDB(.Teams(.Poss).ID).AKA)
                TeamOA = "'" & fGetYearRight(CInt(glTeamDB(.Teams(1 - .Poss).ID).Year), 2, 1 - .Poss) & " " & Trim(glTeamDB(.Teams(1 - .Poss).ID).AKA)
            End If

            ' NickAll replaces a label with "the" plus the nickname, even in a year game.
            If .Teams(.Poss).NickAll = True Then TeamBA = "the " & Trim(glTeamDB(.Teams(.Poss).ID).Nickname)
            If .Teams(1 - .Poss).NickAll = True Then TeamOA = "the " & Trim(glTeamDB(.Teams(1 - .Poss).ID).Nickname)

            tTeamBA = Trim(glTeamDB(.Teams(.OldPoss).ID).AKA)
            tTeamOA = Trim(glTeamDB(.Teams(1 - .OldPoss).ID).AKA)
            If .YearGame = True Then
                tTeamBA = "'" & fGetYearRight(CInt(glTeamDB(.Teams(.OldPoss).ID).Year), 2, .OldPoss) & " " & Trim(glTeamDB(.Teams(.OldPoss).ID).AKA)
                tTeamOA = "'" & fGetYearRight(CInt(glTeamDB(.Teams(1 - .OldPoss).ID).Year), 2, 1 - .OldPoss) & " " & Trim(glTeamDB(.Teams(1 - .OldPoss).ID).AKA)
            End If

            If .Teams(.OldPoss).NickAll = True Then tTeamBA = "the " & Trim(glTeamDB(.Teams(.OldPoss).ID).Nickname)
            If .Teams(1 - .OldPoss).NickAll = True Then tTeamOA = "the " & Trim(glTeamDB(.Teams(1 - .OldPoss).ID).Nickname)

            ' *DYL* below 50 gives "from their own N" or "from the N", chosen by fRand. Over 50 it
            ' names the opponent's side. Example: YardLine 63 gives "from the <team> 37" or "from
            ' <team>'s 37".
            If InStr(sDes, "*DYL*") <> 0 Then
                If .YardLine < 50 Then
                    If glInternet.Connected = True Then IRN("YL DYL")
                    If fRand(2, 2) = 1 Then
                        DYL = "from their own " & Format(.YardLine, "")
                    Else
                        DYL = "from the " & Format(.YardLine, "")
                    End If

                Else
                    ' Exactly 50 reads "from midfield", with no random draw.
                    If .YardLine = 50 Then
                        DYL = "from midfield"
                    Else
                        If glInternet.Connected = True Then IRN("YL DYL")
                        ' The "the <team> N" form is used when the label ends in s or fRand(3, 2)
                        ' returns 1, unless OldPoss has NickAll set. Otherwise the possessive form
                        ' is used.
                        If (LCase(Right(TeamOA, 1)) = "s" Or fRand(3, 2) = 1) And .Teams(.OldPoss).NickAll = False Then
                            DYL = "from the " & TeamOA & " " & Format(100 - .YardLine, "")
                        Else
                            DYL = "from " & TeamOA & "'s " & Format(100 - .YardLine, "")
                        End If
                    End If
                End If
                sDes = Replace(sDes, "*DYL*", DYL)


            End If

            If InStr(sDes, "*CYL*") <> 0 Then
                ' For *CYL* the catch spot is OriginalYardLine + PassCatch. The opponent is named
                ' only when the play started at 50 or below and the spot is past 50. Example:
                ' start 45 and catch 20 give 65, "at the <team> 35". Start 55 and catch 10 give
                ' "at the 35".
                iA = .Play.OriginalYardLine + .PassCatch
                If iA > 99 Then
                    DYL = "in the End Zone"
                Else
                    If iA < 1 Then
                        DYL = "in the End Zone"
                    Else
                        If .Play.OriginalYardLine < 51 And iA > 50 Then
                            If glInternet.Connected = True Then IRN("YL CYL")
                            If (LCase(Right(TeamOA, 1)) = "s" Or fRand(3, 2) = 1) And .Teams(.OldPoss).NickAll = False Then
                                DYL = "at the " & TeamOA & " " & Format(100 - iA, "")
                            Else
                                DYL = "at " & TeamOA & "'s " & Format(100 - iA, "")
                            End If
                        Else
                            ' Without a midfield crossing, no team is named. Under 50 the number
                            ' is used as is, and over 50 as 100 minus it.
                            If iA < 50 Then
                                DYL = "at the " & Format(iA, "")
                            Else
                                If iA = 50 Then
                                    DYL = "at midfield"
                                Else
                                    DYL = "at the " & Format(100 - iA, "")
                                End If
                            End If
                        End If
                    End If
                End If
                sDes = Replace(sDes, "*CYL*", DYL)
            End If

            If InStr(sDes, "*RetYL*") <> 0 Then
                ' *RetYL* uses RetYL plus ReturnYds and names tTeamBA, the OldPoss label, when the
                ' return crosses midfield.
                iA = .Play.RetYL + .Play.ReturnYds
                If iA > 99 Then
                    DYL = "in the End Zone"
                Else
                    If iA < 1 Then
                        DYL = "in the End Zone"
                    Else
                        If .Play.RetYL < 51 And iA > 50 Then
                            If glInternet.Connected = True Then IRN("YL RetYL")
                            If (LCase(Right(tTeamBA, 1)) = "s" Or fRand(3, 2) = 1) And .Teams(.OldPoss).NickAll = False Then
                                DYL = "at the " & tTeamBA & " " & Format(100 - iA, "")
                            Else
                                DYL = "at " & tTeamBA & "'s " & Format(100 - iA, "")
                            End If
                        Else
                            If iA < 50 Then
                                DYL = "at the " & Format(iA, "")
                            Else
                                If iA = 50 Then
                                    DYL = "at midfield"
                                Else
                                    DYL = "at the " & Format(100 - iA, "")
                                End If
                            End If
                        End If
                    End If
                End If
                sDes = Replace(sDes, "*RetYL*", DYL)
            End If

            If InStr(sDes, "*FumbYL*") <> 0 Then
                ' For *FumbYL*, a spot below 1 with 0 fumble yards removes the token instead of
                ' saying end zone.
                iA = .Play.FumbYL + glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumbleYds
                If iA > 99 Then
                    DYL = "in the End Zone"
                Else
                    If iA < 1 Then
                        If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumbleYds = 0 Then
                            DYL = ""
                        Else
                            DYL = "in the End Zone"
                        End If
                    Else
                        If .Play.FumbYL < 51 And iA > 50 Then
                            If glInternet.Connected = True Then IRN("YL FumbYL")
                            If (LCase(Right(TeamOA, 1)) = "s" Or fRand(3, 2) = 1) And .Teams(.OldPoss).NickAll = False Then
                                DYL = "at the " & TeamOA & " " & Format(100 - iA, "")
                            Else
                                DYL = "at " & TeamOA & "'s " & Format(100 - iA, "")
                            End If
                        Else
                            If iA < 50 Then
                                DYL = "at the " & Format(iA, "")
                            Else
                                If iA = 50 Then
                                    DYL = "at midfield"
                                Else
                                    DYL = "at the " & Format(100 - iA, "")
                                End If
                            End If
                        End If
                    End If
                End If
                sDes = Replace(sDes, "*FumbYL*", DYL)
            End If


            If InStr(sDes, "*NYL*") <> 0 Then
                ' *NYL* and *NYLT* add one yard when YardAdded is 2, as *RYDS* does. *NYL* names
                ' tTeamOA, the OldPoss opponent label, and reads "at". *NYLT* names TeamOA and
                ' reads "to".
                If .Play.YardAdded = 2 Then
                    iA = .Play.OriginalYardLine + .Play.ReturnYds + 1
                Else
                    iA = .Play.OriginalYardLine + .Play.ReturnYds
                End If

                If iA > 99 Then
                    DYL = "In the End Zone"
                Else
                    If iA < 1 Then
                        DYL = "In the End Zone"
                    Else
                        If .Play.OriginalYardLine < 51 And iA > 50 Then
                            If glInternet.Connected = True Then IRN("YL NYL")
                            If (LCase(Right(tTeamOA, 1)) = "s" Or fRand(3, 2) = 1) And .Teams(.OldPoss).NickAll = False Then
                                DYL = "at the " & tTeamOA & " " & Format(100 - iA, "")
                            Else
                                DYL = "at " & tTeamOA & "'s " & Format(100 - iA, "")
                            End If
                        Else
                            If iA < 50 Then
                                DYL = "at the " & Format(iA, "")
                            Else
                                If iA = 50 Then
                                    DYL = "at midfield"
                                Else
                                    DYL = "at the " & Format(100 - iA, "")
                                End If
                            End If
                        End If
                    End If
                End If
                sDes = Replace(sDes, "*NYL*", DYL)
            End If

            If InStr(sDes, "*NYLT*") <> 0 Then
                If .Play.YardAdded = 2 Then
                    iA = .Play.OriginalYardLine + .Play.ReturnYds + 1
                Else
                    iA = .Play.OriginalYardLine + .Play.ReturnYds
                End If

                If iA > 99 Then
                    DYL = "Into the End Zone"
                Else
                    If iA < 1 Then
                        DYL = "Into the End Zone"
                    Else
                        If .Play.OriginalYardLine < 51 And iA > 50 Then
                            If glInternet.Connected = True Then IRN("YL NYLT")
                            If (LCase(Right(TeamOA, 1)) = "s" Or fRand(3, 2) = 1) And .Teams(.OldPoss).NickAll = False Then
                                DYL = "to the " & TeamOA & " " & Format(100 - iA, "")
                            Else
                                DYL = "to " & TeamOA & "'s " & Format(100 - iA, "")
                            End If
                        Else
                            If iA < 50 Then
                                DYL = "to the " & Format(iA, "")
                            Else
                                If iA = 50 Then
                                    DYL = "to midfield"
                                Else
                                    DYL = "to the " & Format(100 - iA, "")
                                End If
                            End If
                        End If
                    End If
                End If
                sDes = Replace(sDes, "*NYLT*", DYL)
            End If

            ' *PuntYL* uses the current YardLine. Under 50 it names TeamBA, the team now in
            ' possession, and over 50 its opponent.
            If InStr(sDes, "*PuntYL*") <> 0 Then
                If .YardLine > 99 Then
                    DYL = "In the End Zone"
                Else
                    If .YardLine < 1 Then
                        DYL = "In the End Zone"
                    Else
                        If .YardLine < 50 Then
                            If glInternet.Connected = True Then IRN("YL PuntYL")
                            If (LCase(Right(TeamBA, 1)) = "s" Or fRand(3, 2) = 1) And .Teams(.OldPoss).NickAll = False Then
                                DYL = "at the " & TeamBA & " " & Format(.YardLine, "")
                            Else
                                DYL = "at " & TeamBA & "'s " & Format(.YardLine, "")

                            End If
                        Else
                            If .YardLine > 50 Then
                                If glInternet.Connected = True Then IRN("YL PuntYL")
                                If (LCase(Right(TeamOA, 1)) = "s" Or fRand(3, 2) = 1) And .Teams(.OldPoss).NickAll = False Then
                                    DYL = "at the " & TeamOA & " " & Format(100 - .YardLine, "")
                                Else
                                    DYL = "at " & TeamOA & "'s " & Format(100 - .YardLine, "")

                                End If
                            Else
                                ' Exactly 50 reads "at midfield".
                                DYL = "at midfield"
                            End If
                        End If
                    End If
                End If
                sDes = Replace(sDes, "*PuntYL*", DYL)


            End If
            ' *YL* under 50 says "at their own N" with no team name. Over 50 it follows the same
            ' naming rule as the other tokens.
            If InStr(sDes, "*YL*") <> 0 Then
                If .YardLine > 99 Then
                    DYL = "In the End Zone"
                Else
                    If .YardLine < 1 Then
                        DYL = "In the End Zone"
                    Else
                        If .YardLine < 50 Then

                            DYL = "at their own " & Format(.YardLine, "")  ' we don't know if they are playing for the new team name or the old one so leave
                        Else
                            If .YardLine > 50 Then
                                If glInternet.Connected = True Then IRN("YL YL")
                                If (LCase(Right(TeamOA, 1)) = "s" Or fRand(3, 2) = 1) And .Teams(.OldPoss).NickAll = False Then
                                    DYL = "at the " & TeamOA & " " & Format(100 - .YardLine, "")
                                Else
                                    DYL = "at " & TeamOA & "'s " & Format(100 - .YardLine, "")
                                End If

                            Else
                                DYL = "at midfield"
                            End If
                        End If
                    End If
                End If

                sDes = Replace(sDes, "*YL*", DYL)

            End If
            ' *XYL* works like *CYL* but uses the current YardLine, compared with
            ' OriginalYardLine.
            If InStr(sDes, "*XYL*") <> 0 Then
                If .YardLine > 99 Then
                    DYL = "In the End Zone"
                Else
                    If .YardLine < 1 Then
                        DYL = "In the End Zone"
                    Else
                        If .Play.OriginalYardLine < 51 And .YardLine > 50 Then
                            If glInternet.Connected = True Then IRN("YL XYL")
                            If (LCase(Right(TeamOA, 1)) = "s" Or fRand(3, 2) = 1) And .Teams(.OldPoss).NickAll = False Then
                                DYL = "at the " & TeamOA & " " & Format(100 - .YardLine, "")
                            Else
                                DYL = "at " & TeamOA & "'s " & Format(100 - .YardLine, "")
                            End If
                        Else
                            If .YardLine < 50 Then
                                DYL = "at the " & Format(.YardLine, "")
                            Else
                                If .YardLine = 50 Then
                                    DYL = "at midfield"
                                Else
                                    DYL = "at the " & Format(100 - .YardLine, "")
                                End If
                            End If
                        End If
                    End If
                End If
                sDes = Replace(sDes, "*XYL*", DYL)
            End If
        End With

    End Sub

    ''' <summary>
    ''' Makes the verb straight after a nickname token agree with a plural subject. sPos is where
    ''' the token starts and sPosLength is its length, so sPos + sPosLength is the character just
    ''' after it. Example: "*OPP* is ahead" with sPos 1 and length 5. Mid$ from 6 is " is ", the
    ''' left part is "*OPP*", and the first " is " in the rest becomes " are ".
    ''' </summary>
    Public Function fParseString(ByVal sS As String, ByVal sPos As Integer, ByVal sPosLength As Integer)
        Dim sLeft As String, sRight As String
        Dim sLeftS As String
        Dim sRightS As String
        fParseString = ""
        ' Each check tests the same position on the updated string. Replace with start 1 and count
        ' 1 changes only the matched word at the front of the right part. Once a word has been
        ' changed, no later pattern matches there, so at most one verb changes.
        If Mid$(sS, sPos + sPosLength, 4) = " is " Then
            sLeft = Left$(sS, sPos + sPosLength - 1)
            sRight = Right$(sS, Len(sS) - sPos - sPosLength + 1)
            sRight = Replace(sRight, " is ", " are ", 1, 1)
            sS = sLeft & sRight
        End If


        If Mid$(sS, sPos + sPosLength, 7) = " shows " Then
            sLeft = Left$(sS, sPos + sPosLength - 1)
            sRight = Right$(sS, Len(sS) - sPos - sPosLength + 1)
            sRight = Replace(sRight, " shows ", " show ", 1, 1)
            sS = sLeft & sRight
        End If

        If Mid$(sS, sPos + sPosLength, 7) = " seems " Then
            sLeft = Left$(sS, sPos + sPosLength - 1)
            sRight = Right$(sS, Len(sS) - sPos - sPosLength + 1)
            sRight = Replace(sRight, " seems ", " seem ", 1, 1)
            sS = sLeft & sRight
        End If

        If Mid$(sS, sPos + sPosLength, 9) = " expects " Then
            sLeft = Left$(sS, sPos + sPosLength - 1)
            sRight = Right$(sS, Len(sS) - sPos - sPosLength + 1)
            sRight = Replace(sRight, " expects ", " expect ", 1, 1)
            sS = sLeft & sRight
        End If

        If Mid$(sS, sPos + sPosLength, 7) = " drops " Then
            sLeft = Left$(sS, sPos + sPosLength - 1)
            sRight = Right$(sS, Len(sS) - sPos - sPosLength + 1)
            sRight = Replace(sRight, " drops ", " drop ", 1, 1)
            sS = sLeft & sRight
        End If

        If Mid$(sS, sPos + sPosLength, 8) = " scores " Then
            sLeft = Left$(sS, sPos + sPosLength - 1)
            sRight = Right$(sS, Len(sS) - sPos - sPosLength + 1)
            sRight = Replace(sRight, " scores ", " score ", 1, 1)
            sS = sLeft & sRight
        End If

        If Mid$(sS, sPos + sPosLength, 8) = " closes " Then
            sLeft = Left$(sS, sPos + sPosLength - 1)
            sRight = Right$(sS, Len(sS) - sPos - sPosLength + 1)
            sRight = Replace(sRight, " closes ", " close ", 1, 1)
            sS = sLeft & sRight
        End If

        If Mid$(sS, sPos + sPosLength, 8) = " boosts " Then
            sLeft = Left$(sS, sPos + sPosLength - 1)
            sRight = Right$(sS, Len(sS) - sPos - sPosLength + 1)
            sRight = Replace(sRight, " boosts ", " boost ", 1, 1)
            sS = sLeft & sRight
        End If

        If Mid$(sS, sPos + sPosLength, 8) = " elects " Then
            sLeft = Left$(sS, sPos + sPosLength - 1)
            sRight = Right$(sS, Len(sS) - sPos - sPosLength + 1)
            sRight = Replace(sRight, " elects ", " elect ", 1, 1)
            sS = sLeft & sRight
        End If

        If Mid$(sS, sPos + sPosLength, 8) = " trails " Then
            sLeft = Left$(sS, sPos + sPosLength - 1)
            sRight = Right$(sS, Len(sS) - sPos - sPosLength + 1)
            sRight = Replace(sRight, " trails ", " trail ", 1, 1)
            sS = sLeft & sRight
        End If

        If Mid$(sS, sPos + sPosLength, 5) = " was " Then
            sLeft = Left$(sS, sPos + sPosLength - 1)
            sRight = Right$(sS, Len(sS) - sPos - sPosLength + 1)
            sRight = Replace(sRight, " was ", " were ", 1, 1)
            sS = sLeft & sRight
        End If

        If Mid$(sS, sPos + sPosLength, 5) = " has " Then
            sLeft = Left$(sS, sPos + sPosLength - 1)
            sRight = Right$(sS, Len(sS) - sPos - sPosLength + 1)
            sRight = Replace(sRight, " has ", " have ", 1, 1)
            sS = sLeft & sRight
        End If

        If Mid$(sS, sPos + sPosLength, 7) = " looks " Then
            sLeft = Left$(sS, sPos + sPosLength - 1)
            sRight = Right$(sS, Len(sS) - sPos - sPosLength + 1)
            sRight = Replace(sRight, " looks ", " look ", 1, 1)
            sS = sLeft & sRight
        End If

        If Mid$(sS, sPos + sPosLength, 7) = " leads " Then
            sLeft = Left$(sS, sPos + sPosLength - 1)
            sRight = Right$(sS, Len(sS) - sPos - sPosLength + 1)
            sRight = Replace(sRight, " leads ", " lead ", 1, 1)
            sS = sLeft & sRight
        End If

        If Mid$(sS, sPos + sPosLength, 7) = " fails " Then
            sLeft = Left$(sS, sPos + sPosLength - 1)
            sRight = Right$(sS, Len(sS) - sPos - sPosLength + 1)
            sRight = Replace(sRight, " fails ", " fail ", 1, 1)
            sS = sLeft & sRight
        End If

        If Mid$(sS, sPos + sPosLength, 9) = " retains " Then
            sLeft = Left$(sS, sPos + sPosLength - 1)
            sRight = Right$(sS, Len(sS) - sPos - sPosLength + 1)
            sRight = Replace(sRight, " retains ", " retain ", 1, 1)
            sS = sLeft & sRight
        End If

        If Mid$(sS, sPos + sPosLength, 10) = " recovers " Then
            sLeft = Left$(sS, sPos + sPosLength - 1)
            sRight = Right$(sS, Len(sS) - sPos - sPosLength + 1)
            sRight = Replace(sRight, " recovers ", " recover ", 1, 1)
            sS = sLeft & sRight
        End If

        If Mid$(sS, sPos + sPosLength, 10) = " re-takes " Then
            sLeft = Left$(sS, sPos + sPosLength - 1)
            sRight = Right$(sS, Len(sS) - sPos - sPosLength + 1)
            sRight = Replace(sRight, " re-takes ", " re-take ", 1, 1)
            sS = sLeft & sRight
        End If

        If Mid$(sS, sPos + sPosLength, 11) = " increases " Then
            sLeft = Left$(sS, sPos + sPosLength - 1)
            sRight = Right$(sS, Len(sS) - sPos - sPosLength + 1)
            sRight = Replace(sRight, " increases ", " increase ", 1, 1)
            sS = sLeft & sRight
        End If

        If Mid$(sS, sPos + sPosLength, 7) = " sends " Then
            sLeft = Left$(sS, sPos + sPosLength - 1)
            sRight = Right$(sS, Len(sS) - sPos - sPosLength + 1)
            sRight = Replace(sRight, " sends ", " send ", 1, 1)
            sS = sLeft & sRight
        End If

        If Mid$(sS, sPos + sPosLength, 7) = " takes " Then
            sLeft = Left$(sS, sPos + sPosLength - 1)
            sRight = Right$(sS, Len(sS) - sPos - sPosLength + 1)
            sRight = Replace(sRight, " takes ", " take ", 1, 1)
            sS = sLeft & sRight
        End If

        If Mid$(sS, sPos + sPosLength, 7) = " drops " Then
            sLeft = Left$(sS, sPos + sPosLength - 1)
            sRight = Right$(sS, Len(sS) - sPos - sPosLength + 1)
            sRight = Replace(sRight, " drops ", " drop ", 1, 1)
            sS = sLeft & sRight
        End If

        If Mid$(sS, sPos + sPosLength, 7) = " draws " Then
            sLeft = Left$(sS, sPos + sPosLength - 1)
            sRight = Right$(sS, Len(sS) - sPos - sPosLength + 1)
            sRight = Replace(sRight, " draws ", " draw ", 1, 1)
            sS = sLeft & sRight
        End If

        If Mid$(sS, sPos + sPosLength, 7) = " calls " Then
            sLeft = Left$(sS, sPos + sPosLength - 1)
            sRight = Right$(sS, Len(sS) - sPos - sPosLength + 1)
            sRight = Replace(sRight, " calls ", " call ", 1, 1)
            sS = sLeft & sRight
        End If

        If Mid$(sS, sPos + sPosLength, 6) = " lets " Then
            sLeft = Left$(sS, sPos + sPosLength - 1)
            sRight = Right$(sS, Len(sS) - sPos - sPosLength + 1)
            sRight = Replace(sRight, " lets ", " let ", 1, 1)
            sS = sLeft & sRight
        End If

        If Mid$(sS, sPos + sPosLength, 6) = " cuts " Then
            sLeft = Left$(sS, sPos + sPosLength - 1)
            sRight = Right$(sS, Len(sS) - sPos - sPosLength + 1)
            sRight = Replace(sRight, " cuts ", " cut ", 1, 1)
            sS = sLeft & sRight
        End If

        If Mid$(sS, sPos + sPosLength, 6) = " gets " Then
            sLeft = Left$(sS, sPos + sPosLength - 1)
            sRight = Right$(sS, Len(sS) - sPos - sPosLength + 1)
            sRight = Replace(sRight, " gets ", " get ", 1, 1)
            sS = sLeft & sRight
        End If
        ' Returns the adjusted text, which is sS unchanged when no verb matched.
        Return sS
    End Function

End Module
