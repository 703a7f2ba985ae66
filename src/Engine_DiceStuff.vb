' Decides the dice values for each play and keeps a per-play record of them for display. RollDice
' and RollDiceH either draw random values or, when the user has asked to type dice in an offline,
' non-autoplay game, open a modal entry dialog through InputDice. DiceInput_Click checks the typed
' values and closes that dialog. ShowDice then copies the current values into the game's PlayDice
' list, with extra entries for some play titles. A second dialog, built by Scenario_Click and
' applied by Scenario_OK, lets the user overwrite quarter, clock, down, distance, yard line,
' possession, scores and timeouts.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Module Engine_DiceStuff
    ''' <summary>
    ''' Shared by the dialog builders and their handlers, so a handler can close or read the window
    ''' that is open now. Each builder replaces it with a fresh window.
    ''' </summary>
    Dim msg As New w_message
    ''' <summary>
    ''' Slots 1 to 3 are used and slot 0 is never filled. The entry dialog fills them, and
    ''' DiceInput_Click reads them after the user confirms.
    ''' </summary>
    Dim mDice(3) As TextBox
    ''' <summary>
    ''' The possession chosen in the scenario dialog. Scenario_Click seeds it, ScenarioPoss_Checked
    ''' changes it, and Scenario_OK writes it to the game.
    ''' </summary>
    Dim mPoss As Integer = 0

    ''' <summary>
    ''' Sets Dice(1) to 3 for a normal play, either from random draws or from the entry dialog.
    ''' </summary>
    Sub RollDice()

        With glGame(glGlobal.RTSGame)

        ' Manual entry needs all three conditions: the user option is on, the game is not on
        ' autoplay, and there is no internet connection. Otherwise the values are random.
        If glUserOpt.InputDice = True And .AutoPlay = False And glInternet.Connected = False Then
            InputDice(False)
        Else
            IRN("Dice1") : .Dice(1) = Library_AllProjects.fRand(100, 1) '1-100
            IRN("Dice2") : .Dice(2) = Library_AllProjects.fRand(10, 1) - 1 '0-9
            IRN("Dice3") : .Dice(3) = Library_AllProjects.fRand(10, 1) - 1 '0-9
        End If
        End With

    End Sub

    ''' <summary>
    ''' Single-value variant that only sets DiceH, drawn or entered in the range 1 to 100.
    ''' </summary>
    Sub RollDiceH()

        With glGame(glGlobal.RTSGame)
        If glUserOpt.InputDice = True And .AutoPlay = False And glInternet.Connected = False Then
            InputDice(True)
        Else
            IRN("DiceH") : .DiceH = Library_AllProjects.fRand(100, 1) '1-100
        End If
        End With


    End Sub

    ''' <summary>
    ''' Appends entries to PlayDice that describe the current dice under the title sText, plus
    ''' follow-up entries for some titles.
    ''' </summary>
    Sub ShowDice(ByVal sText As String, Optional ByVal H As Boolean = False)

        With glGame(glGlobal.RTSGame)
        ' When the current play-by-play entry is flagged UP, only the four display lines are set.
        ' Nothing is added to PlayDice.
        If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).UP = True Then
            glGlobal.DiceLines(1) = ""
            glGlobal.DiceLines(2) = ""
            glGlobal.DiceLines(3) = ""
            glGlobal.DiceLines(4) = "UNUSUAL PLAY"
            Exit Sub
        End If
        ' Records DiceH alone and sets the other three slots to -1. None of the title-specific
        ' extras below apply on this path.
        If H = True Then
            .PlayDice.Add(New c_Dice)
            .PlayDice(.PlayDice.Count - 1).Dice1 = .DiceH
            .PlayDice(.PlayDice.Count - 1).Dice2 = -1
            .PlayDice(.PlayDice.Count - 1).Dice3 = -1
            .PlayDice(.PlayDice.Count - 1).Dice4 = -1
            .PlayDice(.PlayDice.Count - 1).Title = sText

            Exit Sub
        End If

        .PlayDice.Add(New c_Dice)
        .PlayDice(.PlayDice.Count - 1).Dice1 = .Dice(1)
        .PlayDice(.PlayDice.Count - 1).Dice2 = .Dice(2)
        .PlayDice(.PlayDice.Count - 1).Dice3 = .Dice(3)
        .PlayDice(.PlayDice.Count - 1).Dice4 = -1
        .PlayDice(.PlayDice.Count - 1).Title = sText

        ' A Pass gets a second entry titled Hur that combines two values. For example, Dice(2) = 7
        ' with RKDice = 3 gives 7 * 10 + 3 = 73.
        If sText = "Pass" Then
            .PlayDice.Add(New c_Dice)
            .PlayDice(.PlayDice.Count - 1).Dice1 = Format((.Dice(2) * 10) + .Play.RKDice, "")


            .PlayDice(.PlayDice.Count - 1).Dice2 = -1
            .PlayDice(.PlayDice.Count - 1).Dice3 = -1
            .PlayDice(.PlayDice.Count - 1).Dice4 = -1
            .PlayDice(.PlayDice.Count - 1).Title = "Hur"
        End If

        ' For these titles the entry just added keeps only Dice1.
        If sText = "PRDef" Or sText = "KRDef" Then
            .PlayDice(.PlayDice.Count - 1).Dice2 = -1
            .PlayDice(.PlayDice.Count - 1).Dice3 = -1
            .PlayDice(.PlayDice.Count - 1).Dice4 = -1
        End If

        ' These titles get a second entry, titled Key, that holds RKDice.
        If sText = "Run" Or sText = "QBRun" Or sText = "SY" Then
            .PlayDice.Add(New c_Dice)
            .PlayDice(.PlayDice.Count - 1).Dice1 = .Play.RKDice
            .PlayDice(.PlayDice.Count - 1).Dice2 = -1
            .PlayDice(.PlayDice.Count - 1).Dice3 = -1
            .PlayDice(.PlayDice.Count - 1).Dice4 = -1
            .PlayDice(.PlayDice.Count - 1).Title = "Key"
        End If

        ' Titles starting with Fake FG match none of the blocks above, so the last entry is still
        ' the main one. Its fourth slot receives RKDice.
        If Left(sText, 7) = "Fake FG" Then .PlayDice(.PlayDice.Count - 1).Dice4 = .Play.RKDice

        End With

    End Sub

    ''' <summary>
    ''' Builds the modal dice-entry window over glSeasonW: a title row, a row of text boxes and a
    ''' Confirm button. It blocks until the window closes.
    ''' </summary>
    Sub InputDice(ByVal H As Boolean)

        msg = New w_message

        With msg
            .Owner = glSeasonW
            .Height = glSeasonW.ActualHeight / 8
            .Width = glSeasonW.ActualWidth / 8
            .Left = (glSeasonW.ActualWidth / 2) - (.Width / 2)
            .Top = (glSeasonW.ActualHeight / 2) - (.Height / 2)

            Dim GridMain As New Grid
            .bdr_message.Child = GridMain
            .bdr_message.BorderThickness = New Thickness(5)
            .bdr_message.BorderBrush = New SolidColorBrush(glSkin.Back_L)
            .bdr_message.CornerRadius = New CornerRadius(GetThickness(5))
            .bdr_message.Background = GetSkinBrushTBL()
            .Background = Brushes.Transparent
            SetGrid(GridMain, 3, 3, 0.0!, "111")
            GridMain.RowDefinitions(1).Height = New GridLength(glSeasonW.ActualHeight / 25)


            AddGridTB(GridMain, glGlobal.RollDiceTitle, New SolidColorBrush(glSkin.High), 0, 0, "CB", 16, , 4)


            Dim stkDice As New StackPanel
            stkDice.Orientation = Orientation.Horizontal
            stkDice.HorizontalAlignment = HorizontalAlignment.Center
            Grid.SetRow(stkDice, 1)
            Grid.SetColumnSpan(stkDice, 3)
            GridMain.Children.Add(stkDice)

            Dim i As Integer
            ' The path with one box tags that box H, and DiceInput_Click reads the tag to decide
            ' which values to read and check. The path with three boxes leaves the tag empty.
            If H = True Then
                mDice(1) = New TextBox
                mDice(1).MinWidth = glSeasonW.ActualWidth / 50
                mDice(1).Margin = New Thickness(GetThickness(5))
                mDice(1).FontSize = GetFontSize(16)
                mDice(1).Tag = "H"
                stkDice.Children.Add(mDice(1))


            Else
                For i = 1 To 3
                    mDice(i) = New TextBox
                    mDice(i).MinWidth = glSeasonW.ActualWidth / 50
                    mDice(i).Tag = ""
                    mDice(i).FontSize = GetFontSize(16)
                    mDice(i).Margin = New Thickness(GetThickness(5))
                    stkDice.Children.Add(mDice(i))
                Next
            End If

            stkDice = New StackPanel
            stkDice.Orientation = Orientation.Horizontal
            stkDice.HorizontalAlignment = HorizontalAlignment.Center
            Grid.SetRow(stkDice, 2)
            Grid.SetColumnSpan(stkDice, 3)
            GridMain.Children.Add(stkDice)


            stkDice.Children.Add(AddButton("Confirm", 4, 4, 0, 0, True, False, False, False, 1, 0, (glSeasonW.ActualWidth / 30)))

        End With

        ' Returns only after msg is closed, which DiceInput_Click does once the input is valid.
        msg.ShowDialog()

    End Sub

    ''' <summary>
    ''' Reads the typed values with Val, so text that is not a number becomes 0. Any value out of
    ''' range returns before Close, which leaves the dialog open so the user can retype.
    ''' </summary>
    Sub DiceInput_Click()

        With glGame(glGlobal.RTSGame)
        If mDice(1).Tag = "H" Then
            .DiceH = Val(mDice(1).Text)
            ' DiceH must be in the range 1 to 100.
            If .DiceH < 1 Or .DiceH > 100 Then Exit Sub
        Else
            .Dice(1) = Val(mDice(1).Text)
            .Dice(2) = Val(mDice(2).Text)
            .Dice(3) = Val(mDice(3).Text)
            ' Dice(1) must be in the range 1 to 100, and Dice(2) and Dice(3) must each be in the
            ' range 0 to 9.
            If .Dice(1) < 1 Or .Dice(1) > 100 Then Exit Sub
            If .Dice(2) < 0 Or .Dice(2) > 9 Then Exit Sub
            If .Dice(3) < 0 Or .Dice(3) > 9 Then Exit Sub
        End If

        End With

        msg.Close()


    End Sub

    ''' <summary>
    ''' Builds the modal scenario window. Each editable value goes in a text box whose Tag tells
    ''' Scenario_OK where to write it back.
    ''' </summary>
    Sub Scenario_Click()

        msg = New w_message


        With msg
            Dim h As Double = glSeasonW.ActualHeight / 25
            Dim m As Double = h * 6.2
            Dim w As Double = glSeasonW.ActualWidth / 2

            .Owner = glSeasonW
            .Height = m
            .Width = w

            Dim GridMain As New Grid
            .bdr_message.Child = GridMain
            .bdr_message.BorderThickness = New Thickness(5)
            .bdr_message.BorderBrush = New SolidColorBrush(glSkin.Back_L)
            .bdr_message.CornerRadius = New CornerRadius(GetThickness(5))
            .bdr_message.Background = GetSkinBrushTBL()
            .Background = Brushes.Transparent
            ' The grid has 6 rows and 7 columns, and column 4 gets a weight of 3.
            SetGrid(GridMain, 6, 7, glSeasonW.ActualHeight / 25, "1111311")


            AddGridTB(GridMain, "Scenario Builder", New SolidColorBrush(glSkin.High), 0, 0, "CB", 16, , 99)


            Dim stkDice As New StackPanel
            Dim boxwidth As Integer = CInt(glSeasonW.ActualWidth / 40)



            AddGridTB(GridMain, "Qtr", glGlobal.fBrush, 1, 0, "L")
            AddGridTB(GridMain, "Sec", glGlobal.fBrush, 2, 0, "L")
            AddGridTB(GridMain, "Down", glGlobal.fBrush, 1, 2, "L")
            AddGridTB(GridMain, "To Go", glGlobal.fBrush, 2, 2, "L")
            AddGridTB(GridMain, "YL", glGlobal.fBrush, 3, 2, "L")

            AddGridTextBox(GridMain, Format(glGA(glGlobal.RTSGame).Quarter, ""), boxwidth, False, 1, 1, , , "QTR")
            AddGridTextBox(GridMain, Format(glGame(glGlobal.RTSGame).Seconds, ""), boxwidth, False, 2, 1, , , "SEC")
            AddGridTextBox(GridMain, Format(glGame(glGlobal.RTSGame).Down, ""), boxwidth, False, 1, 3, , , "DOWN")
            AddGridTextBox(GridMain, Format(glGame(glGlobal.RTSGame).ToGo, ""), boxwidth, False, 2, 3, , , "TOGO")
            AddGridTextBox(GridMain, Format(glGame(glGlobal.RTSGame).YardLine, ""), boxwidth, False, 3, 3, , , "YL")

            AddGridTB(GridMain, "Possession", glGlobal.fBrush, 1, 4, "L")
            AddGridTB(GridMain, "Score", glGlobal.fBrush, 1, 5, "L")
            AddGridTB(GridMain, "T/O", glGlobal.fBrush, 1, 6, "L")


            ' Seeded here because IsChecked is set before the handler is attached, so the initial
            ' check never reaches ScenarioPoss_Checked.
            mPoss = glGame(glGlobal.RTSGame).Poss

            ' One loop pass per team, for index 0 and index 1. Each pass adds a possession radio
            ' button, a score box and a timeout box in row i + 2.
            For i As Integer = 0 To 1

                Dim rbChoice As RadioButton = GetOptionsRadioButton(fGetYearName(glGame(glGlobal.RTSGame).Teams(i).ID))
                ' The team index is kept as text, and ScenarioPoss_Checked parses it back with
                ' Val.
                rbChoice.Tag = Format(i, "")
                rbChoice.GroupName = "ScenarioPossession"
                rbChoice.IsChecked = (glGame(glGlobal.RTSGame).Poss = i)
                AddHandler rbChoice.Checked, AddressOf ScenarioPoss_Checked
                Grid.SetRow(rbChoice, i + 2)
                Grid.SetColumn(rbChoice, 4)
                GridMain.Children.Add(rbChoice)

                ' Only column 0 of Pts is shown and edited. The tag ends in the team digit, for
                ' example PTS1 for team 1.
                AddGridTextBox(GridMain, Format(glGA(glGlobal.RTSGame).Pts(0, i), ""), boxwidth, False, i + 2, 5, , , "PTS" & Format(i, ""))
                AddGridTextBox(GridMain, Format(glGame(glGlobal.RTSGame).TimeOuts(i), ""), boxwidth, False, i + 2, 6, , , "TO" & Format(i, ""))

            Next

            stkDice.Orientation = Orientation.Horizontal
            stkDice.HorizontalAlignment = HorizontalAlignment.Center
            Grid.SetRow(stkDice, 5)
            Grid.SetColumnSpan(stkDice, 99)
            GridMain.Children.Add(stkDice)

            stkDice.Children.Add(AddButton("Confirm", "OK", 11, 0, 0, True, False, False, False, 1, 0, (glSeasonW.ActualWidth / 25)))
            stkDice.Children.Add(AddButton("Cancel", "NO", 11, 0, 0, True, False, False, False, 1, 0, (glSeasonW.ActualWidth / 25)))

        End With

        msg.ShowDialog()

    End Sub

    ''' <summary>
    ''' Reads the team index from the checked button's Tag into mPoss. The game itself is only
    ''' updated if Scenario_OK runs later.
    ''' </summary>
    Public Sub ScenarioPoss_Checked(ByVal sender As Object, ByVal e As RoutedEventArgs)

        Dim rb As FrameworkElement = CType(e.Source, FrameworkElement)
        Dim h As Object = rb.Tag
        mPoss = Val(h)

    End Sub

    ''' <summary>
    ''' A sender tagged NO closes the window without applying anything. Any other sender applies all
    ''' the edited values.
    ''' </summary>
    Sub Scenario_OK(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim h As Object = CType(sender, FrameworkElement).Tag

        If h = "NO" Then msg.Close() : Exit Sub

        Dim g As Grid = msg.bdr_message.Child

        With glGame(glGlobal.RTSGame)
        .Poss = mPoss


        Dim i As Integer
        ' Only direct TextBox children of the grid are examined. The tag on each box chooses the
        ' field that its Val-parsed text overwrites.
        For i = 0 To g.Children.Count - 1
            If g.Children(i).GetType.FullName = GetType(TextBox).FullName Then
                Dim tb As TextBox = CType(g.Children(i), TextBox)
                Select Case tb.Tag
                    ' The quarter goes both to the game summary and to ActualQuarters.
                    Case "QTR" : glGA(glGlobal.RTSGame).Quarter = Val(tb.Text) : .ActualQuarters = Val(tb.Text)
                    Case "SEC" : .Seconds = Val(tb.Text)
                    Case "DOWN" : .Down = Val(tb.Text)
                    Case "TOGO" : .ToGo = Val(tb.Text)
                    Case "YL" : .YardLine = Val(tb.Text)
                End Select

                ' The last character of the tag picks the team index. For example, PTS0 writes
                ' Pts(0, 0).
                If Left(tb.Tag, 3) = "PTS" Then
                    glGA(glGlobal.RTSGame).Pts(0, Val(Right(tb.Tag, 1))) = Val(tb.Text)
                End If

                If Left(tb.Tag, 2) = "TO" Then
                    .TimeOuts(Val(Right(tb.Tag, 1))) = Val(tb.Text)
                End If
            End If
        Next

        With glGame(glGlobal.RTSGame)
            .ClockWatch(0) = False
            .ClockWatch(1) = False
            ' Both ClockWatch flags are reset, then set again when 240 seconds or fewer remain in
            ' an even quarter, or in quarter 5 outside the playoffs. For example, Quarter 2 with
            ' 200 seconds left sets both flags, while Quarter 3 with 200 seconds left sets
            ' neither.
            If .Seconds <= 240 And (glGA(glGlobal.RTSGame).Quarter Mod 2 = 0 Or (glGA(glGlobal.RTSGame).Quarter = 5 And glSeasonOpt.Playoff = False)) Then
                .ClockWatch(0) = True
                .ClockWatch(1) = True
            End If
        End With

        End With

        msg.Close()
        ' Runs after the window has closed and the new values are in place.
        FallThrough()

    End Sub

End Module
