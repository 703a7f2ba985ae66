''' <summary>
''' Handles dice results and note lines for a play test in the live game. ShowPlayDice lists each
''' die record on the dice panel, ShowPlayTest moves the four global DiceLines onto the notes panel
''' and empties them, and StorePlayTestDice copies the dice and those lines into the newest film
''' header.
''' </summary>
Module Stadium_OpenEngine
    ''' <summary>
    ''' Slots 0 to 10 are reset first so unused slots hold fresh c_Dice objects. ShowPlayTest
    ''' empties DiceLines, so notes stored after it has run are blank.
    ''' </summary>
    Sub StorePlayTestDice()
        Dim I As Integer = 0

        For I = 0 To 10
            glGA(glGlobal.RTSGame).FilmHeader(glGA(glGlobal.RTSGame).FilmHeader.Count - 1).Dice(I) = New c_Dice
        Next I

        For I = 0 To glGame(glGlobal.RTSGame).PlayDice.Count - 1 ' max 11
            glGA(glGlobal.RTSGame).FilmHeader(glGA(glGlobal.RTSGame).FilmHeader.Count - 1).Dice(I) = glGame(glGlobal.RTSGame).PlayDice(I)
        Next I
        'STORE NOTES TOO
        For I = 1 To 4
            glGA(glGlobal.RTSGame).FilmHeader(glGA(glGlobal.RTSGame).FilmHeader.Count - 1).PTComm(I) = glGlobal.DiceLines(I)
        Next I
    End Sub
    Sub ShowPlayTest()
        If glGA(glGlobal.RTSGame).GAPBP(glGame(glGlobal.RTSGame).PBPNo).UP = True Then ' indicated this play is unusual...
            glGlobal.DiceLines(1) = ""
            glGlobal.DiceLines(2) = ""
            glGlobal.DiceLines(3) = ""
            glGlobal.DiceLines(4) = "UNUSUAL PLAY"
        Else
            For I As Integer = 1 To 4
                AddStkTB(glSeasonW.stk_notes, glGlobal.DiceLines(I), 0, "L")
                glGlobal.DiceLines(I) = ""
            Next I
        End If
    End Sub
    Sub ShowPlayDice()
        Dim S As Integer
        Dim CurS As String
        Dim CurG As c_Game = glGame(glGlobal.RTSGame)

        For S = 0 To CurG.PlayDice.Count - 1
            AddStkTB(glSeasonW.stk_dice, CurG.PlayDice(S).Title, 0, "CB")
            CurS = CStr(CurG.PlayDice(S).Dice1)
            ' A value of -1 marks an unused die, so 3, 5, -1, -1 shows as "3-5".
            If CurG.PlayDice(S).Dice2 <> -1 Then CurS = CurS & "-" & CStr(CurG.PlayDice(S).Dice2)
            If CurG.PlayDice(S).Dice3 <> -1 Then CurS = CurS & "-" & CStr(CurG.PlayDice(S).Dice3)
            If CurG.PlayDice(S).Dice4 <> -1 Then CurS = CurS & "-" & CStr(CurG.PlayDice(S).Dice4)
            AddStkTB(glSeasonW.stk_dice, CurS, 0, "C")
        Next S

        CurG = Nothing
    End Sub
End Module
