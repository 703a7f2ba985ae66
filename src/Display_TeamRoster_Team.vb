' Builds a bordered grid that sums up the current team's ratings for the roster screen. It has two
' header rows, a TEAM row of values, and optional injury and weather adjustment rows. The header
' label lists and the value Select Case are kept in step. With the college option, every column
' after Pen moves one place right to make room for SOS. The team's PV total is added up from both
' player lists before the value row is filled, and flags in glGlobal decide whether the values,
' the edit button and the adjustment rows appear.
Imports System.Windows.Controls
Imports System.Windows.Media

Partial Module Display_TeamRoster
    Public Function RosterTeam() As Border

        Dim b As Border = GetRosterBorder()
        Dim g As Grid = GetRosterGrid(4)

        ' Five rows are added for the row indices 0 to 4 used below.
        Dim C As Integer
        For C = 1 To 5
            g.RowDefinitions.Add(New RowDefinition)
        Next C

        ' The empty entries hold column positions, so the group labels Off and Def land in columns
        ' 7-8 and 9-10, above the fumble columns of the second header row.
        Dim A() As String = Split("Run******Off*Off*Def*Def", "*")
        Dim i As Integer
        For i = 0 To UBound(A)
            AddGridTB(g, A(i), New SolidColorBrush(glSkin.High), 0, i + 1, "C", 16, 1, 1, "", "", 0, 0.0F, 0.0F)
        Next i

        ' The college list puts SOS after Pen, so the labels from CGF onward sit one column
        ' further right; the value switch below shifts the same way.
        If glUserOpt.College = True Then
            A = Split("Def*PC%*LPD*Yds*Int*Sack*Fum*Lose*Fum*Rec*Pen*SOS*CGF*RZ*KR*PR*PV", "*")
        Else
            A = Split("Def*PC%*LPD*Yds*Int*Sack*Fum*Lose*Fum*Rec*Pen*CGF*RZ*KR*PR*PV", "*")
        End If
        For i = 0 To UBound(A)
            AddGridTB(g, A(i), New SolidColorBrush(glSkin.High), 1, i + 1, "CU", 16, 1, 1, "", "", 0, 0.0F, 0.0F)
        Next i

        ' Both loops start at index 1, so index 0 is skipped, and defensive entries with a nonzero
        ' CrossSkill are left out. Example: players with PV 100 and 250 plus one defensive entry
        ' of 50 give 400, and a total of 1234 shows as "1,234".
        Dim TotalPV As Integer = 0
        For C = 1 To glPlayersDB.Count - 1
            If glPlayersDB(C).Team = glGlobal.Team Then TotalPV = TotalPV + glPlayersDB(C).PV
        Next C
        For C = 1 To glDefDB.Count - 1
            If glDefDB(C).Team = glGlobal.Team And glDefDB(C).CrossSkill = 0 Then TotalPV = TotalPV + glDefDB(C).PV
        Next C

        ' The edit button appears only when the screen is not opened from a game, a draft or a
        ' trade.
        If glGlobal.TeamFromGame = False And glGlobal.Drafting = False And glGlobal.Trading = False Then
            g.Children.Add(AddButton("Edit Team Ratings", "0", 47, 2, 17, True, False, False, False, 1, 0, 0, 5, False, False, False, False, 1, ""))
        End If

        AddGridTB(g, "TEAM", New SolidColorBrush(glSkin.High), 2, 0, "C", 16, 1, 1, "", "", 0, 0.0F, 0.0F)
        With glTeamDB(glGlobal.Team)
            ' The value for case C goes in column C-1, under header label A(C-2). For example,
            ' case 4 puts MLPD/LPD under LPD in column 3. Starting at 2 fills columns 1 to 17.
            For C = 2 To 18
                Dim D As String = ""
                Select Case C
                Case 1 : D = fGetTT(.Type)
                Case 2 : D = Format(.RunDef, "#0.0")
                Case 3 : D = Format(.PC, "#0.0")
                Case 4 : D = Format(.MLPD, "#0.0") & "/" & Format(.LPD, "#0.0")
                Case 5 : D = Trim(.Yds)
                Case 6 : D = Format(.Intercept, "#0.0")
                Case 7 : D = Format(.Sack, "#0.0")
                Case 8 : D = Format(.OffFumb + .FumbleAdj, "#0")
                Case 9 : D = Format(.OffFumbL, "#0.0")
                Case 10 : D = Format(.DefFumb, "#0.0")
                Case 11 : D = Format(.DefFumbL, "#0.0")
                Case 12 : D = Format(.Pen, "")
                Case 13 : If glUserOpt.College = True Then D = Format(.SAGSOS, "#0.00") Else D = Format(.CGF, "#0.0")
                Case 14 : If glUserOpt.College = True Then D = Format(.CGF, "#0.0") Else D = Format(.YPP, "#0.0")
                Case 15 : If glUserOpt.College = True Then D = Format(.YPP, "#0.0") Else D = Format(.KOR, "#0.0")
                Case 16 : If glUserOpt.College = True Then D = Format(.KOR, "#0.0") Else D = Format(.PR, "#0.0")
                Case 17 : If glUserOpt.College = True Then D = Format(.PR, "#0.0") Else D = Format(TotalPV, "#,##0")
                Case 18 : If glUserOpt.College = True Then D = Format(TotalPV, "#,##0") Else D = ""
                End Select

                ' While drafting, the values are blanked unless SingleTeamDoing is 1 or the last
                ' screen was 17; the TEAM label still shows.
                If glGlobal.Drafting = True And glGlobal.SingleTeamDoing <> 1 And glGlobal.LastScreen <> 17 Then D = ""
                AddGridTB(g, D, New SolidColorBrush(glSkin.Fore), 2, C - 1, "C", 16, 1, 1, "", "", 0, 0.0F, 0.0F)
            Next C
            ' Injury adjustments fill columns 1, 2, 3, 5 and 6, under Def, PC%, LPD, Int and Sack,
            ' and the LPD cell joins DefAdj 5 and 6 with a slash.
            If glGlobal.Drafting = False Or glGlobal.LastScreen = 17 Then
                AddGridTB(g, "Inj", New SolidColorBrush(glSkin.Disable), 3, 0, "CI", 16, 1, 1, "", "", 0, 0.0F, 0.0F)
                AddGridTB(g, Format(.DefAdj(3), ""), New SolidColorBrush(glSkin.Disable), 3, 1, "CI", 16, 1, 1, "", "", 0, 0.0F, 0.0F)
                AddGridTB(g, Format(.DefAdj(4), ""), New SolidColorBrush(glSkin.Disable), 3, 2, "CI", 16, 1, 1, "", "", 0, 0.0F, 0.0F)
                AddGridTB(g, Format(.DefAdj(5), "") & "/" & Format(.DefAdj(6), ""), New SolidColorBrush(glSkin.Disable), 3, 3, "CI", 16, 1, 1, "", "", 0, 0.0F, 0.0F)
                AddGridTB(g, Format(.DefAdj(7), ""), New SolidColorBrush(glSkin.Disable), 3, 5, "CI", 16, 1, 1, "", "", 0, 0.0F, 0.0F)
                AddGridTB(g, Format(.DefAdj(8), ""), New SolidColorBrush(glSkin.Disable), 3, 6, "CI", 16, 1, 1, "", "", 0, 0.0F, 0.0F)

                ' The weather row uses the same layout, but Weather(8) goes in column 7 under the
                ' offensive Fum column, and nothing is shown under Sack.
                If glSeasonOpt.Weather = True Then
                    AddGridTB(g, "Wthr", New SolidColorBrush(glSkin.Disable), 4, 0, "CI", 16, 1, 1, "", "", 0, 0.0F, 0.0F)
                    AddGridTB(g, Format(.Weather(1), ""), New SolidColorBrush(glSkin.Disable), 4, 1, "CI", 16, 1, 1, "", "", 0, 0.0F, 0.0F)
                    AddGridTB(g, Format(.Weather(2), ""), New SolidColorBrush(glSkin.Disable), 4, 2, "CI", 16, 1, 1, "", "", 0, 0.0F, 0.0F)
                    AddGridTB(g, Format(.Weather(3), "") & "/" & Format(.Weather(4), ""), New SolidColorBrush(glSkin.Disable), 4, 3, "CI", 16, 1, 1, "", "", 0, 0.0F, 0.0F)
                    AddGridTB(g, Format(.Weather(5), ""), New SolidColorBrush(glSkin.Disable), 4, 5, "CI", 16, 1, 1, "", "", 0, 0.0F, 0.0F)
                    AddGridTB(g, Format(.Weather(8), ""), New SolidColorBrush(glSkin.Disable), 4, 7, "CI", 16, 1, 1, "", "", 0, 0.0F, 0.0F)
                End If
            End If
        End With

        ' The grid becomes the border's child, and the caller gets the border.
        b.Child = g
        Return b

    End Function


End Module
