''' <summary>
''' Creates placeholder rookie players for draft teams that fall short of minimum usage at a
''' position. AddDummyPlayers loads a pool of name lines from data\names.dat into mNames, then runs
''' the position routines in a fixed order. Each routine walks teams 1 through the last index of
''' glTeamDB and compares the team's figures in glDraft.Teams(t).Players, or its summed games from
''' glPlayersDB, against a target. It then appends filler c_PlayersDB records with low fixed ratings
''' and age 22 to glPlayersDB. Every filler draws a random line from mNames, and that line is
''' removed from the pool.
''' </summary>
Module Draft_DummyPlayers

  Private mNo As Integer
  ''' <summary>
  ''' Pool of unused name lines. Entries are removed as they are assigned and the list is never
  ''' cleared, so a second AddDummyPlayers call appends the file again to whatever remains.
  ''' </summary>
  Private mNames As New Collections.ObjectModel.Collection(Of String)

  Public Sub AddDummyPlayers()
    ' Each line of the file needs at least one comma, because the routines below read the first
    ' two comma-separated fields.
    Dim fs As New IO.FileStream(glPath & "data\names.dat", IO.FileMode.Open, IO.FileAccess.Read)
    Dim sr As New IO.StreamReader(fs)

    While sr.EndOfStream = False
      mNames.Add(sr.ReadLine)
    End While

    sr.Close()
    fs.Close()

    ' The RB, TE and WR scans run over all of glPlayersDB, including players added by the calls
    ' before them.
    AddDraftQB()
    AddDraftRB()
    AddDraftTE()
    AddDraftWR()
    AddDraftKR()
    AddDraftPR()
    AddDraftK()
    AddDraftP()
  End Sub

  Public Sub AddDraftQB()
    Dim Names() As String, iString As Integer, t As Integer, mQBs As Integer

    ' Team index 0 is skipped in every routine.
    For t = 1 To glTeamDB.Count - 1
      mQBs = 0
      ' The later tests override this one. A value of 0 in column 1 of slot 0 yields two QBs and a
      ' value of 1 yields one, whatever column 2 holds. Otherwise one QB is added only when column
      ' 2 is below QBMin.
      If glDraft.Teams(t).Players(0, 2) < glDraftOpt.QBMin Then mQBs = 1
      If glDraft.Teams(t).Players(0, 1) = 1 Then mQBs = 1
      If glDraft.Teams(t).Players(0, 1) = 0 Then mQBs = 2
      If mQBs > 0 Then
        Do
          Dim tPlayer As New c_PlayersDB
          With tPlayer
            ' The id is taken from the count before the add, so it is one less than the index the
            ' record will occupy.
            .id = glPlayersDB.Count - 1
            .Team = t
            'QB
            .QB.ATTS = glDraftOpt.QBMin - glDraft.Teams(t).Players(0, 2)
            If .QB.ATTS < 1 Then .QB.ATTS = 1
            .QB.PC(1) = 6
            .QB.PC(2) = 28
            .QB.PC(3) = 40
            .QB.PC(4) = 52
            .QB.PC(5) = 64
            .QB.Intercept = 92
            .QB.SCR = 10
            .QB.Sack = 60
            .QBRB.Runs = 1
            .QBRB.Sneak = 5
            .RB.LGR = 1
            .RB.RPG = 1
            .QB.RZP = -5
            .Age = 22

            ' The result of fRand less one is used as a zero-based index into mNames. The pool
            ' must therefore still hold an entry for every player created.
            iString = fRand(mNames.Count, 0) - 1
            Names = Split(mNames(iString), ",") : mNames.RemoveAt(iString)
            .cName = Names(0) : .sName = Names(1) & " (R)"
            mQBs -= 1
          End With
          glPlayersDB.Add(tPlayer)
        Loop While mQBs <> 0
      End If
    Next
  End Sub

  Public Sub AddDraftPR()
    Dim Names() As String, iString As Integer, t As Integer

    For t = 1 To glTeamDB.Count - 1
      ' Only teams below PRMin get a returner, and the strict test keeps the attempts below
      ' positive. KR, P and K follow the same pattern using slots 7, 6 and 5.
      If glDraft.Teams(t).Players(8, 2) < glDraftOpt.PRMin Then
        Dim tPlayer As New c_PlayersDB
        With tPlayer
          .id = glPlayersDB.Count - 1
          .Team = t
          'PR
          .PR.BasePR_Att = glDraftOpt.PRMin - glDraft.Teams(t).Players(8, 2)
          .PR.PR_Att = glDraftOpt.PRMin - glDraft.Teams(t).Players(8, 2)
          .PR.Rat = 1
          .PR.fc = 6
          .PR.LGR = 1
          .Age = 22

          iString = fRand(mNames.Count, 0) - 1
          Names = Split(mNames(iString), ",") : mNames.RemoveAt(iString)
          .cName = Names(0) : .sName = Names(1) & " (R)"
        End With
        glPlayersDB.Add(tPlayer)
      End If
    Next
  End Sub

  Public Sub AddDraftKR()
    Dim Names() As String, iString As Integer, t As Integer

    For t = 1 To glTeamDB.Count - 1
      If glDraft.Teams(t).Players(7, 2) < glDraftOpt.KRMin Then
        Dim tPlayer As New c_PlayersDB
        With tPlayer
          .id = glPlayersDB.Count - 1
          .Team = t
          'KR
          .KR.BaseKR_Att = glDraftOpt.KRMin - glDraft.Teams(t).Players(7, 2)
          .KR.KR_Att = glDraftOpt.KRMin - glDraft.Teams(t).Players(7, 2)
          .KR.Rat = 1
          .KR.LGR = 2
          .Age = 22

          iString = fRand(mNames.Count, 0) - 1
          Names = Split(mNames(iString), ",") : mNames.RemoveAt(iString)
          .cName = Names(0) : .sName = Names(1) & " (R)"
        End With
        glPlayersDB.Add(tPlayer)
      End If
    Next
  End Sub

  Public Sub AddDraftP()
    Dim Names() As String, iString As Integer, t As Integer

    For t = 1 To glTeamDB.Count - 1
      If glDraft.Teams(t).Players(6, 2) < glDraftOpt.PMin Then
        Dim tPlayer As New c_PlayersDB
        With tPlayer
          .id = glPlayersDB.Count - 1 : .Team = t
          'P
          .P.BaseP_Att = glDraftOpt.PMin - glDraft.Teams(t).Players(6, 2)
          .P.P_Att = glDraftOpt.PMin - glDraft.Teams(t).Players(6, 2)
          .P.Rating = 3
          .P.LG = 4
          .P.Blk = 95
          .Age = 22

          iString = fRand(mNames.Count, 0) - 1
          Names = Split(mNames(iString), ",") : mNames.RemoveAt(iString)
          .cName = Names(0) : .sName = Names(1) & " (R)"
        End With
        glPlayersDB.Add(tPlayer)
      End If
    Next
  End Sub

  Public Sub AddDraftK()
    Dim Names() As String, iString As Integer, t As Integer

    For t = 1 To glTeamDB.Count - 1
      If glDraft.Teams(t).Players(5, 2) < glDraftOpt.KMin Then
        Dim tPlayer As New c_PlayersDB
        With tPlayer
          .id = glPlayersDB.Count - 1
          .Team = t
          'K
          .K.BaseFG_Att = glDraftOpt.KMin - glDraft.Teams(t).Players(5, 2)
          ' Extra-point attempts are fixed at 10. Only field-goal attempts track KMin.
          .K.BaseXP_Att = 10
          .K.FG_Att = glDraftOpt.KMin - glDraft.Teams(t).Players(5, 2)
          .K.XP_Att = 10
          .K.R30 = 30
          .K.LNG = 40
          .K.XP = 90
          .Age = 22

          iString = fRand(mNames.Count, 0) - 1
          Names = Split(mNames(iString), ",") : mNames.RemoveAt(iString)
          .cName = Names(0) : .sName = Names(1) & " (R)"
        End With
        glPlayersDB.Add(tPlayer)
      End If
    Next
  End Sub

  Public Sub AddDraftRB()
    Dim Names() As String, iString As Integer, I As Integer, t As Integer, tRB As Integer

    ' The target is tPer backs' worth of games: two normally, three when Y50 is set.
    Dim tPer As Integer = 2 : If glSeasonOpt.Y50 Then tPer = 3

    For t = 1 To glTeamDB.Count - 1
      tRB = 0
      For I = 1 To glPlayersDB.Count - 1
        ' Each player on team t with RB.Pos above 1 adds the game count less his InjRat. Index 0
        ' of glPlayersDB is skipped.
        If glPlayersDB(I).Team = t And glPlayersDB.Item(I).RB.Pos > 1 Then tRB += fGetPVGames(False) - glPlayersDB.Item(I).InjRat
      Next

      If tRB < fGetPVGames(False) * tPer Then
        ' This is the ceiling of the shortfall divided by games. With 16 games and tPer 2 the
        ' target is 32: tRB 20 gives 1 + Int(11/16) = 1 back, and tRB 0 gives 1 + Int(31/16) = 2.
        Dim tTotalPlay As Integer = CInt(1 + Int((fGetPVGames(False) * tPer - tRB - 1) / fGetPVGames(False)))
        For I = 1 To tTotalPlay
          Dim tPlayer As New c_PlayersDB
          With tPlayer
            .id = glPlayersDB.Count - 1
            .Team = t
            'RB
            .RB.Pos = 3
            .RB.RPG = 1
            .RB.WH = 5
            .RB.BaseRat = 1
            .RB.BaseRatI = 1
            .RB.BaseRatO = 1
            .RB.RatTD = 6
            .RB.LGR = 2
            .Age = 22

            iString = fRand(mNames.Count, 0) - 1
            Names = Split(mNames(iString), ",") : mNames.RemoveAt(iString)
            .cName = Names(0) : .sName = Names(1) & " (R)"

          End With
          glPlayersDB.Add(tPlayer)
        Next
      End If
    Next
  End Sub

  Public Sub AddDraftWR()
    Dim Names() As String, iString As Integer, I As Integer, t As Integer, tPer As Integer
    Dim tWR As Integer

    ' Y50 lowers the receiver target to one player's worth of games, while it raises the RB and TE
    ' targets to three.
    tPer = 2 : If glSeasonOpt.Y50 Then tPer = 1

    For t = 1 To glTeamDB.Count - 1
      tWR = 0
      For I = 1 To glPlayersDB.Count - 1
        ' Only Rec.Pos 6 counts here; tight ends use 5 in AddDraftTE.
        If glPlayersDB.Item(I).Team = t And glPlayersDB.Item(I).Rec.Pos = 6 Then tWR += fGetPVGames(False) - glPlayersDB.Item(I).InjRat
      Next

      If tWR < fGetPVGames(False) * tPer Then
        ' This uses the same ceiling formula as AddDraftRB.
        Dim tTotalPlay As Integer = CInt(1 + Int((fGetPVGames(False) * tPer - tWR - 1) / fGetPVGames(False)))
        For I = 1 To tTotalPlay
          Dim tPlayer As New c_PlayersDB
          With tPlayer
            .id = glPlayersDB.Count - 1
            .Team = t
            'WR
            .Rec.Pos = 6
            .Rec.CPG = 1
            .Rec.PRR = 5
            .Rec.PCRS = -4
            .Rec.Yds(0) = 2
            .Rec.Yds(1) = 2
            .Rec.LGR = 1
            .Age = 22

            iString = fRand(mNames.Count, 0) - 1
            Names = Split(mNames(iString), ",") : mNames.RemoveAt(iString)
            .cName = Names(0) : .sName = Names(1) & " (R)"

          End With
          glPlayersDB.Add(tPlayer)
        Next
      End If
    Next
  End Sub

  Public Sub AddDraftTE()
    Dim Names() As String, iString As Integer, I As Integer, t As Integer, tPer As Integer
    Dim tTE As Integer

    tPer = 2 : If glSeasonOpt.Y50 Then tPer = 3

    For t = 1 To glTeamDB.Count - 1
      tTE = 0
      For I = 1 To glPlayersDB.Count - 1
        ' Tight ends are counted by the same games-less-InjRat measure used for backs and wide
        ' receivers.
        If glPlayersDB.Item(I).Team = t And glPlayersDB.Item(I).Rec.Pos = 5 Then
          tTE += fGetPVGames(False) - glPlayersDB.Item(I).InjRat
        End If
      Next

      If tTE < fGetPVGames(False) * tPer Then
        Dim tTotalPlay As Integer = CInt(1 + Int((fGetPVGames(False) * tPer - tTE - 1) / fGetPVGames(False)))
        For I = 1 To tTotalPlay
          Dim tPlayer As New c_PlayersDB
          With tPlayer
            .id = glPlayersDB.Count - 1
            .Team = t
            'TE
            .Rec.Pos = 5
            .Rec.CPG = 1
            .Rec.PRR = 5
            .Rec.PCRS = -4
            .Rec.Yds(0) = 2
            .Rec.Yds(1) = 2
            .Rec.LGR = 1
            .Age = 22

            iString = fRand(mNames.Count, 0) - 1
            Names = Split(mNames(iString), ",") : mNames.RemoveAt(iString)
            .cName = Names(0) : .sName = Names(1) & " (R)"

          End With
          glPlayersDB.Add(tPlayer)
        Next
      End If
    Next
  End Sub

End Module
