''' <summary>
''' Simulates a punt play from the snap to the end of any return, using dice rolls checked against
''' string tables, player ratings and game options, and writes each result into the current game and
''' its play-by-play entry. Punt runs the play: it picks a returner, applies AI choices, then calls
''' fPuntBall, which settles blocks, penalties, distance, touchbacks and out-of-bounds kicks and
''' turns the field round for the receiving team. When the ball stays live, Punt changes possession
''' and calls PuntReturn for fair catch, muff, return yards and fumbles. BlockedPunt and PuntIS
''' finish the play by other paths. The module fields carry flags from fPuntBall to PuntReturn
''' within one play, so fPuntBall must run before PuntReturn.
''' </summary>
Module Engine_Punt
    ''' <summary>
    ''' Punt clears this before each kick. fPuntBall sets it when a kick from inside midfield would
    ''' stop between the 94 and 99 and wins the closeness roll. PuntReturn then replaces a negative
    ''' return with fRand(2, 1) yards.
    ''' </summary>
    Dim mSpecialReturn As Boolean
    ''' <summary>
    ''' Forced fair catch. It is cleared at the start of fPuntBall and set there on deep-table row
    ''' 14 when the receiver's PR.fc is above -1. PuntReturn counts it as a fair catch unless the
    ''' returner's fc value is -1. The UP -5 path clears it.
    ''' </summary>
    Dim mFC As Boolean
    ''' <summary>
    ''' Cleared by every fPuntBall call and set there for short-field rolls from 10 to 90 that are
    ''' not deliberate out-of-bounds kicks. PuntReturn tests it on the return.
    ''' </summary>
    Dim mPossOB As Boolean
    ''' <summary>
    ''' Receives the kicking team's ID on the same mid-range short-field rolls that set mPossOB.
    ''' </summary>
    Dim mPuntTeam As Integer

    ''' <summary>
    ''' Picks the punt returner for team iT with odds weighted by each healthy returner's PR_Att.
    ''' The first pass sums the weights, and the second walks the same list in the same order until
    ''' the running total reaches the draw. If no entry reaches the draw, Play.PuntReceiver keeps
    ''' its old value.
    ''' </summary>
    Public Sub GetPuntReceiver(ByVal iT As Integer)
        Dim sTot As Integer
        Dim rnd As Integer
        Dim i As Integer
        Dim lT As Integer

        With glGame(glGlobal.RTSGame)
            ' Only PRNos entries 1 to Count-1 are counted. Injured players add nothing, so they
            ' can never be picked.
            For sLoop = 1 To (.Teams(iT).PRNos.Count - 1)
                lT = .Teams(iT).PRNos(sLoop)
                With .Players(iT).Players(lT)
                    If .InjNew_Inj = False Then
                        sTot += .PR.PR_Att
                    End If
                End With
            Next
            ' Draws against the total weight, then restarts the running sum so the second pass can
            ' compare cumulative weights with the draw.
            rnd = fRand(sTot, 0)
            sTot = 0

            ' Example: returners with PR_Att 10, 30 and 60 give a total of 100. A draw of 35 gives
            ' running sums of 10 and then 40, so the second returner is chosen.
            For sloop = 1 To (.Teams(iT).PRNos.Count - 1)
                lT = .Teams(iT).PRNos(sloop)
                With .Players(iT).Players(lT)
                    If .InjNew_Inj = False Then
                        sTot += .PR.PR_Att
                        If sTot >= rnd Then
                            glGame(glGlobal.RTSGame).Play.PuntReceiver = lT
                            Exit For
                        End If
                    End If
                End With
            Next

        End With
    End Sub

    ''' <summary>
    ''' Adds defensive-call commentary for PuntReturn 1 (return), 2 (block) and 3 (fake). Any other
    ''' value, including the 4 that fPuntBall can set, adds nothing.
    ''' </summary>
    Public Sub PuntDefenseComm()
        With glGame(glGlobal.RTSGame)
            Select Case .Play.PuntReturn
                Case 1
                    ShowComm("Punt\Punt", "Defense-Return")
                Case 3
                    ShowComm("Punt\Punt", "Defense-Fake")
                Case 2
                    ShowComm("Punt\Punt", "Defense-Block")
            End Select
        End With
    End Sub

    Public Sub PuntMaxPComm()
        ShowComm("Punt\Punt", "MaxP")
    End Sub

    ''' <summary>
    ''' Settles a blocked punt. sD3 is the third die from the punt roll, sUp selects the larger
    ''' 15-yard loss that sends any recovery to the end zone, and sByRush only chooses which
    ''' commentary line is shown. The caller, fPuntBall, then returns True so Punt skips the normal
    ''' return.
    ''' </summary>
    Public Sub BlockedPunt(ByVal sD3 As Integer, Optional ByVal sUp As Boolean = False,
                           Optional ByVal sByRush As Boolean = False)

        With glGame(glGlobal.RTSGame)
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Blocked = True

            If sByRush = True Then
                ShowComm("Punt\Punt", "PuntOffBlocked-Rush")
            Else
                ShowComm("Punt\Punt", "PuntOffBlocked")
            End If

            If sUp = True Then
                ' The ball goes back from the line of scrimmage. Example: at the 30 with sD3 4, a
                ' normal block leaves it at the 16 and an sUp block leaves it at the 11.
                .YardLine = .YardLine - 15 - sD3
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Yards = -15 - sD3
            Else
                .YardLine = .YardLine - 10 - sD3
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Yards = -10 - sD3
            End If

            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = 18

            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Player = .Players(.Poss).Players(.Play.Punter).UID

            ' A spot beyond -9 counts as going through the end zone and is scored as a safety. The
            ' recovery, return and drive bookkeeping below are then skipped.
            If .YardLine < -9 Then
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Yards = 0 - .YardLine - 10
                .Play.SAF = True
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).SAF = True
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).ReturnSaf = True
                ShowComm("Block\Block", "ThroughEZ")
            Else
                ' Closes the kicking team's current drive (the last GADrive entry) with result 14.
                ' Its yards run from where the drive began to the original line of scrimmage.
                With glGA(glGlobal.RTSGame).GADrive(glGA(glGlobal.RTSGame).GADrive.Count - 1)
                    .YardsGained = glGame(glGlobal.RTSGame).Play.OriginalYardLine - .DriveBegan
                    .Result = 14
                End With
                ' ChangePossession runs before the recovery roll, so Poss and YardLine in the rest
                ' of this branch belong to the recovering team.
                ChangePossession(True)
                GetBlockPlayer()
                .Play.RetYL = .YardLine
                If .Play.BlockPlayer = 0 Then
                    ShowComm("Block\Block", "BlockRecoveryNoPlayer")
                Else
                    ShowComm("Block\Block", "BlockRecovery", .Play.BlockPlayerName)
                End If

                glGlobal.RollDiceTitle = "BLK Punt"

                RollDice()
                ShowDice("BLK Punt")

                ' The first die sets the recovery return. Rolls 1 to 3 reach the goal line, 4 to 6
                ' give 50 plus three times Dice(3), 7 to 10 give 20 plus three times Dice(3), 11
                ' to 20 give 10 plus Dice(3), 21 to 95 give nothing, and anything else gives -5
                ' plus Dice(3).
                Select Case .Dice(1)
                    Case 1 To 3
                        .Play.ReturnYds = 100 - .YardLine
                    Case 4 To 6
                        .Play.ReturnYds = 50 + 3 * .Dice(3)
                    Case 7 To 10
                        .Play.ReturnYds = 20 + 3 * .Dice(3)
                    Case 11 To 20
                        .Play.ReturnYds = 10 + .Dice(3)
                    Case 21 To 95
                        .Play.ReturnYds = 0
                    Case Else
                        .Play.ReturnYds = -5 + .Dice(3)
                End Select

                ' The overrides run in this order. A ball already past 99 gets no return. An sUp
                ' block, or a first die at or below glOptions.BPTD, asks for 200 yards. The clamp
                ' that follows cuts any gain to exactly the distance to the goal line, so 200
                ' always becomes a touchdown.
                If .YardLine > 99 Then .Play.ReturnYds = 0
                If sUp Then .Play.ReturnYds = 200

                If .Dice(1) <= glOptions.BPTD Then .Play.ReturnYds = 200
                If .YardLine > 99 Then .Play.ReturnYds = 0
                If .Play.ReturnYds + .YardLine > 99 Then
                    .Play.ReturnYds = 100 - .YardLine
                    If .YardLine > 99 Then .Play.ReturnYds = 0
                End If

                ' A loss that would end at or behind the goal line is cut so the ball ends at 0,
                ' or left at 0 when it already sits there. That spot gives the safety below.
                If .Play.ReturnYds + .YardLine < 1 Then

                    If .YardLine < 1 Then
                        .Play.ReturnYds = 0
                    Else
                        .Play.ReturnYds = 0 - .YardLine
                    End If

                End If

                ' A return penalty is checked only in test mode, or when Dice(2) is 1, the last
                ' digit of Dice(1) is within PenCheck, the block was not sUp, the return is over 9
                ' yards and the ball is on the field.
                If glUserOpt.Test_PenKick Or
                    (.Dice(2) = 1 And .Dice(1) Mod 10 <= .PenCheck And Not sUp And .Play.ReturnYds > 9 And .YardLine > 0) Then
                    GetPenalty(3)

                    ' A penalty 13 or 14 from the draw is wiped out completely, so the return
                    ' stands.
                    Select Case .Play.PenNo
                        Case 13, 14
                            .Play.PenNo = 0
                            .Play.FlagDown = False
                            .Play.PenLength = 0
                            .Play.PenReturn = 0
                            .Play.PenTeam = 0
                    End Select

                    ' Penalties 11, 12, 15 and 16 are marked with PenReturn -1 for the penalty
                    ' code.
                    Select Case .Play.PenNo
                        Case 11, 12, 15, 16
                            .Play.PenReturn = -1

                            Exit Select
                    End Select
                Else
                    ' With no return-penalty check, any 11, 12, 15 or 16 already on the play is
                    ' cleared so it cannot carry into the return.
                    Select Case .Play.PenNo
                        Case 11, 12, 15, 16
                            .Play.PenNo = 0
                            .Play.FlagDown = False
                            .Play.PenLength = 0
                            .Play.PenReturn = 0
                            .Play.PenTeam = 0
                    End Select
                End If

                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).ReturnYds = .Play.ReturnYds

                ' The return is recorded in the play-by-play before the spot moves. The spot then
                ' decides a touchdown (100 or more) or a safety (below 1).
                .YardLine = .YardLine + .Play.ReturnYds

                If .YardLine >= 100 Then
                    .Play.TD = True
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).TD = True
                    .Play.BLKTD = True
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).ReturnTD = True
                    ' CheckExcessive runs only when no flag is down.
                    If .Play.FlagDown = False Then CheckExcessive()
                End If

                If .YardLine < 1 Then
                    .Play.SAF = True
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).SAF = True
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).ReturnSaf = True
                End If

                CommBlock()

            End If
            ' Every blocked punt, safety or not, ends as play type 14. FinishPlay is left out
            ' while a flag is down.
            .Play.PlayType = 14

            If .Play.FlagDown = False Then FinishPlay(False)
        End With
    End Sub

    ''' <summary>
    ''' Runs one punt play. It chooses a returner if none is set, applies AI choices, and takes
    ''' either the delay-penalty path or fPuntBall. Only an unblocked, counted kick with UP at or
    ''' below 0 goes on to the possession change, the return and FinishPlay.
    ''' </summary>
    Public Sub Punt()
        Dim bBlocked As Boolean
        Dim bDone As Boolean

        With glGame(glGlobal.RTSGame)
            ' Before the possession change the receiving side is 1 - Poss. PuntReturn picks with
            ' Poss instead, because it runs after ChangePossession.
            If .Play.PuntReceiver = 0 Then GetPuntReceiver(1 - .Poss)
            .Play.FlagDown = False

            ' Clears the out-of-bounds and touchback flags from earlier plays. fPuntBall only ever
            ' sets them to True.
            .Play.TB = False
            .Play.OB = False
            .Play.PlayOB = False

            ' The play-by-play is coded as 9, a punt. A block later rewrites it as 18.
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = 9

            .Play.PlayType = 11

            If .Teams(.Poss).AIOff = True Then DoIMaxProtect()
            If .Teams(1 - .Poss).AIDef = True Then
                AIPRDecision()
                ' The AI defense's choice is stored as PuntReturn plus 50, and max protect adds
                ' 1000. Example: an AI block call with max protect records 1052.
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Defense = .Play.PuntReturn + 50
            End If
            If .MaxP = True Then glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Defense += 1000
            mSpecialReturn = False
            ' A delay turns the play into penalty code 2, and nothing is kicked.
            If .Delay = True Then
                ShowComm("Snap\Snap", "DelayPunt")
                Engine_Penalty.GetPenalty(2)
            Else
                ' fPuntBall returns True only for a block, after BlockedPunt has finished the
                ' play. NoPlay and positive UP values also keep the normal return and FinishPlay
                ' from running.
                bBlocked = fPuntBall()

                    If bBlocked = False And .Play.NoPlay = False And .UP <= 0 Then
                        .Play.PlayType = 11

                        ' After this call the receiver is Poss. PuntReturn depends on that to read
                        ' the right roster and team ratings.
                        ChangePossession(False, True)
                        .Play.ShowStats.Punt = True
                        bDone = False
                        ' A return is run only when the kick was not a touchback, did not go out
                        ' of bounds, and was not marked as a no-return roll (PuntReturn 4).
                        If .Play.TB = False And .Play.PuntOB = False And .Play.PuntReturn <> 4 Then
                            PuntReturn(.Dice(2))
                            bDone = True
                        End If

                        If .Play.FlagDown = False Then
                            If bDone = True And .Play.FC = False And .Play.Muff = False And .Play.TD = False Then
                                ' The returner's injury check runs only after a real return: no
                                ' fair catch, no muff and no touchdown. The kicking side is found
                                ' through 1 - OldPoss.
                                MustInjure("PR", .Play.Player, 1 - .OldPoss, 2)
                            End If

                            FinishPlay(False)
                        End If
                    End If

            End If
        End With
    End Sub

''' <summary>
''' Adds wind commentary for a punt. This happens only when season weather is on, the game is
''' outdoors and wind speed is at least 13. Speeds 13 to 24 are Strong and speeds above 24 are
''' VeryStrong.
''' </summary>
Public Sub PuntWeather()
    Dim a As String = ""
    Dim wt As String = ""
    Dim intowind As String = "and"

    With glScheduleDB(glGA(glGlobal.RTSGame).id).Weather
        If glSeasonOpt.Weather = False Or .Dome = True Then Exit Sub
        If .WindS < 13 Then Exit Sub

        Select Case .WindS
            Case 13 To 24
                wt = "Strong"
            Case Is > 24
                wt = "VeryStrong"
        End Select

        ' Only wind directions 1, 2, 3, 5, 6 and 7 produce a comment. For other directions a stays
        ' empty and the a > "" test shows nothing.
        Select Case .WindD
            Case 1, 2, 3, 5, 6, 7
                If fIntoWind() = True Then
                    a = "Into" & wt
                Else
                    a = "With" & wt
                End If
        End Select

        If a > "" Then ShowComm("Punt\Weather", a)

    End With

End Sub

    ''' <summary>
    ''' Settles the kick itself. It can hand off to an unusual-play routine, check for a block and
    ''' send it to BlockedPunt (returning True), roll a snap penalty, then find the punt distance
    ''' from glTables.Punt. The short-field rows 1 to 14 are used at or inside midfield and the deep
    ''' rows 15 to 32 beyond it. It also sets out-of-bounds and touchback flags and moves YardLine
    ''' into the receiving team's terms. The return is 0 on every other path. ReturnYds is reset to
    ''' 0 so PuntReturn starts from nothing.
    ''' </summary>
    Public Function fPuntBall() As Boolean
        Dim rL As Integer
        Dim sPen As Boolean
        Dim qB As Integer
        Dim timeend As Integer

        Dim bM As Boolean
        Dim zDice As Integer
        Dim zDiceH As Integer
        Dim blocked As Boolean

        Dim sDR As Integer
        Dim uD2 As Integer
        Dim uD3 As Integer

        Dim sOD1 As Integer
        Dim sOD2 As Integer
        Dim sOD3 As Integer
        Dim StrBK As String
        Dim bx As Integer
        Dim shareLeft As Integer
        Dim normShare As Integer

        Dim i As Integer
        Dim iPRID As Integer
        Dim rou As Integer
        Dim iStat As Integer
        Dim bOneTD As Boolean
        Dim iPR As Integer
        Dim lTD As Integer

        Dim iPRLowRoll As Integer

        Dim rPENNO As Integer
        Dim rPENYds As Integer
        Dim rPENKick As Boolean

        Dim sTemp1 As Integer
        Dim sTemp2 As Integer
        Dim sTemp3 As Integer
        Dim ispec As Integer
        Dim iMaxLine As Integer
        Dim bpob As Boolean
        Dim tRat As Integer


        fPuntBall = False

        ' These module flags describe only the current kick and are read later by PuntReturn.
        mFC = False
        mPossOB = False


        With glGame(glGlobal.RTSGame)
            ispec = 1
            ' ispec widens the penalty check to a second die value (Dice(2) = 2) when the defense
            ' rushes.
            If .Play.PuntReturn = 2 Then ispec = 2

            ' UP is reset before the roll. The UP_Punt.fUPPunt call below may change it, and the
            ' later branches read it.
            .UP = 0

            ShowDD()

            ' An injured punter is replaced by the kicker. Punter and Player hold the kicker, and
            ' fixed values qB 0 and rL 4 are used.
            If .Play.PuntInj = True Then
                ' An injured punter is replaced by the kicker. Punter and Player hold the
                ' kicker, and fixed values qB 0 and rL 4 are used.
                .Play.Punter = .Kick(.Poss)
                .Play.Player = .Kick(.Poss)
                ShowComm("Punt\Punt", "PuntInj")
                PuntDefenseComm()
                qB = 0
                rL = 4
            Else
                ' qB is the zero-based column for the punter's rating and rL is LG minus 4.
                ' Example: rating 12 and LG 6 give column 11 and rL 2.
                qB = .Players(.Poss).Players(.Punt(.Poss)).P.Rating - 1
                rL = .Players(.Poss).Players(.Punt(.Poss)).P.LG - 4

                .Play.Punter = .Punt(.Poss)

                ShowComm("Punt\Punt", "Punt")
                If .MaxP = True Then PuntMaxPComm()
                PuntDefenseComm()
                ' The weather comment is shown only on each team's first punt of the game.
                If .FirstPunt(.Poss) = False Then PuntWeather()
                .FirstPunt(.Poss) = True
            End If

            ' Test mode forces the column to 19, which also brings in the distance bonus for
            ' ratings above 16 below.
            If glUserOpt.Test_LP = True Then qB = 19

            'Code in to stop no rating error
            If qB < 0 Then qB = 0
            If rL < 0 Then rL = rL

            ' A wind above 13 moves rL one step: down when kicking into it and up when kicking
            ' with it. The result is then held within 0 to 5.
            If glScheduleDB(glGA(glGlobal.RTSGame).id).Weather.WindS > 13 And
           fIntoWind() = True Then
                rL = rL - 1
            End If

            If glScheduleDB(glGA(glGlobal.RTSGame).id).Weather.WindS > 13 And
         fIntoWind() = False Then
                rL = rL + 1
            End If

            If rL < 0 Then rL = 0
            If rL > 5 Then rL = 5

            glGlobal.RollDiceTitle = "Punt"

            RollDice()
            ShowDice("Punt")

            ' The three dice are copied so later changes to Dice by other routines do not alter
            ' the values used for this kick.
            sOD1 = .Dice(1)
            sOD2 = .Dice(2)
            sOD3 = .Dice(3)
            .Table = 2

            'Make sure you have the key numbers in the UP_Punt code below

            If .Dice(2) = 0 And .Dice(3) = 0 And .Dice(1) Mod 2 = 1 And .Play.PuntInj = False Then
                If UP_Punt.fUPPunt() = True Then Exit Function

                glGlobal.RollDiceTitle = "Punt"

                RollDice()
                ShowDice("Punt")

                sOD1 = .Dice(1)
                sOD2 = .Dice(2)
                sOD3 = .Dice(3)
            End If

            ' bx is the block threshold: a first die at or above it blocks. An injured punter's
            ' kicker uses 90. A healthy punter uses his Blk value.
            If .Play.PuntInj = True Then
                bx = 90
            Else
                bx = .Players(.Poss).Players(.Play.Player).P.Blk
                sTemp1 = bx
                glGlobal.DiceLines(1) = "Blk=" & Format(bx, "")

                ' Inside the 5 the threshold drops by one, which widens the block range. Example:
                ' Blk 98 becomes 97, so rolls 97 to 100 block. A Blk of 0 becomes 100 here, so
                ' only a 100 blocks.
                If .YardLine <= 5 Then
                    If bx = 0 Then
                        bx = 100
                    Else
                        bx = bx - 1
                    End If
                    glGlobal.DiceLines(1) &= "-1 (In5)"
                End If
            End If

            ' The rush and max-protect changes are skipped when both a rush call and max protect
            ' are in force.
            If (.Play.PuntReturn = 2 And .MaxP = True) = False Then

                If .Play.PuntReturn = 2 Then
                    ' A rush against a 0 threshold starts from 101, then takes off PR_Rush_Block.
                    ' Example: a PR_Rush_Block of 3 gives 98.
                    If bx = 0 Then bx = 101
                    bx = bx - glOptions.PR_Rush_Block
                    If glOptions.PR_Rush_Block < 0 Then
                        glGlobal.DiceLines(1) &= Format(glOptions.PR_Rush_Block, "") & " (Rush)"
                    Else
                        glGlobal.DiceLines(1) &= "+" & Format(glOptions.PR_Rush_Block, "") & " (Rush)"
                    End If
                End If

                If .MaxP = True Then
                    ' Max protect sets 101, which is above any roll of 100, so only the separate
                    ' 100-with-odd-third-die test below can block.
                    bx = 101
                    glGlobal.DiceLines(4) = "Blk 50% on 100 - MAXP"
                End If

            End If

            ' A return call sets bx to 0, which turns off the threshold test. Because bx then
            ' cannot be 101, the 100 test is closed to it as well, so a return call is never
            ' blocked.
            If .Play.PuntReturn = 1 Then
                bx = 0
                glGlobal.DiceLines(4) &= "No Blk - (Ret)"
            End If

            If bx <> sTemp1 Then glGlobal.DiceLines(1) &= "= " & Format(bx, "")

            '-----
            'Set value for blocked or not

            blocked = False
            ' Separate block test: a first die of 100 with an odd third die, on a normal play with
            ' UP 0, when the defense is not set to return or bx is 101.
            If (bx = 101 Or Not .Play.PuntReturn = 1) AndAlso sOD1 = 100 AndAlso sOD3 Mod 2 = 1 _
                       AndAlso .UP = 0 Then
                blocked = True
            End If

            ' Unusual play 2 is excluded from the threshold block.
            If blocked = True Or (bx > 0 And sOD1 >= bx AndAlso Not .UP = 2) Then
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = 18
                IRN("Blocked Punt Pen")
                ' The snap penalty chance needs test mode, or all of these: Dice(2) is 1 (or 2
                ' against a rush), the defense did not call a return, the last digit of Dice(1) is
                ' within PenCheck, and a coin flip succeeds.
                If glUserOpt.Test_PenKick = True Or
                    ((.Dice(2) = 1 Or .Dice(2) = ispec) And Not .Play.PuntReturn = 1 And .Dice(1) Mod 10 <= .PenCheck And fRand(2, 1) = 1) Then
                    sPen = True
                End If

                ' Against a fake call a second coin flip cancels the penalty, which halves the
                ' chance.
                If .Play.PuntReturn = 3 Then
                    IRN("WatchFake NoPen")
                    If fRand(2, 1) = 1 Then sPen = False
                End If

                If sPen = True Then GetPenalty(4)

            ' A penalty that wipes out the play ends here with False, before BlockedPunt runs.
            If .Play.NoPlay = True Then Exit Function

            If .Play.PuntReturn = 2 Then
                ' On a rush the block counts as coming from the rush when the raw Blk was 0 or the
                ' roll was below it. In those cases the rush change alone made the roll block.
                If sTemp1 = 0 Or sOD1 < sTemp1 Then
                    BlockedPunt(sOD3, , True)
                Else
                    BlockedPunt(sOD3, , False)
                End If
            Else

                BlockedPunt(sOD3)
            End If

                ' True tells Punt the play was finished by BlockedPunt.
                fPuntBall = True

            Else
                IRN("Punt Pen")
                If glUserOpt.Test_PenKick = True Or
                    ((.Dice(2) = 1 Or .Dice(2) = ispec) And Not .Play.PuntReturn = 1 And .Dice(1) Mod 10 <= .PenCheck And fRand(2, 1) = 1) Then
                    sPen = True
                End If

                If .Play.PuntReturn = 3 Then
                    IRN("WatchFake NoPen")
                    If fRand(2, 1) = 1 Then sPen = False
                End If

                ' Under the KOPen season rule a snap penalty that does not wipe out the play is
                ' marked KOPen, except penalty 19.
                If sPen = True Then
                    GetPenalty(4)
                    If glSeasonRules.KOPen = True Then
                        If .Play.NoPlay = False Then
                            If .Play.PenNo <> 19 Then
                                .Play.KOPen = True
                            End If
                        End If
                    End If
                End If

                If .Play.NoPlay = True Then Exit Function


            glGlobal.DiceLines(2) = "Rating= " & Format(qB + 1, "")

                ' The deliberate out-of-bounds decision is made only for an AI kicking team at or
                ' inside midfield. Its percentage rou comes from the receiver's punt-return stat
                ' count in this game plus his season count: 1, 2, 3 and 4 give 20, 40, 60 and 100,
                ' and any other count gives 0 before the touchdown bonuses.
                If .UP <> 2 And .YardLine <= 50 Then
                    If .Teams(.Poss).AIOff = True Then
                        iStat = glGA(glGlobal.RTSGame).GAStats(1 - .Poss).Data(eGAS.PR)
                        iPRID = .Players(1 - .Poss).Players(.Play.PuntReceiver).UID
                        iPR = glUIDDB(iPRID).StatID
                        If iPR > 0 Then iStat += glPStats(iPR).Data(eGAS.PR)
                        If iStat > 0 Then
                        End If
                        Select Case iStat
                            Case 1
                                rou = 20
                            Case 2
                                rou = 40
                            Case 3
                                rou = 60
                            Case 4
                                rou = 100
                        End Select
                        If glUserOpt.College = True And glTeamDB(.Teams(.Poss).ID).Year = 2014 Then rou += 20

                        ' A receiver with return touchdowns adds 10, plus 10 more above 20 and 10
                        ' more above 50. Season draft option DraftRP adds 20 more. The total is
                        ' capped at 100. Example: count 2 and PR.TD 30 give 60.
                        If .Players(1 - .Poss).Players(.Play.PuntReceiver).PR.TD > 0 Then
                            rou += 10
                            If .Players(1 - .Poss).Players(.Play.PuntReceiver).PR.TD > 20 Then rou += 10
                            If .Players(1 - .Poss).Players(.Play.PuntReceiver).PR.TD > 50 Then rou += 10
                            bOneTD = True
                            If glSeasonOpt.DraftRP = True Then rou += 20
                        End If
                        If rou > 100 Then rou = 100
                        If rou > 0 Then

                    End If

                        If glUIDDB(.Players(1 - .Poss).Players(.Play.PuntReceiver).UID).sName = "Gibson" And rou > 0 Then

                        End If

                        ' The POB roll is made only for a receiver with touchdowns, on a normal
                        ' play, outside head-to-head mode.
                        If bOneTD = True And rou > 0 And .UP = 0 AndAlso glSeasonOpt.HTH = False Then
                            If fRand(100, 1) <= rou Then .POB = True
                        End If
                    End If
                End If

                If .UP <> 2 Then

                    ' Commentary names the receiver only when he has return touchdowns. GetPuntOff
                    ' runs for every play except unusual play 2.
                    If .POB = True Then
                        If .Players(1 - .Poss).Players(.Play.PuntReceiver).PR.TD = 0 Then
                            ShowComm("Punt\Punt", "PuntDeliberateOB")
                        Else
                            ShowComm("Punt\Punt", "PuntDeliberateOB-Threat", fGetNameP(.Players(1 - .Poss).Players(.Play.PuntReceiver).UID))
                        End If
                    End If
                    GetPuntOff()
                End If

                ' Unusual play 2 skips the tables: UP goes back to 0, the kick is 10 plus the
                ' third die, and it goes out of bounds.
                If .UP = 2 Then
                    .UP = 0
                    .Play.ReturnYds = 10 + sOD3
                    bpob = True
                Else
                    .TableRes.OrigDR = sOD1
                    If .YardLine <= 50 Then 'save table lines!!!
                        If .Teams(.Poss).AIOff = True Then

                        End If

                        ' A deliberate out-of-bounds kick adds 30 to the roll, capped at 94,
                        ' unless the defense called a return. Rolls of 95 or more are left
                        ' unchanged.
                        If .POB = True Then
                            If sOD1 < 95 Then
                                If .Play.PuntReturn <> 1 Then
                                    sOD1 = sOD1 + 30
                                    glGlobal.DiceLines(4) = "+30 (Punt Away)"
                                    If sOD1 > 94 Then sOD1 = 94
                                Else
                                    glGlobal.DiceLines(4) = "No +30 (Punt Away vs Ret)"
                                End If
                            End If

                        End If

                        ' Finds the first short-field row whose leading three-character number is
                        ' at least the roll. sOD2 keeps that row so the display can show whether
                        ' the changes below moved it.
                        For sloop = 1 To 14
                            If sOD1 <= Val(Left(glTables.Punt(sloop), 3)) Then
                                sDR = sloop
                                Exit For
                            End If
                        Next

                        sOD2 = sDR
                        .TableRes.OrigDR = sDR

                        If sDR < 6 Then
                            glGlobal.DiceLines(2) &= ". Line= 1 "
                            If qB + 1 >= 16 Then
                                sDR = sDR - 1
                                If sDR = 0 Then sDR = 1
                                glGlobal.DiceLines(2) &= " LG Up1 (Rat>=16)"
                            End If
                        Else
                            glGlobal.DiceLines(2) &= ". Line= " & Format(sDR - 4, "") & " "
                        End If

                        If .Play.PuntReturn = 2 Then
                            sDR = sDR + glOptions.PR_Rush_Line
                            If glOptions.PR_Rush_Line < 0 Then
                                glGlobal.DiceLines(2) &= Format(glOptions.PR_Rush_Line, "") & " (Rush)"
                            Else
                                glGlobal.DiceLines(2) &= "+" & Format(glOptions.PR_Rush_Line, "") & " (Rush)"
                            End If
                        End If

                        If .Play.PuntReturn = 3 Then
                            sDR = sDR + glOptions.PR_Fake_Line
                            If glOptions.PR_Fake_Line < 0 Then
                                glGlobal.DiceLines(2) &= Format(glOptions.PR_Fake_Line, "") & " (Fake)"
                            Else
                                glGlobal.DiceLines(2) &= "+" & Format(glOptions.PR_Fake_Line, "") & " (Fake)"
                            End If
                        End If

                        If .Play.PuntReturn = 1 And .POB = False Then
                            sDR = sDR + glOptions.PR_Return_Line
                            If glOptions.PR_Return_Line < 0 Then
                                glGlobal.DiceLines(2) &= Format(glOptions.PR_Return_Line, "") & " (Ret)"
                            Else
                                glGlobal.DiceLines(2) &= "+" & Format(glOptions.PR_Return_Line, "") & " (Ret)"
                            End If
                        End If

                        If .Play.PuntReturn = 1 And .POB = True Then
                            glGlobal.DiceLines(4) = "No Adjust - Punt Away vs Ret"
                        End If

                        ' After the call changes the row is held within 1 to 14.
                        If sDR > 14 Then sDR = 14
                        If sDR < 1 Then sDR = 1
                        If sDR <> sOD2 Then
                            If sDR < 6 Then
                                glGlobal.DiceLines(2) &= " = 1 "
                            Else
                                glGlobal.DiceLines(2) &= " = " & Format(sDR - 4, "") & " "
                            End If
                        End If
                        .TableRes.FinalLine = sDR

                        ' Each table row holds entries three characters wide: two characters of
                        ' yards starting at 4 + column*3 and a result letter at 6 + column*3. Rows
                        ' 1 to 5 use the rL column and higher rows use the rating column capped at
                        ' 14. Example: column 2 reads yards from characters 10 to 11 and the
                        ' letter from character 12.
                        If sDR < 6 Then
                            .TableRes.FinalRating = rL + 1
                            .Play.ReturnYds = Val(Mid(glTables.Punt(sDR), 4 + rL * 3, 2))

                            StrBK = Mid(glTables.Punt(sDR), 6 + rL * 3, 1)
                        Else
                            .TableRes.FinalRating = Math.Min(qB, 14) + 1
                            tRat = qB
                            If tRat > 14 Then tRat = 14
                            .Play.ReturnYds = Val(Mid(glTables.Punt(sDR), 4 + tRat * 3, 2))
                            StrBK = Mid(glTables.Punt(sDR), 6 + tRat * 3, 1)
                        End If

                        ' Ratings above the table's last column get extra yards. Example: qB 17
                        ' (rating 18) adds 3.
                        If qB > 15 Then
                            .Play.ReturnYds += qB - 14
                            glGlobal.DiceLines(2) &= " +" & qB - 14 & " RAT=" & qB + 1
                        End If

                        SetRAdd(StrBK, sOD3, sOD1)

                        ' Out-of-bounds result. A deliberate kick goes out on any odd roll, and
                        ' also on rolls ending in 6 or 8 against a return call. Otherwise the ball
                        ' goes out on odd rolls below 10, on any roll above 90, and on the kicking
                        ' team's PuntRed percentage for rolls from 10 to 90.
                        If .POB = True Then
                            If sOD1 Mod 2 = 1 Then bpob = True
                            If .Play.PuntReturn = 1 Then
                                If sOD1 Mod 10 = 6 Or sOD1 Mod 10 = 8 Then bpob = True
                            End If
                        Else
                            If sOD1 < 10 Then
                                If sOD1 Mod 2 = 1 Then
                                    bpob = True
                                End If
                            End If

                            If sOD1 > 9 And sOD1 < 91 Then
                                If glTeamDB(.Teams(1 - .Poss).ID).PuntRedDef > 0 Then
                                    iPRLowRoll = glTeamDB(.Teams(1 - .Poss).ID).PuntRedDef
                                    'Rnd stats are 1% prob = .01
                                    If fRand(100, 1) <= iPRLowRoll Then
                                    End If
                                End If
                                If glTeamDB(.Teams(.Poss).ID).PuntRed > 0 Then
                                    iPRLowRoll = glTeamDB(.Teams(.Poss).ID).PuntRed
                                    'Rnd stats are 1% prob = .01
                                    If glUserOpt.College = True And glTeamDB(.Teams(.Poss).ID).Year = 2017 Then iPRLowRoll = CInt(iPRLowRoll * 1.2)
                                    If fRand(100, 1) <= iPRLowRoll Then
                                        bpob = True
                                    End If
                                End If

                                mPossOB = True
                                If .Teams(1 - .Poss).ID <= glSeasonOpt.FreeTeams Then
                                End If

                                mPuntTeam = .Teams(.Poss).ID
                            End If


                            If sOD1 > 90 Then
                                bpob = True
                            End If
                        End If
                    Else
                        For sloop = 1 To 18
                            If sOD1 <= Val(Left(glTables.Punt(sloop + 14), 3)) Then
                                sDR = sloop
                                Exit For
                            End If
                        Next

                        sOD2 = sDR
                        .TableRes.OrigDR = sDR
                        glGlobal.DiceLines(2) &= ". Line= " & Format(sDR, "") & " "

                        If .Play.PuntReturn = 2 Then
                            sDR = sDR + glOptions.PR_Rush_Line
                            If glOptions.PR_Rush_Line < 0 Then
                                glGlobal.DiceLines(2) &= Format(glOptions.PR_Rush_Line, "") & " (Rush)"
                            Else
                                glGlobal.DiceLines(2) &= "+" & Format(glOptions.PR_Rush_Line, "") & " (Rush)"
                            End If
                        End If

                        If .MaxP = True Then
                            sDR = sDR - glOptions.PR_Rush_Line
                            If -glOptions.PR_Rush_Line < 0 Then
                                glGlobal.DiceLines(2) &= Format(-glOptions.PR_Rush_Line, "") & " (MaxP)"
                            Else
                                glGlobal.DiceLines(2) &= "+" & Format(-glOptions.PR_Rush_Line, "") & " (MaxP)"
                            End If
                        End If

                        If sDR > 18 Then sDR = 18
                        If sDR < 1 Then sDR = 1

                        If sDR <> sOD2 Then
                            glGlobal.DiceLines(2) &= " = " & Format(sDR, "")
                        End If
                        .TableRes.FinalLine = sDR + 14

                        ' Deep rows give a result by formula rather than from table columns. Rows
                        ' 1 to 10 land the ball that many yards from the goal line and out of
                        ' bounds. Example: from the 60, row 3 gives 37 yards, stopping at the 97.
                        Select Case sDR
                            Case 1 To 10
                                .Play.ReturnYds = 100 - sDR - .YardLine
                                bpob = True
                            Case 11
                                .Play.ReturnYds = 90 - sOD3 - .YardLine
                                bpob = True
                            Case 12
                                ' Rows 12 and 13 grow with rating: rating 10 and a third die of 4
                                ' give 22 + 20 + 4 = 46 yards on row 12.
                                .Play.ReturnYds = 22 + (qB + 1) * 2 + sOD3
                            Case 13
                                .Play.ReturnYds = 26 + (qB + 1) * 2 + sOD3
                            Case 14
                                ' Row 14 lands near the 90. It sets mFC to force a fair catch when
                                ' the receiver's fc value is above -1.
                                .Play.ReturnYds = 90 - .YardLine + sOD3 / 2

                                If .Players(1 - .Poss).Players(.Play.PuntReceiver).PR.fc > -1 Then
                                    mFC = True
                                End If
                            Case 15
                                .Play.TB = True
                                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).TB = True

                                .Play.ReturnYds = 100 - .YardLine
                            ' Row 16 is a 100-yard touchback with a wind above 13 at the kicker's
                            ' back. Otherwise it is 30 plus the third die and out of bounds.
                            Case 16

                                If fIntoWind() = False And glScheduleDB(glGA(glGlobal.RTSGame).id).Weather.WindS > 13 Then
                                    .Play.TB = True
                                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).TB = True
                                    .Play.ReturnYds = 100
                                Else
                                    .Play.ReturnYds = 30 + sOD3
                                    bpob = True
                                End If
                            Case 17
                                .Play.ReturnYds = 10 + sOD3 * 2
                                bpob = True
                            Case 18
                                .Play.ReturnYds = sOD3 * 3
                                bpob = True
                        End Select
                    End If

                End If

                ' A kick of zero or less is scored as a touchback covering the distance to the
                ' goal line.
                If .Play.ReturnYds <= 0 Then
                    .Play.TB = True
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).TB = True
                    .Play.ReturnYds = 100 - .YardLine
                End If

                ' Unusual plays -5, -7 and -8 replace the distance and keep the ball in play. Play
                ' -1 only keeps it in play.
                If .UP = -5 Then
                    .Play.ReturnYds = 50 + sOD3
                    bpob = False
                End If
                If .UP = -7 Then
                    .Play.ReturnYds = 40 + sOD3
                    bpob = False
                End If
                If .UP = -8 Then
                    .Play.ReturnYds = 40 + sOD3
                    bpob = False
                End If

                If .UP = -1 Then bpob = False

                ' On a normal kick that stays in bounds the receiving team's PuntRedLBR percentage
                ' can mark the ball as not returned (PuntReturn 4). The roll is then added: 1 to 5
                ' gives 0 to 4 yards, 6 to 10 gives -1 to -5, and higher rolls give 6 to 15. uD2
                ' is passed to CommPunt.
                If .UP = 0 Then
                    If bpob = False Then
                        If .Teams(1 - .Poss).ID <= glSeasonOpt.FreeTeams Then
                            glTestPunt(.Teams(1 - .Poss).ID, 4) += 1
                        End If
                        If glTeamDB(.Teams(1 - .Poss).ID).PuntRedLBR > 0 Then
                            iPRLowRoll = glTeamDB(.Teams(1 - .Poss).ID).PuntRedLBR
                            'Rnd stats are 1% prob = .01
                            If glTeamDB(.Teams(1 - .Poss).ID).Name = "Appalachian St" Then .Poss = .Poss
                            If fRand(100, 1) <= iPRLowRoll Then
                                .Play.PuntReturn = 4
                            End If

                        End If

                        If .Play.PuntReturn = 4 Then

                            IRN("PRROLL")

                            Select Case fRand(100, 1)
                                Case 1 To 5
                                    IRN("PRROLL1")
                                    uD2 = fRand(5, 1) - 1
                                Case 6 To 10
                                    IRN("PRROLL2")
                                    uD2 = 0 - fRand(5, 1)
                                Case Else
                                    IRN("PRROLL3")
                                    uD2 = 5 + fRand(10, 1)
                            End Select
                            .Play.ReturnYds += uD2
                            If glGlobal.DiceLines(4) <> "" Then glGlobal.DiceLines(4) &= ", "
                            glGlobal.DiceLines(4) &= "Roll Add= " & Format(uD2, "")
                        End If

                    End If
                End If

                ' With weather on, the punt adjustment from KickAdj and the kicking team's Weather
                ' slot 8 both change the distance, and the display shows their sum.
                If glSeasonOpt.Weather = True Then
                    KickAdj(eKickAdj.Punt)
                    .Play.ReturnYds += .Play.KickAdj(0)
                    .Play.ReturnYds += .Teams(.Poss).Weather(8)
                    If .Play.KickAdj(0) + .Teams(.Poss).Weather(8) > 0 Then glGlobal.DiceLines(2) &= " Punt +" & Format(.Play.KickAdj(0) + .Teams(.Poss).Weather(8), "") & " (W)"
                    If .Play.KickAdj(0) + .Teams(.Poss).Weather(8) < 0 Then glGlobal.DiceLines(2) &= " Punt " & Format(.Play.KickAdj(0) + .Teams(.Poss).Weather(8), "") & " (W)"
                End If

                ' A kick past the 99 becomes a touchback. A kick ending beyond the 93 goes out of
                ' bounds, except on unusual play -1 or when the ball is rolling unreturned.
                If .Play.ReturnYds + .YardLine > 99 Then
                    .Play.ReturnYds = 100 - .YardLine
                    .Play.TB = True
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).TB = True
                ElseIf .Play.ReturnYds + .YardLine > 93 And
                   .UP <> -1 And .Play.PuntReturn <> 4 Then
                    bpob = True
                End If

                If .UP = -6 Or
               .UP = -7 Or
               .UP = -8 Then bpob = False

                ' From inside midfield, a normal kick ending between the 94 and 99 may be kept in
                ' play. The chance in percent is the distance from the goal line. Example:
                ' stopping at the 96 gives 4, so a roll of 1 to 4 sets mSpecialReturn and cancels
                ' out of bounds.
                If .UP = 0 Then
                    If .YardLine < 50 Then
                        If .Play.ReturnYds + .YardLine > 93 Then
                            If .Play.ReturnYds + .YardLine < 100 Then

                                iMaxLine = 100 - (.Play.ReturnYds + .YardLine)
                                IRN("Punt In Own")
                                sTemp3 = fRand(100, 1)
                                If sTemp3 <= iMaxLine Then
                                    mSpecialReturn = True
                                    bpob = False

                                End If

                            End If
                    End If
                    End If
                End If

                ' All three out-of-bounds flags take the final result, since Punt checks PuntOB
                ' and later code reads OB and PlayOB.
                .Play.PuntOB = bpob
                .Play.OB = bpob
                .Play.PlayOB = bpob
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).PuntOB = bpob

                If glUserOpt.College Then
                    If .Play.ReturnYds + .YardLine > 100 Then .Play.ReturnYds = 100 - .YardLine
                End If

                .Play.PuntLength = .Play.ReturnYds

                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Player = .Players(.Poss).Players(.Play.Punter).UID
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Yards = .Play.ReturnYds
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).TB = .Play.TB
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).OB = .Play.OB

                ' A touchback puts the ball at the 20 in receiving-team terms and clears every
                ' out-of-bounds flag, since a touchback cannot also be out of bounds.
                If .Play.TB = True Then
                    .YardLine = 20
                    If glSeasonRules.TB25 = True Then
                    End If
                    .Play.OB = False
                    .Play.PlayOB = False
                    .Play.PuntOB = False

                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).PuntOB = False
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).OB = False

                    If .UP <> 2 Then
                        CommPunt(0)
                    Else
                        ShowComm("Punt\Punt", "Punt Length", Format(.Play.PuntLength, ""))
                    End If
                Else
                    ' The ball moves in kicking-team terms, then is turned round for the receiver.
                    ' Example: a 42-yard punt from the 35 stops at 77, which becomes 23. The
                    ' commentary runs between the two steps.
                    .YardLine = .YardLine + .Play.ReturnYds
                    If .UP <> 2 Then
                        CommPunt(uD2)
                    Else
                        ShowComm("Punt\Punt", "Punt Length", Format(.Play.PuntLength, ""))
                    End If
                    .YardLine = 100 - .YardLine
                End If

            End If
            ' ReturnYds held the kick distance until now, and PuntLength keeps that value for
            ' later use. It is cleared so PuntReturn starts from 0.
            .Play.ReturnYds = 0

        End With
    End Function

    ''' <summary>
    ''' Plays out the receiving side after fPuntBall and ChangePossession, so Poss here is the
    ''' receiving team. Unusual plays -1, -7 and -8 go straight to a fumble. Otherwise the result is
    ''' a fair catch (with a rare muff) or a return from glTables.PR, followed by touchdown, safety,
    ''' out-of-bounds, penalty and fumble checks. The sOD2 argument is replaced by the new second
    ''' die on the roll path.
    ''' </summary>
    Public Sub PuntReturn(ByVal sOD2 As Integer)
        Dim i As Integer
        Dim sTemp1 As Integer
        Dim lOldYL As Integer
        Dim iOldRR As Integer
        Dim oldbb As Integer
        Dim bR1 As Boolean
        Dim bTD As Boolean
        Dim sR As String
        Dim sEndResult As Integer
        Dim s As String
        Dim sPR As String
        Dim sTemp As Integer
        Dim sTD As Integer
        Dim uR As Integer
        Dim uD2 As Integer
        Dim uD3 As Integer
        Dim lFC As Boolean
        Dim fc As Boolean
        Dim iPRLowRoll As Integer
        Dim iGAL As Integer
        Dim iRat As Integer
        Dim iBSTD As Integer
        Dim uD1 As Integer
        Dim bMuff As Integer
        Dim bMuffOK As Boolean
        Dim iPR As Integer

        With glGame(glGlobal.RTSGame)
            'Code for special punt team call - where you select returner

            If .Play.PuntReceiver = 0 Then GetPuntReceiver(.Poss)

            ' The chosen returner becomes Play.Player, and the return starts from the spot
            ' fPuntBall left in receiving-team terms.
            .Play.Player = .Play.PuntReceiver
                    .Play.RetYL = .YardLine
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).ReturnedBy = .Players(.Poss).Players(.Play.Player).UID

            ' LGR sets the long-gain column, Rat sets the normal column (held at 1 or more), and
            ' TD sets the touchdown chance.
            With .Players(.Poss).Players(.Play.Player)
                iGAL = .PR.LGR
                iRat = .PR.Rat
                iBSTD = .PR.TD
            End With
            If iRat < 1 Then iRat = 1

            ' Plays -1 and -8 are muffs. Inside the 6 no fair catch is shown, and farther out the
            ' muff follows a fair-catch call. Play -7 is a rolling ball hitting a player. bR1
            ' forces a zero return.
            If .UP = -1 Then
                .Play.ReturnYds = 0
                If .YardLine <= 6 Then
                    ShowComm("Punt\Punt", "MuffNFC")
                Else
                    ShowComm("Punt\Punt", "Fair Catch")
                    ShowComm("Punt\Punt", "Muff")
                    .Play.FC = True
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).fc = True
                End If
                bR1 = True
            ElseIf .UP = -7 Then
                .Play.ReturnYds = 0
                ShowComm("Punt\Punt", "RollHit")
                bR1 = True
            ElseIf .UP = -8 Then
                .Play.ReturnYds = 0
                If .YardLine <= 6 Then
                    ShowComm("Punt\Punt", "MuffNFC")
                Else
                    ShowComm("Punt\Punt", "Fair Catch")
                    ShowComm("Punt\Punt", "Muff")
                    .Play.FC = True
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).fc = True
                End If


                bR1 = True
            Else

            End If

            ' These three plays end in FumbleIt with no return roll.
            If .UP = -1 Or .UP = -7 Or .UP = -8 Then
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayer = .Players(.Poss).Players(.Play.Player).UID
                .Play.NoShowFumble = True
                FumbleIt(True, False, True, False, False, False, True)
                ShowComm("Punt\Punt", "Punt Length", Format(.Play.PuntLength, ""))
            Else
                glGlobal.RollDiceTitle = "PR"

                RollDice()
                uD1 = .Dice(1)
                sOD2 = .Dice(2)
                uD3 = .Dice(3)
                ShowDice("PR")
                AdjLGSOS(eLGSOS.PR)

                .TableRes.OrigDR_Return = uD1

                ' sTemp is the fair-catch threshold: the second die at or above it gives a fair
                ' catch. Play -5 sets 100, where none of the changes apply. A returner with 50 or
                ' more return touchdowns uses 5.
                If .UP = -5 Then
                    sTemp = 100
                    mFC = False
                Else
                    sTemp = .Players(.Poss).Players(.Play.Player).PR.fc
                    If .Players(.Poss).Players(.Play.Player).PR.TD >= 50 Then
                        sTemp = 5
                    End If
                End If
                sTD = sTemp
                glGlobal.DiceLines(3) = "FC= " & Format(sTemp, "")

                ' A threshold of -1 means this returner never takes a fair catch from the
                ' threshold or from mFC.
                If sTemp = -1 Then lFC = True

                ' Changes to the threshold: +2 for punts of 50 yards or more, -2 for 35 or less,
                ' and the rush, max-protect, fake and return options. Anything over 59 yards
                ' resets it to 10 afterwards. Example: fc 12, a 52-yard punt and a rush with
                ' PR_Rush_FC 3 give 11.
                If sTemp < 100 Then
                    If .Play.PuntLength >= 50 Then
                        sTemp += 2
                        glGlobal.DiceLines(3) &= " +2 (>50)"
                    End If
                    If .Play.PuntLength <= 35 Then

                        sTemp -= 2
                        glGlobal.DiceLines(3) &= " -2 (<35)"
                    End If

                    If .Play.PuntReturn = 2 Then
                        sTemp = sTemp - glOptions.PR_Rush_FC
                        glGlobal.DiceLines(3) &= "-" & Format(glOptions.PR_Rush_FC, "") & " (Rush)"
                    End If

                    If .MaxP = True Then
                        sTemp = sTemp + glOptions.PR_Rush_FC
                        glGlobal.DiceLines(3) &= "+" & Format(glOptions.PR_Rush_FC, "") & " (MaxP)"
                    End If

                    If .Play.PuntReturn = 3 Then
                        sTemp = sTemp - glOptions.PR_Fake_FC
                        glGlobal.DiceLines(3) &= " -" & Format(glOptions.PR_Fake_FC, "") & " (Fake)"
                    End If
                    If .Play.PuntReturn = 1 Then
                        sTemp = sTemp - glOptions.PR_Return_FC
                        If -glOptions.PR_Return_FC < 0 Then
                            glGlobal.DiceLines(3) &= " " & Format(-glOptions.PR_Return_FC, "") & " (Ret)"
                        End If
                        If -glOptions.PR_Return_FC > 0 Then
                            glGlobal.DiceLines(3) &= " +" & Format(-glOptions.PR_Return_FC, "") & " (Ret)"
                        End If
                    End If

                    If .Play.PuntLength > 59 Then
                        sTemp = 10
                        glGlobal.DiceLines(3) &= " To 10 (>59)"
                    End If

                End If

                If sTemp <> sTD Then
                    glGlobal.DiceLines(3) &= "= " & Format(sTemp, "")
                End If
                ' The muff chance in percent is the rounded sum of the receiving team's OffFumb,
                ' the kicking team's DefFumb and the weather fumble value. Passing it only makes a
                ' muff possible; the 1-in-25 roll below decides it.
                bMuff = fRoundMe0(.Teams(.Poss).Ratings.OffFumb + .Teams(1 - .Poss).Ratings.DefFumb + .Weather(eWTR.Fumbles, 0))
                IRN("Muff")
                If fRand(100, 1) <= bMuff Then
                    bMuffOK = True
                End If

            fc = False
            ' When the threshold test does not already give a fair catch, the receiving team's
            ' PuntRedDef percentage can still give one.
            If ((.Dice(2) >= sTemp Or mFC = True) And lFC = False) Then
                Else
                If .Teams(.Poss).ID <= glSeasonOpt.FreeTeams Then
                    glTestPunt(.Teams(.Poss).ID, 5) += 1
                End If
                If glTeamDB(.Teams(.Poss).ID).PuntRedDef > 0 Then
                    iPRLowRoll = glTeamDB(.Teams(.Poss).ID).PuntRedDef
                    'Rnd stats are 1% prob = .01
                    If glTeamDB(.Teams(.Poss).ID).Name = "Appalachian St" Then .Poss = .Poss
                    If fRand(100, 1) <= iPRLowRoll Then fc = True
                End If
            End If

            If ((.Dice(2) >= sTemp Or mFC = True) And lFC = False) Or fc = True Then
                    ShowComm("Punt\Punt", "Fair Catch")
                    IRN("Actual Muff")
                    ' A fair catch is muffed only on a 1-in-25 roll with bMuffOK. The muff becomes
                    ' play -1 with bR1 and goes to FumbleIt.
                    If fRand(25, 1) = 1 And bMuffOK = True Then
                        ShowComm("Punt\Punt", "Muff")
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayer = .Players(.Poss).Players(.Play.Player).UID
                        .Play.NoShowFumble = True
                        .UP = -1
                        bR1 = True
                        .Play.Muff = True
                        FumbleIt(True, False, True, False, False, False, False)
                    Else
                        ShowComm("Punt\Punt", "FCOK")
                        ShowComm("Punt\Punt", "Punt Length", Format(.Play.PuntLength, ""))
                    End If
                    .Play.FC = True
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).fc = True
                .TableRes.OrigDR_Return = 0
                Else
                    IRN("Return Catch Muff")
                    ' A return catch can be muffed on the same terms. That gives a zero return and
                    ' play -1, so the fumble check below runs.
                    If fRand(25, 1) = 1 And bMuffOK = True Then
                        ShowComm("Punt\Punt", "Return Catch Muff")
                        .Play.NoShowFumble = True
                        bR1 = True
                        .Play.Muff = True
                        .UP = -1
                        .Play.ReturnYds = 0
                        .TableRes.OrigDR_Return = 0
                    Else
                        ShowComm("Punt\Punt", "Return Catch")
                    End If
                    ' Lower first-die values reach row 1, which leads to the long-gain rows. A
                    ' rush call may add 50 to a roll below 50 with chance PR_Rush_50. Max protect
                    ' may take 50 from a roll above 50, unless the returner has 50 or more
                    ' touchdowns. These two are skipped when both a rush call and max protect are
                    ' in force.
                    If (.Play.PuntReturn = 2 And .MaxP = True) = False Then
                        If .Play.PuntReturn = 2 And .Dice(1) < 50 Then
                            glGlobal.RollDiceTitle = "Rush (" & Format(glOptions.PR_Rush_50, "") & ") +50"
                            RollDiceH()
                            ShowDice(glGlobal.RollDiceTitle, True)
                            If .DiceH <= glOptions.PR_Rush_50 Then
                                .Dice(1) += 50
                            End If

                        End If
                        If .MaxP = True And .Dice(1) > 50 And .Players(.Poss).Players(.Play.Player).PR.TD < 50 Then
                            glGlobal.RollDiceTitle = "MaxP (" & Format(glOptions.PR_Rush_50, "") & ") -50"
                            RollDiceH()
                            ShowDice(glGlobal.RollDiceTitle, True)
                            If .DiceH <= glOptions.PR_Rush_50 Then
                                .Dice(1) -= 50
                            End If
                        End If
                    End If

                    If .Play.PuntReturn = 1 And .Dice(1) > 50 And .Players(.Poss).Players(.Play.Player).PR.TD < 50 Then
                        glGlobal.RollDiceTitle = "Retn (" & Format(glOptions.PR_Return_50, "") & ") -50"
                        RollDiceH()
                        ShowDice(glGlobal.RollDiceTitle, True)
                        If .DiceH <= glOptions.PR_Return_50 Then
                            .Dice(1) -= 50
                        End If
                    End If

                    ' The kicking team's PR value acts the same way. A negative value may add 50
                    ' to a low roll with chance equal to its size, and a positive value may take
                    ' 50 from a high roll.
                    If glTeamDB(.Teams(1 - .Poss).ID).PR < 0 And .Dice(1) < 50 Then
                        glGlobal.RollDiceTitle = "Def (" & Format(glTeamDB(.Teams(1 - .Poss).ID).PR, "") & ") +50"
                        RollDiceH()
                        ShowDice(glGlobal.RollDiceTitle, True)
                        If .DiceH <= -glTeamDB(.Teams(1 - .Poss).ID).PR Then
                            .Dice(1) += 50
                        End If
                    End If

                    If glTeamDB(.Teams(1 - .Poss).ID).PR > 0 And .Dice(1) > 50 Then
                        glGlobal.RollDiceTitle = "Def (" & Format(glTeamDB(.Teams(1 - .Poss).ID).PR, "") & ") -50"
                        RollDiceH()
                        ShowDice(glGlobal.RollDiceTitle, True)
                        If .DiceH <= glTeamDB(.Teams(1 - .Poss).ID).PR Then
                            .Dice(1) -= 50
                        End If
                    End If

                    ' Holds the changed roll within 1 to 100 before the table search.
                    If .Dice(1) < 1 Then .Dice(1) = 1
                    If .Dice(1) > 100 Then .Dice(1) = 100

                    .Table = 2

                    ' Finds the first of return rows 1 to 10 whose leading number is at least the
                    ' roll. Row 1 searches again in a sub-table: rows 15 to 18 with column LGR - 3
                    ' when LGRD is 1, otherwise rows 11 to 14 with column LGR.
                    For sloop = 1 To 10
                        If .Dice(1) <= Val(Left(glTables.PR(sloop), 3)) Then
                            sEndResult = sloop
                            Exit For
                        End If
                    Next

                    Select Case sEndResult
                        Case 1
                            If .Players(.Poss).Players(.Play.Player).PR.LGRD = 1 Then
                                For sloop = 1 To 4
                                    If .Dice(1) <= Val(Left(glTables.PR(sloop + 14), 3)) Then
                                        oldbb = sloop + 14
                                        Exit For
                                    End If
                                Next

                                .TableRes.OrigRat_Return = iGAL
                                .TableRes.LGD = True
                                glGlobal.DiceLines(3) &= ". Ret Line= LGD " & Format(oldbb - 14, "")

                                .Play.ReturnYds = Val(Mid(glTables.PR(oldbb), 4 + (iGAL - 3) * 3, 2))
                                sR = Mid(glTables.PR(oldbb), 6 + (iGAL - 3) * 3, 1)
                            Else
                                For sloop = 1 To 4
                                    If .Dice(1) <= Val(Left(glTables.PR(sloop + 10), 3)) Then
                                        oldbb = sloop + 10
                                        Exit For
                                    End If
                                Next
                                .TableRes.OrigRat_Return = iGAL
                                .TableRes.LG = True
                                glGlobal.DiceLines(3) &= ". Ret Line= LG " & Format(oldbb - 10, "")

                                .Play.ReturnYds = Val(Mid(glTables.PR(oldbb), 4 + iGAL * 3, 2))
                                sR = Mid(glTables.PR(oldbb), 6 + iGAL * 3, 1)
                            End If
                        Case Else
                            .TableRes.OrigRat_Return = iRat
                            ' Other rows use column Rat - 1. Example: Rat 4 on row 5 reads yards
                            ' from characters 13 to 14 and the letter from character 15.
                            .Play.ReturnYds = Val(Mid(glTables.PR(sEndResult), 4 + (iRat - 1) * 3, 2))
                            sR = Mid(glTables.PR(sEndResult), 6 + (iRat - 1) * 3, 1)
                            oldbb = sEndResult
                            glGlobal.DiceLines(3) &= ". Ret Line= " & Format(sEndResult, "")
                    End Select

                    glGlobal.DiceLines(3) &= ". Rat= " & Format(.TableRes.OrigRat_Return, "")

                    .TableRes.FinalLine_Return = oldbb

                    SetRAdd(sR, .Dice(3), .Dice(1))

                    ' The touchdown chance is a first die at or below the returner's touchdown
                    ' count, capped at 50. Example: PR.TD 8 and a roll of 6 score.
                    iPR = .Players(.Poss).Players(.Play.Player).PR.TD
                    If iPR > 50 Then iPR = 50
                    If .Dice(1) <= iPR Then
                        .Play.ReturnYds = 100 - .YardLine
                        If glGlobal.DiceLines(4) = "" Then
                            glGlobal.DiceLines(4) = "TD"
                        Else
                            glGlobal.DiceLines(4) &= ", TD"
                        End If

                        bTD = True
                    End If
                    ' With AutoRetTD on, a first die of 1 also scores when Dice(3) + 1 is at most
                    ' half of LGR, rounded down by Int.
                    If .Dice(1) = 1 And glGlobalOpt.AutoRetTD = True Then
                        If .Dice(3) + 1 <= Int(iGAL / 2) Then
                            .Play.ReturnYds = 100 - .YardLine
                            bTD = True
                            If glGlobal.DiceLines(4) = "" Then
                                glGlobal.DiceLines(4) = "TD*"
                            Else
                                glGlobal.DiceLines(4) &= ", TD*"
                            End If
                        End If
                    End If

                    If .UP = -5 Then
                        .Play.ReturnYds = 100 - .YardLine
                        bTD = True
                    End If

                    ' Later overrides: play -6 is a loss of 10 plus the third die, a muff gives
                    ' zero, and a negative return after an mSpecialReturn kick becomes a small
                    ' gain.
                    If .UP = -6 Then .Play.ReturnYds = -10 - .Dice(3)

                    If bR1 = True Then .Play.ReturnYds = 0

                    If mSpecialReturn = True And .Play.ReturnYds < 0 Then
                        IRN("PR-SpecialReturn")
                        .Play.ReturnYds = fRand(2, 1)
                    End If
                    If mPossOB = True Then
                        If .Teams(1 - .Poss).ID <= glSeasonOpt.FreeTeams Then
                        End If
                    End If

                    ' Holds the return inside the field. A return reaching the goal line without a
                    ' touchdown result loses 1 to 15 yards so it stops short.
                    If .YardLine + .Play.ReturnYds > 99 Then .Play.ReturnYds = 100 - .YardLine
                    If .YardLine + .Play.ReturnYds < 1 Then .Play.ReturnYds = 0 - .YardLine
                    If .Play.ReturnYds = 100 - .YardLine And bTD = False Then
                        IRN("PR-TDFalse")
                        .Play.ReturnYds -= fRand(15, 1)
                    End If

                    ' A return penalty is drawn in test mode or when Dice(2) is 1, and only on a
                    ' positive gain from a spot on the field. Otherwise any 11, 12, 15 or 16 left
                    ' on the play is cleared.
                    If glUserOpt.Test_PenReturn = True Or .Dice(2) = 1 Then

                        If (.Play.ReturnYds > 0 And .YardLine > 0) Or glUserOpt.Test_PenReturn = True Then
                            GetPenalty(3)

                            Select Case .Play.PenNo
                                Case 11, 12, 15, 16
                                .Play.PenReturn = -1
                            End Select
                        End If
                    Else
                        Select Case .Play.PenNo
                            Case 11, 12, 15, 16
                            .Play.PenNo = 0
                            .Play.FlagDown = False
                            .Play.PenLength = 0
                            .Play.PenReturn = 0
                            .Play.PenTeam = 0
                        End Select
                    End If


                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).ReturnYds = .Play.ReturnYds

                    ' The final spot decides a touchdown at 100 or more or a safety below 1.
                    .YardLine += .Play.ReturnYds

                    If .YardLine >= 100 Then
                        .Play.TD = True
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).TD = True
                        .Play.RushTD = True
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).ReturnTD = True

                        If .Play.FlagDown = False Then CheckExcessive()
                    ElseIf .YardLine < 1 Then
                        .Play.SAF = True
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).SAF = True
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).ReturnSaf = True
                    ElseIf bR1 = False And (uD1 = 2 Or uD1 = 4 Or uD1 Mod 10 = 9 Or uD1 Mod 10 = 7) Then
                        ' A return that was not muffed goes out of bounds when the first die is 2
                        ' or 4 or ends in 7 or 9.
                        .Play.OB = True
                        .Play.PlayOB = True

                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).OB = True
                    End If
                    'For comm
                    IRN("ReturnSide-PR")
                    ' A coin flip picks the side of the field for the commentary.
                    If fRand(2, 1) = 1 Then .Play.ReturnSide = -1

                    If .UP = -5 Then
                        CommPuntReturn(Trim(.Players(.Poss).Players(.Play.Player).sName))
                        ' On play -5 an odd first die takes back the touchdown. The return is
                        ' replaced by 10 plus four times the third die, ending out of bounds.
                        If uD1 Mod 2 = 1 Then
                            .YardLine = .YardLine - .Play.ReturnYds
                            .Play.TD = False
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).TD = False
                            .Play.RushTD = False
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).ReturnTD = False
                            .Play.ReturnYds = 10 + uD3 * 4
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).ReturnYds = .Play.ReturnYds

                            .YardLine = .YardLine + .Play.ReturnYds

                            ShowComm("Punt\Punt", "UPOB", "at the " & fGetYL(.YardLine + .Play.ReturnYds) & " for a " & Format(.Play.ReturnYds, "") & " yard return")

                            .Play.OB = True
                            .Play.PlayOB = True

                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).OB = True


                        End If
                    Else
                        ' And binds tighter than Or, so a plain return fumbles only with no
                        ' touchdown, no safety, no out of bounds and a second die of 0. Muff plays
                        ' and bR1 returns always reach FumbleIt, with the third argument set for
                        ' them.
                        If .Play.TD = False And .Play.SAF = False And .Play.OB = False And sOD2 = 0 Or
                   .UP = -1 Or .UP = -7 Or .UP = -8 Or bR1 = True Then
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayer = .Players(.Poss).Players(.Play.Player).UID
                            If .UP < 0 Or bR1 = True Then
                                FumbleIt(True, False, True, False, False, False, False)
                            Else
                                FumbleIt(True, False, False, False, False, False, False)
                            End If
                        End If

                        ' With no fumble recorded, a plain return that would have qualified gets a
                        ' 1-in-DummyFumbleNo dummy fumble instead of the normal commentary.
                        If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Fumble = False Then
                            If .Play.TD = False And .Play.SAF = False And sOD2 = 0 And
                  .Play.NeedXP = False And .Play.OB = False Then

                                'DummyFumbleNo
                                IRN("PR-DummyFumble")
                                If fRand(glOptions.DummyFumbleNo, 1) = 1 Then
                                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayer = .Players(.Poss).Players(.Play.Player).UID
                                    DummyFumbleNo()
                                Else
                                    CommPuntReturn(Trim(.Players(.Poss).Players(.Play.Player).sName))
                                End If
                            Else
                                CommPuntReturn(Trim(.Players(.Poss).Players(.Play.Player).sName))
                            End If
                        End If
                    End If
                    ShowComm("Punt\Punt", "Punt Length", Format(.Play.PuntLength, ""))
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Ends a punt in a safety credited to the side not in possession when the play began. The ball
    ''' goes to 0, the play-by-play gets code 25, and the drive is flagged NoEndDrive before
    ''' FinishPlay.
    ''' </summary>
    Public Sub PuntIS()
        Dim sYds As String

        With glGame(glGlobal.RTSGame)
            ShowComm("Punt\Punt", "Punt")
            PuntDefenseComm()

            ShowComm("Punt\Punt", "PuntIS")
            ' The recorded yards are the yard line minus 10.
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Yards = .YardLine - 10
            .YardLine = 0

            .Play.SAF = True
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).SAF = True
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).ReturnSaf = True

            .Play.PlayType = 11

            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = 25

            .ScoringUID = 0
            .ScoringPts = 9
            .ScoringTeam = 1 - .Play.OriginalPoss
            .ScoringUID = 0

            .NoEndDrive = True

            FinishPlay(False)
        End With

    End Sub

End Module
