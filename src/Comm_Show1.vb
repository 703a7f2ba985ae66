''' <summary>
''' Turns a named commentary section into finished text lines for the running game. ShowComm1 finds
''' the section's first glCommD entry and passes each entry of the run to ShowNewComm1V4. That
''' method fills the entry's tokens: ground, bowl, team names, scores, leader and trailer, player
''' and numbers. It then appends a c_CommDetail to the live game and a matching c_FilmComm to the
''' glGA record. ShowComm1 sets the module-level mPen before its loop, and mPen picks the colour for
''' every line of that call.
''' </summary>
Module Comm_Show1
    Dim mPen As Integer = 0
    ''' <summary>
    ''' Precondition: sFileName must contain a backslash, as in "Other\Down", because both halves of
    ''' the split are read. The optional strings go straight through to fill *PLAYER*, *NO*, *NO1*
    ''' and *BOWL*.
    ''' </summary>
    Sub ShowComm1(ByVal sFileName As String, ByVal sSection As String, Optional ByVal sPlayer As String = "", _
                  Optional ByVal sNo As String = "", Optional ByVal sNo1 As String = "", Optional ByVal sNick As Boolean = False, _
                  Optional ByVal sBowl As String = "")
        Dim mCommText() As String
        Dim mIndex As Integer

        mCommText = Split(sFileName, "\")
        mIndex = GetCommIndex(mCommText(0), mCommText(1), sSection)
        ' A zero index means GetCommIndex found no match, and it is reported through CommError
        ' with the folder, file and section.
        If mIndex = 0 Then
            CommError("Comm Error: " & mCommText(0) & ", " & mCommText(1) & "," & sSection)
        End If

        ' mPen is reset on each call so that a colour from an earlier section never carries over.
        ' Only the 4thDown section of Other\Down gets -2, which ShowNewComm1V4 keeps as colour -2.
        mPen = 0
        If sSection = "4thDown" And sFileName = "Other\Down" Then
            mPen = -2
        End If

        ' A section is a run of consecutive glCommD entries. Its first entry is always shown, and
        ' the loop stops at the end of the list or at the next entry whose No is 1. Example: with
        ' mIndex 40 and entries 40 (No 1), 41 (No 2) and 42 (No 1), entries 40 and 41 are shown.
        Dim mContinue As Boolean = True
        While mContinue = True
            ShowNewComm1V4(mIndex, sPlayer, sNo, sNo1, sNick, sBowl)

            mIndex += 1
            If mIndex > glCommD.Count - 1 Then
                mContinue = False
            Else
                If glCommD(mIndex).No = 1 Then
                    mContinue = False
                End If
            End If
        End While
    End Sub

    Sub ShowNewComm1V4(ByVal Index As Integer, ByVal sPlayer As String, ByVal sNo As String, ByVal sNo1 As String, _
                       ByVal sNick As Boolean, Optional ByVal sBowl As String = "")
        Dim mSound As Integer
        Dim mDelay As Single
        Dim mText As String
        Dim mInstr As Integer
        Dim mGround As String
        Dim g As c_Game

        ' The ground name is the stadium of the scheduled game behind glGlobal.RTSGame, read from
        ' the college or the pro table according to glUserOpt.College.
        If glUserOpt.College Then
            mGround = glStadiumsCDB(glScheduleDB(glGA(glGlobal.RTSGame).id).Stadium).Name
        Else
            mGround = glStadiumsPDB(glScheduleDB(glGA(glGlobal.RTSGame).id).Stadium).Name
        End If

        mText = glCommD(Index).Des
        mSound = glCommD(Index).Sound
        ' Time is divided by ten: Time 25 gives a live Delay of 2.5. The film copy uses CInt,
        ' which rounds half to even, so it stores 2.
        mDelay = glCommD(Index).Time / 10

        CommReplace(mText, "*GROUND*", mGround)
        CommReplace(mText, "*BOWL*", sBowl)
        g = glGame(glGlobal.RTSGame)
        CommReplace(mText, "*HTEAMFULL*", fGetYearTeamFull(g.Teams(1).ID, False, g.YearGame))
        CommReplace(mText, "*VTEAMFULL*", fGetYearTeamFull(g.Teams(0).ID, False, g.YearGame))
        CommReplace(mText, "*HTEAM*", fGetYearTeam(g.Teams(1).ID, False, g.YearGame))
        CommReplace(mText, "*VTEAM*", fGetYearTeam(g.Teams(0).ID, False, g.YearGame))
        CommReplace(mText, "*HTEAMN*", fGetYearTeamN(g.Teams(1).ID, False, g.YearGame))
        CommReplace(mText, "*VTEAMN*", fGetYearTeamN(g.Teams(0).ID, False, g.YearGame))


        ' For the team in possession, a roll from fRand(100, 2) at or below glOptions.NickNames,
        ' or a team flagged NickAll, chooses the nickname form with an article. Otherwise the
        ' plain team name is used. The article is capitalised only when the token sits at
        ' character 3.
        If InStr(mText, "*POS*") Then
            If fRand(100, 2) <= (glOptions.NickNames) Or g.Teams(g.Poss).NickAll Then
                mInstr = InStr(mText, "*POS*")
                mText = fParseString(mText, mInstr, 5)
                If g.YearGame Then
                    If mInstr = 3 Then
                        mText = Replace(mText, "*POS*", "The '" & fGetYearTeamN(g.Teams(g.Poss).ID, False, True))
                    Else
                        mText = Replace(mText, "*POS*", "the '" & fGetYearTeamN(g.Teams(g.Poss).ID, False, True))
                    End If
                Else
                    If mInstr = 3 Then
                        mText = Replace(mText, "*POS*", "The " & Trim(glTeamDB(g.Teams(g.Poss).ID).Nickname))
                    Else
                        mText = Replace(mText, "*POS*", "the " & Trim(glTeamDB(g.Teams(g.Poss).ID).Nickname))
                    End If
                End If
            Else
                mText = Replace(mText, "*POS*", fGetYearTeam(g.Teams(g.Poss).ID, False, g.YearGame))
            End If
        End If

        ' The opponent is always the other index, 1 - Poss; with Poss 0 it is Teams(1).
        If InStr(mText, "*OPP*") Then
            If fRand(100, 2) <= (glOptions.NickNames) Or g.Teams(1 - g.Poss).NickAll Then
                mInstr = InStr(mText, "*OPP*")
                mText = fParseString(mText, mInstr, 5)
                If mInstr = 3 Then
                    mText = Replace(mText, "*OPP*", "The '" & fGetYearTeamN(g.Teams(1 - g.Poss).ID, False))
                Else
                    mText = Replace(mText, "*OPP*", "the '" & fGetYearTeamN(g.Teams(1 - g.Poss).ID, False))
                End If
            Else
                mText = Replace(mText, "*OPP*", "'" & fGetYearTeam(g.Teams(1 - g.Poss).ID, False))
            End If
        End If
        If InStr(mText, "*OPPN*") Then
            mText = Replace(mText, "*OPPN*", fGetYearTeamN(g.Teams(1 - g.Poss).ID, False))
        End If

        If InStr(mText, "*POSN*") Then
            mText = Replace(mText, "*POSN*", fGetYearTeamN(g.Teams(g.Poss).ID, False))
        End If

        ' *SCORE* lists the higher total first and *TRAILSCORE* the lower first. With 21 and 14
        ' they read "21-14" and "14-21". mGround is reused here as a scratch string because the
        ' ground name has already been placed.
        If InStr(mText, "*SCORE*") Then
            If glGA(glGlobal.RTSGame).Pts(0, 0) > glGA(glGlobal.RTSGame).Pts(0, 1) Then
                mGround = Format(glGA(glGlobal.RTSGame).Pts(0, 0), "") & "-" & Format(glGA(glGlobal.RTSGame).Pts(0, 1), "")
            Else
                mGround = Format(glGA(glGlobal.RTSGame).Pts(0, 1), "") & "-" & Format(glGA(glGlobal.RTSGame).Pts(0, 0), "")
            End If
            mText = Replace(mText, "*SCORE*", mGround)
        End If
        If InStr(mText, "*TRAILSCORE*") Then
            If glGA(glGlobal.RTSGame).Pts(0, 0) < glGA(glGlobal.RTSGame).Pts(0, 1) Then
                mGround = Format(glGA(glGlobal.RTSGame).Pts(0, 0), "") & "-" & Format(glGA(glGlobal.RTSGame).Pts(0, 1), "")
            Else
                mGround = Format(glGA(glGlobal.RTSGame).Pts(0, 1), "") & "-" & Format(glGA(glGlobal.RTSGame).Pts(0, 0), "")
            End If
            mText = Replace(mText, "*TRAILSCORE*", mGround)
        End If

        ' Pts(0, 0) and Pts(0, 1) are compared in step with Teams(0) and Teams(1). The leading
        ' side fills *WINN* and *WIN*, and the trailing side fills *LOSEN* and *LOSE*.
        If InStr(mText, "*WINN*") Then
            If glGA(glGlobal.RTSGame).Pts(0, 0) > glGA(glGlobal.RTSGame).Pts(0, 1) Then
                mGround = fGetYearTeamN(g.Teams(0).ID)
            Else
                mGround = fGetYearTeamN(g.Teams(1).ID)
            End If
            mText = Replace(mText, "*WINN*", mGround)
        End If

        If InStr(mText, "*LOSEN*") Then
            If glGA(glGlobal.RTSGame).Pts(0, 0) < glGA(glGlobal.RTSGame).Pts(0, 1) Then
                mGround = fGetYearTeamN(g.Teams(0).ID)
            Else
                mGround = fGetYearTeamN(g.Teams(1).ID)
            End If
            mText = Replace(mText, "*LOSEN*", mGround)
        End If

        If InStr(mText, "*WIN*") Then
            If glGA(glGlobal.RTSGame).Pts(0, 0) > glGA(glGlobal.RTSGame).Pts(0, 1) Then
                mGround = fGetYearTeam(g.Teams(0).ID)
            Else
                mGround = fGetYearTeam(g.Teams(1).ID)
            End If
            mText = Replace(mText, "*WIN*", mGround)
        End If

        If InStr(mText, "*LOSE*") Then
            If glGA(glGlobal.RTSGame).Pts(0, 1) > glGA(glGlobal.RTSGame).Pts(0, 0) Then
                mGround = fGetYearTeam(g.Teams(0).ID)
            Else
                mGround = fGetYearTeam(g.Teams(1).ID)
            End If
            mText = Replace(mText, "*LOSE*", mGround)
        End If

        ' When sNick is set, or sPlayer contains either team's trimmed nickname, the player gets
        ' an article, capitalised only when *PLAYER* sits at character 3. The plain replacement
        ' that follows fills any *PLAYER* still left.
        If sNick Or InStr(sPlayer, Trim(glTeamDB(g.Teams(0).ID).Nickname)) > 0 Or InStr(sPlayer, Trim(glTeamDB(g.Teams(1).ID).Nickname)) > 0 Then
            mInstr = InStr(mText, "*PLAYER*")
            mText = fParseString(mText, mInstr, 8)
            If mInstr = 3 Then
                mText = Replace(mText, "*PLAYER*", "The " & sPlayer)
            Else
                mText = Replace(mText, "*PLAYER*", "the " & sPlayer)
            End If
        End If
        mText = Replace(mText, "*PLAYER*", sPlayer)
        mText = Replace(mText, "*NO*", sNo)
        mText = Replace(mText, "*NO1*", sNo1)

        mText = Replace(mText, "s's", "s'") 'a name ending in s takes only s'
        mText = Replace(mText, "Jr.", "")

        ' If the line opens with lowercase "the", the Mid statement capitalises it in place, for
        ' example after an article was added at the start.
        If Mid(mText, 1, 3) = "the" Then
            Mid(mText, 1, 3) = "The"
        End If

        ' Text that is blank after substitution adds nothing. Otherwise one c_CommDetail and one
        ' c_FilmComm are added together, so the two lists grow in step with the same text and
        ' colour.
        If Trim(mText) <> "" Then
            g.Comm.Add(New c_CommDetail)
            g.Comm(g.Comm.Count - 1).Store = mText
            With g.Comm(g.Comm.Count - 1)
                .Colour = 0
                ' mPen maps to a colour as follows: -2 stays -2, -1 and 1 give 0, 2 and 3 give 2,
                ' 4 gives 3, 5 gives 4, and 99 gives -1. 0, -3 and any other value keep the 0 set
                ' just above.
                Select Case mPen
                    Case -2 'Play End Penalty
                        .Colour = -2
                    Case -3 '4th Down Penalty Stats COmpleted
                    Case -1, 1
                        .Colour = 0
                    Case 2, 3
                        .Colour = 2
                    Case 4
                        .Colour = 3
                    Case 5
                        .Colour = 4
                    Case 99
                        .Colour = -1
                    Case 0
                End Select
                .Delay = mDelay
                .Sound = fConvertSound(mSound)
            End With
            glGA(glGlobal.RTSGame).FilmComm.Add(New c_FilmComm)
            With glGA(glGlobal.RTSGame).FilmComm(glGA(glGlobal.RTSGame).FilmComm.Count - 1)
                .GF_Colour = g.Comm(g.Comm.Count - 1).Colour
                .GF_Sound = 0
                .GFDelay = 0
                .Store = mText
                .GF_Sound = fConvertSound(mSound)
                .GFDelay = CInt(mDelay)
            End With
        End If
        g = Nothing
    End Sub
End Module
