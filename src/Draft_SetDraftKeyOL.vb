''' <summary>
''' Picks one team's highest-rated players for a chosen rating and marks them as key players in
''' their defensive data records. GetTempDef first builds a working list, either from the global
''' glDefDB or from the live game roster. One of the four SetDraftKey routines then fills a small
''' table of ranked slots for its position range. Each slot is filled by rating, and every player
''' who wins a slot gets KeyOff or KeyDef set and KeyPos flags written. PutTempDef then writes the
''' list back by index and empties it, so each routine must call GetTempDef and PutTempDef as a
''' pair.
''' </summary>
Module Draft_SetDraftKeyOL
   ''' <summary>
   ''' Working list shared by every routine in the module. Entry 0 is a blank placeholder, so
   ''' entries from 1 up share their index with glDefDB or with the roster they came from.
   ''' GetTempDef fills it and PutTempDef empties it.
   ''' </summary>
   Private glDefDBNew As New System.Collections.ObjectModel.Collection(Of c_PlayersDefDB)
   ''' <summary>
   ''' Rebuilds the working list from scratch and clears the KeyOff and KeyDef flags that the key
   ''' routines will set again.
   ''' </summary>
   Public Sub GetTempDef(sInGame As Boolean, sTeam As Integer)
      glDefDBNew.Clear()
      ' Placeholder at index 0, so the 1-based loops below and the index write-back in PutTempDef
      ' line up.
      glDefDBNew.Add(New c_PlayersDefDB)
      If sInGame = False Then
         ' Out of a game, entries are taken for every team, but the flags are reset only on
         ' players of sTeam.
         For i As Integer = 1 To glDefDB.Count - 1
            glDefDBNew.Add(glDefDB(i))
            If glDefDBNew(i).Team = sTeam Then
               glDefDBNew(i).Def.KeyOff = False : glDefDBNew(i).Def.KeyDef = False
            End If
         Next
      Else
         For i As Integer = 1 To glGame(glGlobal.RTSGame).Players(sTeam).Players.Count - 1
            glDefDBNew.Add(New c_PlayersDefDB)
            With glGame(glGlobal.RTSGame).Players(sTeam).Players(i)
               glDefDBNew(glDefDBNew.Count - 1).Team = .Team
               ' The key routines skip injured players only through this 0/1 value, and only when
               ' running in a game.
               If .InjNew_Inj = True Then
                  glDefDBNew(glDefDBNew.Count - 1).InjThisSeason = 1
               Else
                  glDefDBNew(glDefDBNew.Count - 1).InjThisSeason = 0
               End If
               glDefDBNew(glDefDBNew.Count - 1).Def = .Def
               glDefDBNew(i).Def.KeyOff = False : glDefDBNew(i).Def.KeyDef = False
            End With
         Next
      End If
   End Sub
   ''' <summary>
   ''' Writes entries back strictly by index, so it must follow a GetTempDef built from the same
   ''' source and the same roster size.
   ''' </summary>
   Public Sub PutTempDef(sInGame As Boolean, sTeam As Integer)
      If sInGame = False Then
         For i As Integer = 1 To glDefDB.Count - 1
            glDefDB(i) = glDefDBNew(i)
         Next
      Else
         For i As Integer = 1 To glGame(glGlobal.RTSGame).Players(sTeam).Players.Count - 1
            With glGame(glGlobal.RTSGame).Players(sTeam).Players(i)
               .Def = glDefDBNew(i).Def
            End With
         Next
      End If
      ' Emptying here makes the next GetTempDef start from a single placeholder again.
      glDefDBNew.Clear()
   End Sub
   ''' <summary>
   ''' Chooses up to seven key offensive players. With sW = 1 they are ranked by RunOff, otherwise
   ''' by PROff, and each chosen player gets KeyPos(sW) and KeyPos(0) set to 1.
   ''' </summary>
   Public Sub SetDraftKeyOL(sT As Integer, sNew As Boolean, sW As Integer, sInGame As Boolean, sTeam As Integer)
      ' Keys rows 1 to 7 are slots: column 0 holds an index into glDefDBNew (0 means empty) and
      ' column 1 holds that player's rating. All slots start at zero, so a player needs a rating
      ' above 0 to win one, and on a tie the earlier player keeps the slot.
      Dim Keys(7, 1) As Integer : Dim Temp As Integer : Dim Temp1 As Integer
      Dim SortInd As Boolean : Dim A As Integer : Dim B As Integer
      Dim Rating As Integer : Dim TempTotal As Integer
      Dim TempPos(0) As Integer : Dim TempCount As Integer = 0 : Dim TDef As c_DefDB
      If sInGame = True Then
         GetTempDef(sInGame, sTeam)
      Else
         GetTempDef(sInGame, sT)
      End If

      ' Candidates are the team's players with any offensive position. In a game the roster is
      ' already one team, so injured players are dropped instead.
      If sInGame = False Then
         glGlobal.Team = sT
         For A = 1 To glDefDBNew.Count - 1
            If glDefDBNew(A).Team = sT And glDefDBNew(A).Def.OffPos > 0 Then
               TempCount += 1
               ' TempPos grows one entry at a time and its entry 0 is never used.
               ReDim Preserve TempPos(TempCount)
               TempPos(TempCount) = A
            End If
         Next
      Else
         For A = 1 To glDefDBNew.Count - 1
            If glDefDBNew(A).Def.OffPos > 0 And glDefDBNew(A).InjThisSeason = 0 Then
               TempCount += 1
               ReDim Preserve TempPos(TempCount)
               TempPos(TempCount) = A
            End If
         Next
      End If

      ' First pass: position 8 competes for slot 1, positions 9 to 11 for slots 2 and 3, and
      ' positions 12 to 14 for slots 4 and 5.
      For A = 1 To TempCount
         TDef = glDefDBNew(TempPos(A)).Def
         If sW = 1 Then
            Rating = TDef.RunOff : TempTotal = TDef.RunOff + TDef.PROff
         Else
            Rating = TDef.PROff : TempTotal = TDef.RunOff + TDef.PROff
         End If
         Select Case TDef.OffPos
            Case 8
               If Rating > Keys(1, 1) Then
                  ' A player pushed out of every slot loses KeyOff. This keeps KeyOff True only
                  ' for current slot holders, which the later passes rely on to find players who
                  ' are still free.
                  If Keys(1, 0) > 0 Then glDefDBNew(Keys(1, 0)).Def.KeyOff = False
                  Keys(1, 0) = TempPos(A)
                  Keys(1, 1) = Rating
                  glDefDBNew(TempPos(A)).Def.KeyOff = True
               End If
            Case 9, 10, 11
               If Rating > Keys(2, 1) Then
                  ' A new best in the 9 to 11 group moves the old slot 2 holder down to slot 3,
                  ' and only the old slot 3 holder is dropped. For example, slots (70, 60) plus a
                  ' 75 give (75, 70), and the 60 player loses KeyOff.
                  If Keys(3, 0) > 0 Then glDefDBNew(Keys(3, 0)).Def.KeyOff = False
                  Keys(3, 0) = Keys(2, 0) : Keys(3, 1) = Keys(2, 1)
                  Keys(2, 0) = TempPos(A) : Keys(2, 1) = Rating
                  glDefDBNew(TempPos(A)).Def.KeyOff = True
               ElseIf Rating > Keys(3, 1) Then
                  If Keys(3, 0) > 0 Then glDefDBNew(Keys(3, 0)).Def.KeyOff = False
                  Keys(3, 0) = TempPos(A) : Keys(3, 1) = Rating
                  glDefDBNew(TempPos(A)).Def.KeyOff = True
               End If
            Case 12, 13, 14
               If Rating > Keys(4, 1) Then
                  If Keys(5, 0) > 0 Then glDefDBNew(Keys(5, 0)).Def.KeyOff = False
                  Keys(5, 0) = Keys(4, 0) : Keys(5, 1) = Keys(4, 1)
                  Keys(4, 0) = TempPos(A) : Keys(4, 1) = Rating
                  glDefDBNew(TempPos(A)).Def.KeyOff = True
               ElseIf Rating > Keys(5, 1) Then
                  If Keys(5, 0) > 0 Then glDefDBNew(Keys(5, 0)).Def.KeyOff = False
                  Keys(5, 0) = TempPos(A) : Keys(5, 1) = Rating
                  glDefDBNew(TempPos(A)).Def.KeyOff = True
               End If
         End Select
         TDef = Nothing
      Next

      'Sort the Offense Positions
      Do
         ' Bubble sort of slots 1 to 5 by rating, highest first, moving ids together with ratings.
         ' The insertion in the next pass depends on this order. Slots 6 and 7 are not touched.
         SortInd = True
         For A = 1 To 4
            If Keys(A, 1) < Keys(A + 1, 1) Then
               SortInd = False
               B = Keys(A, 1) : Keys(A, 1) = Keys(A + 1, 1) : Keys(A + 1, 1) = B 'Get the Rating
               B = Keys(A, 0) : Keys(A, 0) = Keys(A + 1, 0) : Keys(A + 1, 0) = B 'Get the Player ID
            End If
         Next
      Loop While SortInd = False

      For A = 1 To TempCount
         TDef = glDefDBNew(TempPos(A)).Def
         If sW = 1 Then
            Rating = TDef.RunOff
         Else
            Rating = TDef.PROff
         End If

         Select Case TDef.OffPos
            Case 7
               If TDef.KeyOff = False Then
                  ' A free position 7 player is inserted at the first slot whose rating it beats,
                  ' and lower slots shift down. For example, ratings (80, 70, 60, 50, 40) and a 65
                  ' give B = 3, the 40 player is dropped, and the result is (80, 70, 65, 60, 50).
                  For B = 1 To 5
                     If Rating > Keys(B, 1) Then
                        If Keys(5, 0) > 0 Then glDefDBNew(Keys(5, 0)).Def.KeyOff = False
                        For Temp = 5 To B + 1 Step -1
                           Keys(Temp, 0) = Keys(Temp - 1, 0)
                           Keys(Temp, 1) = Keys(Temp - 1, 1)
                        Next
                        Keys(B, 0) = TempPos(A) : Keys(B, 1) = Rating
                        glDefDBNew(TempPos(A)).Def.KeyOff = True
                        Exit For
                     End If
                  Next
               End If
         End Select
         TDef = Nothing
      Next

      ' Third pass: every candidate still without KeyOff, including players dropped earlier,
      ' competes for the top two of slots 6 and 7.
      For A = 1 To TempCount
         TDef = glDefDBNew(TempPos(A)).Def
         If TDef.KeyOff = False Then
            If sW = 1 Then
               Rating = TDef.RunOff
            Else
               Rating = TDef.PROff
            End If
            If Rating > Keys(6, 1) Then
               If Keys(7, 0) > 0 Then glDefDBNew(Keys(7, 0)).Def.KeyOff = False
               Keys(7, 0) = Keys(6, 0) : Keys(7, 1) = Keys(6, 1)
               Keys(6, 0) = TempPos(A) : Keys(6, 1) = Rating
               glDefDBNew(TempPos(A)).Def.KeyOff = True
            ElseIf Rating > Keys(7, 1) Then
               If Keys(7, 0) > 0 Then glDefDBNew(Keys(7, 0)).Def.KeyOff = False
               Keys(7, 0) = TempPos(A) : Keys(7, 1) = Rating
               glDefDBNew(TempPos(A)).Def.KeyOff = True
            End If
         End If
         TDef = Nothing
      Next

      For A = 1 To 7
         ' In this single-line If, both assignments run only for filled slots.
         If Keys(A, 0) > 0 Then glDefDBNew(Keys(A, 0)).Def.KeyPos(sW) = 1 : glDefDBNew(Keys(A, 0)).Def.KeyPos(0) = 1
      Next

      ' Out of a game PutTempDef does not use the team argument, so passing sTeam here still
      ' writes back the list built for sT.
      PutTempDef(sInGame, sTeam)

   End Sub
   ''' <summary>
   ''' Chooses key players among positions 15 to 17. sW = 1 ranks by RunDef, sW = 2 by SackDef and
   ''' any other value by IntDef.
   ''' </summary>
   Public Sub SetDraftKeyDL(sT As Integer, sNew As Boolean, sW As Integer, sInGame As Boolean, sTeam As Integer)
      Dim Keys(6, 1) As Integer : Dim Temp As Integer : Dim Off1 As Integer : Dim SortInd As Boolean
      Dim A As Integer : Dim B As Integer : Dim Rating As Integer : Dim TempPos(0) As Integer
      Dim TempCount As Integer = 0 : Dim TDef As c_DefDB
      If sInGame = True Then
         GetTempDef(sInGame, sTeam)
      Else
         GetTempDef(sInGame, sT)
      End If
      If sInGame = False Then
         glGlobal.Team = sT
         For A = 1 To glDefDBNew.Count - 1
            If glDefDBNew(A).Team = sT And glDefDBNew(A).Def.DefPos > 14 And glDefDBNew(A).Def.DefPos < 18 Then
               TempCount += 1
               ReDim Preserve TempPos(TempCount)
               TempPos(TempCount) = A
            End If
         Next
      Else
         For A = 1 To glDefDBNew.Count - 1
            If glDefDBNew(A).Def.DefPos > 14 And glDefDBNew(A).Def.DefPos < 18 And glDefDBNew(A).InjThisSeason = 0 Then
               TempCount += 1
               ReDim Preserve TempPos(TempCount)
               TempPos(TempCount) = A
            End If
         Next
      End If
      ' Position 16 competes for slots 1 and 2 and position 17 for slots 3 and 4, in the same
      ' top-two way as the offensive routine.
      For A = 1 To TempCount
         TDef = glDefDBNew(TempPos(A)).Def
         If sW = 1 Then
            Rating = TDef.RunDef
         ElseIf sW = 2 Then
            Rating = TDef.SackDef
         Else
            Rating = TDef.IntDef
         End If
         Select Case TDef.DefPos
            Case 16
               If Rating > Keys(1, 1) Then
                  If Keys(2, 0) > 0 Then glDefDBNew(Keys(2, 0)).Def.KeyDef = False
                  Keys(2, 0) = Keys(1, 0) : Keys(2, 1) = Keys(1, 1) : Keys(1, 0) = TempPos(A) : Keys(1, 1) = Rating
                  glDefDBNew(TempPos(A)).Def.KeyDef = True
               ElseIf Rating > Keys(2, 1) Then
                  If Keys(2, 0) > 0 Then glDefDBNew(Keys(2, 0)).Def.KeyDef = False
                  Keys(2, 0) = TempPos(A) : Keys(2, 1) = Rating
                  glDefDBNew(TempPos(A)).Def.KeyDef = True
               End If
            Case 17
               If Rating > Keys(3, 1) Then
                  If Keys(4, 0) > 0 Then glDefDBNew(Keys(4, 0)).Def.KeyDef = False
                  Keys(4, 0) = Keys(3, 0) : Keys(4, 1) = Keys(3, 1) : Keys(3, 0) = TempPos(A) : Keys(3, 1) = Rating
                  glDefDBNew(TempPos(A)).Def.KeyDef = True
               ElseIf Rating > Keys(4, 1) Then
                  If Keys(4, 0) > 0 Then glDefDBNew(Keys(4, 0)).Def.KeyDef = False
                  Keys(4, 0) = TempPos(A) : Keys(4, 1) = Rating
                  glDefDBNew(TempPos(A)).Def.KeyDef = True
               End If
         End Select
         TDef = Nothing
      Next
      'Sort the defense Positions
      Do
         ' Orders slots 1 to 4 highest first, so the position 15 insertion below can stop at the
         ' first slot it beats.
         SortInd = True
         For A = 1 To 3
            If Keys(A, 1) < Keys(A + 1, 1) Then
               SortInd = False : B = Keys(A, 1)
               Keys(A, 1) = Keys(A + 1, 1) : Keys(A + 1, 1) = B : B = Keys(A, 0) 'Get the Rating
               Keys(A, 0) = Keys(A + 1, 0) : Keys(A + 1, 0) = B 'Get the Player ID
            End If
         Next
      Loop While SortInd = False
      For A = 1 To TempCount
         TDef = glDefDBNew(TempPos(A)).Def
         If sW = 1 Then
            Rating = TDef.RunDef
         ElseIf sW = 2 Then
            Rating = TDef.SackDef
         Else
            Rating = TDef.IntDef
         End If
         Select Case TDef.DefPos
            Case 15
               ' A free position 15 player is inserted into slots 1 to 4, and the slot 4 holder
               ' loses KeyDef.
               If TDef.KeyDef = False Then
                  For B = 1 To 4
                     If Rating > Keys(B, 1) Then
                        If Keys(4, 0) > 0 Then glDefDBNew(Keys(4, 0)).Def.KeyDef = False
                        For Temp = 4 To B + 1 Step -1
                           Keys(Temp, 0) = Keys(Temp - 1, 0) : Keys(Temp, 1) = Keys(Temp - 1, 1)
                        Next
                        Keys(B, 0) = TempPos(A) : Keys(B, 1) = Rating : glDefDBNew(TempPos(A)).Def.KeyDef = True : Exit For
                     End If
                  Next
               End If
         End Select
         TDef = Nothing
      Next
      For A = 1 To TempCount
         TDef = glDefDBNew(TempPos(A)).Def
         If TDef.KeyDef = False Then
            If sW = 1 Then
               Rating = TDef.RunDef
            ElseIf sW = 2 Then
               Rating = TDef.SackDef
            Else
               Rating = TDef.IntDef
            End If
            ' Any player still free competes for slots 5 and 6. The shift down into slot 6 happens
            ' only when slot 5 already holds someone.
            If Rating > Keys(5, 1) Then
               If Keys(5, 0) > 0 Then
                  If Keys(6, 0) > 0 Then glDefDBNew(Keys(6, 0)).Def.KeyDef = False
                  Keys(6, 0) = Keys(5, 0) : Keys(6, 1) = Keys(5, 1)
               End If
               Keys(5, 0) = TempPos(A) : Keys(5, 1) = Rating : glDefDBNew(TempPos(A)).Def.KeyDef = True
            ElseIf Rating > Keys(6, 1) Then
               If Keys(6, 0) > 0 Then glDefDBNew(Keys(6, 0)).Def.KeyDef = False
               Keys(6, 0) = TempPos(A) : Keys(6, 1) = Rating : glDefDBNew(TempPos(A)).Def.KeyDef = True
            End If
         End If
         TDef = Nothing
      Next
      ' With sW = 1 only slots 1 to 5 are marked, so a slot 6 player keeps KeyDef True but gets no
      ' KeyPos flag. For sW 1, 2 and 3 the flag goes to KeyPos 3, 5 or 7. Any other sW sets only
      ' KeyPos(0).
      Off1 = 5 : If sW > 1 Then Off1 = 6
      For A = 1 To Off1
         If Keys(A, 0) > 0 Then
            Select Case sW
               Case 1 : glDefDBNew(Keys(A, 0)).Def.KeyPos(3) = 1
               Case 2 : glDefDBNew(Keys(A, 0)).Def.KeyPos(5) = 1
               Case 3 : glDefDBNew(Keys(A, 0)).Def.KeyPos(7) = 1
            End Select
            glDefDBNew(Keys(A, 0)).Def.KeyPos(0) = 1
         End If
      Next
      PutTempDef(sInGame, sTeam)
   End Sub
   ''' <summary>
   ''' Chooses key players among positions 18 to 20. sW = 1, 2 and 3 rank by RunDef, PCDef and
   ''' SackDef, and any other value ranks by IntDef.
   ''' </summary>
   Public Sub SetDraftKeyLB(sT As Integer, sNew As Boolean, sW As Integer, sInGame As Boolean, sTeam As Integer)
      Dim Keys(6, 1) As Integer : Dim Temp As Integer : Dim Off1 As Integer : Dim SortInd As Boolean
      Dim A As Integer : Dim B As Integer : Dim Rating As Integer : Dim TempPos(0) As Integer
      Dim TempCount As Integer = 0 : Dim TDef As c_DefDB
      If sInGame = True Then
         GetTempDef(sInGame, sTeam)
      Else
         GetTempDef(sInGame, sT)
      End If

      If sInGame = False Then
         glGlobal.Team = sT
         For A = 1 To glDefDBNew.Count - 1
            If glDefDBNew(A).Team = sT And glDefDBNew(A).Def.DefPos > 17 And glDefDBNew(A).Def.DefPos < 21 Then
               TempCount += 1
               ReDim Preserve TempPos(TempCount)
               TempPos(TempCount) = A
            End If
         Next
      Else
         For A = 1 To glDefDBNew.Count - 1
            If glDefDBNew(A).Def.DefPos > 17 And glDefDBNew(A).Def.DefPos < 21 And glDefDBNew(A).InjThisSeason = 0 Then
               TempCount += 1
               ReDim Preserve TempPos(TempCount)
               TempPos(TempCount) = A
            End If
         Next
      End If

      ' Five slots are used for sW 1 and 2, and six for higher sW.
      Off1 = 5 : If sW > 2 Then Off1 = 6
      For A = 1 To TempCount
         TDef = glDefDBNew(TempPos(A)).Def
         If TDef.KeyDef = False Then
            If sW = 1 Then
               Rating = TDef.RunDef
            ElseIf sW = 2 Then
               Rating = TDef.PCDef
            ElseIf sW = 3 Then
               Rating = TDef.SackDef
            Else
               Rating = TDef.IntDef
            End If
            ' There is a single insertion pass, with no position groups and no sort, because
            ' inserting at the first beaten slot keeps Keys in order. For example, ratings
            ' arriving as 50, 70, 60 give (50), then (70, 50), then (70, 60, 50).
            For B = 1 To Off1
               If Rating > Keys(B, 1) Then
                  ' When the table is full, the player in the last slot, Off1, is the one dropped
                  ' and loses KeyDef.
                  If Keys(Off1, 0) > 0 Then glDefDBNew(Keys(Off1, 0)).Def.KeyDef = False
                  For Temp = Off1 To B + 1 Step -1
                     Keys(Temp, 0) = Keys(Temp - 1, 0) : Keys(Temp, 1) = Keys(Temp - 1, 1)
                  Next
                  Keys(B, 0) = TempPos(A) : Keys(B, 1) = Rating : glDefDBNew(TempPos(A)).Def.KeyDef = True
                  Exit For
               End If
            Next
         End If
         TDef = Nothing
      Next

      For A = 1 To Off1
         If Keys(A, 0) > 0 Then
            ' sW 1 to 4 map to KeyPos 3, 4, 5 and 7. Any other sW sets only KeyPos(0).
            Select Case sW
               Case 1 : glDefDBNew(Keys(A, 0)).Def.KeyPos(3) = 1
               Case 2 : glDefDBNew(Keys(A, 0)).Def.KeyPos(4) = 1
               Case 3 : glDefDBNew(Keys(A, 0)).Def.KeyPos(5) = 1
               Case 4 : glDefDBNew(Keys(A, 0)).Def.KeyPos(7) = 1
            End Select
            glDefDBNew(Keys(A, 0)).Def.KeyPos(0) = 1
         End If
      Next
      PutTempDef(sInGame, sTeam)
   End Sub
   ''' <summary>
   ''' Chooses key players among positions above 20. sW 1 to 4 rank by PCDef, MPCDef, LPCDef and
   ''' SackDef, and any other value ranks by IntDef.
   ''' </summary>
   Public Sub SetDraftKeyDB(sT As Integer, sNew As Boolean, sW As Integer, sInGame As Boolean, sTeam As Integer)
      Dim Keys(6, 1) As Integer : Dim Temp As Integer : Dim Off1 As Integer : Dim SortInd As Boolean
      Dim A As Integer : Dim B As Integer : Dim Rating As Integer
      Dim TempPos(0) As Integer : Dim TempCount As Integer = 0 : Dim TDef As c_DefDB
      If sInGame = True Then
         GetTempDef(sInGame, sTeam)
      Else
         GetTempDef(sInGame, sT)
      End If

      If sInGame = False Then
         glGlobal.Team = sT
         For A = 1 To glDefDBNew.Count - 1
            If glDefDBNew(A).Team = sT And glDefDBNew(A).Def.DefPos > 20 Then
               TempCount += 1
               ReDim Preserve TempPos(TempCount)
               TempPos(TempCount) = A
            End If
         Next
      Else
         For A = 1 To glDefDBNew.Count - 1
            If glDefDBNew(A).Def.DefPos > 20 And glDefDBNew(A).InjThisSeason = 0 Then
               TempCount += 1
               ReDim Preserve TempPos(TempCount)
               TempPos(TempCount) = A
            End If
         Next
      End If

      For A = 1 To TempCount
         TDef = glDefDBNew(TempPos(A)).Def
         If sW = 1 Then
            Rating = TDef.PCDef
         ElseIf sW = 2 Then
            Rating = TDef.MPCDef
         ElseIf sW = 3 Then
            Rating = TDef.LPCDef
         ElseIf sW = 4 Then
            Rating = TDef.SackDef
         Else
            Rating = TDef.IntDef
         End If
         ' Positions 22 to 24 compete for slots 1 and 2, and positions 25 to 27 for slots 3 and 4.
         ' Positions above 27 enter only in the last pass, and position 21 enters in the insertion
         ' pass.
         Select Case TDef.DefPos
            Case 22 To 24
               If Rating > Keys(1, 1) Then
                  If Keys(2, 0) > 0 Then glDefDBNew(Keys(2, 0)).Def.KeyDef = False
                  Keys(2, 0) = Keys(1, 0) : Keys(2, 1) = Keys(1, 1) : Keys(1, 0) = TempPos(A) : Keys(1, 1) = Rating
                  glDefDBNew(TempPos(A)).Def.KeyDef = True
               ElseIf Rating > Keys(2, 1) Then
                  If Keys(2, 0) > 0 Then glDefDBNew(Keys(2, 0)).Def.KeyDef = False
                  Keys(2, 0) = TempPos(A) : Keys(2, 1) = Rating
                  glDefDBNew(TempPos(A)).Def.KeyDef = True
               End If
            Case 25 To 27
               If Rating > Keys(3, 1) Then
                  If Keys(4, 0) > 0 Then glDefDBNew(Keys(4, 0)).Def.KeyDef = False
                  Keys(4, 0) = Keys(3, 0) : Keys(4, 1) = Keys(3, 1) : Keys(3, 0) = TempPos(A) : Keys(3, 1) = Rating
                  glDefDBNew(TempPos(A)).Def.KeyDef = True
               ElseIf Rating > Keys(4, 1) Then
                  If Keys(4, 0) > 0 Then glDefDBNew(Keys(4, 0)).Def.KeyDef = False
                  Keys(4, 0) = TempPos(A) : Keys(4, 1) = Rating
                  glDefDBNew(TempPos(A)).Def.KeyDef = True
               End If
         End Select
         TDef = Nothing
      Next
      'Sort the defense Positions

      Do
         SortInd = True
         ' Orders slots 1 to 4 highest first before the position 21 insertion.
         For A = 1 To 3
            If Keys(A, 1) < Keys(A + 1, 1) Then
               SortInd = False : B = Keys(A, 1)
               Keys(A, 1) = Keys(A + 1, 1) : Keys(A + 1, 1) = B : B = Keys(A, 0) 'Get the Rating
               Keys(A, 0) = Keys(A + 1, 0) : Keys(A + 1, 0) = B 'Get the Player ID
            End If
         Next
      Loop While SortInd = False

      For A = 1 To TempCount
         TDef = glDefDBNew(TempPos(A)).Def
         If sW = 1 Then
            Rating = TDef.PCDef
         ElseIf sW = 2 Then
            Rating = TDef.MPCDef
         ElseIf sW = 3 Then
            Rating = TDef.LPCDef
         ElseIf sW = 4 Then
            Rating = TDef.SackDef
         Else
            Rating = TDef.IntDef
         End If
         Select Case TDef.DefPos
            ' Free position 21 players are inserted into slots 1 to 4 at the first slot they beat,
            ' and the slot 4 holder loses KeyDef.
            Case 21
               If TDef.KeyDef = False Then
                  For B = 1 To 4
                     If Rating > Keys(B, 1) Then
                        If Keys(4, 0) > 0 Then glDefDBNew(Keys(4, 0)).Def.KeyDef = False
                        For Temp = 4 To B + 1 Step -1
                           Keys(Temp, 0) = Keys(Temp - 1, 0) : Keys(Temp, 1) = Keys(Temp - 1, 1)
                        Next
                        Keys(B, 0) = TempPos(A) : Keys(B, 1) = Rating
                        glDefDBNew(TempPos(A)).Def.KeyDef = True
                        Exit For
                     End If
                  Next
               End If
         End Select

         TDef = Nothing
      Next

      For A = 1 To TempCount
         TDef = glDefDBNew(TempPos(A)).Def
         If TDef.KeyDef = False Then
            If sW = 1 Then
               Rating = TDef.PCDef
            ElseIf sW = 2 Then
               Rating = TDef.MPCDef
            ElseIf sW = 3 Then
               Rating = TDef.LPCDef
            ElseIf sW = 4 Then
               Rating = TDef.SackDef
            Else
               Rating = TDef.IntDef
            End If
            ' Every player still free competes for the top two of slots 5 and 6.
            If Rating > Keys(5, 1) Then
               If Keys(6, 0) > 0 Then glDefDBNew(Keys(6, 0)).Def.KeyDef = False
               Keys(6, 0) = Keys(5, 0) : Keys(6, 1) = Keys(5, 1) : Keys(5, 0) = TempPos(A) : Keys(5, 1) = Rating
               glDefDBNew(TempPos(A)).Def.KeyDef = True
            ElseIf Rating > Keys(6, 1) Then
               If Keys(6, 0) > 0 Then glDefDBNew(Keys(6, 0)).Def.KeyDef = False
               Keys(6, 0) = TempPos(A) : Keys(6, 1) = Rating : glDefDBNew(TempPos(A)).Def.KeyDef = True
            End If
         End If
         TDef = Nothing
      Next
      ' Six slots are marked only when sW is above 3.
      Off1 = 5 : If sW > 3 Then Off1 = 6
      For A = 1 To Off1
         If Keys(A, 0) > 0 Then
            ' sW 1, 3, 4 and 5 map to KeyPos 4, 6, 5 and 7. sW = 2 has no case here, so its key
            ' players get only KeyPos(0).
            Select Case sW
               Case 1 : glDefDBNew(Keys(A, 0)).Def.KeyPos(4) = 1
               Case 3 : glDefDBNew(Keys(A, 0)).Def.KeyPos(6) = 1
               Case 4 : glDefDBNew(Keys(A, 0)).Def.KeyPos(5) = 1
               Case 5 : glDefDBNew(Keys(A, 0)).Def.KeyPos(7) = 1
            End Select
            glDefDBNew(Keys(A, 0)).Def.KeyPos(0) = 1
         End If
      Next
      PutTempDef(sInGame, sTeam)
   End Sub

End Module
