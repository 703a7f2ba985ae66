' Builds the season window's draft review panel, showing draft picks three rounds at a time with a
' button for each group of rounds. DisplayDraftReview finds the last round with GetMaxRound,
' places every drafted player and defence entry by pick and round, and draws one bordered grid per
' round in the range held in mStart and mStop. Draft_Review_View changes that range from a
' button's Tag and redraws, while Draft_Review_CLose resets it so the next display starts again at
' rounds 1 to 3.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Module Draft_Review

    ''' <summary>
    ''' Inclusive range of rounds shown; 0 means unset and is replaced with 1 to 3 on display.
    ''' </summary>
    Private mStart As Integer = 0
    Private mStop As Integer = 0
    ''' <summary>
    ''' Highest draft round found by the last display, used to clamp the range.
    ''' </summary>
    Private mRound As Integer
    ''' <summary>
    ''' Header panel holding the Close button, kept so the next display can remove it before adding
    ''' a new one, avoiding duplicate buttons.
    ''' </summary>
    Private mCloseSP As StackPanel
    ''' <summary>
    ''' Scans both global tables from index 1 and returns the largest DraftRound, or 0 when nothing
    ''' has a positive round.
    ''' </summary>
    Function GetMaxRound() As Integer

        Dim Rounds As Integer = 0
        For i As Integer = 1 To glPlayersDB.Count - 1
            Dim Player As c_PlayersDB = glPlayersDB(i)
            If Player.DraftRound > Rounds Then Rounds = Player.DraftRound
            Player = Nothing
        Next
        For i As Integer = 1 To glDefDB.Count - 1
            Dim Def As c_PlayersDefDB = glDefDB(i)
            If Def.DraftRound > Rounds Then Rounds = Def.DraftRound
            Def = Nothing
        Next

        GetMaxRound = Rounds

    End Function

    Sub DisplayDraftReview()

        Dim TL As New Point
        TL.X = 0 : TL.Y = 0
        Dim BR As New Point
        BR.X = 1 : BR.Y = 0

        If mStart = 0 Then mStart = 1
        If mStop = 0 Then mStop = 3
        mRound = GetMaxRound()

        If mStop > mRound Then mStop = mRound

        glSeasonW.lblDraftReviewName.Content = glGlobal.Year & " Draft Review"

        SetHeader(glSeasonW.bdrDraftReview, True, glSeasonW.imgDraftReviewLogo)
        glSeasonW.imgDraftReviewLogo.Tag = "180207"
        glSeasonW.imgDraftReviewLogo.Cursor = Cursors.Hand
        If mCloseSP IsNot Nothing Then glSeasonW.g_DraftReview_Header.Children.Remove(mCloseSP)
        Dim SP As New StackPanel
        mCloseSP = SP
        Grid.SetColumn(SP, 2)
        ' The Close button is only offered while drafting is in progress.
        If glGlobal.Drafting Then
            SP.Orientation = Orientation.Horizontal
            SP.HorizontalAlignment = Windows.HorizontalAlignment.Center
            glSeasonW.g_DraftReview_Header.Children.Add(SP)
            SP.Children.Add(AddButton("Close", "0", 92, 0, 0, True, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 20), 1, False, False, False, False, 1, ""))
        End If

        ' Dr is indexed by draft pick, round and slot: slot 0 holds the table index, negated for a
        ' defence entry, and slot 1 the drafting team. Pick numbers must lie from 0 to the team
        ' count less one; a later entry with the same pick and round overwrites an earlier one,
        ' defence entries after players.
        Dim Dr(0, 0, 0) As Integer
        ReDim Dr(glTeamDB.Count - 1, mRound, 1)
        For j As Integer = 1 To glPlayersDB.Count - 1
            Dim Player As c_PlayersDB = glPlayersDB(j)
            If Player.Team > 0 Then
                Dr(Player.DraftPick, Player.DraftRound, 0) = j
                Dr(Player.DraftPick, Player.DraftRound, 1) = Player.Team
            End If
            Player = Nothing
        Next

        For j As Integer = 1 To glDefDB.Count - 1
            Dim Def As c_PlayersDefDB = glDefDB(j)
            If Def.Team > 0 Then
                Dr(Def.DraftPick, Def.DraftRound, 0) = -j
                Dr(Def.DraftPick, Def.DraftRound, 1) = Def.Team
            End If
            Def = Nothing
        Next


        glSeasonW.w_DraftReview.Children.Clear()

        Dim P_ As New WrapPanel
        P_.HorizontalAlignment = HorizontalAlignment.Left

        P_.Orientation = Orientation.Horizontal
        P_.Width = glSeasonW.ActualWidth * 0.9

        Dim RoundMax As Integer = 0
        ' One button per group of three rounds: with mRound = 7, Int(6 / 3) + 1 gives 3 buttons
        ' labelled 1-3, 4-6 and 7-7, tagged 1 to 3. With mRound = 0, Int(-1 / 3) is -1, so no
        ' buttons are made.
        RoundMax += Int((mRound - 1) / 3) + 1
        For i As Integer = 1 To RoundMax
            Dim First As Integer = 1 + (i - 1) * 3
            Dim last As Integer = First + 2
            If last > mRound Then last = mRound
            P_.Children.Add(AddButton(" " & Format(First) & "-" & Format(last) & " ", Format(i), 93, 0, 0, True, False, False, False, 1, 0, 0, 1, False, False, False, False, 1, ""))
        Next
        glSeasonW.w_DraftReview.Children.Add(P_)

        ' Rounds are drawn in order; picks with no entry are skipped, so each grid lists only
        ' filled picks, in pick order.
        For Round As Integer = mStart To mStop

            Dim bdr As New Border
            bdr.VerticalAlignment = VerticalAlignment.Top
            bdr.Margin = New Thickness(GetThickness(2))
            bdr.Background = New SolidColorBrush(glSkin.Back_D)
            bdr.Background.Opacity = 0.75
            bdr.BorderBrush = glGlobal.fBrush
            bdr.BorderThickness = New Thickness(GetThickness(1))

            Dim G As New Grid
            G.VerticalAlignment = VerticalAlignment.Top

            SetGrid(G, 1, 5, glSeasonW.ActualHeight / 35, "11512")
            ' Columns hold team, draft year, name, PV and position, with widths in eighths of the
            ' window width divided by 3.5.
            G.ColumnDefinitions(0).Width = New GridLength(glSeasonW.ActualWidth / 3.5 * 1 / 8)
            G.ColumnDefinitions(1).Width = New GridLength(glSeasonW.ActualWidth / 3.5 * 1 / 8)
            G.ColumnDefinitions(2).Width = New GridLength(glSeasonW.ActualWidth / 3.5 * 3 / 8)
            G.ColumnDefinitions(3).Width = New GridLength(glSeasonW.ActualWidth / 3.5 * 1 / 8)
            G.ColumnDefinitions(4).Width = New GridLength(glSeasonW.ActualWidth / 3.5 * 3 / 8)
            G.Margin = New Thickness(GetThickness(2))
            bdr.Child = G
            G.MaxWidth = glSeasonW.ActualWidth / 3.2

            AddGridTB(G, "Round " & Format(Round), glGlobal.hbrush, 0, 0, "LB", 16, 1, 5, "", "", 0, 0, 0)

            For i As Integer = 1 To glTeamDB.Count - 1
                If Dr(i, Round, 0) = 0 Then Continue For
                G.RowDefinitions.Add(New RowDefinition)
                Dim r As Integer = G.RowDefinitions.Count - 1
                AddGridTB(G, fGetYearNameS(Dr(i, Round, 1)), glGlobal.fBrush, r, 0, "L", 16, 1, 1, "", "", 0, 0, 0)
                ' The sign of the stored index chooses the table: positive reads the player table,
                ' negative the defence table after negating back, while fGetPlayerPos receives the
                ' signed value unchanged.
                If Dr(i, Round, 0) > 0 Then
                    Dim Player As c_PlayersDB = glPlayersDB(Dr(i, Round, 0))
                    AddGridTB(G, Format(Player.DraftYear), glGlobal.fBrush, r, 1, "C", 16, 1, 1, "", "", 0, 0, 0)
                    AddGridTB(G, Player.cName & " " & Player.sName, glGlobal.fBrush, r, 2, "L", 16, 1, 1, "", "", 0, 0, 0)
                    AddGridTB(G, Format(Player.PV), glGlobal.fBrush, r, 3, "RB", 16, 1, 1, "", "", 0, 0, 0)
                    AddGridTB(G, "  " & fGetPlayerPos(Dr(i, Round, 0)), glGlobal.fBrush, r, 4, "L", 16, 1, 1, "", "", 0, 0, 0)
                    Player = Nothing
                End If
                If Dr(i, Round, 0) < 0 Then
                    Dim Def As c_PlayersDefDB = glDefDB(-Dr(i, Round, 0))
                    AddGridTB(G, Format(Def.DraftYear), glGlobal.fBrush, r, 1, "C", 16, 1, 1, "", "", 0, 0, 0)
                    AddGridTB(G, Def.cName & " " & Def.sName, glGlobal.fBrush, r, 2, "L", 16, 1, 1, "", "", 0, 0, 0)
                    AddGridTB(G, Format(Def.PV), glGlobal.fBrush, r, 3, "RB", 16, 1, 1, "", "", 0, 0, 0)
                    AddGridTB(G, "  " & fGetPlayerPos(Dr(i, Round, 0)), glGlobal.fBrush, r, 4, "L", 16, 1, 1, "", "", 0, 0, 0)
                    Def = Nothing
                End If
            Next
            glSeasonW.w_DraftReview.Children.Add(bdr)
        Next
        HideShow(16)
    End Sub
    Sub Draft_Review_View(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)

        ' Button tag a selects rounds from 1 + (a - 1) * 3, so tag 3 gives 7 to 9, clamped first
        ' to the last round of the previous display; DisplayDraftReview then recomputes and clamps
        ' again.
        Dim a As Integer = Val(CType(sender, FrameworkElement).Tag)
        mStart = 1 + (a - 1) * 3
        mStop = mStart + 2
        If mStop > mRound Then mStop = mRound

        DisplayDraftReview()
        If Not glGlobal.Drafting Then
            glSeasonW.dp_menu.Visibility = Visibility.Visible
        End If

    End Sub
    ''' <summary>
    ''' Zeroing the range makes the next display start again at rounds 1 to 3.
    ''' </summary>
    Sub Draft_Review_CLose()
        mStart = 0
        mStop = 0
        HideShow(14)
    End Sub
End Module
