''' <summary>
''' Chooses the computer defense for the current play in glGame(glGlobal.RTSGame) and stores the
''' result on its Defense object. AIDefense drives the whole pass: it classifies the formation and
''' derives hurry and slow-down state. It then tries the automatic counters to the offense's recent
''' calls. If none of them fires, it builds a base situation in mBaseDef and runs the blitz draw and
''' the AP/run/pass draw. Field-position overrides, extra-DB, keys and outside coverage come last.
''' The module-level m fields carry the situation between helpers, so a helper reading mBaseDef,
''' mType, mFormType or mWRCPG has to run after the step that sets it in the same pass. GetDefense
''' is a separate finishing step that sets the 2TE flag and writes the chosen code into the
''' play-by-play record.
''' </summary>
Module Engine_Defense
    ''' <summary>
    ''' Base situation 1 to 8. GetBaseDefense sets it first, and AdjustHumanPassFreq, the hurry and
    ''' slow-down adjusters, Adjust2TEBaseDefense and fGetRPA rewrite it. It indexes
    ''' glAIDef.PassMix, RunMix, Blitz, BlitzMix and DefMix, and fGetFormation turns it into the
    ''' label used in traces.
    ''' </summary>
    Dim mBaseDef As Integer
    ''' <summary>
    ''' Formation class: 2 by default, 3 for the three run formation strings and 1 for the three
    ''' pass formation strings listed in GetFormType. It stays 2 whenever the offense's Y50 flag is
    ''' set. SetSlowV5, fGetRPA and Get2DB branch on it.
    ''' </summary>
    Dim mFormType As Integer
    ''' <summary>
    ''' Three characters from Formation(.Poss, 3), (.Poss, 2) and (.Poss, 1), in that order. Mid$
    ''' positions 1, 2 and 3 line up with those slots only while each count is a single digit; for
    ''' example, counts 1, 2 and 2 give "122". Right$(mForm, 1) is therefore the Formation(.Poss, 1)
    ''' count.
    ''' </summary>
    Dim mForm As String
    ''' <summary>
    ''' Offense type on the 1 to 8 scale that fGetRPA builds and clamps; its own trace labels run
    ''' from PASS3 at 1 through EVEN at 4 to RUN4 at 8. Get2DB also reads it for its 2nd-down draws,
    ''' so it must be set before Get2DB runs.
    ''' </summary>
    Dim mType As Integer
    ''' <summary>
    ''' Refreshed from Engine_HurrySlow.fGetHurryDef on each AIDefense call and cleared again when
    ''' mBSHU or mSHU is set. When true it skips the automatic counters, selects the hurry table for
    ''' mBaseDef, forces mType to 1 in AdjustTypeForHurry and sets extra DB in Get2DB.
    ''' </summary>
    Dim mHurry As Boolean
    ''' <summary>
    ''' Refreshed from AI_Hurry_Slow.fGetSlowDownDef and also forced True by mBSHU or mSHU. It sends
    ''' base selection through SetSlowV5 and shifts mType toward run in AdjustTypeForHurry. CleanUp
    ''' reads it to turn SY into RunD, and SwitchZone to turn Zone into 6.
    ''' </summary>
    Dim mSlowDown As Boolean
    Dim mHumanOff As Boolean
    ''' <summary>
    ''' mBHU, mSHU and mBSHU are all reset to False at the start of each AIDefense call. mBHU zeroes
    ''' the blitz chance in GetBlitz and applies the BHU table in SetHurryQ4. mSHU and mBSHU both
    ''' force mSlowDown, cancel mHurry and pick base 2 or 6 in SetSlowV5.
    ''' </summary>
    Dim mBHU As Boolean
    Dim mSHU As Boolean
    Dim mBSHU As Boolean
    ''' <summary>
    ''' Number of leading 1 digits in the offense history string scanned by fGetAutomaticHuman or
    ''' fGetAutomaticHuman0; for example, "11214" gives 2. GetKeys subtracts 10 per counted run from
    ''' glOptions.APRunKey before its AP run-key draw.
    ''' </summary>
    Dim mConsecRuns As Integer
    ''' <summary>
    ''' Cleared at the start of AIDefense and GetDefense. It is set by fGetAutomaticHumanLast after
    ''' a run, and GetKeys then forces DRunKey to 1 for AP codes 3 and 5.
    ''' </summary>
    Dim mForceRK As Boolean
    ''' <summary>
    ''' Rec.CPG of the receiver that gave the best fGetWRML score, or 0 when no receiver scored.
    ''' GetRunDef reads it right after its own fGetWRML call inside the same Select, adding 1 for a
    ''' value of 2 and 2 for a value of 1.
    ''' </summary>
    Dim mWRCPG As Integer

    ''' <summary>
    ''' Entry point that fills glGame(glGlobal.RTSGame).Defense for the side in .Poss. Step order
    ''' carries meaning. GetFormType must set mFormType before the slow-down and type rules read it.
    ''' GetBaseDefense and its adjusters must settle mBaseDef before GetBlitz and fGetRPA index
    ''' tables with it. The field-position switches run after every draw so they can override any
    ''' earlier pick.
    ''' </summary>
    Sub AIDefense()
        Dim mToGo As Integer
        Dim x As Integer
        Dim s As String = ""
        Dim lAutomatic As Boolean
        Dim lType As Integer
        glTest.DefenseText = "DEFENSE" & vbCr
        With glGame(glGlobal.RTSGame)
            ' Yards to gain capped at the distance to the goal line; for example, 1st and 10 at
            ' YardLine 95 gives 5. Helpers that take sToGo receive this capped value, while a few
            ' of them still read .ToGo directly.
            mToGo = .ToGo
            mForceRK = False
            If .ToGo + .YardLine > 100 Then mToGo = 100 - .YardLine
            ' Rebuilt on every call because GetFormType, Adjust2TEBaseDefense, GetRunDef and
            ' Get2TEEffect all read mForm, and the formation changes from play to play.
            mForm = Format$(.Formation(.Poss, 3), "") & Format$(.Formation(.Poss, 2), "") & Format$(.Formation(.Poss, 1), "")
            ' Replaces the previous play's Defense object before any step writes to it, so keys,
            ' flags and DDefense chosen on an earlier play do not carry into this one.
            .Defense = New c_Def
            mBHU = False
            mSHU = False
            mBSHU = False
            mHumanOff = Not .Teams(.Poss).AIOff
            mHurry = Engine_HurrySlow.fGetHurryDef()
            mSlowDown = AI_Hurry_Slow.fGetSlowDownDef
            AI_Hurry_Slow.GetNewHurry()
            ' Must run before the slow-down and type rules, since SetSlowV5, fGetRPA and Get2DB
            ' branch on the mFormType it sets.
            GetFormType()
            '========== Check for SS when HU or SD =============================
            If mBSHU Or mSHU Then
                ' A BSHU or SHU state always counts as slow-down from here on, even when
                ' fGetSlowDownDef returned False.
                mSlowDown = True
            End If
            ' Builds the trace prefix from the states. The HU tag is appended before BSHU or SHU
            ' clears mHurry, so a trace can show HU together with BSHU or SHU although hurry is no
            ' longer in force.
            If mHurry Then s = "HU. "
            If mSlowDown Then s = (s & "SD. ")
            If mBHU = True Then s = s & "BHU. "
            If mBSHU = True Then
                s = s & "BSHU. "
                mHurry = False
            End If
            If mSHU = True Then
                s = s & "SHU. "
                mHurry = False
            End If
            If s <> "" Then TrackDefense(s)
            '==================================================================
            If mHurry = False And mSlowDown = False And .YardLine > 9 And .YardLine < 91 And .Down < 4 And .Teams(.Poss).AIOff = False Then
                lAutomatic = fGetAutomaticHuman(mToGo) 'Check for Auto Hum
                If lAutomatic = False Then
                    lAutomatic = fGetAutomaticHuman0(mToGo) 'Check for Auto Hum 0
                End If
                If lAutomatic = False Then
                    lAutomatic = fGetAutomaticHumanLast(mToGo) 'Check for Last Play Hum
                End If
            Else
                lAutomatic = False  'Must be last play human defense to be True
            End If
            ' Table path, used when no counter fired. It picks the base situation, lets pass
            ' frequency and hurry or slow-down rewrite it, applies the 2TE adjustment and then the
            ' blitz draw. fGetRPA chooses AP, run or pass only if nothing has set DDefense by
            ' then.
            If lAutomatic = False Then
                GetBaseDefense(mToGo) 'Get Base Defense
                AdjustHumanPassFreq() 'Adjust for Human's Pass Freq
                ' A second-quarter hurry inside the last 120 seconds uses the Q2 table. Any other
                ' hurry, including an earlier second-quarter one, goes to SetHurryQ4.
                If glGA(glGlobal.RTSGame).Quarter = 2 And .Seconds <= 120 And mHurry Then
                    SetHurryQ2()
                ElseIf mHurry = True Then
                    SetHurryQ4()
                ElseIf mSlowDown = True Then   'Adjust for SD
                    SetSlowV5(mToGo)
                End If
                Adjust2TEBaseDefense() 'Adjust if 2 TE and not in SB 2x21
                GetBlitz()
                ' DDefense is still 0 here only when neither an automatic counter nor GetBlitz
                ' chose a code, so a blitz pick skips the AP/run/pass draw.
                If .Defense.DDefense = 0 Then
                    lType = fGetRPA(mToGo) 'Get Run or Pass
                    If lType = 1 Then .Defense.DDefense = 3 'AP Defense
                    If lType = 2 Then GetRunDef()
                    If lType = 3 Then GetPassDef(mToGo) 'Get Pass Defense
                End If
            End If
            '======== Add DOC to BR-TC on 1st 10 ===============================
            If .Defense.DDefense = 3 Then
                ' AP (3) can be upgraded to 5, logged as BR-TC, with the percent in glTables.APDef
                ' at the DOC that fGetDoc computes for this situation. For example, if APDef held
                ' 30 at that DOC, a draw of 30 or less converts. This applies whether the 3 came
                ' from an automatic counter or from fGetRPA.
                Dim lDoc As Integer
                Dim lAPP As Integer
                Dim lCR As Integer
                lDoc = fGetDoc(mToGo)
                lAPP = glTables.APDef(lDoc)
                lCR = fRand(100, 0)
                If lCR <= lAPP Then
                    .Defense.DDefense = 5
                    TrackDefense(Format$(lAPP, "") & "% AP to BR-TC")
                End If
            End If
            '======== Get defense for last play if last play and <=8 left =====
            If fGetLastPlay() And .Seconds <= 8 Then
                ' In the last eight seconds of a last play, the defense becomes hard prevent (11)
                ' when GetSituation returns -2 to 0 or the quarter is 2. The ball must also lie
                ' between YardLine 36 and 69, and .Play.ForceHM must not be set.
                Dim lSitOff As Integer = GetSituation()
                If (lSitOff >= -2 And lSitOff <= 0) Or glGA(glGlobal.RTSGame).Quarter = 2 Then
                    If .YardLine > 35 And .YardLine < 70 And Not .Play.ForceHM Then
                        .Defense.DDefense = 11 'HARD PREVENT
                    End If
                End If
            End If
            '==================================================================

            '========= Check for possible 30 Switch ===========================
            If .Defense.DDefense = 11 And .YardLine > 70 Then
                ' The field-position switches run in a fixed order so that one change can feed the
                ' next: 11 past YardLine 70 becomes 7, and a 7 past 80 then becomes 16. At
                ' YardLine 85, a hard prevent therefore ends as 16.
                .Defense.DDefense = 7
                TrackDefense("Inside 30 - PPre to DZone")
            End If
            If .Defense.DDefense = 7 And .YardLine > 80 Then
                .Defense.DDefense = 16
                TrackDefense("Inside 30 - DZone to SZone")
            End If
            '==================================================================
            '========== Check for No Deep Threat ==============================
            If fGetWRML() = 0 Then
                ' fGetWRML returns 0 when no picked receiver scores above 0. With no deep threat,
                ' the deep variants Zone 7 and Soft Man 6 fall back to 16 and 15.
                If .Defense.DDefense = 7 Then
                    .Defense.DDefense = 16
                    TrackDefense("No Deep Threat - DZone to SZone")
                End If
                If .Defense.DDefense = 6 Then
                    .Defense.DDefense = 15
                    TrackDefense("No Deep Threat - Soft Man to Std Man")
                End If
            End If
            '==================================================================

            '==================================================================
            If .YardLine > 85 Then
                ' Past YardLine 85, the deep and prevent codes 6, 7, 11 and 16 all collapse to Std
                ' Man 15, including codes produced by the switches above.
                Select Case .Defense.DDefense
                    Case 6, 7, 11, 16
                        TrackDefense("Inside 15 - Non BR-TC to Std Man")
                        .Defense.DDefense = 15
                End Select
            End If
            ' From YardLine 96, Std Man becomes 5. Traced at YardLine 97, a PPre pick runs 11,
            ' then 7, then 16, then 15, and ends as 5.
            If .Defense.DDefense = 15 And .YardLine > 95 Then
                .Defense.DDefense = 5
                TrackDefense("Inside 5 - ALL to BR-TC")
            End If
            '==================================================================
            If .Defense.DDefense = 7 Then SwitchZone()
            If .Defense.DDefense = 16 Or .Defense.DDefense = 7 Then
                ' SwitchSDCB counts Def.Star(1) on .Play.CB(1) and CB(2), so it is skipped unless
                ' the first CB slot is filled.
                If .Play.CB(1) > 0 Then SwitchSDCB()
            End If
            ' These steps run in this order so each sees the previous one's flags. Get2DB sets the
            ' extra DB, and CleanUp removes an illegal SY and clears keys that do not fit the
            ' code. GetKeys drops run keys when extra DB is set, and SetOutSideDef reads the final
            ' pass-type code.
            Get2DB(mToGo)
            CleanUp(mToGo)
            GetKeys()
            SetOutSideDef()
            ' A run defense (2) is refined into 13 or 14 only when fOutRun or fInHU is true.
            ' Because this runs after GetKeys, SetIORK may re-choose the run key itself.
            If .Defense.DDefense = 2 Then
                If fOutRun() Or fInHU() Then SetIORK(mToGo)
            End If
            ' Runs last because it reads the final DDefense and only acts on codes 4, 6 and 15.
            SetQBShadow()
        End With
    End Sub
    ''' <summary>
    ''' Finishing step. It recomputes mToGo and mForm, lets Get2TEEffect set D2TE and copies
    ''' DDefense into glGA(...).GAPBP(.PBPNo).Defense. CleanUpAll then clears the 2TE and extra-DB
    ''' flags where their rules fail, and a play-action play stores the code negated. It also clears
    ''' mForceRK.
    ''' </summary>
    Sub GetDefense()
        With glGame(glGlobal.RTSGame)
            Dim mToGo As Integer
            Dim s As String = ""
            mToGo = .ToGo
            mForceRK = False
            If .ToGo + .YardLine > 100 Then mToGo = 100 - .YardLine
            mForm = Format$(.Formation(.Poss, 3), "") & Format$(.Formation(.Poss, 2), "") & Format$(.Formation(.Poss, 1), "")
            Get2TEEffect(mToGo)
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Defense = .Defense.DDefense
            CleanUpAll()
            If .PlayAction Then
                ' Play-action stores the negative code, so 7 is recorded as -7. SetOutSideDef adds
                ' 100 to this same slot, so the relative order of the two calls decides what the
                ' record holds.
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Defense = 0 - glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Defense
            End If
        End With
    End Sub

    ''' <summary>
    ''' Base 7 is kept only for a formation whose middle digit is 2 and whose last digit is at least
    ''' 2; otherwise it drops to 6. For example, "122" keeps 7, while "121" and "113" drop to 6.
    ''' </summary>
    Sub Adjust2TEBaseDefense()
        If mBaseDef = 7 And (Val(Mid$(mForm, 2, 1)) <> 2 Or (Val(Mid$(mForm, 2, 1)) = 2 And Val(Mid$(mForm, 3, 1)) < 2)) Then
            mBaseDef = 6
            TrackDefense("Not 2TE on Sit7= " & fGetFormation())
        End If
    End Sub
    ''' <summary>
    ''' Tallies the five digits of .Teams(.Poss).OffNew(fWhichDef()). Digit 1 needs more than three
    ''' hits and any other digit more than two. Its Target is 20 per hit over that threshold plus
    ''' 20. The lowest digit meeting its threshold wins; for example, "44414" gives def(4) = 4,
    ''' Target 60 and Std Man 15 when the draw is 60 or less.
    ''' </summary>
    Function fGetAutomaticHuman(ByVal sToGo As Integer) As Boolean
        '==========================================================================
        'This function checks if
        '1) A defense has been picked often enough in the last 5 plays
        '2) Newly generated random number is within the target
        'If both conditions are met the play is automatically called,
        'otherwise defense is set to 0 so the normal code runs
        '==========================================================================
        fGetAutomaticHuman = False
        Dim sWhichDef As Integer
        ' Indexed 0 to 5 by the digit value. A 0 digit lands in def(0), which the threshold loop
        ' never examines.
        Dim def(5) As Integer
        Dim x As Integer
        Dim BestDef As Integer
        Dim Target As Integer
        Dim DefType As Integer
        Dim s As String
        Dim lContinue As Boolean
        With glGame(glGlobal.RTSGame)
            sWhichDef = fWhichDef()
            lContinue = True
            ' Reset before the scan, so mConsecRuns reflects only the string read here;
            ' fGetAutomaticHuman0 resets and recounts it again from OffNew(0).
            mConsecRuns = 0
            ' On third down with more than 7 to go, nothing is tallied and no trace is written.
            ' The function returns False and leaves DDefense as it was.
            If .Down = 3 And sToGo > 7 Then     ' had three passes on 3rd there ignore all human passing
            Else
                For x = 1 To 5
                    DefType = Val(Mid$(.Teams(.Poss).OffNew(sWhichDef), x, 1))
                    def(DefType) += 1
                    If DefType = 1 And lContinue = True Then
                        mConsecRuns += 1
                    Else
                        lContinue = False
                    End If
                Next
                s = .Teams(.Poss).OffNew(sWhichDef) & ". "
                For x = 1 To 5
                    If x = 1 Then
                        If def(x) > 3 Then
                            BestDef = x
                            ' A digit-1 count of 4 gives 40 and 5 gives 60. For other digits, 3
                            ' gives 40, 4 gives 60 and 5 gives 80.
                            Target = 20 * (def(x) - 3) + 20
                            Exit For
                        End If
                    Else
                        If def(x) > 2 Then
                            BestDef = x
                            Target = 20 * (def(x) - 2) + 20
                            Exit For
                        End If
                    End If
                Next
                If BestDef > 0 Then
                    Dim ran As Integer = fRand(100, 0)
                    s = s & Format$(def(BestDef), "")
                    ' Digit-to-defense map: 1 goes to RunD 2, 2 to AP 3, 3 to 5, 4 to Std Man 15
                    ' and 5 to Zone 7, matching the trace words Runs, Screen, S/MS, M and ML/L.
                    Select Case BestDef
                        Case 1
                            s = s & " Runs"
                            .Defense.DDefense = 2
                        Case 2
                            s = s & " Screen Passes"
                            .Defense.DDefense = 3
                        Case 3
                            s = s & " S/MS Passes"
                            .Defense.DDefense = 5
                        Case 4
                            s = s & " M Passes"
                            .Defense.DDefense = 15
                        Case 5
                            s = s & " ML/L Passes"
                            .Defense.DDefense = 7
                    End Select
                    s = s & ". TGT=" & Format$(Target, "") & ", RN=" & Format$(ran, "")
                    If ran > Target Then
                        .Defense.DDefense = 0
                    Else
                        fGetAutomaticHuman = True
                        s = s & ". AUTO"
                    End If
                End If
                TrackDefense(s)
            End If
        End With
    End Function
    ''' <summary>
    ''' True in the last 300 seconds of quarter 2, all of quarter 4, all of quarter 3 when
    ''' glGlobalOpt.Hurry3 is set, and the last 300 seconds of quarter 5 outside playoffs. SetIORK
    ''' uses it to allow the 13 and 14 refinements.
    ''' </summary>
    Function fInHU() As Boolean
        fInHU = False
        With glGame(glGlobal.RTSGame)
            If glGA(glGlobal.RTSGame).Quarter = 2 And .Seconds <= 300 Then fInHU = True
            If glGA(glGlobal.RTSGame).Quarter = 4 Then fInHU = True
            If glGA(glGlobal.RTSGame).Quarter = 3 And glGlobalOpt.Hurry3 = True Then fInHU = True
            If glGA(glGlobal.RTSGame).Quarter = 5 And .Seconds <= 300 And Not glSeasonOpt.Playoff Then fInHU = True
        End With
    End Function
    ''' <summary>
    ''' Picks RunD 2, RunBL 12 or SY 1 from the cumulative row glAIDef.RunDefMix(Mix, 1..2). Mix is
    ''' glAIDef.RunMix(mBaseDef) plus adjustments clamped to -2..+2, then held to 1..10. For
    ''' example, a base of 5 with +2 inside the 5 and +2 for one back gives Adjust 4, clamped to 2,
    ''' so Mix is 7.
    ''' </summary>
    Sub GetRunDef()
        Dim BaseMix As Integer
        Dim Mix As Integer
        Dim Adjust As Integer
        Dim newScore As Integer
        Dim s As String
        Dim x As Integer
        Dim ran As Integer
        With glGame(glGlobal.RTSGame)
            BaseMix = glAIDef.RunMix(mBaseDef)
            TrackDefense("Base Run Mix= " & Format$(BaseMix, ""))
            ' Run Mix Adjustments
            If .YardLine > 95 Then
                ' Inside the 5 (YardLine 96 or more), the mix moves 2 toward the higher-numbered
                ' rows.
                Adjust += 2
                TrackDefense("Inside 5= +2")
            End If
            ' The last mForm digit is the Formation(.Poss, 1) count, so this bonus applies only
            ' with exactly one back in it.
            If Right$(mForm, 1) = "1" Then
                Adjust += 2
                TrackDefense("1 RB= +2")
            End If
            ' A points gap of 5 to 9 scores 1 and above 9 scores 2. A WH gap of 2 adds 1 and a gap
            ' of 3 adds 2, and the sum is capped at 2. For example, a points gap of 7 with a WH
            ' gap of 3 gives 3, logged as +2.
            newScore = 0
            Select Case fGetRBPtsDiff()
                Case 5 To 9
                    newScore = 1
                Case Is > 9
                    newScore = 2
            End Select
            Select Case fGetRBWHDiff()
                Case 2
                    newScore += 1
                Case 3
                    newScore += 2
            End Select
            If newScore > 2 Then
                newScore = 2
            End If
            If newScore > 0 Then
                Adjust += newScore
                TrackDefense("RB Differential= +" & Format$(newScore, ""))
            End If
            ' fBestRB includes the defense's RunDef rating, so a weak best runner against this
            ' defense pulls the mix down by 1.
            If fBestRB() <= 7 Then
                Adjust -= 1
                TrackDefense("Best RB <=7= -1")
            End If
            ' Receiver adjustments apply only at YardLine 80 or less. fGetWRML runs inside this
            ' Select and refreshes mWRCPG just before the next two lines read it. Scores from 40
            ' to 49 match no case and change nothing.
            If .YardLine <= 80 Then
                Select Case fGetWRML()
                    Case Is >= 60
                        Adjust -= 3
                        TrackDefense("WRML >60= -3")
                    Case 50 To 59
                        Adjust -= 2
                        TrackDefense("WRML 50-59= -2")
                    Case 30 To 39
                        Adjust += 1
                        TrackDefense("WRML 30-39= +1")
                    Case Is < 30
                        Adjust += 2
                        TrackDefense("WRML <30= +2")
                End Select
                If mWRCPG = 2 Then Adjust += 1
                If mWRCPG = 1 Then Adjust += 2
            End If
            '==========================================================
            If Adjust > 2 Then Adjust = 2
            If Adjust < -2 Then Adjust = -2
            Mix = BaseMix + Adjust
            If Mix < 1 Then Mix = 1
            If Mix > 10 Then Mix = 10
            TrackDefense("Final Run Mix= " & Format$(Mix, ""))
            s = "RunD " & Format$(glAIDef.RunDefMix(Mix, 1), "")
            s = s & ", RunBL " & Format$(glAIDef.RunDefMix(Mix, 2) - glAIDef.RunDefMix(Mix, 1), "")
            s = s & ", SY= " & Format$(100 - glAIDef.RunDefMix(Mix, 2), "")
            ran = fRand(100, 0)
            s = s & ", RN=" & Format$(ran, "")
            ' The cumulative cut-offs work like this: a draw at or under RunDefMix(Mix, 1) is
            ' RunD, one up to RunDefMix(Mix, 2) is RunBL, and any higher draw is SY. With a row of
            ' 40 and 70, a draw of 55 gives RunBL.
            If ran <= glAIDef.RunDefMix(Mix, 1) Then
                .Defense.DDefense = 2
                s = s & " - RUND"
            ElseIf ran <= glAIDef.RunDefMix(Mix, 2) Then
                .Defense.DDefense = 12
                s = s & " - RUNBL"
            Else
                .Defense.DDefense = 1
                s = s & " - SY"
            End If
            ' With the 3TE flag, on 3rd or 4th and 1 (uncapped .ToGo) or at YardLine 96 or more, a
            ' RunD or RunBL pick becomes SY when fRand(2, 0) returns 1.
            If .TE3(.Poss) Then
                If (.ToGo = 1 And .Down > 2) Or .YardLine > 95 Then
                    Select Case .Defense.DDefense
                        Case 2, 12
                            If fRand(2, 0) = 1 Then
                                .Defense.DDefense = 1
                                s = s & " - 3TE - SY"
                            End If
                    End Select
                End If
            End If
            TrackDefense(s)
        End With
    End Sub
    ''' <summary>
    ''' Tracks the largest and second-largest fAdjWH among picked backs and returns the gap. With
    ''' one picked back the gap equals that back's value, and with none it is 0. GetRunDef adds 1 or
    ''' 2 for gaps of 2 or 3.
    ''' </summary>
    Function fGetRBWHDiff()
        Dim bestWH As Integer
        Dim nextBestWH As Integer
        Dim rbCount As Integer
        Dim myRB As Integer
        Dim rbWH As Integer
        With glGame(glGlobal.RTSGame)
            ' Both running values start at 0, so a negative fAdjWH neither becomes the best nor
            ' the runner-up.
            For rbCount = 1 To .Teams(.Poss).RBNos.Count - 1
                myRB = .Teams(.Poss).RBNos(rbCount)
                With .Players(.Poss).Players(myRB)
                    If .PickedRB Then
                        rbWH = fAdjWH(rbCount, glGame(glGlobal.RTSGame).Poss, False)
                        If rbWH > bestWH Then
                            nextBestWH = bestWH
                            bestWH = rbWH
                        ElseIf rbWH > nextBestWH Then
                            nextBestWH = rbWH
                        End If
                    End If
                End With
            Next
            fGetRBWHDiff = bestWH - nextBestWH
            TrackDefense("RB WH Diff= " & Format$(fGetRBWHDiff, ""))
        End With
    End Function
    ''' <summary>
    ''' Scores each picked receiver whose Rec.Yds(0) or Rec.Yds(1) is above 3. The score is a shared
    ''' base plus the receiver's Rec.PCRL, passed through RoundMe. The base is the .QB(.Poss)
    ''' player's QB.PC(2), the defense's PC and MLPD ratings and Weather(2, 0) plus Weather(3, 0).
    ''' Returns the highest score, or 0 when none is above 0, and records that receiver's Rec.CPG in
    ''' mWRCPG.
    ''' </summary>
    Function fGetWRML() As Integer
        'Long Approach - Add SRL, Defensive Rating, Subtract Ability and Pocket to get highest YAC
        Dim QBSRL As Single
        Dim BestSRL As Single
        Dim BestWR As Integer
        Dim x As Integer
        Dim s As Single
        fGetWRML = 0
        ' Cleared first, so mWRCPG is 0 whenever no receiver beats 0, and GetRunDef's CPG bonuses
        ' then do not fire.
        mWRCPG = 0
        With glGame(glGlobal.RTSGame)
            QBSRL = .Players(.Poss).Players(.QB(.Poss)).QB.PC(2)
            s = QBSRL + .Teams(1 - .Poss).Ratings.PC + .Teams(1 - .Poss).Ratings.MLPD
            s = s + .Weather(2, 0) 'Add Both Pocket and Ability for Weather
            s = s + .Weather(3, 0)
            For x = 1 To .Teams(.Poss).RecNos.Count - 1
                BestWR = .Teams(.Poss).RecNos(x)
                With .Players(.Poss).Players(BestWR)
                    If .PickedRec = True Then
                        If .Rec.Yds(0) > 3 Or .Rec.Yds(1) > 3 Then
                            BestSRL = s + .Rec.PCRL
                            RoundMe(BestSRL, 0)
                            ' A strict comparison means that, on a tie, the receiver listed first
                            ' keeps its Rec.CPG in mWRCPG.
                            If BestSRL > fGetWRML Then
                                fGetWRML = BestSRL
                                mWRCPG = .Rec.CPG
                            End If
                        End If
                    End If
                End With
            Next
        End With
        TrackDefense("Best ML= " & Format$(fGetWRML, "") & " - CPG= " & Format$(mWRCPG, ""))
    End Function
    ''' <summary>
    ''' Same scan as fGetWRML but using QB.PC(1), the defense's LPD rating and Weather(4, 0), with a
    ''' stricter gate of Rec.Yds above 4. It stores no module state, and sNoTrack suppresses the
    ''' trace line.
    ''' </summary>
    Function fGetWRL(Optional ByVal sNoTrack As Boolean = False) As Integer
        Dim QBSRL As Single
        Dim BestSRL As Single
        Dim BestWR As Integer
        Dim x As Integer
        Dim s As Single
        fGetWRL = 0
        With glGame(glGlobal.RTSGame)
            QBSRL = .Players(.Poss).Players(.QB(.Poss)).QB.PC(1)
            s = QBSRL + .Teams(1 - .Poss).Ratings.PC + .Teams(1 - .Poss).Ratings.LPD
            s = s + .Weather(2, 0) 'Add Both Pocket and Ability for Weather
            s = s + .Weather(4, 0)
            'Long Approach - Add SRL, Defensive Rating, Subtract Ability and Pocket to get highest YAC
            For x = 1 To .Teams(.Poss).RecNos.Count - 1
                BestWR = .Teams(.Poss).RecNos(x)
                With .Players(.Poss).Players(BestWR)
                    If .PickedRec = True Then
                        If .Rec.Yds(0) > 4 Or .Rec.Yds(1) > 4 Then
                            BestSRL = s + .Rec.PCRL
                            RoundMe(BestSRL, 0)
                            If BestSRL > fGetWRL Then fGetWRL = BestSRL
                        End If
                    End If
                End With
            Next
        End With
        If sNoTrack = False Then TrackDefense("Best L= " & Format$(fGetWRL, ""))
    End Function
    ''' <summary>
    ''' For each picked back, starts from RB.Rat as passed through RecalcRB. It subtracts 5 when
    ''' fIsFatigued, otherwise RedPlays capped at 5, then adds the defense's RunDef rating and
    ''' rounds with fRoundMe0. For example, rating 9, RedPlays 2 and RunDef -1 give 6. Returns the
    ''' highest value, or 0 when none is positive.
    ''' </summary>
    Function fBestRB() As Integer
        Dim rat As Single
        Dim x As Integer
        Dim myRB As Integer
        Dim stat As c_PlayerStats
        Dim redP As Integer
        Dim tGR As Integer
        With glGame(glGlobal.RTSGame)
            For x = 1 To .Teams(.Poss).RBNos.Count - 1
                myRB = .Teams(.Poss).RBNos(x)
                stat = .Players(.Poss).Players(myRB)
                If stat.PickedRB = True Then
                    rat = stat.RB.Rat
                    RecalcRB(myRB, glGame(glGlobal.RTSGame).Poss, rat, tGR)
                    If fIsFatigued(glGame(glGlobal.RTSGame).Poss, myRB) Then
                        rat = rat - 5
                    Else
                        redP = stat.RedPlays
                        ' Red plays cost at most 5 points, the same as fatigue, and fatigue
                        ' replaces rather than adds to that cost.
                        If redP > 5 Then redP = 5
                        If redP > 0 Then
                            rat = rat - redP
                        End If
                    End If
                    rat = fRoundMe0(rat + glGame(glGlobal.RTSGame).Teams(1 - glGame(glGlobal.RTSGame).Poss).Ratings.RunDef)
                    If rat > fBestRB Then fBestRB = rat
                End If
            Next
        End With
        TrackDefense("Best RB= " & Format$(fBestRB, ""))
    End Function
    ''' <summary>
    ''' Returns the gap between the best and second-best runner ratings, adjusted like fBestRB but
    ''' without RunDef. The .QB(.Poss) player seeds the best when his RB.RPG exceeds 2. The gap is
    ''' cancelled to 0 when the QB seed, or a back that led earlier in the scan, has a higher RB.RPG
    ''' than the final leader, so it only counts when the top-rated runner also carries the most.
    ''' </summary>
    Function fGetRBPtsDiff()
        Dim BestRB As Integer
        Dim nextBestRB As Integer
        Dim rbCount As Integer
        Dim QBRB As Integer
        Dim bestRBPts As Integer
        Dim myRB As Integer
        Dim rbPts As Single
        Dim tp As Integer
        Dim x As Integer
        Dim BestRBNo As Integer = -1
        Dim QBRBLook As Integer
        Dim stat As c_PlayerStats
        Dim QBRBNo As Integer
        Dim redP As Integer
        Dim tf As Boolean
        Dim rbGR As Integer
        With glGame(glGlobal.RTSGame)
            QBRB = .Players(.Poss).Players(.QB(.Poss)).RB.RPG
            ' The QB seed uses RB.Rat if positive. Otherwise it takes the two-character field of
            ' the fixed lookup string selected by rounded QBRB.Runs, reading characters 2n-1 and
            ' 2n for n runs, and falls back to 1.
            If QBRB > 2 Then
                If .Players(.Poss).Players(.QB(.Poss)).RB.Rat > 0 Then
                    BestRB = .Players(.Poss).Players(.QB(.Poss)).RB.Rat
                ElseIf fRoundMe0(.Players(.Poss).Players(.QB(.Poss)).QBRB.Runs) > 0 Then
                    BestRB = Val(Mid$(" 1 1 2 61115202429333843", 1 + ((fRoundMe0(.Players(.Poss).Players(.QB(.Poss)).QBRB.Runs) - 1) * 2), 2))
                Else
                    BestRB = 1
                End If
                QBRBNo = BestRB
                BestRBNo = -1
                QBRBLook = QBRB
            End If
            For rbCount = 1 To .Teams(.Poss).RBNos.Count - 1
                myRB = .Teams(.Poss).RBNos(rbCount)
                stat = .Players(.Poss).Players(myRB)
                If stat.PickedRB Then
                    rbPts = stat.RB.Rat
                    RecalcRB(myRB, glGame(glGlobal.RTSGame).Poss, rbPts, rbGR)
                    If fIsFatigued(glGame(glGlobal.RTSGame).Poss, myRB) Then
                        rbPts = rbPts - 5
                    Else
                        redP = stat.RedPlays
                        If redP > 5 Then redP = 5
                        If redP > 0 Then
                            rbPts = rbPts - redP
                        End If
                    End If
                    ' rbPts is a Single but BestRB and nextBestRB are Integers, so a new leader's
                    ' rating is stored rounded. QBRBLook tracks the highest RB.RPG among the seed
                    ' and each successive leader.
                    If rbPts > BestRB Then
                        nextBestRB = BestRB
                        BestRB = rbPts
                        BestRBNo = myRB
                        If stat.RB.RPG > QBRBLook Then QBRBLook = stat.RB.RPG
                    Else
                        If rbPts > nextBestRB Then nextBestRB = rbPts
                    End If
                End If
            Next
        End With
        fGetRBPtsDiff = BestRB - nextBestRB
        ' BestRBNo stays -1 when no back beat the seed. The comparison then falls back to the QB's
        ' own RB.RPG against QBRBLook, which still equals it whenever the QB was counted.
        If BestRBNo = -1 Then
            If QBRB <> QBRBLook Then
                tf = True
            End If
        Else
            If glGame(glGlobal.RTSGame).Players(glGame(glGlobal.RTSGame).Poss).Players(BestRBNo).RB.RPG <> QBRBLook Then tf = True
        End If
        If tf Then
            fGetRBPtsDiff = 0
            TrackDefense("RB Rat Diff= " & Format$(fGetRBPtsDiff, "") & " (Cancelled)")
        Else
            TrackDefense("RB Rat Diff= " & Format$(fGetRBPtsDiff, ""))
        End If
    End Function
    ''' <summary>
    ''' Formations are classed only when the offense's Y50 flag is clear. Strings outside the six
    ''' listed stay at the default 2.
    ''' </summary>
    Sub GetFormType()
        mFormType = 2
        If Not glGame(glGlobal.RTSGame).Teams(glGame(glGlobal.RTSGame).Poss).Y50 Then
            Select Case mForm
                Case "122", "023", "022"
                    mFormType = 3
                    TrackDefense("Run Formation")
                Case "410", "500", "320"
                    mFormType = 1
                    TrackDefense("Pass Formation")
            End Select
        End If
    End Sub
    ''' <summary>
    ''' For codes 4 (BR-PR), 6 (Soft Man) and 15 (Std Man) on third down with under 7 to go
    ''' (uncapped), ShadowQB is set when fRand(2, 0) returns 1. This needs a .QB(.Poss) player with
    ''' QBRB.Runs above 6, RB.LGR above 2 and RB.RPG above 2.
    ''' </summary>
    Sub SetQBShadow()
        With glGame(glGlobal.RTSGame)
            Select Case .Defense.DDefense
                Case 4, 6, 15
                    If .Players(.Poss).Players(.QB(.Poss)).QBRB.Runs > 6 And .Players(.Poss).Players(.QB(.Poss)).RB.LGR > 2 Then
                        If .Players(.Poss).Players(.QB(.Poss)).RB.RPG > 2 Then
                            If .Down = 3 And .ToGo < 7 Then
                                If fRand(2, 0) = 1 Then .Defense.ShadowQB = True
                            End If
                        End If
                    End If
            End Select
        End With
    End Sub
    Sub Get2TEEffect(ByVal sToGo As Integer)
        ' Sets D2TE for a middle digit of 2 with a first digit below 2, such as "122" or "023". It
        ' only ever sets the flag, and CleanUpAll then removes it where its rules say so.
        If Mid$(mForm, 2, 1) = "2" And Val(Left$(mForm, 1)) < 2 Then
            glGame(glGlobal.RTSGame).Defense.D2TE = True
        End If
    End Sub
    ''' <summary>
    ''' Post-pass on the 2TE and extra-DB flags. "221" never keeps D2TE. With Y50 set, D2TE is
    ''' cleared, and only "023" or "022" regain it at YardLine 96 or more, below 5, or on 3rd or 4th
    ''' and 1. Extra DB is dropped under glSeasonOpt.NoDB, and without UseXDB it survives only on
    ''' codes 6 and 7.
    ''' </summary>
    Sub CleanUpAll()
        With glGame(glGlobal.RTSGame)
            If mForm = "221" Then .Defense.D2TE = False
            If .Teams(.Poss).Y50 Then
                .Defense.D2TE = False
                If mForm = "023" Or mForm = "022" Then
                    If .YardLine > 95 Then .Defense.D2TE = True
                    If .YardLine < 5 Then .Defense.D2TE = True
                    If .ToGo = 1 Then
                        If .Down > 2 Then .Defense.D2TE = True
                    End If
                End If
            End If
            If glSeasonOpt.NoDB Then
                .Defense.D2DB = False
            Else
                If .UseXDB = False Then
                    Select Case .Defense.DDefense
                        Case 6, 7
                        Case Else
                            .Defense.D2DB = False
                    End Select
                End If
            End If
        End With
    End Sub
    ''' <summary>
    ''' Runs only for Zone 7. Slow-down always turns it into 6. Otherwise it compares the fAdjPRR of
    ''' the first listed receiver (mPRR) with every other player who has Rec.CPG above 0 and is
    ''' picked as a back or receiver, then decides between 7 and 6 and sets ZoneSwitch, which
    ''' fGetDCNew uses to pin DC(1).
    ''' </summary>
    Sub SwitchZone()
        Dim mPRR As Integer
        Dim lAllSame As Boolean
        Dim x As Integer
        Dim LookPass As Boolean
        Dim LookRun As Boolean

        With glGame(glGlobal.RTSGame)
            If mSlowDown = True Then
                .Defense.DDefense = 6
                Exit Sub
            End If
            mPRR = fAdjPRR(.Poss, .Teams(.Poss).RecNos(1))
            ' lAllSame turns False when any other unfatigued eligible player has Rec.Yds(1) of 5.
            ' LookPass turns True when any has fAdjPRR below 3, and LookRun when such a player
            ' also has Yds(1) above 3 and is unfatigued.
            lAllSame = True
            For x = 1 To .Players(.Poss).Players.Count - 1
                With .Players(.Poss).Players(x)
                    If x <> glGame(glGlobal.RTSGame).Teams(glGame(glGlobal.RTSGame).Poss).RecNos(1) Then
                        If .Rec.CPG > 0 Then
                            If .PickedRB Or .PickedRec Then
                                If .Rec.Yds(1) = 5 Then
                                    If Not fIsFatigued(glGame(glGlobal.RTSGame).Poss, x) Then lAllSame = False
                                End If
                                If fAdjPRR(glGame(glGlobal.RTSGame).Poss, x) < 3 Then
                                    LookPass = True
                                    If .Rec.Yds(1) > 3 Then
                                        If Not fIsFatigued(glGame(glGlobal.RTSGame).Poss, x) Then
                                            LookRun = True
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End With
            Next
            ' The rules run in order and later ones win. With mPRR 3 and nobody at Yds(1) 5, the
            ' result is Soft Man with ZoneSwitch. A LookRun hit then clears ZoneSwitch but keeps
            ' 6.
            If mPRR > 2 And lAllSame Then
                .Defense.DDefense = 6
                .Defense.ZoneSwitch = True
            End If
            ' A first receiver with mPRR 2 or more and no other low-PRR eligible player also gives
            ' Soft Man, though without ZoneSwitch.
            If mPRR > 1 And LookPass = False Then .Defense.DDefense = 6
            If LookRun = True Then .Defense.ZoneSwitch = False
        End With
    End Sub
    ''' <summary>
    ''' Counts filled CB slots 1 and 2 whose Def.Star(1) is 2. One such CB gives a 50 target and two
    ''' give 90. When the draw is at or under the target, Zone 7 becomes Soft Man 6 and Std Zone 16
    ''' becomes Std Man 15.
    ''' </summary>
    Sub SwitchSDCB()
        Dim SDCBTot As Integer
        Dim ls As Integer
        With glGame(glGlobal.RTSGame)
            If .Play.CB(1) > 0 Then
                If .Players(1 - .Poss).Players(.Play.CB(1)).Def.Star(1) = 2 Then SDCBTot += 1
            End If
            If .Play.CB(2) > 0 Then
                If .Players(1 - .Poss).Players(.Play.CB(2)).Def.Star(1) = 2 Then SDCBTot += 1
            End If
            If SDCBTot = 1 Then
                ls = 50
                TrackDefense("SDCB Zone Switch " & Format$(ls, "") & "%")
            ElseIf SDCBTot = 2 Then
                ls = 90
                TrackDefense("SDCB Zone Switch " & Format$(ls, "") & "%")
            End If
            If fRand(100, 0) <= ls Then
                Select Case .Defense.DDefense
                    Case 7
                        .Defense.DDefense = 6
                        TrackDefense("Deep Zone to Soft Man " & Format$(ls, "") & "%")
                    Case 16
                        .Defense.DDefense = 15
                        TrackDefense("Std Zone to Std Man " & Format$(ls, "") & "%")
                End Select
            End If
        End With
    End Sub
    ''' <summary>
    ''' Slow-down rewrite of mBaseDef. Below YardLine 96 on downs 1 and 2, up to 10 to go gives 6
    ''' and more gives 5. A run formation forces 7, then BSHU forces 6 and SHU forces 2, with later
    ''' rules winning. It traces only when the value changed from the one saved in x.
    ''' </summary>
    Sub SetSlowV5(ByVal sToGo As Integer)
        Dim s As String = "Slow Down Adjust to: "
        Dim x As Integer = mBaseDef
        With glGame(glGlobal.RTSGame)
            If .YardLine < 96 Then
                If .Down < 3 And sToGo <= 10 Then mBaseDef = 6
                If .Down < 3 And sToGo > 10 Then mBaseDef = 5
            End If
            If mFormType = 3 Then mBaseDef = 7
            If mBSHU = True Then s = s & "(BSHU) " : mBaseDef = 6
            If mSHU = True Then s = s & "(SHU) " : mBaseDef = 2
            If mBaseDef <> x Then TrackDefense(s & fGetFormation())
        End With
    End Sub
    ''' <summary>
    ''' Maps mBaseDef 1 to 8 to the down-and-distance text used in every trace that reports a base
    ''' situation; other values produce no label.
    ''' </summary>
    Function fGetFormation() As String
        fGetFormation = ""
        Select Case mBaseDef
            Case 1
                fGetFormation = "1st 10-19"
            Case 2
                fGetFormation = "1st<10; 2nd 1-6"
            Case 3
                fGetFormation = "2nd 7-10"
            Case 4
                fGetFormation = "1st >=20; 2nd >=11; 3rd 8-19"
            Case 5
                fGetFormation = "3rd 4-7; 3rd >=4 (if In 20)"
            Case 6
                fGetFormation = "3rd 2-3; 1st In 10"
            Case 7
                fGetFormation = "3rd 1; 1st/2nd In 5"
            Case 8
                fGetFormation = "3rd >=20"
        End Select
    End Function
    ''' <summary>
    ''' Outside coverage is considered only for codes 3 to 7, 11, 15 and 16, in quarter 2, quarter 4
    ''' or non-playoff quarter 5. The clock must be under glOptions.SHU and above 6 seconds but
    ''' outside 120 to 128. No extra point may be pending, and the ball must be under YardLine 97. A
    ''' successful pick adds 100 to the stored play-by-play code.
    ''' </summary>
    Sub SetOutSideDef()
        With glGame(glGlobal.RTSGame)
            .Defense.Outside = False
            Select Case .Defense.DDefense
                Case 3 To 7, 11, 15, 16
                    If glGA(glGlobal.RTSGame).Quarter = 2 Or glGA(glGlobal.RTSGame).Quarter = 4 Or (glGA(glGlobal.RTSGame).Quarter = 5 And Not glSeasonOpt.Playoff) Then
                        If .Seconds < glOptions.SHU And Not .Play.NeedXP And .Seconds > 6 Then
                            If Not (.Seconds >= 120 And .Seconds <= 128) Then
                                If .YardLine < 97 Then
                                    ' A big-hurry defense sets Outside on a draw of 80 or less. A
                                    ' plain hurry with the offense's AIOff False uses 15 times the
                                    ' sum of the five Last5OUTOff digits, so "10110" gives 45.
                                    If AIGetBigHurryDef() Then
                                        If fRand(100, 0) <= 80 Then .Defense.Outside = True
                                    ElseIf Engine_HurrySlow.fGetHurryDef() Then
                                        If Not .Teams(.Poss).AIOff Then
                                            Dim y As Integer
                                            Dim Adj As Integer
                                            Dim tAdj As Integer
                                            For y = 1 To 5
                                                Adj += Val(Mid$(.Teams(.Poss).Last5OUTOff, y, 1))
                                            Next
                                            tAdj = Adj * 15
                                            If fRand(100, 0) <= tAdj Then .Defense.Outside = True
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If

            End Select
            If .Defense.Outside = True Then glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Defense += 100
        End With
    End Sub
    ''' <summary>
    ''' Sets .Defense.RunKey by a weighted draw and returns " Key: QB" or " Key: RB" plus the name.
    ''' Below YardLine 98, weights are RB.RPG times an adjusted run rating floored at 1. From 98 on,
    ''' candidates whose sneak or TD rating equals the lowest weigh 2 and those one above weigh 1.
    ''' With sRB True, the QB is left out and only backs with RB.Pos above 2 count.
    ''' </summary>
    Function fGetRunKey(Optional ByVal sRB As Boolean = False) As String
        Dim RunRating(20) As Integer
        Dim RunValue(20) As Integer
        Dim TotalRunRating As Integer
        Dim x As Integer
        Dim n As Integer
        Dim RunType(20) As Integer
        Dim gamesPT As Integer
        Dim DefRunTotal As Integer
        Dim DefRun As Integer
        fGetRunKey = ""
        With glGame(glGlobal.RTSGame)
            gamesPT = glSeasonOpt.GamesPT
            If gamesPT < 14 Then gamesPT = 14
            Dim runRat As Single
            Dim rbRuns As Integer
            ' Cleared first, so RunKey stays 0 when no candidate qualifies or the weights sum to
            ' nothing.
            .Defense.RunKey = 0
            If .YardLine < 98 Then
                If Not sRB Then
                    'Add QB
                    If .Players(.Poss).Players(.QB(.Poss)).RB.RPG > 1 Then
                        n += 1 'Increase Total Players Going on to Good Field
                        RunType(n) = .QB(.Poss)
                        rbRuns = .Players(.Poss).Players(.QB(.Poss)).RB.RPG
                        runRat = .Players(.Poss).Players(.QB(.Poss)).RB.Rat
                        runRat += .Players(.Poss).Players(.QB(.Poss)).RB.LGR
                        runRat += .Players(.Poss).Players(.QB(.Poss)).RB.RatA
                        RunValue(n) = 1
                        If runRat < 1 Then runRat = 1
                        ' QB weight is RB.RPG times (RB.Rat + RB.LGR + RB.RatA), floored at 1. For
                        ' example, RPG 3 with 2 + 1 + 1 gives 12.
                        RunRating(n) = rbRuns * runRat
                        TotalRunRating += RunRating(n)
                    End If
                End If
                'Add RB
                For x = 1 To .Formation(.Poss, 1) '  Number of RBs in  FB formation
                    With .Players(.Poss).Players(.RB(.Poss, x))
                        If Not sRB Or .RB.Pos > 2 Then
                            n += 1 'Increase Total Players Going on to Good Field
                            RunType(n) = glGame(glGlobal.RTSGame).RB(glGame(glGlobal.RTSGame).Poss, x)
                            rbRuns = .RB.RPG
                            runRat = .RB.Rat
                            Dim tGR As Integer = .RB.LGR
                            ' RecalcRB receives the back's rating and tGR, which starts at RB.LGR,
                            ' and the following lines use the values after that call.
                            RecalcRB(RunType(n), glGame(glGlobal.RTSGame).Poss, runRat, tGR)
                            If fIsFatigued(glGame(glGlobal.RTSGame).Poss, RunType(n)) Then
                                runRat -= 5
                            Else
                                Dim rp As Integer = .RedPlays
                                If rp > 5 Then rp = 5
                                If rp > 0 Then runRat -= rp
                            End If
                            ' After the fatigue or red-play cut, this adds twice RB.RatA and tGR,
                            ' takes 3 off and floors the result at 1. With runRat 8, RatA 1, tGR 2
                            ' and RPG 12, that gives 8 + 2 + 2 - 3 = 9 and a weight of 108.
                            runRat = runRat + (.RB.RatA * 2) + tGR - 3
                            If runRat < 1 Then runRat = 1
                            RunRating(n) = rbRuns * runRat
                            RunValue(n) = 2
                            TotalRunRating += RunRating(n)
                        End If
                    End With
                Next
                DefRunTotal = 0
                ' The draw is walked through the running sum of weights. Weights of 12 for the QB
                ' and 108 for a back send draws up to 12 to the QB and 13 to 120 to the back.
                DefRun = fRand(TotalRunRating, 0)
                For x = 1 To n
                    DefRunTotal += RunRating(x)
                    If DefRun <= DefRunTotal Then
                        .Defense.RunKey = RunType(x)
                        Exit For
                    End If
                Next
            Else
                '----- Goal line adjustment -------------------------------------
                ' Lets change this to essentially be like the above with
                ' modifications, for example GR is out of the equation now
                ' Modification:  Add RB's who have fewer TD's than the QB (ideally
                'to take the chunk away from the RB who is expecting to get
                'the ball.
                Dim sneak As Integer = 10
                ' sneak starts at 10, or at the QB's QBRB.Sneak on YardLine 99. It is then lowered
                ' to the smallest positive RB.RatTD among the backs. For example, Sneak 3 with
                ' backs at RatTD 4 and 5 keeps 3: the QB weighs 2, the RatTD-4 back weighs 1 and
                ' the other back is left out.
                If .YardLine = 99 Then sneak = .Players(.Poss).Players(.QB(.Poss)).QBRB.Sneak
                For x = 1 To .Formation(.Poss, 1)
                    If .Players(.Poss).Players(.RB(.Poss, x)).RB.RatTD < sneak And .Players(.Poss).Players(.RB(.Poss, x)).RB.RatTD > 0 Then sneak = .Players(.Poss).Players(.RB(.Poss, x)).RB.RatTD
                Next
                If Not sRB Then
                    If .Players(.Poss).Players(.QB(.Poss)).QBRB.Sneak = sneak And .YardLine = 99 Then
                        n += 1 'Increase Total Players Going on to Good Field
                        RunType(n) = .QB(.Poss)
                        RunRating(n) = 2
                        RunValue(n) = 1
                        TotalRunRating += 2
                    End If
                    If .Players(.Poss).Players(.QB(.Poss)).QBRB.Sneak = sneak + 1 And .YardLine = 99 Then
                        n += 1 'Increase Total Players Going on to Good Field
                        RunType(n) = .QB(.Poss)
                        RunRating(n) = 1
                        RunValue(n) = 1
                        TotalRunRating += 1
                    End If
                End If
                For x = 1 To .Formation(.Poss, 1) '  Number of RBs in  FB formation
                    If .Players(.Poss).Players(.RB(.Poss, x)).RB.Pos > 2 Or Not sRB Then
                        If .Players(.Poss).Players(.RB(.Poss, x)).RB.RatTD = sneak Then
                            n += 1 'Increase Total Players Going on to Good Field
                            RunType(n) = .RB(.Poss, x)
                            RunRating(n) = 2
                            RunValue(n) = 2
                            TotalRunRating += 2
                        End If
                        If .Players(.Poss).Players(.RB(.Poss, x)).RB.RatTD = sneak + 1 Then
                            n += 1 'Increase Total Players Going on to Good Field
                            RunType(n) = .RB(.Poss, x)
                            RunRating(n) = 1
                            RunValue(n) = 2
                            TotalRunRating += 1
                        End If
                    End If
                Next
                DefRunTotal = 0
                DefRun = fRand(TotalRunRating, 0)
                For x = 1 To n
                    DefRunTotal += RunRating(x)
                    If DefRun <= DefRunTotal Then
                        .Defense.RunKey = RunType(x)
                        Exit For
                    End If
                Next
            End If
            ' A picked ConsecutiveRunner with more than 3 straight runs replaces the drawn key
            ' with a chance of 20 per run over 3, so 5 runs gives 40. This step ignores sRB and
            ' field position.
            Dim gr As Integer = .Teams(.Poss).ConsecutiveRunner
            If .Players(.Poss).Players(gr).PickedRB Then
                If .Teams(.Poss).ConsecutiveRunnerRuns > 3 Then
                    DefRunTotal = 20 * (.Teams(.Poss).ConsecutiveRunnerRuns - 3)
                    If fRand(100, 0) <= DefRunTotal Then
                        .Defense.RunKey = .Teams(.Poss).ConsecutiveRunner
                    End If
                End If
            End If
            If .Defense.RunKey = .QB(.Poss) Then
                fGetRunKey = " Key: QB " & fGetNameP(.Players(.Poss).Players(.Defense.RunKey).UID)
            Else
                fGetRunKey = " Key: RB " & fGetNameP(.Players(.Poss).Players(.Defense.RunKey).UID)
            End If
        End With
    End Function
    ''' <summary>
    ''' Refines a run defense into 13 or 14. QBRK is a percent target built from fAdjWH of the
    ''' .QB(.Poss) player: 1, 2 or 3 give QBRun times 5, 4 or 3. Once RunCount exceeds 10 it becomes
    ''' the OptionPlayCount share of runs instead. It is forced to 0 under glSeasonOpt.OptionPlay or
    ''' when no back in the formation has RB.Pos above 2.
    ''' </summary>
    Sub SetIORK(ByVal sToGo As Integer)
        With glGame(glGlobal.RTSGame)
            Dim QBRK As Integer
            Dim NewRK As Integer
            Dim mAdjWH As Integer
            Dim mRunPctE As Integer
            Dim RNQBRK As Integer
            Dim x As Integer
            Dim S As Integer
            Dim c1 As Integer
            Dim c2 As Integer
            Dim OptionP As Boolean
            mAdjWH = fAdjWH(.QB(.Poss), .Poss, True)
            mRunPctE = .Players(.Poss).Players(.QB(.Poss)).QBRun
            RNQBRK = fRand(100, 0)
            Select Case mAdjWH
                Case 1
                    QBRK = mRunPctE * 5
                Case 2
                    QBRK = mRunPctE * 4
                Case 3
                    QBRK = mRunPctE * 3
            End Select
            If .Teams(.Poss).RunCount > 10 Then
                ' Integer assignment rounds the percentage, so 3 option plays in 12 runs give 25.
                QBRK = (.Teams(.Poss).OptionPlayCount * 100) / .Teams(.Poss).RunCount
            End If
            If glSeasonOpt.OptionPlay Then QBRK = 0
            OptionP = False
            If .Formation(.Poss, 1) > 0 Then
                For x = 1 To .Formation(.Poss, 1)
                    If .Players(.Poss).Players(.RB(.Poss, x)).RB.Pos > 2 Then
                        OptionP = True
                        Exit For
                    End If
                Next
            End If
            If OptionP = False Then QBRK = 0
            ' Slow-down and hurry take precedence over QBRK: slow-down picks 13 when fRand(2, 0)
            ' returns 1, and hurry picks 14 when fRand(3, 0) returns 1.
            If mSlowDown = True Then
                If fRand(2, 0) = 1 Then .Defense.DDefense = 13
            ElseIf mHurry = True Then
                If fRand(3, 0) = 1 Then .Defense.DDefense = 14
            ElseIf QBRK = 0 Then
                ' With QBRK 0, the five Last5RunInside digits decide. S is the count of 1 digits
                ' minus the count of 2 digits. All five as 2s give -5 and 14, -3 gives 14 when
                ' fRand(3, 0) returns 1, 3 gives 13 on that draw, and 5 gives 13. Any other S
                ' keeps 2.
                S = 0
                For x = 1 To 5
                    If Val(Mid$(.Teams(.Poss).Last5RunInside, x, 1)) = 2 Then c1 += 1
                    If Val(Mid$(.Teams(.Poss).Last5RunInside, x, 1)) = 1 Then c2 += 1
                Next
                S = c2 - c1
                Select Case S
                    Case -5
                        'Go big
                        .Defense.DDefense = 14
                    Case -3
                        'Go fairly big
                        If fRand(3, 0) = 1 Then .Defense.DDefense = 14
                    Case 3
                        If fRand(3, 0) = 1 Then .Defense.DDefense = 13
                    Case 5
                        'Stack the line
                        .Defense.DDefense = 13
                End Select
            Else
                ' Within QBRK, the code becomes 14. If the current key is on a back with RB.Pos
                ' under 3, fGetRunKey(True) re-chooses among backs with RB.Pos above 2 only.
                If RNQBRK <= QBRK Then
                    .Defense.DDefense = 14
                    If Not .Defense.RunKey = .QB(.Poss) Then
                        If .Players(.Poss).Players(.Defense.RunKey).RB.Pos < 3 Then
                            fGetRunKey(True)
                            TrackDefense("RUN KEY ADJUSTED for OPTION PLAY")
                        End If
                    End If
                End If
            End If
            ' Final guard: a 14 with 2 or fewer capped yards to go, on 3rd or 4th down or at
            ' YardLine 98 or more, reverts to RunD.
            If .Defense.DDefense = 14 Then
                If sToGo <= 2 Then
                    If .YardLine > 97 Or .Down > 2 Then
                        .Defense.DDefense = 2
                        TrackDefense("NO OUTSIDE RUN KEY - SHORT YARDAGE")
                    End If
                End If
            End If
        End With
    End Sub
    ''' <summary>
    ''' Picks from the cumulative row glAIDef.PassDefMix(DOC, 1..4): BR-PR 4, STDM/Z as a
    ''' placeholder 99, Con 6, Zone 7 and PPre 11. DOC starts at glAIDef.PassMix(mBaseDef), is
    ''' adjusted, clamped to 1..10 and then bounded by DOCActual. fGetDoc repeats the same DOC
    ''' arithmetic without traces, so the two have to change together.
    ''' </summary>
    Sub GetPassDef(ByVal sToGo As Integer)
        Dim DOC As Integer
        Dim Mix As Integer
        Dim s As String
        Dim x As Integer
        Dim i As Integer
        Dim DefRunTotal As Integer
        With glGame(glGlobal.RTSGame)
            DOC = glAIDef.PassMix(mBaseDef) 'Get BASE DOC
            ' DOCActual, not DOC, decides the final bound: a base under 8 caps DOC at 8 and a base
            ' over 8 raises it to at least 9, keeping the pick inside the band the base situation
            ' allows.
            Dim DOCActual As Integer = DOC
            '================== Change DOC if Short Yardage ====================
            If .Down = 2 And sToGo <= 6 And .YardLine <= 90 Then
                If DOCActual = 5 Then
                    DOCActual = 4
                End If
            End If
            If .Down = 3 And sToGo = 1 And .YardLine <= 90 Then
                If DOCActual = 1 Then
                    DOCActual = 2
                End If
            End If
            '===================================================================
            TrackDefense("Base DOC= " & Format$(DOC, ""))
            ' fGetQBMML returns 3 to 18. Below 10 adds 2 and 10 or 11 adds 1, and this block and
            ' the next two run only at YardLine 80 or less.
            Dim m As Integer = fGetQBMML()
            If .YardLine <= 80 Then 'If in deep zone skip the following
                Select Case m
                    Case 10, 11
                        DOC = DOC + 1
                        TrackDefense("QB M-ML(10-11)= +1")
                    Case Is < 10
                        DOC = DOC + 2
                        TrackDefense("QB M-ML(8-9)= +2")
                End Select
                ' Best long-receiver score: 25 to 34 adds 1, above 34 adds 2, 14 or less subtracts
                ' 1, and 15 to 24 changes nothing.
                m = fGetWRL()
                Select Case m
                    Case 25 To 34
                        DOC = DOC + 1
                        TrackDefense("LPC 25-34= +1")
                    Case Is > 34
                        DOC = DOC + 2
                        TrackDefense("LPC >34= +2")
                    Case Is <= 14
                        DOC = DOC - 1
                        TrackDefense("LPC <=14= -1")
                End Select
                Dim ML As Integer
                Dim SCount As Integer
                ' Nonzero Last5Pass digits below 3 count toward ML and above 3 toward SCount,
                ' while 3 counts toward neither. "12345" gives 2 and 2, with no change. "11125"
                ' gives ML 4 for +1 and SCount 1.
                For x = 1 To 5
                    If Val(Mid$(.Teams(.Poss).Last5Pass, x, 1)) <> 0 Then
                        If Val(Mid$(.Teams(.Poss).Last5Pass, x, 1)) < 3 Then ML += 1
                        If Val(Mid$(.Teams(.Poss).Last5Pass, x, 1)) > 3 Then SCount += 1
                    End If
                Next
                If ML = 5 Then
                    DOC = DOC + 2
                    TrackDefense("Last 5 P All ML/L= +2")
                ElseIf ML > 2 Then
                    DOC = DOC + 1
                    TrackDefense("Last 5 P 3+ML/L= +1")
                End If
                If SCount = 5 Then
                    DOC = DOC - 2
                    TrackDefense("Last 5 P All S/MS= -2")
                ElseIf SCount > 2 Then
                    DOC = DOC - 1
                    TrackDefense("Last 5 P 2+S/MS= -1")
                End If
            End If
            If .Down > 2 And (sToGo > 13 And sToGo < 20) Then
                DOC = DOC + 1
                TrackDefense("3rd and 14-19= +1")
            End If
            ' Worked case: base 5, M-ML 9 (+2), WRL 30 (+1) and ML 3 (+1) give 9. Because the base
            ' is under 8, DOC is then capped at 8.
            If DOC < 1 Then DOC = 1
            If DOC > 10 Then DOC = 10
            '================== Fix DOC to work with Short Yardage =============
            If DOCActual < 8 Then
                If DOC > 8 Then
                    DOC = 8
                    TrackDefense("Max DOC=8")
                End If
            End If
            If DOCActual > 8 Then
                If DOC < 9 Then
                    DOC = 9
                    TrackDefense("Min DOC=9")
                End If
            End If
            '===================================================================
            TrackDefense("Final DOC= " & Format$(DOC, ""))
            s = "BR " & Format$(glAIDef.PassDefMix(DOC, 1), "")
            i = glAIDef.PassDefMix(DOC, 1)
            s = s & ", NEW " & Format$(glAIDef.PassDefMix(DOC, 2) - i, "")
            i = glAIDef.PassDefMix(DOC, 2)
            s = s & ", Con " & Format$(glAIDef.PassDefMix(DOC, 3) - i, "")
            i = glAIDef.PassDefMix(DOC, 3)
            s = s & ", Zone " & Format$(glAIDef.PassDefMix(DOC, 4) - i, "")
            i = glAIDef.PassDefMix(DOC, 4)
            s = s & ", PPre " & Format$(100 - i, "")
            '=================== Get RD number =================================
            Mix = fRand(100, 0)
            '=============================================================
            s = s & ". RN " & Format$(Mix, "")
            ' ansStep1 is True when the offense's AIOff is False. ansStep2 is True only for one
            ' glGlobal.Year value. Either one enables the human-tendency override below.
            Dim ansStep1 As Boolean = Not .Teams(.Poss).AIOff
            If Mix <= glAIDef.PassDefMix(DOC, 1) Then
                .Defense.DDefense = 4
                s = s & ". ** BR-PR **"
            ElseIf Mix <= glAIDef.PassDefMix(DOC, 2) Then
                .Defense.DDefense = 99
                s = s & ". ** STDM/Z **"
            ElseIf Mix <= glAIDef.PassDefMix(DOC, 3) Then
                .Defense.DDefense = 6
                s = s & ". ** Con **"
            ElseIf Mix <= glAIDef.PassDefMix(DOC, 4) Then
                .Defense.DDefense = 7
                s = s & ". ** Zone **"
            Else
                .Defense.DDefense = 11
                s = s & ". ** PPre **"
            End If
            TrackDefense(s)
            '=========== Adjust for Human Pass Length ===========================
            Mix = fRand(100, 0)
            ' On 3rd or 4th with more than 12 to go, both switches are off. When ansStep1 is set,
            ' a hurrying offense inside YardLine 40 with 120 seconds or less also turns both off.
            Dim ansStep2 As Boolean = glGlobal.Year = "2013"
            If .Down > 2 And sToGo > 12 Then
                ansStep1 = False
                ansStep2 = False
            End If
            If ansStep1 Then
                If .Hurry(.Poss) And .YardLine < 40 And .Seconds <= 120 Then
                    ansStep1 = False
                    ansStep2 = False
                End If
            End If
            If (ansStep1 Or ansStep2) And .Defense.DDefense <> 11 And .Play.PassLength > 0 Then _
                    TrackDefense("Human Adj: Tgt=" & Format$(glOptions.HumanFix, "") & ", RN=" & Format$(Mix, ""))
            ' With a draw at or under glOptions.HumanFix and a nonzero .Play.PassLength, the pick
            ' is replaced by the code for that length: 1 gives Zone 7, 2 gives Con 6, 3 gives 99
            ' and 4 or 5 gives BR-PR 4. A PPre pick is never replaced.
            If (ansStep1 Or ansStep2) And Mix <= glOptions.HumanFix And .Play.PassLength > 0 And .Defense.DDefense <> 11 Then
                Select Case .Play.PassLength
                    Case 1
                        TrackDefense("Human Adj: Long Pass  - ZONE")
                        .Defense.DDefense = 7
                    Case 2
                        TrackDefense("Human Adj: ML Pass  - CON")
                        .Defense.DDefense = 6
                    Case 3
                        TrackDefense("Human Adj: M Pass  - STDM/Z")
                        .Defense.DDefense = 99
                    Case 4, 5
                        TrackDefense("Human Adj: MS/S Pass  - BR-PR")
                        .Defense.DDefense = 4
                End Select
            End If
            ' 99 is resolved through glTables.PassD(DOC, 1..3) as cumulative shares. The first
            ' band gives Std Man 15, the third gives Std Zone 16, and the second stays 99, which
            ' the next line turns into 16. With a row of 40, 20 and 40, a draw of 50 lands in band
            ' 2 and ends as 16.
            If .Defense.DDefense = 99 Then
                Mix = fRand(100, 0)
                s = "New Defense from Pass RN=" & Format$(Mix, "")
                For x = 1 To 3 'Get Defense if STDM/Z
                    DefRunTotal += glTables.PassD(DOC, x)
                    If Mix <= DefRunTotal Then
                        Select Case x
                            Case 1
                                .Defense.DDefense = 15
                                s = s & " - to Std Man (TGT=" & Format$(DefRunTotal, "") & ")"
                            Case 3
                                .Defense.DDefense = 16
                                s = s & " - to Std Zone (TGT=" & Format$(DefRunTotal, "") & ")"
                            Case 2
                                s = s & " - Stay with Pass (TGT=" & Format$(DefRunTotal, "") & ")"
                        End Select
                        Exit For
                    End If
                Next
                TrackDefense(s)
            End If
            If .Defense.DDefense = 99 Then .Defense.DDefense = 16
            ' If either filled CB slot holds a Def.Star(1) of 2, zones become man (7 to 6, 16 to
            ' 15) with no draw, unless it is 3rd or 4th with more than 20 to go.
            Dim SDCB As Boolean = False
            If .Play.CB(1) > 0 Then
                If .Players(1 - .Poss).Players(.Play.CB(1)).Def.Star(1) = 2 Then
                    SDCB = True
                End If
            End If
            If .Play.CB(2) > 0 Then
                If .Players(1 - .Poss).Players(.Play.CB(2)).Def.Star(1) = 2 Then
                    SDCB = True
                End If
            End If
            If SDCB = True And Not (.Down > 2 And sToGo > 20) Then
                Select Case .Defense.DDefense
                    Case 7
                        .Defense.DDefense = 6
                        TrackDefense("SDCB - Deep Zone to Soft Man")
                    Case 16
                        .Defense.DDefense = 15
                        TrackDefense("SDCB - Std Zone to Std Man")
                End Select
            End If
        End With
    End Sub
    ''' <summary>
    ''' Second-quarter two-minute rewrite. Up to YardLine 90, every base except 8 becomes 4. From 91
    ''' to 95, the last 30 seconds give 5 and up to 60 give 6. From 96 to 99, the last 30 give 6.
    ''' Everything else keeps its base.
    ''' </summary>
    Sub SetHurryQ2()
        Dim s As String
        Dim x As Integer = mBaseDef
        With glGame(glGlobal.RTSGame)
            s = "Q2 Hurry Adjust to: "
            Select Case .YardLine
                Case 1 To 90
                    If mBaseDef <> 8 Then mBaseDef = 4
                Case 91 To 95
                    Select Case .Seconds
                        Case Is <= 30
                            mBaseDef = 5
                        Case Is <= 60
                            mBaseDef = 6
                    End Select
                Case 96 To 99
                    Select Case .Seconds
                        Case Is <= 30
                            mBaseDef = 6
                    End Select
            End Select
            If mBaseDef <> x Then TrackDefense(s & fGetFormation())
        End With
    End Sub
    ''' <summary>
    ''' Three layers are applied in order, and later ones win. Below YardLine 50, any base except 8
    ''' becomes 4. In quarter 4 or later, with GetSituation under -1 and 120 seconds or less, a
    ''' YardLine table applies unless the base is 7 or is 8 on 4th down. Finally mBHU sets 8 below
    ''' YardLine 81 and uses the same table beyond.
    ''' </summary>
    Sub SetHurryQ4()
        With glGame(glGlobal.RTSGame)
            Dim s As String
            Dim x As Integer = mBaseDef
            s = "2nd half Hurry Adjust to: "
            If .YardLine < 50 Then
                If mBaseDef <> 8 Then mBaseDef = 4
            End If
            If glGA(glGlobal.RTSGame).Quarter > 3 Then
                Dim lSitOff As Integer
                lSitOff = GetSituation()
                If lSitOff < -1 Then
                    If .Seconds <= 120 And mBaseDef <> 7 And Not (mBaseDef = 8 And .Down = 4) Then
                        Select Case .YardLine
                            Case Is < 91
                                mBaseDef = 4
                            Case 91 To 95
                                Select Case .Seconds
                                    Case Is <= 30
                                        mBaseDef = 5
                                    Case Is <= 60
                                        mBaseDef = 6
                                End Select
                            Case 96 To 99
                                Select Case .Seconds
                                    Case Is <= 30
                                        mBaseDef = 6
                                End Select
                        End Select
                    End If
                End If
            End If
            If mBHU Then
                s = s & "(BHU) "
                Select Case .YardLine
                    Case Is < 81
                        mBaseDef = 8
                    Case Is < 91
                        mBaseDef = 4
                    Case 91 To 95
                        Select Case .Seconds
                            Case Is <= 30
                                mBaseDef = 5
                            Case Is <= 60
                                mBaseDef = 6
                        End Select
                    Case 96 To 99
                        Select Case .Seconds
                            Case Is <= 30
                                mBaseDef = 6
                        End Select
                End Select
            End If
            If mBaseDef <> x Then TrackDefense(s & fGetFormation())
        End With
    End Sub
    ''' <summary>
    ''' Applies the same rules as SetSlowV5, with the same BSHU and SHU precedence and the same
    ''' change-only trace.
    ''' </summary>
    Sub SetSlow(ByVal sToGo As Integer)
        Dim s As String
        Dim x As Integer = mBaseDef
        With glGame(glGlobal.RTSGame)
            s = "Slow Down Adjust to: "
            If .YardLine < 96 Then
                If .Down < 3 And sToGo <= 10 Then mBaseDef = 6
                If .Down < 3 And sToGo > 10 Then mBaseDef = 5
            End If
            If mFormType = 3 Then mBaseDef = 7
            If mBSHU = True Then s = s & "(BSHU) " : mBaseDef = 6
            If mSHU = True Then s = s & "(SHU) " : mBaseDef = 2
            If mBaseDef <> x Then TrackDefense(s & fGetFormation())
        End With
    End Sub
    ''' <summary>
    ''' Sets run and pass keys in stages. DRunKey comes from the code, extra DB cancels it, and
    ''' fGetRunKey names RunKey. Codes 3 to 6 and 15 get a pass key when no run key exists, and a DC
    ''' from fGetDCNew. Later blocks keep only one of pass key and DC(1), or of run key and DC(1),
    ''' and drop extra DB when nothing ended up keyed.
    ''' </summary>
    Sub GetKeys()
        Dim Outchance As Integer
        Dim ran As Integer
        Dim n As Integer
        With glGame(glGlobal.RTSGame)
            Select Case .Defense.DDefense
                Case 1
                    .Defense.DRunKey = 1
                Case 2
                    .Defense.DRunKey = 1
                Case 3, 5
                    Outchance = 75
                    ' The AP run-key chance is 75, or 0 on base 4 and 50 on base 5. mForceRK below
                    ' overrides the draw.
                    If mBaseDef = 4 Then Outchance = 0
                    If mBaseDef = 5 Then Outchance = 50
                    ran = fRand(100, 0)
                    TrackDefense("AP RK Chance= " & Format$(Outchance, "") & ", RN= " & Format$(ran, ""))
                    If ran <= Outchance Then
                        .Defense.DRunKey = 1
                    End If
                    If mForceRK Then
                        .Defense.DRunKey = 1
                        TrackDefense("RK Forced")
                    End If
                Case 13, 14
                    .Defense.DRunKey = 1
            End Select
            ' Extra DB cancels any run-key request, so only pass keys and DCs can follow.
            If .Defense.D2DB = True Then .Defense.DRunKey = 0
            If .Defense.DRunKey = 1 Then
                TrackDefense("RUN KEY Called")
            End If
            Select Case .Defense.DRunKey
                Case 0
                    .Defense.RunKey = 0
                Case Is < 10
                    fGetRunKey()
            End Select
            ' A pass key is only looked for when no run key was named, and only for codes 3 to 6
            ' and 15.
            If .Defense.RunKey = 0 Then
                Select Case .Defense.DDefense
                    Case 3 To 6, 15
                        fGetDPassKeyNew()
                        TrackDefense("PASS KEY Called")
                End Select
            End If
            Select Case .Defense.DDefense
                Case 3 To 6, 15
                    fGetDCNew()
                    TrackDefense("DC Called")
                Case 8, 9
                    If .Defense.D2DB Then
                        fGetDCNew()
                        TrackDefense("DC Called")
                    End If
            End Select
            ' Without extra DB, a pass key and DC(1) cannot both stay. The chance to drop the key
            ' is 110, 55, 35 or 15 for the key's Rec.Yds(1) under 3, 3, 4 or 5, less LGR and less
            ' 2 times (LGR - 2). With Yds 4 and LGR 3 that is 35 - 3 - 2 = 30: a draw of 30 or
            ' less drops the key, otherwise DC(1) is cleared.
            If .Defense.D2DB = False Then
                Select Case .Defense.DDefense
                    Case 3 To 6, 15
                        If .Defense.DC(1) > 0 And .Defense.PassKey > 0 Then
                            Dim yards As Integer = .Players(.Poss).Players(.Defense.PassKey).Rec.Yds(1)
                            If yards < 3 Then
                                ran = 110
                            ElseIf yards = 3 Then
                                ran = 55
                            ElseIf yards = 4 Then
                                ran = 35
                            ElseIf yards = 5 Then
                                ran = 15
                            End If
                            ran -= .Players(.Poss).Players(.Defense.PassKey).Rec.LGR
                            ran -= (.Players(.Poss).Players(.Defense.PassKey).Rec.LGR - 2) * 2
                            n = fRand(100, 0)
                            If n <= ran Then
                                .Defense.PassKey = 0
                            Else
                                .Defense.DC(1) = 0
                            End If
                        End If
                End Select
            Else
                ' With extra DB and two DCs, RemoveKey decides whether the pass key survives. If
                ' it keeps the key, it has already cleared DC(2), so the next block only drops the
                ' key when both DCs remain.
                If .Defense.DC(1) > 0 Then
                    If .Defense.DC(2) > 0 Then
                        If .Defense.PassKey > 0 Then
                            RemoveKey()
                        End If
                    End If
                End If
                If .Defense.DC(1) > 0 Then
                    If .Defense.DC(2) > 0 Then
                        .Defense.PassKey = 0
                    End If
                End If
            End If
            ' For AP codes 3 and 5, a run key is fetched when nothing at all is keyed. When a run
            ' key and DC(1) coexist, one is dropped: two DCs or hurry drop the run key, and
            ' slow-down drops DC(1). Otherwise a runner rating plus RunDef under 7 loses the key.
            If .Defense.DDefense = 3 Or .Defense.DDefense = 5 Then
                If .Defense.RunKey = 0 And .Defense.DC(1) = 0 And .Defense.PassKey = 0 Then
                    fGetRunKey()
                End If
                If .Defense.RunKey > 0 And .Defense.DC(1) > 0 Then
                    If .Defense.DC(1) > 0 And .Defense.DC(2) > 0 Then
                        .Defense.RunKey = 0
                    Else
                        If mHurry Then
                            .Defense.RunKey = 0
                        ElseIf mSlowDown Then
                            .Defense.DC(1) = 0
                        Else
                            Select Case .Defense.RunKey = .QB(.Poss)
                                Case True  'Handle QB as RB
                                    If .Players(.Poss).Players(.Defense.RunKey).QBRB.Runs + .Teams(1 - .Poss).Ratings.RunDef < 7 Then .Defense.RunKey = 0
                                Case False
                                    Dim rbRunRat As Single = .Players(.Poss).Players(.Defense.RunKey).RB.Rat
                                    Dim rbASR As Integer
                                    Dim rbRed As Integer
                                    Dim redP As Integer
                                    RecalcRB(.Defense.RunKey, .Poss, rbRunRat, rbASR)
                                    If fIsFatigued(.Poss, .Defense.RunKey) Then
                                        rbRunRat -= 5
                                    Else
                                        redP = .Players(.Poss).Players(.Defense.RunKey).RedPlays
                                        If redP > 5 Then redP = 5
                                        If redP > 0 Then
                                            rbRunRat -= redP
                                        End If
                                    End If
                                    If rbRunRat + .Teams(1 - .Poss).Ratings.RunDef < 7 Then .Defense.RunKey = 0
                            End Select
                            ' A surviving key is dropped outright on base 8. Otherwise the drop
                            ' chance is glOptions.APRunKey less 10 per mConsecRuns; for example,
                            ' 60 with 2 runs gives 40. A draw at or under that chance drops the
                            ' run key, and a higher one clears DC(1).
                            If .Defense.RunKey > 0 Then
                                Select Case mBaseDef
                                    Case 8
                                        .Defense.RunKey = 0
                                    Case Else
                                        ran = glOptions.APRunKey
                                        ran -= mConsecRuns * 10
                                        If fRand(100, 0) <= ran Then
                                            .Defense.RunKey = 0
                                        Else
                                            .Defense.DC(1) = 0
                                        End If
                                End Select
                            End If
                        End If
                    End If
                End If
            End If
            ' Extra DB on codes under 7 or 15 is kept only when at least one DC or the pass key
            ' was set.
            If .Defense.D2DB Then
                If .Defense.DDefense < 7 Or .Defense.DDefense = 15 Then
                    If .Defense.DC(1) = 0 And .Defense.DC(2) = 0 And .Defense.PassKey = 0 Then
                        If .Defense.DDefense = 15 Then
                            .Defense.DDefense = 15
                        End If
                        .Defense.D2DB = False
                    End If
                End If
            End If
        End With
    End Sub
    ''' <summary>
    ''' Called only with extra DB, two DCs and a pass key set. A key with Rec.Yds(1) under 3 and
    ''' Rec.LGR under 6 is dropped. Otherwise its DCNew, times 1.5 on 3rd or 4th with more than 7
    ''' for codes 4 and 6, must beat both DC players' DCNew to stay. The weaker DC is then cleared,
    ''' and .Play.DCRB ends True only when the key stays.
    ''' </summary>
    Sub RemoveKey()
        Dim NewSCore As Integer
        Dim NewDC(11) As Integer
        Dim dTot As Integer
        With glGame(glGlobal.RTSGame)
            dTot = .ToGo
            ' The same distance cap as mToGo, so 3rd and 10 at YardLine 95 counts as 5 and misses
            ' the 1.5 boost.
            If 100 - .YardLine < dTot Then dTot = 100 - .YardLine
            NewSCore = .Players(.Poss).Players(.Defense.PassKey).DCNew
            If .Down > 2 And dTot > 7 Then
                If .Defense.DDefense = 4 Or .Defense.DDefense = 6 Then
                    NewSCore = NewSCore * 1.5
                End If
            End If
            .Play.DCRB = False
            If .Players(.Poss).Players(.Defense.PassKey).Rec.Yds(1) < 3 And .Players(.Poss).Players(.Defense.PassKey).Rec.LGR < 6 Then
                .Defense.PassKey = 0
            Else
                If NewSCore <= .Players(.Poss).Players(.Defense.DC(1)).DCNew Then
                    .Defense.PassKey = 0
                End If
                If .Defense.PassKey > 0 Then
                    If NewSCore <= .Players(.Poss).Players(.Defense.DC(2)).DCNew Then
                        .Defense.PassKey = 0
                    End If
                End If
                If .Defense.PassKey > 0 Then
                    ' Keeps the stronger DC in slot 1. DCNew values of 12 in DC(1) and 14 in DC(2)
                    ' move DC(2) up and clear slot 2.
                    If .Players(.Poss).Players(.Defense.DC(2)).DCNew <= .Players(.Poss).Players(.Defense.DC(1)).DCNew Then
                        .Defense.DC(2) = 0
                        .Play.DCRB = True
                    Else
                        .Defense.DC(1) = .Defense.DC(2)
                        .Defense.DC(2) = 0
                        .Play.DCRB = True
                    End If
                End If
            End If
        End With
    End Sub
    ''' <summary>
    ''' Picks .Defense.PassKey from picked backs with Rec.CPG above 0 by a weighted draw on DCNew.
    ''' From YardLine 76, a back at Rec.Yds(1) 5 loses glOptions.NewDC(1..4) according to pcvl +
    ''' YDSPM from -1 upward. One at 4 loses YDSPM when plvl + YDSPM is positive. Fatigue costs 4,
    ''' or else RedPlays up to 4, and weights are floored at 0.
    ''' </summary>
    Function fGetDPassKeyNew() As String
        Dim NewScore As Integer
        Dim NRDC(20) As Integer
        Dim Totaler As Integer
        Dim TotalDCNew As Integer
        Dim Bestthunk As Integer
        Dim NextBestthunk As Integer
        Dim LookAtdthunk As Integer
        Dim Runner As Integer
        Dim mWhichWR As Integer
        Dim plvl As Integer
        Dim pcvl As Integer
        Dim WRDTHUNK(20) As Integer
        Dim TotalRunRating As Integer
        Dim DefRunTotal As Integer = 1
        Dim x As Integer
        Dim q As Integer
        Dim s As Integer
        fGetDPassKeyNew = 0
        With glGame(glGlobal.RTSGame)
            For x = 1 To .Teams(.Poss).RBNos.Count - 1 '  see who is qualified to go on the run
                q = .Teams(.Poss).RBNos(x)
                With .Players(.Poss).Players(q)
                    If .PickedRB = True Then
                        If .Rec.CPG > 0 Then
                            LookAtdthunk = 0
                            If Global.Second_and_Ten.glGame(Global.Second_and_Ten.glGlobal.RTSGame).YardLine > 75 Then
                                pcvl = fGetYPM(5, Global.Second_and_Ten.glGame(Global.Second_and_Ten.glGlobal.RTSGame).Poss)
                                plvl = fGetYPM(4, Global.Second_and_Ten.glGame(Global.Second_and_Ten.glGlobal.RTSGame).Poss)
                                If .Rec.Yds(1) = 5 Then
                                    If pcvl + .Rec.YDSPM = -1 Then
                                        LookAtdthunk = 0 - glOptions.NewDC(1)
                                    ElseIf pcvl + .Rec.YDSPM = 0 Then
                                        LookAtdthunk = 0 - glOptions.NewDC(2)
                                    ElseIf pcvl + .Rec.YDSPM = 1 Then
                                        LookAtdthunk = 0 - glOptions.NewDC(3)
                                    ElseIf pcvl + .Rec.YDSPM > 1 Then
                                        LookAtdthunk = 0 - glOptions.NewDC(4)
                                    End If
                                End If
                                If .Rec.Yds(1) = 4 Then
                                    If plvl + .Rec.YDSPM > 0 Then
                                        LookAtdthunk = 0 - .Rec.YDSPM
                                    End If
                                End If
                            End If
                            If fIsFatigued(Global.Second_and_Ten.glGame(Global.Second_and_Ten.glGlobal.RTSGame).Poss, q) Then
                                LookAtdthunk = LookAtdthunk - 4
                            Else
                                s = .RedPlays
                                If s > 4 Then s = 4
                                If s > 0 Then
                                    LookAtdthunk = LookAtdthunk - s
                                End If
                            End If
                            If .DCNew + LookAtdthunk < 0 Then LookAtdthunk = 0 - .DCNew
                            WRDTHUNK(x) = .DCNew + LookAtdthunk
                            ' NRDC maps the slot to the player number so the draw can return the
                            ' player rather than the slot.
                            NRDC(x) = q
                            If WRDTHUNK(x) < 0 Then WRDTHUNK(x) = 0
                            TotalRunRating += WRDTHUNK(x)
                            If WRDTHUNK(x) > Bestthunk Then
                                NextBestthunk = Bestthunk
                                Bestthunk = WRDTHUNK(x)
                                mWhichWR = x
                            End If
                            If Not WRDTHUNK(x) = Bestthunk Then
                                If WRDTHUNK(x) > NextBestthunk Then NextBestthunk = WRDTHUNK(x)
                            End If
                        End If
                    End If
                End With
            Next
            'Adjust the thunkability of each wr with the difference of the highest wrs thunk and the 2nd highest thunk X2
            NextBestthunk = Bestthunk - NextBestthunk
            ' The leader gains twice its lead over the runner-up before the draw. Weights of 6 and
            ' 4 give a lead of 2, so the leader becomes 10 out of a total of 14.
            WRDTHUNK(mWhichWR) = WRDTHUNK(mWhichWR) + NextBestthunk * 2
            TotalRunRating += NextBestthunk * 2
            NewScore = TotalRunRating * 20
            '  see who gets the pass
            If glInternet.Connected Then IRN("AI Def Pass Get DC New")
            If TotalRunRating > 0 Then
                If fRand(100, 0) <= 100 Then
                    If glInternet.Connected Then IRN("AI Def Pass Get DC New")
                    Runner = fRand(TotalRunRating, 0)
                    TotalRunRating = 0
                    ' Walks all 20 slots. Slots never filled hold 0 and cannot be selected,
                    ' because the running sum does not grow across them.
                    For x = 1 To UBound(WRDTHUNK)
                        TotalRunRating = TotalRunRating + WRDTHUNK(x)
                        If Runner <= TotalRunRating Then
                            .Defense.PassKey = NRDC(x)
                            Exit For
                        End If
                    Next
                End If
            End If
        End With
    End Function
    ''' <summary>
    ''' Maps down and capped distance to mBaseDef in the bands fGetFormation labels. Field overrides
    ''' follow: 1st down at YardLine 91 or more gives 6 and 96 or more gives 7, 2nd down at 96 or
    ''' more gives 7, and 3rd or 4th from YardLine 80 with 4 or more to go gives 5. So 3rd and 10 at
    ''' YardLine 85 gives 5 rather than 4.
    ''' </summary>
    Sub GetBaseDefense(ByVal sToGo As Integer)
        With glGame(glGlobal.RTSGame)
            Select Case .Down
                Case 1
                    Select Case sToGo
                        Case 1 To 9
                            mBaseDef = 2
                        Case 10 To 19
                            mBaseDef = 1
                        Case Else
                            mBaseDef = 4
                    End Select
                    If .YardLine > 90 Then
                        mBaseDef = 6
                    End If
                    If .YardLine > 95 Then
                        mBaseDef = 7
                    End If
                Case 2
                    Select Case sToGo
                        Case 1 To 6
                            mBaseDef = 2
                        Case 7 To 10
                            mBaseDef = 3
                        Case Else
                            mBaseDef = 4
                    End Select
                    If .YardLine > 95 Then
                        mBaseDef = 7
                    End If
                Case Else
                    Select Case sToGo
                        Case 1
                            mBaseDef = 7
                        Case 2 To 3
                            mBaseDef = 6
                        Case 4 To 7
                            mBaseDef = 5
                        Case 8 To 19
                            mBaseDef = 4
                        Case Else
                            mBaseDef = 8
                    End Select
                    If .YardLine > 79 And sToGo >= 4 Then mBaseDef = 5
            End Select
            TrackDefense("Base Situation= " & fGetFormation())
        End With
    End Sub
    ''' <summary>
    ''' A PassFreq above 7 forces base 4, except on 3rd or 4th with more than 10 uncapped yards to
    ''' go. This runs before the hurry and slow-down rewrites, which can change the base again.
    ''' </summary>
    Sub AdjustHumanPassFreq()
        With glGame(glGlobal.RTSGame)
            If .Teams(.Poss).PassFreq > 7 And Not (.Down > 2 And .ToGo > 10) Then
                mBaseDef = 4
                TrackDefense("8+ Straight Passes= " & fGetFormation())
            End If
        End With
    End Sub
    ''' <summary>
    ''' Picks one Last5Run history by down and uncapped .ToGo and sums its five digits. A sum above
    ''' 3 adds 1 to mType. This runs before fGetRPA clamps mType, so the result still stays within 1
    ''' to 8.
    ''' </summary>
    Sub AdjustHumanRunFreq()
        Dim h As String = ""
        Dim x As Integer
        Dim RunAdj As Integer
        With glGame(glGlobal.RTSGame)
            If .Down = 1 And .ToGo < 11 Then h = .Teams(.Poss).Last5Run1
            If .Down = 2 And .ToGo < 7 Then h = .Teams(.Poss).Last5Run2
            If .Down = 2 And .ToGo > 6 And .ToGo < 11 Then h = .Teams(.Poss).Last5Run3

            For x = 1 To 5
                RunAdj += Val(Mid$(h, x, 1))
            Next
            If RunAdj > 3 Then
                mType += 1
                TrackDefense("4+ Straight Runs= Type +1 ")
            End If
        End With
    End Sub
    ''' <summary>
    ''' Decides D2DB for codes 4, 6 to 9, 15 and 16. A series of rules set it and later rules clear
    ''' it, so order matters. Setters cover long yardage, second-quarter two-minute on base 4 or 5,
    ''' 2nd-down mType draws, hurry and pass formation. A run-formation gate, pass-frequency draws
    ''' and glOptions per-down draws follow. Clears come last: 3rd or 4th under 4, bases 6 and 7,
    ''' and YardLine 96 or more. Season and UseXDB rules then apply to every code.
    ''' </summary>
    Sub Get2DB(ByVal sToGo As Integer)
        Dim dType As Integer
        With glGame(glGlobal.RTSGame)
            Select Case .Defense.DDefense
                Case 4, 6 To 9, 15, 16
                    If sToGo >= 20 Then
                        .Defense.D2DB = True
                    End If
                    If .Down = 2 And sToGo > 12 Then .Defense.D2DB = True
                    If .Down > 2 And sToGo > 8 Then .Defense.D2DB = True
                    If glGA(glGlobal.RTSGame).Quarter = 2 And .Seconds <= 120 Then
                        If mBaseDef = 4 Or mBaseDef = 5 Then
                            .Defense.D2DB = True
                        End If
                    End If
                    ' On 2nd and 9 to 12, the extra-DB chance falls as mType moves toward run: 80,
                    ' 60, 40 and 20 for mType 1 to 3, 4, 5 and 6 to 8.
                    If .Down = 2 And sToGo > 8 And sToGo < 13 Then
                        Select Case .Defense.DDefense
                            Case 3, 5, 7, 8, 9, 15, 16
                                Select Case mType
                                    Case 1 To 3
                                        If fRand(100, 0) <= 80 Then .Defense.D2DB = True
                                    Case 4
                                        If fRand(100, 0) <= 60 Then .Defense.D2DB = True
                                    Case 5
                                        If fRand(100, 0) <= 40 Then .Defense.D2DB = True
                                    Case 6 To 8
                                        If fRand(100, 0) <= 20 Then .Defense.D2DB = True
                                End Select
                            Case Else
                                Select Case mType
                                    Case 1 To 3
                                        If fRand(100, 0) <= 40 Then .Defense.D2DB = True
                                    Case 4
                                        If fRand(100, 0) <= 20 Then .Defense.D2DB = True
                                    Case 5
                                        If fRand(100, 0) <= 0 Then .Defense.D2DB = True
                                    Case 6 To 8
                                        If fRand(100, 0) <= 0 Then .Defense.D2DB = True
                                End Select
                        End Select
                    End If
                    '-------------------------------------------------------------
                    If mHurry Then .Defense.D2DB = True
                    If mFormType = 1 Then .Defense.D2DB = True
                    ' A run formation keeps extra DB only on 1st and 20 or more, 2nd and 11 or
                    ' more, or 3rd or 4th and 8 or more at YardLine 80 or less. The draws that
                    ' follow can still set it again.
                    If .Defense.D2DB Then
                        Dim y As Boolean = False
                        If mFormType = 3 Then
                            If .Down = 1 And sToGo >= 20 Then y = True
                            If .Down = 2 And sToGo >= 11 Then y = True
                            If .Down > 2 And sToGo > 7 And .YardLine <= 80 Then y = True
                            .Defense.D2DB = y
                        End If
                    End If
                    If .Defense.DDefense <> 3 And Not (.Down > 2 And .ToGo < 4) Then
                        Dim x As Integer
                        x = fRand(100, 0)
                        ' PassFreq 6 or more always sets extra DB, while 5, 4 and 3 give 75, 50
                        ' and 25. This is skipped on 3rd or 4th with under 4 uncapped yards.
                        Select Case .Teams(.Poss).PassFreq
                            Case Is >= 6
                                .Defense.D2DB = True
                            Case 5
                                If x <= 75 Then .Defense.D2DB = True
                            Case 4
                                If x <= 50 Then .Defense.D2DB = True
                            Case 3
                                If x <= 25 Then .Defense.D2DB = True
                        End Select
                    End If
                    If Not (.Defense.DDefense = 3 And (.Down < 3 Or (sToGo > 3 And sToGo < 8))) Then
                        Dim x As Integer
                        x = fRand(100, 0)
                        ' Pass-leaning types below 3, outside slow-down, get a per-down chance
                        ' from glOptions. On 3rd and 4th this also needs more than 3 capped yards.
                        If mType < 3 And Not mSlowDown Then
                            Select Case .Down
                                Case 1
                                    If x <= glOptions.Pass21st Then .Defense.D2DB = True
                                Case 2
                                    If x <= glOptions.Pass22nd Then .Defense.D2DB = True
                                Case 3
                                    If x <= glOptions.Pass23rd And sToGo > 3 Then .Defense.D2DB = True
                                Case 4
                                    If x <= glOptions.Pass24th And sToGo > 3 Then .Defense.D2DB = True
                            End Select
                        End If
                    End If
                    If .Down > 2 And sToGo < 4 Then .Defense.D2DB = False
                    If mBaseDef = 6 Or mBaseDef = 7 Then .Defense.D2DB = False
                    If .YardLine > 95 Then .Defense.D2DB = False
            End Select
            If glSeasonOpt.NoDB Then
                .Defense.D2DB = False
            Else
                If .UseXDB = False Then
                    Select Case .Defense.DDefense
                        Case 6, 7
                        Case Else
                            .Defense.D2DB = False
                    End Select
                End If
            End If
            ' When extra DB is set and the offense's AIOff is False, a Zone 7 against
            ' .Play.PassLength 1 becomes Soft Man when fRand(2, 0) returns 1.
            If .Defense.D2DB Then
                Dim xCPU As Boolean = Not .Teams(.Poss).AIOff
                If xCPU And .Defense.DDefense = 7 And .Play.PassLength = 1 Then
                    If fRand(2, 0) = 1 Then
                        .Defense.DDefense = 6
                        TrackDefense("Human Adj: xDB Long Pass Switch Deep Zone to Soft Man YES")
                    Else
                        TrackDefense("Human Adj: xDB Long Pass Switch Deep Zone to Soft Man  NO")
                    End If
                End If
                TrackDefense("Extra DB")
            End If
        End With
    End Sub
    ''' <summary>
    ''' Returns 1 for AP, 2 for run and 3 for pass from the cumulative row glAIDef.DefMix(mBaseDef,
    ''' mType, 1..2). mType starts at the offense's Type + 1 and is moved by weather, wildcat, 3TE,
    ''' team flags, down and distance, TTDAdj, hurry state and run-formation bonuses. It is then
    ''' clamped to 1..8. For example, Type 3 gives 4, and 3rd and 10 (-2) with a pass formation (-3)
    ''' drops it to -1, clamped to 1.
    ''' </summary>
    Function fGetRPA(ByVal sToGo As Integer) As Integer
        Dim s As String = ""
        Dim Ran As Integer
        Dim Fast7 As Boolean
        With glGame(glGlobal.RTSGame)
            mType = .Teams(.Poss).Type + 1
            Select Case mType
                Case 2
                    s = "Actual Type = PASS2"
                Case 3
                    s = "Actual Type = PASS1"
                Case 4
                    s = "Actual Type = EVEN"
                Case 5
                    s = "Actual Type = RUN1"
                Case 6
                    s = "Actual Type = RUN2"
            End Select
            TrackDefense(s)
            ' WeatherRun is added only here. The two checks further down only write its trace.
            mType = mType + .WeatherRun(.Poss)
            If .WildCat = True Then
                ' The wildcat bonus shrinks as the best back's option frequency grows: 0 gives +4,
                ' 1 gives +3, 2 gives +2 and more gives +1.
                Select Case fGetOptionFreq()
                    Case 0
                        TrackDefense("Type +4. WILDCAT - No Option Pass")
                        mType += 4
                    Case 1
                        TrackDefense("Type +3. WILDCAT - Option Pass Pct=1")
                        mType += 3
                    Case 2
                        TrackDefense("Type +2. WILDCAT - Option Pass Pct=2")
                        mType += 2
                    Case Else
                        TrackDefense("Type +1. WILDCAT - Option Pass Pct>2")
                        mType += 1
                End Select
            End If
            If .TE3(.Poss) Then
                TrackDefense("Type +4. 3TE Formation")
                mType += 4
            End If

            If .Teams(.Poss).PASS3 = True Then
                TrackDefense("Type -1. PASS3")
                mType -= 1
            End If
            If .Teams(.Poss).RUN4 = True Then
                TrackDefense("Type +2. RUN4")
                mType += 2
            End If
            If .Teams(.Poss).RUN3 = True Then
                TrackDefense("Type +1. RUN3")
                mType += 1
            End If
            If .Down > 2 And sToGo >= 14 Then
                TrackDefense("Type -4. 3rd 14+")
                mType -= 4
            End If
            If .Down < 3 And .YardLine > 94 Then
                TrackDefense("Type +1. 1st/2nd inside 5")
                mType += 1
            End If
            If .YardLine = 99 Then
                TrackDefense("Type +1. From the 1")
                mType += 1
            End If
            If .Down > 2 And sToGo >= 8 And sToGo < 14 Then
                TrackDefense("Type -2. 3rd 8-13")
                mType -= 2
            End If
            If .WeatherRun(.Poss) < 0 Then
                TrackDefense("Type " & Format$(.WeatherRun(.Poss), "") & ". Weather")
            End If
            If .WeatherRun(.Poss) > 0 Then
                TrackDefense("Type +" & Format$(.WeatherRun(.Poss), "") & ". Weather")
            End If
            ' TTDAdj is subtracted, so the trace prints its negation as the applied change.
            mType = mType - .TTDAdj(.Poss)
            If -.TTDAdj(.Poss) < 0 Then
                TrackDefense("Type " & Format$(-.TTDAdj(.Poss), "") & ". TTAdj")
            End If
            If -.TTDAdj(.Poss) > 0 Then
                TrackDefense("Type +" & Format$(-.TTDAdj(.Poss), "") & ". TTAdj")
            End If
            ' Hurry and slow-down can overwrite the type built so far, so the earlier adjustments
            ' only survive in the normal state or as input to the slow-down mapping.
            AdjustTypeForHurry()
            ' Run-formation bonuses apply only in the normal state. 1st and 10 or more gives +3,
            ' and 1st under 10 gives +4. 2nd under 7 gives +3 and 2nd with 7 or more gives +4. 3rd
            ' or 4th with 4 to 7 gives +7. The two short-distance cases also need YardLine under
            ' 96. Fast7 records that one fired so the base-6 bonus below is not stacked on it.
            If Not mSlowDown And Not mHurry And Not (mBSHU Or mSHU) Then
                If .Down = 1 And sToGo >= 10 Then     'Increase type
                    If mFormType = 3 Then
                        TrackDefense("Type +3. 1st>=10 and Run Formation")
                        mType += 3
                        Fast7 = True

                    End If
                End If
                If .Down = 2 And sToGo < 7 And .YardLine < 96 Then
                    If mFormType = 3 Then
                        TrackDefense("Type +3. 2nd<7 and Run Formation")
                        mType += 3
                        Fast7 = True
                    End If
                End If
                If .Down = 1 And sToGo < 10 And .YardLine < 96 Then
                    If mFormType = 3 Then
                        TrackDefense("Type +4. 1st<10 and Run Formation")
                        mType += 4
                        Fast7 = True
                    End If
                End If
                If .Down = 2 And sToGo >= 7 Then
                    If mFormType = 3 Then
                        TrackDefense("Type +4. 2nd>=7 and Run Formation")
                        mType += 4
                        Fast7 = True
                    End If
                End If
                If .Down > 2 And (sToGo > 3 And sToGo < 8) Then
                    If mFormType = 3 Then
                        TrackDefense("Type +7. 3rd4-7 and Run Formation")
                        mType += 7
                        Fast7 = True
                    End If
                End If
                AdjustHumanRunFreq()
            End If
            If mBaseDef = 6 And mFormType = 3 And Fast7 = False Then
                TrackDefense("Type +4. Sit 6 and Run Formation")
                mType += 4
            End If
            ' The pass-formation penalty is skipped for an offense whose PassFreq is above 7.
            If Not .Teams(.Poss).PassFreq > 7 Then
                If mFormType = 1 Then
                    TrackDefense("Type -3. Pass Formation")
                    mType += -3
                End If
            End If
            If mType < 1 Then mType = 1
            If mType > 8 Then mType = 8
            Select Case mType
                Case 1
                    s = "Adjusted Type = PASS3"
                Case 2
                    s = "Adjusted Type = PASS2"
                Case 3
                    s = "Adjusted Type = PASS1"
                Case 4
                    s = "Adjusted Type = EVEN"
                Case 5
                    s = "Adjusted Type = RUN1"
                Case 6
                    s = "Adjusted Type = RUN2"
                Case 7
                    s = "Adjusted Type = RUN3"
                Case 8
                    s = "Adjusted Type = RUN4"
            End Select
            TrackDefense(s)
            ' 4th and 20 or more forces base 8 before the table lookup. Get2DB and GetKeys read
            ' mBaseDef later, so they also see 8.
            If Not mBaseDef = 8 And .Down = 4 And sToGo > 19 Then
                mBaseDef = 8
            End If
            s = "AP= " & Format$(glAIDef.DefMix(mBaseDef, mType, 1), "")
            s = s & ", Run= " & Format$(glAIDef.DefMix(mBaseDef, mType, 2) - glAIDef.DefMix(mBaseDef, mType, 1), "")
            s = s & ", Pass= " & Format$(100 - glAIDef.DefMix(mBaseDef, mType, 2), "")
            Ran = fRand(100, 0)
            s = s & ", RN=" & Format$(Ran, "")
            ' With a row of 20 and 55, a draw of 15 is AP, 40 is run and 70 is pass.
            If Ran <= glAIDef.DefMix(mBaseDef, mType, 1) Then
                fGetRPA = 1
                s = s & " - AP"
            ElseIf Ran <= glAIDef.DefMix(mBaseDef, mType, 2) Then
                fGetRPA = 2
                s = s & " - RUN"
            Else
                fGetRPA = 3
                s = s & " - PASS"
            End If
            TrackDefense(s)

            ' PassFreq 3 or more turns a run result into AP, so with that history this function
            ' never returns 2.
            If .Teams(.Poss).PassFreq >= 3 Then
                If fGetRPA = 2 Then
                    fGetRPA = 1
                    s = "Pass Frequency >=3, Change to AP"
                    TrackDefense(s)
                End If
            End If
        End With
    End Function
    ''' <summary>
    ''' Returns the highest positive RB.OptionP among picked backs, or 0 when none has one.
    ''' </summary>
    Function fGetOptionFreq() As Integer
        With glGame(glGlobal.RTSGame)
            Dim x As Integer
            For x = 1 To .Teams(.Poss).RBNos.Count - 1
                With .Players(.Poss).Players(.Teams(.Poss).RBNos(x))
                    If .RB.OptionP > 0 Then
                        If .PickedRB Then
                            If .RB.OptionP > fGetOptionFreq Then
                                fGetOptionFreq = .RB.OptionP
                            End If
                        End If
                    End If
                End With
            Next
        End With
    End Function
    ''' <summary>
    ''' Hurry forces type 1. Slow-down maps 2 to 4, 3 to 5 and every other type to 6. Otherwise, in
    ''' quarter 4, GetSituation above 2 adds 1 up to 6 and below -2 subtracts 1 down to 2.
    ''' </summary>
    Sub AdjustTypeForHurry()
        If mHurry = True Then
            mType = 1
            TrackDefense("PASS3. Hurry")
        ElseIf mSlowDown Then
            Select Case mType
                Case 2
                    mType = 4
                    TrackDefense("PASS2 to EVEN. Slow Down")
                Case 3
                    mType = 5
                    TrackDefense("PASS1 to RUN1. Slow Down")
                Case Else
                    mType = 6
                    TrackDefense("RUN2. Slow Down")
            End Select
        ElseIf glGA(glGlobal.RTSGame).Quarter = 4 And GetSituation() > 2 Then
            If mType < 6 Then
                mType += 1
                TrackDefense("Type +1. Lead TD+ in 4th")
            End If
        ElseIf glGA(glGlobal.RTSGame).Quarter = 4 And GetSituation() < -2 Then
            If mType > 2 Then
                mType -= 1
                TrackDefense("Type -1. Trail TD+ in 4th")
            End If
        End If
    End Sub
    ''' <summary>
    ''' Repeats GetPassDef's DOC steps without their traces and returns the bounded DOC. AIDefense
    ''' uses it to index glTables.APDef for the AP upgrade.
    ''' </summary>
    Function fGetDoc(ByVal sToGo As Integer) As Integer
        Dim DOC As Integer
        Dim x As Integer
        Dim i As Integer
        With glGame(glGlobal.RTSGame)
            DOC = glAIDef.PassMix(mBaseDef) 'Get BASE DOC
            Dim DOCActual As Integer
            DOCActual = DOC
            '================== Change DOC if Short Yardage ====================
            If .Down = 2 And sToGo <= 6 And .YardLine <= 90 Then
                If DOCActual = 5 Then
                    DOCActual = 4
                End If
            End If
            If .Down = 3 And sToGo = 1 And .YardLine <= 90 Then
                If DOCActual = 1 Then
                    DOCActual = 2
                End If
            End If
            '===================================================================
            Dim m As Integer = fGetQBMML()
            If .YardLine <= 80 Then 'If in deep zone skip the following
                Select Case m
                    Case 10, 11
                        DOC = DOC + 1
                    Case Is < 10
                        DOC = DOC + 2
                End Select
                m = fGetWRL()
                Select Case m
                    Case 25 To 34
                        DOC = DOC + 1
                    Case Is > 34
                        DOC = DOC + 2
                    Case Is <= 14
                        DOC = DOC - 1
                End Select
                Dim ML As Integer
                Dim S As Integer
                For x = 1 To 5
                    If Val(Mid$(.Teams(.Poss).Last5Pass, x, 1)) <> 0 Then
                        If Val(Mid$(.Teams(.Poss).Last5Pass, x, 1)) < 3 Then ML += 1
                        If Val(Mid$(.Teams(.Poss).Last5Pass, x, 1)) > 3 Then S += 1
                    End If
                Next
                If ML = 5 Then
                    DOC = DOC + 2
                ElseIf ML > 2 Then
                    DOC = DOC + 1
                End If
                If S = 5 Then
                    DOC = DOC - 2
                ElseIf S > 2 Then
                    DOC = DOC - 1
                End If
            End If
            If .Down > 2 And (sToGo > 13 And sToGo < 20) Then
                DOC = DOC + 1
            End If
            If DOC < 1 Then DOC = 1
            If DOC > 10 Then DOC = 10
            '================== Fix DOC to work with Short Yardage =============
            If DOCActual < 8 Then
                If DOC > 8 Then
                    DOC = 8
                End If
            End If
            If DOCActual > 8 Then
                If DOC < 9 Then
                    DOC = 9
                End If
            End If
            '===================================================================
            fGetDoc = DOC
        End With
    End Function
    ''' <summary>
    ''' Chooses DC(1) and, when OutR5 is 2, DC(2) among picked receivers with Rec.CPG above 0. Each
    ''' choice is a weighted draw on DCNew, adjusted by a field-position YDSPM term, fatigue or red
    ''' plays, double coverage, a TD-rating bonus and the lead bonus. From YardLine 80,
    ''' glOptions.DCRZ bonuses by RZPlus are added. DC(2) excludes the DC(1) receiver.
    ''' </summary>
    Function fGetDCNew() As String
        Dim NewScore As Integer
        Dim NRDC(18) As Integer
        Dim Bestdc As Integer
        Dim Nextbestdc As Integer
        Dim Runner As Integer
        Dim mWhichWR As Integer
        Dim dcrb As Boolean
        Dim OutR5 As Integer
        Dim SmR5 As Integer
        Dim Col As Integer
        Dim x As Integer
        Dim NRDCPassKey(18) As Integer
        fGetDCNew = ""
        With glGame(glGlobal.RTSGame)
            If .Defense.D2DB Then
                OutR5 = 2
            Else
                OutR5 = 1
            End If
            ' OutR5 2 means a second DC is drawn. It needs extra DB and a code other than 8, 9 or
            ' anything above 11.
            If .Defense.DDefense = 8 Or .Defense.DDefense = 9 Or .Defense.DDefense > 11 Then OutR5 = 1
            Col = 0
            SmR5 = 0
            Dim dTot As Integer
            Dim xWR As Integer
            'See who is qualified
            For Runner = 1 To .Teams(.Poss).RecNos.Count - 1 '  see who is qualified to go on the run
                ' First pass: dTot counts eligible receivers, SmR5 counts those with Rec.PRR above
                ' 3, and xWR keeps the last such slot.
                Dim WR As Integer = .Teams(.Poss).RecNos(Runner)
                With .Players(.Poss).Players(WR)
                    If .PickedRec = True Then
                        If .Rec.CPG > 0 Then
                            dTot += 1
                        End If
                        If .Rec.PRR > 3 And .Rec.CPG > 0 Then
                            SmR5 += 1
                            xWR = Runner
                        End If
                    End If
                End With
            Next
            For Runner = 1 To .Teams(.Poss).RecNos.Count - 1 '  see who is qualified to go on the run
                Dim WR As Integer = .Teams(.Poss).RecNos(Runner)
                With .Players(.Poss).Players(WR)
                    Dim n As Integer = 0
                    Dim plvl As Integer
                    Dim pcvl As Integer
                    If .PickedRec = True Then
                        If .Rec.CPG > 0 Then
                            If Global.Second_and_Ten.glGame(Global.Second_and_Ten.glGlobal.RTSGame).YardLine > 75 Then
                                pcvl = fGetYPM(5, Global.Second_and_Ten.glGame(Global.Second_and_Ten.glGlobal.RTSGame).Poss)
                                plvl = fGetYPM(4, Global.Second_and_Ten.glGame(Global.Second_and_Ten.glGlobal.RTSGame).Poss)
                                If .Rec.Yds(1) = 5 Then
                                    If pcvl + .Rec.YDSPM = -1 Then
                                        n = 0 - glOptions.NewDC(1)
                                    ElseIf pcvl + .Rec.YDSPM = 0 Then
                                        n = 0 - glOptions.NewDC(2)
                                    ElseIf pcvl + .Rec.YDSPM = 1 Then
                                        n = 0 - glOptions.NewDC(3)
                                    ElseIf pcvl + .Rec.YDSPM > 1 Then
                                        n = 0 - glOptions.NewDC(4)
                                    End If
                                End If
                                If .Rec.Yds(1) = 4 Then
                                    If plvl + .Rec.YDSPM > 0 Then
                                        n = 0 - .Rec.YDSPM
                                    End If
                                End If
                            Else
                                ' Outside YardLine 76 the same YDSPM amounts apply as a bonus
                                ' instead of a penalty, but only on 3rd or 4th in code 5.
                                If glGame(glGlobal.RTSGame).Down > 2 And glGame(glGlobal.RTSGame).Defense.DDefense = 5 Then
                                    pcvl = fGetYPM(5, Global.Second_and_Ten.glGame(Global.Second_and_Ten.glGlobal.RTSGame).Poss)
                                    plvl = fGetYPM(4, Global.Second_and_Ten.glGame(Global.Second_and_Ten.glGlobal.RTSGame).Poss)
                                    If .Rec.Yds(1) = 5 Then
                                        If pcvl + .Rec.YDSPM = -1 Then
                                            n = glOptions.NewDC(1)
                                        ElseIf pcvl + .Rec.YDSPM = 0 Then
                                            n = glOptions.NewDC(2)
                                        ElseIf pcvl + .Rec.YDSPM = 1 Then
                                            n = glOptions.NewDC(3)
                                        ElseIf pcvl + .Rec.YDSPM > 1 Then
                                            n = glOptions.NewDC(4)
                                        End If
                                    End If
                                    If .Rec.Yds(1) = 4 Then
                                        If plvl + .Rec.YDSPM > 0 Then
                                            n = .Rec.YDSPM
                                        End If
                                    End If
                                End If
                            End If
                            If fIsFatigued(Global.Second_and_Ten.glGame(Global.Second_and_Ten.glGlobal.RTSGame).Poss, WR) Then
                                n = n - 4
                            Else
                                Dim s As Integer = .RedPlays
                                If s > 4 Then s = 4
                                If s > 0 Then
                                    n = n - s
                                End If
                            End If
                            If .DCNew + n < 0 Then n = 0 - .DCNew
                            NRDC(Runner) = .DCNew + n
                            NRDCPassKey(Runner) = WR
                            ' A receiver covered by a CB with Def.Star(1) of 2 keeps a quarter of
                            ' his weight. The Integer assignment rounds it, so 10 becomes 2.
                            If fCovered2(WR) Then NRDC(Runner) = NRDC(Runner) / 4
                            'TD Rating adjust
                            If .StatID > 0 Then
                                ' GAStats Data(79) adds 8, 6, 4 or 2 from 250, 200, 150 or 100 up,
                                ' so 180 gives +4.
                                Select Case glGA(glGlobal.RTSGame).GAStats(.StatID).Data(79)
                                    Case Is >= 250
                                        NRDC(Runner) = NRDC(Runner) + 8
                                    Case Is >= 200
                                        NRDC(Runner) = NRDC(Runner) + 6
                                    Case Is >= 150
                                        NRDC(Runner) = NRDC(Runner) + 4
                                    Case Is >= 100
                                        NRDC(Runner) = NRDC(Runner) + 2
                                End Select
                            End If
                            ' With exactly three eligible receivers and only one above Rec.PRR 3,
                            ' that one is zeroed unless the code is 3. dcrb then forces the DC(1)
                            ' draw below.
                            If xWR = Runner And dTot = 3 And SmR5 = 1 And Not glGame(glGlobal.RTSGame).Defense.DDefense = 3 Then
                                NRDC(Runner) = 0
                                NRDCPassKey(Runner) = 0
                                dcrb = True
                            End If
                            Col += NRDC(Runner)
                            If NRDC(Runner) > Bestdc Then
                                Nextbestdc = Bestdc
                                Bestdc = NRDC(Runner)
                                mWhichWR = Runner
                            Else
                                If NRDC(Runner) > Nextbestdc Then Nextbestdc = NRDC(Runner)
                            End If
                        End If
                    End If
                End With
            Next
            'Adjust the DC of each wr with the difference
            Nextbestdc = Bestdc - Nextbestdc
            NRDC(mWhichWR) = NRDC(mWhichWR) + Nextbestdc * 2
            Col += Nextbestdc * 2
            ' NewScore, Col times 6, is the percent target for drawing DC(1) at all. It reaches
            ' 100 once Col is 17, and it is taken before the red-zone bonuses, which only reshape
            ' the weights.
            NewScore = Col * 6
            If .YardLine > 79 Then
                For Runner = 1 To .Teams(.Poss).RecNos.Count - 1
                    Dim WR As Integer = .Teams(.Poss).RecNos(Runner)
                    With .Players(.Poss).Players(WR)
                        If .PickedRec = True Then
                            If .Rec.CPG > 0 Then
                                If .Rec.RZRat > 0 Then
                                    Select Case .Rec.RZPlus
                                        Case 0
                                            NRDC(Runner) += glOptions.DCRZ0
                                            Col += glOptions.DCRZ0
                                        Case 1
                                            NRDC(Runner) += glOptions.DCRZ1
                                            Col += glOptions.DCRZ1
                                        Case 2
                                            NRDC(Runner) += glOptions.DCRZ2
                                            Col += glOptions.DCRZ2
                                    End Select
                                End If
                            End If
                        End If
                    End With
                Next
            End If
            'See who gets the pass
            IRN("AI Def Pass Get DC New")
            ' DC(1) is drawn when the percent test passes, when a second DC is due, when no
            ' receiver is above Rec.PRR 3, or in the zeroed-receiver case. In every case the
            ' weights must be positive.
            If (fRand(100, 0) <= NewScore Or OutR5 = 2 Or SmR5 = 0 Or dcrb) And Col > 0 Then
                IRN("AI Def Pass Get DC New")
                Runner = fRand(Col, 0)
                Col = 0
                For x = 1 To UBound(NRDC)
                    Col = Col + NRDC(x)
                    If Runner <= Col Then
                        .Defense.DC(1) = NRDCPassKey(x)
                        Exit For
                    End If
                Next
            End If
            ' SwitchZone's ZoneSwitch pins DC(1) to the receiver in the first slot, whatever the
            ' draw chose.
            If .Defense.ZoneSwitch Then
                .Defense.DC(1) = NRDCPassKey(1)
            End If
            Col = 0
            Bestdc = 0
            Nextbestdc = 0
            mWhichWR = 0
            If OutR5 = 2 Then
                For Runner = 1 To .Teams(.Poss).RecNos.Count - 1 '  see who is qualified to go on the run
                    Dim WR As Integer = .Teams(.Poss).RecNos(Runner)
                    With .Players(.Poss).Players(WR)
                        Dim n As Integer
                        Dim plvl As Integer
                        Dim pcvl As Integer
                        ' Both arrays are rebuilt slot by slot, so weights from the DC(1) pass
                        ' never leak into the DC(2) draw.
                        NRDC(Runner) = 0
                        NRDCPassKey(Runner) = 0
                        n = 0
                        If .PickedRec = True Then
                            If .Rec.CPG > 0 Then
                                If Not glGame(glGlobal.RTSGame).Defense.DC(1) = WR Then
                                    If Global.Second_and_Ten.glGame(Global.Second_and_Ten.glGlobal.RTSGame).YardLine > 75 Then
                                        pcvl = fGetYPM(5, Global.Second_and_Ten.glGame(Global.Second_and_Ten.glGlobal.RTSGame).Poss)
                                        plvl = fGetYPM(4, Global.Second_and_Ten.glGame(Global.Second_and_Ten.glGlobal.RTSGame).Poss)
                                        If .Rec.Yds(1) = 5 Then
                                            If pcvl + .Rec.YDSPM = -1 Then
                                                n = 0 - glOptions.NewDC(1)
                                            ElseIf pcvl + .Rec.YDSPM = 0 Then
                                                n = 0 - glOptions.NewDC(2)
                                            ElseIf pcvl + .Rec.YDSPM = 1 Then
                                                n = 0 - glOptions.NewDC(3)
                                            ElseIf pcvl + .Rec.YDSPM > 1 Then
                                                n = 0 - glOptions.NewDC(4)
                                            End If
                                        End If
                                        If .Rec.Yds(1) = 4 Then
                                            If plvl + .Rec.YDSPM > 0 Then
                                                n = 0 - .Rec.YDSPM
                                            End If
                                        End If
                                    Else
                                        If glGame(glGlobal.RTSGame).Down > 2 And glGame(glGlobal.RTSGame).Defense.DDefense = 5 Then
                                            pcvl = fGetYPM(5, Global.Second_and_Ten.glGame(Global.Second_and_Ten.glGlobal.RTSGame).Poss)
                                            plvl = fGetYPM(4, Global.Second_and_Ten.glGame(Global.Second_and_Ten.glGlobal.RTSGame).Poss)
                                            If .Rec.Yds(1) = 5 Then
                                                If pcvl + .Rec.YDSPM = -1 Then
                                                    n = glOptions.NewDC(1)
                                                ElseIf pcvl + .Rec.YDSPM = 0 Then
                                                    n = glOptions.NewDC(2)
                                                ElseIf pcvl + .Rec.YDSPM = 1 Then
                                                    n = glOptions.NewDC(3)
                                                ElseIf pcvl + .Rec.YDSPM > 1 Then
                                                    n = glOptions.NewDC(4)
                                                End If
                                            End If
                                            If .Rec.Yds(1) = 4 Then
                                                If plvl + .Rec.YDSPM > 0 Then
                                                    n = .Rec.YDSPM
                                                End If
                                            End If
                                        End If
                                    End If
                                    If .DCNew + n < 0 Then n = 0 - .DCNew
                                    NRDC(Runner) = .DCNew + n
                                    NRDCPassKey(Runner) = WR
                                    If fCovered2(WR) Then NRDC(Runner) = NRDC(Runner) / 4
                                    If xWR = Runner And dTot = 3 And SmR5 = 1 And Not glGame(glGlobal.RTSGame).Defense.DDefense = 3 Then
                                        NRDC(Runner) = 0
                                    End If
                                    Col += NRDC(Runner)
                                    If NRDC(Runner) > Bestdc Then
                                        Nextbestdc = Bestdc
                                        Bestdc = NRDC(Runner)
                                        mWhichWR = Runner
                                    End If
                                    If Not NRDC(Runner) = Bestdc Then
                                        If NRDC(Runner) > Nextbestdc Then Nextbestdc = NRDC(Runner)
                                    End If
                                End If
                            End If
                        End If
                    End With
                Next
                'Adjust the DC of each wr with the difference
                Nextbestdc = Bestdc - Nextbestdc
                NRDC(mWhichWR) = NRDC(mWhichWR) + Nextbestdc * 2
                Col += Nextbestdc * 2
                NewScore = Col * 6
                NewScore = 100
                If .YardLine > 79 Then
                    For Runner = 1 To .Teams(.Poss).RecNos.Count - 1
                        Dim WR As Integer = .Teams(.Poss).RecNos(Runner)
                        With .Players(.Poss).Players(WR)
                            If .PickedRec = True Then
                                If Not glGame(glGlobal.RTSGame).Defense.DC(1) = WR Then
                                    If .Rec.CPG > 0 Then
                                        If .Rec.RZRat > 0 Then
                                            Select Case .Rec.RZPlus
                                                Case 0
                                                    NRDC(Runner) += glOptions.DCRZ0
                                                    Col += glOptions.DCRZ0
                                                Case 1
                                                    NRDC(Runner) += glOptions.DCRZ1
                                                    Col += glOptions.DCRZ1
                                                Case 2
                                                    NRDC(Runner) += glOptions.DCRZ2
                                                    Col += glOptions.DCRZ2
                                            End Select
                                        End If
                                    End If
                                End If
                            End If
                        End With
                    Next
                End If
                'See who gets the pass
                If fRand(100, 0) <= NewScore And Col > 0 Then
                    IRN("AI Def Pass Get DC New")
                    Runner = fRand(Col, 0)
                    Col = 0
                    For x = 1 To UBound(NRDC)
                        Col = Col + NRDC(x)
                        If Runner <= Col Then
                            .Defense.DC(2) = NRDCPassKey(x)
                            Exit For
                        End If
                    Next
                End If
            End If
            ' A DC on a receiver with Rec.CPG 0 is removed. DC(2) moves up when slot 1 is the one
            ' cleared.
            If .Players(.Poss).Players(.Defense.DC(2)).Rec.CPG = 0 And .Defense.DC(2) > 0 Then
                .Defense.DC(2) = 0
            End If
            If .Players(.Poss).Players(.Defense.DC(1)).Rec.CPG = 0 And .Defense.DC(1) > 0 Then
                'Make DC 2 into D1
                .Defense.DC(1) = .Defense.DC(2)
                .Defense.DC(2) = 0
            End If
        End With
    End Function
    ''' <summary>
    ''' Maps the play's original down and capped distance to the OffNew index the automatic counters
    ''' read. 1st down: 1 to 9 gives 2, 10 to 19 gives 1, otherwise 5. 2nd down: 1 to 6 gives 3, 7
    ''' to 10 gives 4, otherwise 6. 3rd down: 1 gives 12, 2 to 3 gives 10, 4 to 7 gives 8, 8 to 19
    ''' gives 7, otherwise 14. YardLine rules then override these values.
    ''' </summary>
    Function fWhichDef() As Integer
        With glGame(glGlobal.RTSGame)
            Dim xx As Integer = .Play.OriginalToGo
            If 100 - .Play.OriginalYardLine < xx Then xx = 100 - .Play.OriginalYardLine
            Select Case .Play.OriginalDown
                Case 1
                    Select Case xx
                        Case 1 To 9
                            fWhichDef = 2
                        Case 10 To 19
                            fWhichDef = 1
                        Case Else
                            fWhichDef = 5
                    End Select
                Case 2
                    Select Case xx
                        Case 1 To 6
                            fWhichDef = 3
                        Case 7 To 10
                            fWhichDef = 4
                        Case Else
                            fWhichDef = 6
                    End Select
                Case 3
                    Select Case xx
                        Case 1
                            fWhichDef = 12
                        Case 2 To 3
                            fWhichDef = 10
                        Case 4 To 7
                            fWhichDef = 8
                        Case 8 To 19
                            fWhichDef = 7
                        Case Else
                            fWhichDef = 14
                    End Select
            End Select
            ' Downs 1 and 2 past YardLine 89 use 11, and past 94 use 13. 3rd and 4th down past 79
            ' with 4 or more use 9. 4th down gets a nonzero index only from that rule.
            If .Play.OriginalDown < 3 And .Play.OriginalYardLine > 89 Then fWhichDef = 11
            If .Play.OriginalDown < 3 And .Play.OriginalYardLine > 94 Then fWhichDef = 13
            If .Play.OriginalDown > 2 And .Play.OriginalYardLine > 79 And xx >= 4 Then fWhichDef = 9
        End With
    End Function
    ''' <summary>
    ''' Tallies OffNew(0) instead of the situation slot and checks only the digit-5 count. Three or
    ''' more give Zone 7 with a Target of 20 per hit over 2 plus 20, so four gives 60. It also
    ''' recomputes mConsecRuns from OffNew(0).
    ''' </summary>
    Function fGetAutomaticHuman0(ByVal sToGo As Integer) As Boolean
        '==========================================================================
        'This function checks if
        '1) ML/L passes have been picked at least 3 times out of last 5
        '2) Newly generated random number is within the target
        'If both conditions are met the play is automatically called,
        'otherwise defense is set to 0 so the normal code runs
        '==========================================================================
        fGetAutomaticHuman0 = False
        Dim sWhichDef As Integer
        Dim def(5) As Integer
        Dim x As Integer
        Dim BestDef As Integer
        Dim Target As Integer
        Dim DefType As Integer
        Dim s As String
        Dim lContinue As Boolean
        With glGame(glGlobal.RTSGame)
            sWhichDef = fWhichDef()
            lContinue = True
            mConsecRuns = 0
            If .Down = 3 And sToGo > 7 Then     ' had three passes on 3rd there ignore all human passing
            Else
                For x = 1 To 5
                    DefType = Val(Mid$(.Teams(.Poss).OffNew(0), x, 1))
                    def(DefType) += 1
                    If DefType = 1 And lContinue = True Then
                        mConsecRuns += 1
                    Else
                        lContinue = False
                    End If
                Next
                s = .Teams(.Poss).OffNew(sWhichDef) & ". "
                If def(5) > 2 Then
                    BestDef = 5
                    Target = 20 * (def(5) - 2) + 20
                End If
                If BestDef > 0 Then
                    Dim ran As Integer = fRand(100, 0)
                    s = s & Format$(def(BestDef), "")
                    Select Case BestDef
                        Case 5
                            s = s & " ML/L Passes"
                            .Defense.DDefense = 7
                    End Select
                    s = s & ". TGT=" & Format$(Target, "") & ", RN=" & Format$(ran, "")
                    If ran > Target Then
                        .Defense.DDefense = 0
                    Else
                        fGetAutomaticHuman0 = True
                        s = s & ". AUTO(L)"
                    End If
                End If
                TrackDefense(s)
            End If
        End With
    End Function
    ''' <summary>
    ''' Counters the last digit of the situation's OffNew string with a fixed response. The response
    ''' applies only when the draw is at or under glOptions.DefLastPlay and a code was found. After
    ''' ML/L in slots 11, 13 or 14, and after any unlisted digit, no code is found.
    ''' </summary>
    Function fGetAutomaticHumanLast(ByVal sToGo As Integer) As Boolean
        Dim x As Integer
        Dim def(5) As Integer
        Dim ran As Integer
        Dim s As String = ""
        Dim LastDefense As Integer
        Dim t As String
        fGetAutomaticHumanLast = False
        Dim sWhichDef As Integer = fWhichDef()
        Dim NewDef As Integer
        With glGame(glGlobal.RTSGame)
            If .Down = 3 And sToGo > 7 Then     ' had three passes on 3rd there ignore all human passing
            Else
                LastDefense = Val(Right$(.Teams(.Poss).OffNew(sWhichDef), 1))
                ran = fRand(100, 0)
                t = "Last Play RN=" & Format$(ran, "") & ", Tgt=" & Format$(glOptions.DefLastPlay, "")
                Select Case LastDefense
                    Case 1
                        t = t & ". Last Play was Run"
                        Dim m As Integer = fGetWRL()
                        ' After a run in slots 10 and 12, fGetWRL above 40 gives RunD 2 with a
                        ' forced run key, and anything else gives RunBL 12. In other slots it
                        ' gives AP 3 with a forced run key.
                        If sWhichDef = 10 Or sWhichDef = 12 Then
                            If m > 40 Then
                                NewDef = 2
                                s = "Run Defense, WRL=" & Format$(m, "")
                                mForceRK = True
                            Else
                                NewDef = 12
                                s = "Run Blitz Defense, WRL=" & Format$(m, "")
                            End If
                        Else
                            NewDef = 3
                            s = "AP Defense with Key, WRL=" & Format$(m, "")
                            mForceRK = True
                        End If
                    Case 2
                        NewDef = 3
                        t = t & ". Last Play was Screen"
                        s = "AP Defense"
                    Case 3
                        NewDef = 5
                        t = t & ". Last Play was S/MS"
                        s = "B&R Defense"
                    Case 4
                        t = t & ". Last Play was M"
                        ' After M, slots 1 to 3 and 5 to 7 give Con 6, slot 4 gives 8, and any
                        ' other slot gives 9.
                        Select Case sWhichDef
                            Case 1 To 3, 5 To 7
                                NewDef = 6
                                s = "Pass Defense"
                            Case 4
                                NewDef = 8
                                s = "Blitz LB"
                            Case Else
                                NewDef = 9
                                s = "Blitz FS"
                        End Select
                    Case 5
                        t = t & ". Last Play was ML/L"
                        Select Case sWhichDef
                            Case 1 To 7
                                NewDef = 7
                                s = "Zone Defense"
                            Case 8, 10
                                NewDef = 6
                                s = "Soft Man"
                            Case 9, 12
                                NewDef = 8
                                s = "Blitz LB"
                        End Select
                End Select
                TrackDefense(t)
                If ran <= glOptions.DefLastPlay And NewDef > 0 Then
                    .Defense.DDefense = NewDef
                    TrackDefense(s)
                    fGetAutomaticHumanLast = True
                End If
            End If
        End With
    End Function
    ''' <summary>
    ''' True when sWR is the receiver assigned to CB slot 1, 2 or the third CB slot, and that filled
    ''' slot's CB has Def.Star(1) of 2. fGetDCNew uses it to quarter the receiver's DC weight.
    ''' </summary>
    Function fCovered2(ByVal sWR As Integer) As Boolean
        'This function is used for Double Coverage DOC and NO RK
        fCovered2 = False
        With glGame(glGlobal.RTSGame)
            Dim x As Integer
            For x = 1 To 2
                If sWR = .Play.CB_WR(x) Then
                    If .Play.CB(x) > 0 Then
                        If .Players(1 - .Poss).Players(.Play.CB(x)).Def.Star(1) = 2 Then
                            fCovered2 = True
                        End If
                    End If
                End If
            Next
            If sWR = .Play.CB_WR3 Then
                If .Play.CB3 > 0 Then
                    If .Players(1 - .Poss).Players(.Play.CB3).Def.Star(1) = 2 Then
                        fCovered2 = True
                    End If
                End If
            End If
        End With
    End Function
    ''' <summary>
    ''' Same test as fCovered2, but for a CB whose Def.Star(1) is 1.
    ''' </summary>
    Function fCovered1(ByVal sWR As Integer) As Boolean
        'This function is used for Double Coverage DOC and NO RK
        fCovered1 = False
        With glGame(glGlobal.RTSGame)
            Dim x As Integer
            For x = 1 To 2
                If sWR = .Play.CB_WR(x) Then
                    If .Play.CB(x) > 0 Then
                        If .Players(1 - .Poss).Players(.Play.CB(x)).Def.Star(1) = 1 Then
                            fCovered1 = True
                        End If
                    End If
                End If
            Next
            If sWR = .Play.CB_WR3 Then
                If .Play.CB3 > 0 Then
                    If .Players(1 - .Poss).Players(.Play.CB3).Def.Star(1) = 1 Then
                        fCovered1 = True
                    End If
                End If
            End If
        End With
    End Function
    ''' <summary>
    ''' SY is kept only on 3rd or 4th and 1 (capped), at YardLine 96 or more, or with 3TE; otherwise
    ''' it becomes RunD. The slow-down block is stricter at the goal line, converting there on 3rd
    ''' and 4th. Run codes and 10 to 14 then lose extra DB and DPasskey, and pass codes lose
    ''' DRunKey, before GetKeys runs.
    ''' </summary>
    Sub CleanUp(ByVal sToGo As Integer)
        With glGame(glGlobal.RTSGame)
            If mSlowDown = True Then
                If .Defense.DDefense = 1 Then
                    If Not (.ToGo = 1 And .Down > 2) And Not (.YardLine > 95 And .Down < 3) And Not .TE3(.Poss) Then
                        .Defense.DDefense = 2
                        TrackDefense("Slowdown: SY switched to RunD")
                    End If
                End If
            End If
            If .Defense.DDefense = 1 Then
                If Not (sToGo = 1 And .Down > 2) And .YardLine <= 95 And Not .TE3(.Poss) Then
                    .Defense.DDefense = 2
                    TrackDefense("Illegal: SY switched to RunD")
                End If
            End If
            Select Case .Defense.DDefense
                Case 1, 2, 10 To 14
                    .Defense.D2DB = False
                    .Defense.DPasskey = 0
            End Select
            Select Case .Defense.DDefense
                Case 4, 6 To 12, 15, 16
                    .Defense.DRunKey = 0
            End Select
        End With
    End Sub
    ''' <summary>
    ''' The blitz chance sums glAIDef.Blitz(mBaseDef), which is 0 under BHU, with RPMix, HUR, MML,
    ''' PassL and college terms, clamped to 0..30. On a hit, glAIDef.NewBlitzChance picks 8, 9 or
    ''' 10. A blitz mix from glAIDef.BlitzMix, adjusted and held to 1..5, then selects the
    ''' tight-coverage chance from glAIDef.BLT.
    ''' </summary>
    Sub GetBlitz()
        Dim BaseMix As Integer
        Dim Mix As Integer
        Dim s As String
        Dim ran As Integer
        Dim MLAdj As Integer
        Dim ML As Integer
        Dim Hur As Integer
        Dim Level As Boolean
        Dim PassLAdj As Integer
        Dim Sit As Integer
        Dim PassAdj As Integer
        Dim Adjust As Integer
        Dim Five As Integer
        Dim i As Integer
        Dim PassP As Integer
        Dim RPTotal As Integer
        With glGame(glGlobal.RTSGame)
            RPTotal = fGetRunChanceNew()
            PassP = 100 - RPTotal
            s = "Pass%=" & Format$(PassP, "") & "."
            BaseMix = glAIDef.Blitz(mBaseDef) 'Get BASE Blitz-value
            If mBHU = True Then
                s = s & " Blitz Chance=0 (BHU)"
                BaseMix = 0
            Else
                s = s & " Blitz Chance=" & Format$(BaseMix, "") & " "
            End If
            '==================BLITZ QF ADJUSTMENT=======================
            Adjust = (50 - RPTotal) * glOptions.DefRPMixAdj
            ' RPMix is (50 minus the run chance) times glOptions.DefRPMixAdj, so a run chance of
            ' 40 contributes 10 times the factor.
            If Adjust >= 0 Then
                s = s & "+" & Format$(Adjust, "") & " RPMix "
            Else
                s = s & Format$(Adjust, "") & " RPMix "
            End If
            ' HUR 70 gives (85 - 70) / 1.25 = 12. With a pass share of 60, Five is 120, and the
            ' positive term becomes 12 / 100 * 120 = 14.4, stored as 14.
            Hur = (85 - .Players(.Poss).Players(.QB(.Poss)).QB.HUR) / 1.25
            ran = fRand(100, 0)
            If Hur > 0 Then
                s = s & "+ (" & Format$(Hur, "") & " HUR x "
            Else
                s = s & Format$(Hur, "") & " HUR "
            End If
            Five = Int(PassP / 50 * 100)
            If Hur > 0 Then
                Hur = (Hur / 100) * Five
                s = s & Format$(Five, "") & "%) = " & Format$(Hur, "")
            End If
            If .YardLine <= 80 Then
                ML = fGetQBMML()
                ' An M-ML above 13 lowers the chance by 2 per point, so 16 gives -6.
                If ML > 13 Then
                    Sit = (13 - ML) * 2
                    s = s & Format$(Sit, "") & " MML "
                End If
                For i = 1 To 5
                    If Val(Mid$(.Teams(.Poss).Last5Pass, i, 1)) <> 0 Then
                        If Val(Mid$(.Teams(.Poss).Last5Pass, i, 1)) > 3 Then
                            PassAdj += 1
                        End If
                    End If
                Next
                ' Three or more short passes among the last five lower the chance by 5 per pass
                ' beyond two, so four gives -10.
                If PassAdj > 2 Then
                    PassLAdj = -5 * (PassAdj - 2)
                    s = s & Format$(PassLAdj, "") & " PassL "
                End If
            End If
            BaseMix = BaseMix + Hur + Sit + PassLAdj + Adjust
            If glUserOpt.College Then
                s = s & " +" & Format$(glOptions.CollegeBlitz, "") & " Coll "
                BaseMix = BaseMix + glOptions.CollegeBlitz
            End If
            If BaseMix > 30 Then BaseMix = 30
            If BaseMix < 0 Then BaseMix = 0
            s = s & " = " & Format$(BaseMix, "")
            s = s & ", RN=" & Format$(ran, "")
            If ran > BaseMix Then
                TrackDefense(s)
            Else
                Dim SitOff As Integer
                Dim TightTgt As Integer
                s = s & " - Blitzing"
                TrackDefense(s)
                ran = fRand(100, 0)
                If ran <= glAIDef.NewBlitzChance(1) Then
                    .Defense.DDefense = 8
                    s = "New Blitz RN=" & Format$(ran, "") & " Blitz=BLB"
                ElseIf ran <= glAIDef.NewBlitzChance(2) Then
                    .Defense.DDefense = 9
                    s = "New Blitz RN=" & Format$(ran, "") & " Blitz=BFS"
                Else
                    .Defense.DDefense = 10
                    s = "New Blitz RN=" & Format$(ran, "") & " Blitz=BALL"
                End If
                TrackDefense(s)
                Mix = glAIDef.BlitzMix(mBaseDef)
                s = "Base Blitz Mix= " & Format$(Mix, "")
                TrackDefense(s)

                ' Below YardLine 90 the receiver score moves the blitz mix: under 30 gives -1, 45
                ' to 59 gives +1, and 60 or more gives +2. This call also refreshes mWRCPG.
                If .YardLine < 90 Then  'if YL < 90 then base blitz mix on qf ml
                    Select Case fGetWRML()
                        Case Is < 30
                            MLAdj = -1
                        Case 45 To 59
                            MLAdj = 1
                        Case Is >= 60
                            MLAdj = 2
                    End Select
                    If MLAdj <> 0 Then TrackDefense("ML Adj= " & Format$(MLAdj, ""))
                    Mix = Mix + MLAdj
                End If

                ' Level adds 1 when GetSituation is under -5 at any time. In quarter 4 it also
                ' adds 1 at -5 or less under 600 seconds, -4 or less under 480, and -3 or less
                ' under 360. For example, 400 seconds with -4 qualifies.
                SitOff = GetSituation()
                If SitOff < -5 Then Level = True
                If glGA(glGlobal.RTSGame).Quarter = 4 Then
                    If .Seconds < 600 Then
                        If Not SitOff > -5 Then Level = True
                    End If
                    If .Seconds < 480 Then
                        If Not SitOff > -4 Then Level = True
                    End If
                    If .Seconds < 360 Then
                        If Not SitOff > -3 Then Level = True
                    End If
                End If
                If Level Then
                    TrackDefense("Blitz Hurry +1")
                    Mix = Mix + 1
                End If
                If .YardLine > 95 Then
                    TrackDefense("Inside 5 -2")
                    Mix = Mix - 2
                End If
                If Mix < 1 Then Mix = 1
                If Mix > 5 Then Mix = 5
                s = "Final Blitz Mix=" & Format$(Mix, "")
                TrackDefense(s)
                s = "New Nor/Tight: "
                ran = fRand(100, 0)
                .Defense.BLT = False
                TightTgt = glAIDef.BLT(Mix)
                s = s & "Tight Tgt=" & Format$(TightTgt, "") & ", RN=" & Format$(ran, "")
                If ran <= TightTgt Then
                    .Defense.BLT = True
                    s = s & ". TIGHT Coverage"
                End If
                TrackDefense(s)
            End If
        End With
    End Sub
    ''' <summary>
    ''' Returns QB.PC(4) minus QB.PC(3), less the defense's MLPD, plus the defense-side WeatherRun
    ''' and a 1 to 4 bonus for GAStats Data(7) times 2 plus Data(8) in bands 6 to 8, 9 to 11, 12 to
    ''' 14 and above 14. The result is rounded and clamped to 3..18. The Weather(2) terms cancel in
    ''' the difference.
    ''' </summary>
    Function fGetQBMML() As Integer
        'Implimented 2009
        Dim QBSRL As Single
        Dim SRL As Single
        Dim StatID As Integer
        Dim Adjust As Single
        Dim Sm As Integer
        fGetQBMML = 0
        With glGame(glGlobal.RTSGame)
            QBSRL = .Players(.Poss).Players(.QB(.Poss)).QB.PC(3) - .Teams(.Poss).Weather(2)
            SRL = .Players(.Poss).Players(.QB(.Poss)).QB.PC(4) - .Teams(.Poss).Weather(2)
            QBSRL += .Weather(2, 0) 'Add Both Pocket and Ability for Weather
            SRL += .Weather(2, 0)
            ' Worked case: PC(3) 8, PC(4) 20, MLPD 2, WeatherRun 0, and Data(7) 3 with Data(8) 1
            ' give Sm 7, for +1. The result is 20 - 8 - 2 + 1 = 11.
            Adjust = SRL - QBSRL
            Adjust -= .Teams(1 - .Poss).Ratings.MLPD
            Adjust += .WeatherRun(1 - .Poss)
            StatID = .Players(.Poss).Players(.QB(.Poss)).StatID
            If StatID > 0 Then
                Sm = glGA(glGlobal.RTSGame).GAStats(StatID).Data(7) * 2 + glGA(glGlobal.RTSGame).GAStats(StatID).Data(8)
                'adjust for Blitz Sets
                Select Case Sm
                    Case 6 To 8
                        Adjust += 1
                    Case 9 To 11
                        Adjust += 2
                    Case 12 To 14
                        Adjust += 3
                    Case Is > 14
                        Adjust += 4
                End Select
            End If
            Adjust = fRoundMe0(Adjust)
            If Adjust < 3 Then Adjust = 3
            If Adjust > 18 Then Adjust = 18
            fGetQBMML = Adjust
            TrackDefense("QB M-ML= " & Format$(fGetQBMML, ""))
        End With
    End Function
End Module
