' Builds and runs a modal dialog where the user enters team counts for up to 16 conferences of 4
' divisions each, then turns those counts into the season skeleton. ShowFreeFormat fills the
' module-level grid of text boxes and hides the Continue button; each text change reruns
' CheckFFSave, which shows Continue only while the counts are valid. The check boxes flip
' season-creation flags through EditFF_Click. Free_Format_Click closes the dialog and, for
' Continue, first calls SetSkeletonFF to build conference, division and team records from the same
' text boxes before moving on to season creation.
Imports System.Windows
Imports System.Windows.Controls

Module Create_Display_FreeFormat
    ''' <summary>
    ''' Kept at module level so Free_Format_Click can close the same dialog that ShowFreeFormat
    ''' opened.
    ''' </summary>
    Dim msg As New w_message
    ''' <summary>
    ''' Slots 1 to 64 are used, at index division + (conference - 1) * 4, so conference 3, division
    ''' 2 is slot 10; slot 0 is never filled.
    ''' </summary>
    Dim mText(64) As TextBox
    ''' <summary>
    ''' Replaced by the Continue button once the dialog is built, so the validation code can show or
    ''' hide it.
    ''' </summary>
    Dim mButton As New Border
    Sub ShowFreeFormat(ByVal bFree As Boolean)
        Dim row As Integer = 25

        msg = New w_message
        With msg
            .bdr_message.Child = Nothing 'Ensure it can be reused
            SetMsgFormat(msg)
            .Width = glSeasonW.ActualWidth / 3
            ' Twenty-five rows, each one thirtieth of the season window's height, matching the row
            ' definitions added below.
            .Height = glSeasonW.ActualHeight / 30 * row
            Dim grd As New Grid
            .bdr_message.Child = grd
            Dim rd As RowDefinition, rw As Integer, sp2 As StackPanel
            For rw = 1 To row
                rd = New RowDefinition
                rd.Height = New GridLength(glSeasonW.ActualHeight / 30)
                grd.RowDefinitions.Add(rd)
            Next
            grd.ColumnDefinitions.Add(New ColumnDefinition)
            grd.ColumnDefinitions.Add(New ColumnDefinition)
            grd.ColumnDefinitions.Add(New ColumnDefinition)
            grd.ColumnDefinitions.Add(New ColumnDefinition)
            grd.ColumnDefinitions.Add(New ColumnDefinition)
            AddGridTB(grd, "League / Free Format", glGlobal.hbrush, 0, 0, "CB", 16, 1, 8)
            For c = 1 To 4
                AddGridTB(grd, "Div " & Format(c, ""), glGlobal.hbrush, 1, c, "CB", 16)
            Next
            ' Conference r sits on grid row 1 + r, so the 16 conferences fill rows 2 to 17 under
            ' the title and division headers.
            For r = 1 To 16
                AddGridTB(grd, "Conf " & Format(r, ""), glGlobal.hbrush, 1 + r, 0, "LB", 16)
                For c = 1 To 4
                    mText(c + (r - 1) * 4) = New TextBox
                    mText(c + (r - 1) * 4).Width = glSeasonW.ActualWidth / 30
                    mText(c + (r - 1) * 4).FontSize = GetFontSize(16)
                    mText(c + (r - 1) * 4).FontWeight = FontWeights.Bold
                    mText(c + (r - 1) * 4).HorizontalContentAlignment = HorizontalAlignment.Center
                    mText(c + (r - 1) * 4).Margin = New Thickness(GetThickness(2))
                    mText(c + (r - 1) * 4).HorizontalAlignment = HorizontalAlignment.Center
                    Grid.SetRow(mText(c + (r - 1) * 4), 1 + r)
                    Grid.SetColumn(mText(c + (r - 1) * 4), c)
                    grd.Children.Add(mText(c + (r - 1) * 4))
                    ' Every edit rechecks the whole grid, so Continue appears or disappears as the
                    ' user types.
                    AddHandler mText(c + (r - 1) * 4).TextChanged, AddressOf TB_Div_TextChanged
                Next
            Next
            For r = 1 To 2
                Dim chk As New CheckBox
                chk.Foreground = glGlobal.fBrush
                chk.VerticalAlignment = Windows.VerticalAlignment.Bottom
                ' Row 18 holds the Home + Road check box and row 19 the College Poll box.
                Grid.SetRow(chk, 17 + r)
                Grid.SetColumn(chk, 0)
                Grid.SetColumnSpan(chk, 8)
                chk.HorizontalAlignment = Windows.HorizontalAlignment.Center
                Dim tb As New TextBlock
                tb.TextWrapping = TextWrapping.Wrap
                tb.FontSize = GetFontSize(16)
                tb.TextWrapping = TextWrapping.Wrap
                tb.VerticalAlignment = Windows.VerticalAlignment.Center
                tb.TextAlignment = TextAlignment.Left
                Select Case r
                    Case 2
                        If glUserOpt.College Then grd.Children.Add(chk)
                        tb.Text = "College Poll"
                        ' Each flag is reset to False even when its box is not added, so a hidden
                        ' option never carries over from an earlier run.
                        chk.IsChecked = False
                        glSeasonCreation.CollegePoll = False
                    Case 1
                        If bFree = False Then grd.Children.Add(chk)
                        tb.Text = "Home + Road Games"
                        chk.IsChecked = False
                        glSeasonCreation.HR = False
                End Select
                chk.Content = tb
                chk.Tag = Format(r, "")
                AddHandler chk.Checked, AddressOf EditFF_Click
                AddHandler chk.Unchecked, AddressOf EditFF_Click
            Next

            If bFree = False Then
                AddGridTB(grd, "This is a league format season where a schedule will be automatically created for you, and must include at least 3 teams in each division. " & _
                                "You are limited to a maximum of 20 in each conference (how they are split by division is your choice). This schedule will ensure each team in a division plays each " & _
                                "other optionally once or twice. However, teams are limited to a 20 game season, so divisions with 12 or more teams will only play each other once.",
                                glGlobal.fBrush, 21, 0, "LIW", 14, 4, 8)
            Else
                AddGridTB(grd, "This is a free-format season where you are required to generate your own fixture list.  You are limited to a maximum of 20 teams in each conference. " & _
                                "You are also not allowed a single team division.",
                                glGlobal.fBrush, 21, 0, "LIW", 14, 4, 8)
            End If


            sp2 = New StackPanel
            sp2.Orientation = Windows.Controls.Orientation.Horizontal
            sp2.HorizontalAlignment = Windows.HorizontalAlignment.Center
            Grid.SetRow(sp2, 20)
            Grid.SetColumnSpan(sp2, 8)
            grd.Children.Add(sp2)
            ' Tags "0" and "1" are the values Free_Format_Click uses to tell Continue from Cancel.
            sp2.Children.Add(AddButton("Continue", "0", 63, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 15))
            mButton = sp2.Children(sp2.Children.Count - 1)
            mButton.Visibility = Visibility.Hidden
            sp2.Children.Add(AddButton("Cancel", "1", 63, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 15))

        End With
        DimScreen()
        ' With every box empty, no teams are found, so Continue starts hidden.
        CheckFFSave()
        msg.Owner = glSeasonW
        msg.ShowDialog()
    End Sub
    Sub EditFF_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Select Case CType(sender, FrameworkElement).Tag
            Case "2"
                glSeasonCreation.CollegePoll = Not (glSeasonCreation.CollegePoll)
            Case "1"
                glSeasonCreation.HR = Not (glSeasonCreation.HR)
        End Select

    End Sub
    ''' <summary>
    ''' Val turns empty or non-numeric text into 0, and such boxes are ignored. Any box above 0 must
    ''' be between 3 and 20, each conference total must be at most 20, and at least one box must
    ''' hold teams. For example, 8, 8 and 5 in one conference gives 21 and hides Continue.
    ''' </summary>
    Sub CheckFFSave()
        Dim bOk As Boolean = True
        Dim bTeams As Boolean = False
        Dim bInvalid As Boolean = False
        Dim nTemp(16) As Integer

        For iConf = 1 To 16
            For iDiv = 1 To 4
                If Val(mText(iDiv + (iConf - 1) * 4).Text) > 0 Then
                    bTeams = True
                    If Val(mText(iDiv + (iConf - 1) * 4).Text) < 3 Or Val(mText(iDiv + (iConf - 1) * 4).Text) > 20 Then
                        bInvalid = True
                        ' Leaves only the division loop. The check after it then sees bInvalid and
                        ' stops the conference loop too.
                        Exit For
                    End If
                End If
                If Val(mText(iDiv + (iConf - 1) * 4).Text) > 0 Then nTemp(iConf) += Val(mText(iDiv + (iConf - 1) * 4).Text)
            Next
            ' The total is checked once all four divisions of the conference have been summed.
            If nTemp(iConf) > 20 Then bInvalid = True
            If bInvalid Then Exit For
        Next
        If bInvalid = True Or bTeams = False Then
            mButton.Visibility = Windows.Visibility.Hidden
        Else
            mButton.Visibility = Windows.Visibility.Visible
        End If
    End Sub
    Private Sub TB_Div_TextChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.TextChangedEventArgs)
        'Validation - Make sure number between 3 and 20
        e.Handled = True
        CheckFFSave()
    End Sub


    Sub Free_Format_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        e.Handled = True
        BrightScreen()
        Select Case CInt(Val(CType(sender, FrameworkElement).Tag))
            Case 1
                msg.Close()
            Case 0
                'Setting the skeleton up
                SetSkeletonFF()
                msg.Close()
                ShowSeasonCreation()

        End Select
    End Sub
    ''' <summary>
    ''' Clears the season, then works through the grid conference by conference. A conference record
    ''' is created only when one of its divisions holds teams, and a division record only for a box
    ''' above 0. Each division is linked to the most recently added conference. Record names use the
    ''' new record's list index, so empty grid rows leave no gaps in names or indices.
    ''' </summary>
    Sub SetSkeletonFF()

        Dim i As Integer, ii As Integer, iConf As Integer
        Dim iNumber As Integer
        Dim bConf As Boolean

        ClearSeason()
        glSeasonCreation.NoTeams = 0
        For iConf = 1 To 16
            bConf = False
            iNumber = 0
            For i = 1 To 4
                ii = Val(mText((iConf - 1) * 4 + i).Text)
                If ii > 0 Then
                    If bConf = False Then
                        glConfDB.Add(New c_ConfDB)
                        glConfDB(glConfDB.Count - 1).Name = "Conference " & Format(glConfDB.Count - 1, "")
                        glConfDB(glConfDB.Count - 1).sName = "Conf " & Format(glConfDB.Count - 1, "")
                        bConf = True
                    End If
                    iNumber += 1
                    glDivDB.Add(New c_DivDB)
                    glDivDB(glDivDB.Count - 1).Name = "Division " & Format(glDivDB.Count - 1, "")
                    glDivDB(glDivDB.Count - 1).sName = "Div " & Format(glDivDB.Count - 1, "")
                    glDivDB(glDivDB.Count - 1).Conf = glConfDB.Count - 1

                    ' TeamNo stays keyed by grid position, not by the compacted record indices, so
                    ' it can hold zeros where the conference and division lists do not.
                    glSeasonCreation.TeamNo(iConf, i) = ii
                    ' Teams are numbered in order across the whole season. If the first filled
                    ' divisions hold 4 and then 3 teams, teams 1 to 4 go to the first division and
                    ' teams 5 to 7 to the second, each tagged with its conference and division
                    ' indices.
                    For no = 1 To ii
                        glSeasonCreation.NoTeams += 1
                        glSeasonCreation.TeamConf(glSeasonCreation.NoTeams) = glConfDB.Count - 1
                        glSeasonCreation.TeamDiv(glSeasonCreation.NoTeams) = glDivDB.Count - 1
                    Next

                End If
            Next
        Next
    End Sub
End Module
