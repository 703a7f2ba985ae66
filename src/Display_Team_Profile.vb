' Builds the team profile screen in the season window. ShowTeamProfile clears dp_TeamStuff and
' fills a four-column grid with bordered boxes. Each box has category labels and colored rating
' circles from fAddTeamCircle, plus a side column of player cards from GetProfilePlayerStack.
' Those cards use player IDs packed four characters each into the threat strings of
' glProfile.ProfileO. GetTeamProfile is a separate aggregator: it turns per-player values for
' glGlobal.Team into weighted means and 1-to-10 ranks against glTables.Profile, and
' ShowTeamProfile does not call it.
Imports System.Windows.Media
Imports System.Windows
Module Display_Team_Profile
    ''' <summary>
    ''' Every profile box gets its own new Border with the same brush and scaled sizes. A fresh
    ''' instance is needed for each box because a WPF element can sit under only one parent.
    ''' </summary>
    Function GetProfileBorder() As Controls.Border
        Dim B As New Controls.Border
        B.BorderBrush = glGlobal.fBrush
        B.BorderThickness = New Thickness(GetThickness(1))
        B.CornerRadius = New CornerRadius(GetThickness(3))
        B.Margin = New Thickness(GetThickness(3))
        B.Padding = New Thickness(GetThickness(3))
        GetProfileBorder = B
    End Function
    ''' <summary>
    ''' The layout uses stacks in grid columns 0 to 3: offense in column 0, kicking and returns in
    ''' column 1, and defense in column 2. Column 3 holds the turnover and penalty panels.
    ''' </summary>
    Sub ShowTeamProfile()
        Const W As Integer = 42
        With glSeasonW.dp_TeamStuff
            ' Clearing first means calling this again replaces the profile instead of stacking a
            ' second copy below the first.
            .Children.Clear()
            Dim GR As New Controls.Grid : .Children.Add(GR)
            SetGrid(GR, 1, 4, 0, "1111")
            GR.Background = GetSkinBrushTBD()
            GR.Background.Opacity = 0.6
            GR.Margin = New Thickness(GetThickness(4))
            Dim SP As New Controls.StackPanel : GR.Children.Add(SP)

            ' Runs for glGlobal.Team before any glProfile.ProfileO value below is read, so the
            ' order of these two steps matters.
            GetTeamProfileNew(glGlobal.Team)

            Dim BD As Controls.Border = GetProfileBorder()
            Dim G As New Controls.Grid : BD.Child = G
            ' Labels go in the even rows 0, 2, 4 and 6, with each rating circle in the odd row
            ' just below its label; column 1 is left for the player cards.
            SetGrid(G, 8, 2, 0, "11")
            AddGridTB(G, "PASSING", glGlobal.hbrush, 0, 0, "CB", 17, 1, 1, "", "", 0, 0, 0)
            G.Children.Add(fAddTeamCircle(glProfile.ProfileO.QB, 1, 0))
            AddGridTB(G, "LONG THREAT", glGlobal.hbrush, 2, 0, "CB", 17, 1, 1, "", "", 0, 0, 0)
            G.Children.Add(fAddTeamCircle(glProfile.ProfileO.QBL, 3, 0))
            AddGridTB(G, "RECEIVERS", glGlobal.hbrush, 4, 0, "CB", 17, 1, 1, "", "", 0, 0, 0)
            G.Children.Add(fAddTeamCircle(glProfile.ProfileO.WR, 5, 0))
            AddGridTB(G, "AVOID SACK", glGlobal.hbrush, 6, 0, "CB", 17, 1, 1, "", "", 0, 0, 0)
            G.Children.Add(fAddTeamCircle(glProfile.ProfileO.QBS, 7, 0))
            SP.Children.Add(BD)

            ' A row span of 99 is more than the grid has, and WPF clamps a span to the existing
            ' rows, so this stack covers the full height of column 1 whatever the row count.
            Dim SP2 As New Controls.StackPanel : Controls.Grid.SetRowSpan(SP2, 99) : Controls.Grid.SetColumn(SP2, 1) : G.Children.Add(SP2)
            SP2.VerticalAlignment = VerticalAlignment.Center
            ' Each ID takes four characters, so the count is the length divided by 4, rounded on
            ' assignment to Integer. For example, 12 characters give 3 IDs, and an empty string
            ' gives 0, so the loop is skipped.
            Dim X As Integer = Len(glProfile.ProfileO.QBThreat) / 4
            Dim I, ID As Integer
            For I = 1 To X
                ' Mid is 1-based, so I = 2 reads characters 5 to 8. Val turns leading digits into
                ' a number and gives 0 when none are present.
                ID = Val(Mid(glProfile.ProfileO.QBThreat, 1 + (I - 1) * 4, 4))
                SP2.Children.Add(GetProfilePlayerStack(ID))
            Next
            ' Quarterback and receiver IDs go into the same stack, so quarterback cards always
            ' come before receiver cards.
            X = Len(glProfile.ProfileO.WRThreat) / 4
            For I = 1 To X
                ID = Val(Mid(glProfile.ProfileO.WRThreat, 1 + (I - 1) * 4, 4))
                SP2.Children.Add(GetProfilePlayerStack(ID))
            Next

            BD = GetProfileBorder()
            G = New Controls.Grid : BD.Child = G
            SP.Children.Add(BD)
            SetGrid(G, 4, 2, 0, "11")
            AddGridTB(G, "RUSHING", glGlobal.hbrush, 0, 0, "CB", 17, 1, 1, "", "", 0, 0, 0)
            G.Children.Add(fAddTeamCircle(glProfile.ProfileO.RB, 1, 0))
            AddGridTB(G, "QB MOBILITY", glGlobal.hbrush, 2, 0, "CB", 17, 1, 1, "", "", 0, 0, 0)
            G.Children.Add(fAddTeamCircle(glProfile.ProfileO.QBM, 3, 0))

            ' Same pattern as the passing box: a full-height column-1 stack, vertically centred,
            ' holding the cards of the running threats.
            SP2 = New Controls.StackPanel : Controls.Grid.SetRowSpan(SP2, 99) : SP2.VerticalAlignment = VerticalAlignment.Center : Controls.Grid.SetColumn(SP2, 1) : G.Children.Add(SP2)
            X = Len(glProfile.ProfileO.RBThreat) / 4
            For I = 1 To X
                ID = Val(Mid(glProfile.ProfileO.RBThreat, 1 + (I - 1) * 4, 4))
                SP2.Children.Add(GetProfilePlayerStack(ID))
            Next

            BD = GetProfileBorder()
            G = New Controls.Grid : BD.Child = G
            SP.Children.Add(BD)
            SetGrid(G, 4, 2, 0, "11")
            AddGridTB(G, "FUMBLES", glGlobal.hbrush, 0, 0, "CB", 17, 1, 1, "", "", 0, 0, 0)
            G.Children.Add(fAddTeamCircle(glProfile.ProfileO.OFumble, 1, 0))
            AddGridTB(G, "INTERCEPTIONS", glGlobal.hbrush, 2, 0, "CB", 17, 1, 1, "", "", 0, 0, 0)
            G.Children.Add(fAddTeamCircle(glProfile.ProfileO.QBI, 3, 0))

            ' A new stack in grid column 1 starts the kicking and return boxes; SP now refers to
            ' this column and no longer to column 0.
            SP = New Controls.StackPanel : Controls.Grid.SetColumn(SP, 1) : GR.Children.Add(SP)
            BD = GetProfileBorder()
            G = New Controls.Grid : BD.Child = G
            SP.Children.Add(BD)
            SetGrid(G, 4, 2, 0, "11")
            AddGridTB(G, "FIELD GOALS", glGlobal.hbrush, 0, 0, "CB", 17, 1, 1, "", "", 0, 0, 0)
            G.Children.Add(fAddTeamCircle(glProfile.ProfileO.fg, 1, 0))
            AddGridTB(G, "LONG FG", glGlobal.hbrush, 2, 0, "CB", 17, 1, 1, "", "", 0, 0, 0)
            G.Children.Add(fAddTeamCircle(glProfile.ProfileO.FGL, 3, 0))

            ' Kicker cards go in the field-goal box because G still refers to that box's grid.
            SP2 = New Controls.StackPanel() : SP2.VerticalAlignment = VerticalAlignment.Center : Controls.Grid.SetRowSpan(SP2, 99) : Controls.Grid.SetColumn(SP2, 1) : G.Children.Add(SP2)
            X = Len(glProfile.ProfileO.KThreat) / 4
            For I = 1 To X
                ID = Val(Mid(glProfile.ProfileO.KThreat, 1 + (I - 1) * 4, 4))
                SP2.Children.Add(GetProfilePlayerStack(ID))
            Next

            BD = GetProfileBorder()
            G = New Controls.Grid : BD.Child = G
            SP.Children.Add(BD)
            SetGrid(G, 4, 2, 0, "11")
            AddGridTB(G, "PUNTING", glGlobal.hbrush, 0, 0, "CB", 17, 1, 1, "", "", 0, 0, 0)
            G.Children.Add(fAddTeamCircle(glProfile.ProfileO.Punt, 1, 0))
            ' Punter cards are added to the punting box's grid in the same way.
            SP2 = New Controls.StackPanel : Controls.Grid.SetRowSpan(SP2, 99) : SP2.VerticalAlignment = VerticalAlignment.Center : Controls.Grid.SetColumn(SP2, 1) : G.Children.Add(SP2)
            X = Len(glProfile.ProfileO.PThreat) / 4
            For I = 1 To X
                ID = Val(Mid(glProfile.ProfileO.PThreat, 1 + (I - 1) * 4, 4))
                SP2.Children.Add(GetProfilePlayerStack(ID))
            Next

            BD = GetProfileBorder()
            G = New Controls.Grid : BD.Child = G
            SP.Children.Add(BD)
            SetGrid(G, 4, 2, 0, "11")
            AddGridTB(G, "KICKOFF RETURNS", glGlobal.hbrush, 0, 0, "CB", 17, 1, 1, "", "", 0, 0, 0)
            G.Children.Add(fAddTeamCircle(glProfile.ProfileO.KR, 1, 0))
            AddGridTB(G, "TD THREAT", glGlobal.hbrush, 2, 0, "CB", 17, 1, 1, "", "", 0, 0, 0)
            G.Children.Add(fAddTeamCircle(glProfile.ProfileO.KRT, 3, 0))
            SP2 = New Controls.StackPanel : SP2.VerticalAlignment = VerticalAlignment.Center : Controls.Grid.SetRowSpan(SP2, 99) : Controls.Grid.SetColumn(SP2, 1) : G.Children.Add(SP2)
            X = Len(glProfile.ProfileO.KRThreat) / 4
            For I = 1 To X
                ID = Val(Mid(glProfile.ProfileO.KRThreat, 1 + (I - 1) * 4, 4))
                SP2.Children.Add(GetProfilePlayerStack(ID))
            Next

            BD = GetProfileBorder()
            G = New Controls.Grid : BD.Child = G
            SP.Children.Add(BD)
            SetGrid(G, 4, 2, 0, "11")
            AddGridTB(G, "PUNT RETURNS", glGlobal.hbrush, 0, 0, "CB", 17, 1, 1, "", "", 0, 0, 0)
            G.Children.Add(fAddTeamCircle(glProfile.ProfileO.PR, 1, 0))
            AddGridTB(G, "TD THREAT", glGlobal.hbrush, 2, 0, "CB", 17, 1, 1, "", "", 0, 0, 0)
            G.Children.Add(fAddTeamCircle(glProfile.ProfileO.PRT, 3, 0))

            SP = New Controls.StackPanel : Controls.Grid.SetColumn(SP, 3) : GR.Children.Add(SP)
            ' G still refers to the punt-return grid built just above, so the punt-return cards
            ' land in that box and not in the new column-3 stack.
            SP2 = New Controls.StackPanel : Controls.Grid.SetRowSpan(SP2, 99) : SP2.VerticalAlignment = VerticalAlignment.Center : Controls.Grid.SetColumn(SP2, 1) : G.Children.Add(SP2)
            X = Len(glProfile.ProfileO.PRThreat) / 4
            For I = 1 To X
                ID = Val(Mid(glProfile.ProfileO.PRThreat, 1 + (I - 1) * 4, 4))
                SP2.Children.Add(GetProfilePlayerStack(ID))
            Next

            ' SP is switched to grid column 2, so both defense boxes below stack there.
            SP = New Controls.StackPanel : Controls.Grid.SetColumn(SP, 2) : GR.Children.Add(SP)

            'Defense
            BD = GetProfileBorder()
            G = New Controls.Grid : BD.Child = G
            SP.Children.Add(BD)
            SetGrid(G, 8, 2, 0, "11")
            AddGridTB(G, "RUN DEFENSE", glGlobal.hbrush, 0, 0, "CB", 17, 1, 1, "", "", 0, 0, 0)
            G.Children.Add(fAddTeamCircle(glProfile.ProfileO.RD, 1, 0))
            AddGridTB(G, "PASS DEFENSE", glGlobal.hbrush, 2, 0, "CB", 17, 1, 1, "", "", 0, 0, 0)
            G.Children.Add(fAddTeamCircle(glProfile.ProfileO.PD, 3, 0))
            AddGridTB(G, "SECONDARY", glGlobal.hbrush, 4, 0, "CB", 17, 1, 1, "", "", 0, 0, 0)
            G.Children.Add(fAddTeamCircle(glProfile.ProfileO.LPD, 5, 0))
            AddGridTB(G, "SACK THREAT", glGlobal.hbrush, 6, 0, "CB", 17, 1, 1, "", "", 0, 0, 0)
            G.Children.Add(fAddTeamCircle(glProfile.ProfileO.sD, 7, 0))
            SP2 = New Controls.StackPanel : Controls.Grid.SetRowSpan(SP2, 99) : Controls.Grid.SetColumn(SP2, 1) : SP2.VerticalAlignment = VerticalAlignment.Center : G.Children.Add(SP2)
            X = Len(glProfile.ProfileO.DefThreat) / 4
            For I = 1 To X
                ID = Val(Mid(glProfile.ProfileO.DefThreat, 1 + (I - 1) * 4, 4))
                SP2.Children.Add(GetProfilePlayerStack(ID))
            Next
            ' Run-defense and sack-threat IDs share one stack, in that order.
            X = Len(glProfile.ProfileO.SDThreat) / 4
            For I = 1 To X
                ID = Val(Mid(glProfile.ProfileO.SDThreat, 1 + (I - 1) * 4, 4))
                SP2.Children.Add(GetProfilePlayerStack(ID))
            Next

            BD = GetProfileBorder()
            G = New Controls.Grid : BD.Child = G
            SP.Children.Add(BD)
            SetGrid(G, 8, 2, 0, "11")
            AddGridTB(G, "FORCED FUMBLES", glGlobal.hbrush, 0, 0, "CB", 17, 1, 1, "", "", 0, 0, 0)
            G.Children.Add(fAddTeamCircle(glProfile.ProfileO.DFumble, 1, 0))
            AddGridTB(G, "FUMBLES RECOVERED", glGlobal.hbrush, 2, 0, "CB", 17, 1, 1, "", "", 0, 0, 0)
            G.Children.Add(fAddTeamCircle(glProfile.ProfileO.DFumbleL, 3, 0))
            AddGridTB(G, "INTERCEPTIONS", glGlobal.hbrush, 4, 0, "CB", 17, 1, 1, "", "", 0, 0, 0)
            G.Children.Add(fAddTeamCircle(glProfile.ProfileO.id, 5, 0))

            SP = New Controls.StackPanel : Controls.Grid.SetColumn(SP, 3) : GR.Children.Add(SP)
            ' G is still the forced-fumbles grid, so the interception cards are placed beside
            ' those three turnover ratings, while SP has already moved to column 3.
            Dim SP3 As New Controls.StackPanel : Controls.Grid.SetRowSpan(SP3, 99) : Controls.Grid.SetColumn(SP3, 1) : G.Children.Add(SP3)
            SP3.VerticalAlignment = VerticalAlignment.Center
            Dim X2 As Integer = Len(glProfile.ProfileO.IDThreat) / 4
            For I = 1 To X2
                ID = Val(Mid(glProfile.ProfileO.IDThreat, 1 + (I - 1) * 4, 4))
                SP3.Children.Add(GetProfilePlayerStack(ID))
            Next
            ' The penalties box goes into the column-3 stack created just above.
            BD = GetProfileBorder()
            G = New Controls.Grid : BD.Child = G
            SP.Children.Add(BD)
            SetGrid(G, 4, 2, 0, "11")
            AddGridTB(G, "PENALTIES", glGlobal.hbrush, 0, 0, "CB", 17, 1, 1, "", "", 0, 0, 0)
            G.Children.Add(fAddTeamCircle(glProfile.ProfileO.Pen, 1, 0))
            AddGridTB(G, "CLOSE GAMES", glGlobal.hbrush, 2, 0, "CB", 17, 1, 1, "", "", 0, 0, 0)
            G.Children.Add(fAddTeamCircle(glProfile.ProfileO.CG, 3, 0))
        End With
    End Sub
    ''' <summary>
    ''' Builds one player card: an optional picture above two text lines taken from glUIDDB for the
    ''' same ID.
    ''' </summary>
    Function GetProfilePlayerStack(ByVal ID As Integer) As Controls.StackPanel
        Dim B As New Controls.StackPanel
        ' An empty path skips the picture, but the name lines are still added below.
        Dim Picture As String = fGetPPic(ID, glGlobal.Team)
        Try
            If Picture <> "" Then
                Dim P As New Controls.Image
                Dim BT As System.Windows.Media.Imaging.BitmapImage = New System.Windows.Media.Imaging.BitmapImage()
                BT.BeginInit()
                ' OnLoad reads the whole image into memory during EndInit, so the file is not held
                ' open after loading.
                BT.CacheOption = Media.Imaging.BitmapCacheOption.OnLoad
                BT.UriSource = New System.Uri(Picture)
                BT.EndInit()
                P.Source = BT
                ' Picture height is capped at a tenth of the window's current height, so cards
                ' scale with the window.
                P.MaxHeight = glSeasonW.ActualHeight / 10
                P.Margin = New Thickness(GetThickness(2))
                P.HorizontalAlignment = Windows.HorizontalAlignment.Center
                P.VerticalAlignment = Windows.VerticalAlignment.Top
                B.Children.Add(P)
            End If
        Catch
            MsgBox("Error with picture " + Picture)
        End Try
        ' glUIDDB is indexed directly by the parsed ID, so an ID of 0 from a non-numeric chunk
        ' reads entry 0.
        AddStkTB(B, glUIDDB(ID).cName, 0, "CB", "")
        AddStkTB(B, glUIDDB(ID).sName, 0, "CB", "")
        GetProfilePlayerStack = B
    End Function
    ''' <summary>
    ''' Each c_Preview category array holds four values. Element 0 is the total weight and element 1
    ''' is the sum of value times weight. Element 2 becomes their mean, and element 3 is a rank from
    ''' 1 to 10.
    ''' </summary>
    Function GetTeamProfile() As c_Preview
        Dim X As New c_Preview
        Dim I As Integer
        ' The loop starts at index 1, so entry 0 of glPlayersDB is never counted; the defensive
        ' loop below does the same.
        For I = 1 To glPlayersDB.Count - 1
            With glPlayersDB(I)
                If .Team = glGlobal.Team Then
                    If .QB.IsQB Then
                        ' Quarterbacks are weighted by attempts. For example, 300 attempts at 70
                        ' and 100 at 50 give (21000 + 5000) / 400 = 65.
                        X.QB(0) += .QB.ATTS : X.QB(1) += (.QB.PVBase * .QB.ATTS)
                    End If
                    ' A player with an RB position counts toward running-back rushing and
                    ' receiving; any other player with catches counts toward the receivers
                    ' instead.
                    If .RB.Pos > 0 Then
                        ' In a one-line If, every statement after Then is conditional, so the
                        ' weight and the weighted sum are added together or not at all.
                        If .RB.RPGS = 0 Then X.RBRun(0) += .RB.RPG : X.RBRun(1) += (.RB.PVR * .RB.RPG)
                        If .Rec.CPG > 0 And .Rec.CPGS = 0 Then X.RBPass(0) += .Rec.CPG : X.RBPass(1) += (.RB.PVRec * .Rec.CPG)
                    Else
                        If .Rec.CPG > 0 And .Rec.CPGS = 0 Then X.RecPass(0) += .Rec.CPG : X.RecPass(1) += (.Rec.PV * .Rec.CPG)
                    End If
                    ' The test is on field-goal plus kickoff attempts, but the weight is
                    ' field-goal attempts plus a third of extra-point attempts. For example, 24 FG
                    ' and 45 XP attempts give a weight of 24 + 15 = 39.
                    If (.K.FG_Att + .K.KO_Att) <> 0 Then X.Kicker(0) += (.K.FG_Att + (.K.XP_Att / 3)) : X.Kicker(1) += (.K.PVBase * (.K.FG_Att + (.K.XP_Att / 3)))
                    If .P.P_Att <> 0 Then X.Punter(0) += .P.P_Att : X.Punter(1) += (.P.PVBase * .P.P_Att)
                    If .KR.KR_Att > 0 Then X.KR(0) += .KR.KR_Att : X.KR(1) += (.KR.PVBase * .KR.KR_Att)
                    If .PR.PR_Att > 0 Then X.PR(0) += .PR.PR_Att : X.PR(1) += (.PR.PVBase * .PR.PR_Att)
                End If
            End With
        Next
        For I = 1 To glDefDB.Count - 1
            With glDefDB(I)
                If .Team = glGlobal.Team Then
                    ' Linemen add 1 to the count and their PVO to the sum, so the line's value is
                    ' a plain average, not a weighted one.
                    If .Def.OffPos > 0 And .Def.KeyOff And (.Def.KeyPos(1) <> 0 Or .Def.KeyPos(2) <> 0) Then X.OL(0) += 1 : X.OL(1) += .Def.PVO
                    If .Def.DefPos > 0 And .Def.KeyDef Then
                        Dim Good As Boolean = False
                        ' A defender qualifies when any of KeyPos(3), KeyPos(4) or KeyPos(6) is
                        ' positive; the checks stop at the first one that is.
                        If .Def.KeyPos(3) > 0 Then
                            Good = True
                        ElseIf .Def.KeyPos(4) > 0 Then
                            Good = True
                        ElseIf .Def.KeyPos(6) > 0 Then
                            Good = True
                        End If
                        If Good Then
                            ' DefPos 15 to 17 counts as DL, 18 to 20 as LB, and 21 to 27 as DB.
                            ' Any other DefPos is skipped even when Good is set.
                            Select Case .Def.DefPos
                                Case 15 To 17 : X.DL(0) += 1 : X.DL(1) += .Def.PVD
                                Case 18 To 20 : X.LB(0) += 1 : X.LB(1) += .Def.PVD
                                Case 21 To 27 : X.DB(0) += 1 : X.DB(1) += .Def.PVD
                            End Select
                        End If
                    End If
                End If
            End With
        Next

        Dim IRank As Integer
        ' Categories with no weight keep elements 2 and 3 as c_Preview set them, which also avoids
        ' a division by zero.
        If X.QB(0) > 0 Then
            X.QB(2) = X.QB(1) / X.QB(0) : X.QB(3) = 1
            For IRank = 1 To 9
                ' The first threshold row that the mean exceeds sets the rank to 11 - IRank.
                ' Exceeding row 1 gives 10, first exceeding row 4 gives 7, and exceeding none
                ' leaves 1. Each category reads its own table column, from 1 to 12.
                If X.QB(2) > glTables.Profile(IRank, 1) Then X.QB(3) = 11 - IRank : Exit For
            Next
        End If
        If X.RBRun(0) > 0 Then
            X.RBRun(2) = X.RBRun(1) / X.RBRun(0) : X.RBRun(3) = 1
            For IRank = 1 To 9
                If X.RBRun(2) > glTables.Profile(IRank, 2) Then X.RBRun(3) = 11 - IRank : Exit For
            Next
        End If
        If X.RBPass(0) > 0 Then
            X.RBPass(2) = X.RBPass(1) / X.RBPass(0) : X.RBPass(3) = 1
            For IRank = 1 To 9
                If X.RBPass(2) > glTables.Profile(IRank, 3) Then X.RBPass(3) = 11 - IRank : Exit For
            Next
        End If
        If X.RecPass(0) > 0 Then
            X.RecPass(2) = X.RecPass(1) / X.RecPass(0) : X.RecPass(3) = 1
            For IRank = 1 To 9
                If X.RecPass(2) > glTables.Profile(IRank, 4) Then X.RecPass(3) = 11 - IRank : Exit For
            Next
        End If
        If X.Kicker(0) > 0 Then
            X.Kicker(2) = X.Kicker(1) / X.Kicker(0) : X.Kicker(3) = 1
            For IRank = 1 To 9
                If X.Kicker(2) > glTables.Profile(IRank, 5) Then X.Kicker(3) = 11 - IRank : Exit For
            Next
        End If
        If X.Punter(0) > 0 Then
            X.Punter(2) = X.Punter(1) / X.Punter(0) : X.Punter(3) = 1
            For IRank = 1 To 9
                If X.Punter(2) > glTables.Profile(IRank, 6) Then X.Punter(3) = 11 - IRank : Exit For
            Next
        End If
        If X.KR(0) > 0 Then
            X.KR(2) = X.KR(1) / X.KR(0) : X.KR(3) = 1
            For IRank = 1 To 9
                If X.KR(2) > glTables.Profile(IRank, 7) Then X.KR(3) = 11 - IRank : Exit For
            Next
        End If
        If X.PR(0) > 0 Then
            X.PR(2) = X.PR(1) / X.PR(0) : X.PR(3) = 1
            For IRank = 1 To 9
                If X.PR(2) > glTables.Profile(IRank, 8) Then X.PR(3) = 11 - IRank : Exit For
            Next
        End If
        If X.OL(0) > 0 Then
            X.OL(2) = X.OL(1) / X.OL(0) : X.OL(3) = 1
            For IRank = 1 To 9
                If X.OL(2) > glTables.Profile(IRank, 9) Then X.OL(3) = 11 - IRank : Exit For
            Next
        End If
        If X.DL(0) > 0 Then
            X.DL(2) = X.DL(1) / X.DL(0) : X.DL(3) = 1
            For IRank = 1 To 9
                If X.DL(2) > glTables.Profile(IRank, 10) Then X.DL(3) = 11 - IRank : Exit For
            Next
        End If
        If X.LB(0) > 0 Then
            X.LB(2) = X.LB(1) / X.LB(0) : X.LB(3) = 1
            For IRank = 1 To 9
                If X.LB(2) > glTables.Profile(IRank, 11) Then X.LB(3) = 11 - IRank : Exit For
            Next
        End If
        If X.DB(0) > 0 Then
            X.DB(2) = X.DB(1) / X.DB(0) : X.DB(3) = 1
            For IRank = 1 To 9
                If X.DB(2) > glTables.Profile(IRank, 12) Then X.DB(3) = 11 - IRank : Exit For
            Next
        End If

        GetTeamProfile = X
    End Function
    ''' <summary>
    ''' Returns a bordered badge placed at iRow and iCol of the caller's grid; the caller must add
    ''' it to that grid's Children.
    ''' </summary>
    Function fAddTeamCircle(ByVal iPV As Integer, ByVal iRow As Integer, ByVal iCol As Integer) As Controls.Border
        Dim BD As New Controls.Border
        Controls.Grid.SetRow(BD, iRow)
        Controls.Grid.SetColumn(BD, iCol)
        Dim TB As New Controls.TextBlock
        With BD
            ' The corner radius is fixed at 18, while height and width track a twentieth of the
            ' window height, so the badge is fully round only near a 36-pixel size.
            .CornerRadius = New CornerRadius(18)
            .Height = glSeasonW.ActualHeight / 20
            .Width = .Height
            .BorderThickness = New Thickness(GetThickness(4))
            .BorderBrush = New SolidColorBrush(glSkin.Fore)
            ' Ratings of 1 to 2 are red and 3 to 5 use Back_D. Every other value, including 0,
            ' negatives and anything above 5, is green.
            Select Case iPV
                Case 1 To 2 : .Background = New SolidColorBrush(glSkin.Red)
                Case 3 To 5 : .Background = New SolidColorBrush(glSkin.Back_D)
                Case Else : .Background = New SolidColorBrush(glSkin.Green)
            End Select
            .Child = TB
        End With
        With TB
            ' All three cases set the same foreground, so text color does not depend on the
            ' rating.
            Select Case iPV
                Case 1 To 2 : .Foreground = New SolidColorBrush(glSkin.Fore)
                Case 3 To 5 : .Foreground = New SolidColorBrush(glSkin.Fore)
                Case Else : .Foreground = New SolidColorBrush(glSkin.Fore)
            End Select
            .TextAlignment = TextAlignment.Center
            .HorizontalAlignment = HorizontalAlignment.Center
            .VerticalAlignment = VerticalAlignment.Center
            .FontSize = GetFontSize(24, False)
            .FontWeight = FontWeights.Bold
            ' An empty format string gives the plain integer text, for example 7 becomes "7".
            .Text = Format(iPV, "")
        End With
        fAddTeamCircle = BD
    End Function
End Module
