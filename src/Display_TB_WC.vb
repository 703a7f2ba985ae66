' Edits the order of the wild card tie-breakers. mTB holds the order as position to tie-breaker
' number, with 0 for an unused position. OrderTBWC draws one row per tie-breaker with a position
' box; each row's tie-breaker is recorded in mTags and its typed text in mText, which TBWC_Changed
' keeps current. cmdOrderWC_Click checks the typed positions, rebuilds mTB from them, copies it to
' glTBWC and redraws. ShowWCTB must run first, since it sets mNoTBs, the count of named
' tie-breakers that bounds every loop.
Imports System.Windows
Imports System.Windows.Controls

Module Display_TB_WC
    ''' <summary>
    ''' Maps position to tie-breaker number for positions 1 to 20. Entry 0 only receives disabled
    ''' rows in cmdOrderWC_Click.
    ''' </summary>
    Private mTB(20) As Integer
    ''' <summary>
    ''' Maps each row to its tie-breaker number, indexed from 1 and reset on each redraw.
    ''' </summary>
    Private mTags() As Integer
    ''' <summary>
    ''' mText holds each row's typed position text, indexed by row like mTags.
    ''' </summary>
    Private mNoTBs As Integer, mText() As String
    Private mOK As Boolean
    ''' <summary>
    ''' Sets the default order: positions 1 to 12 get tie-breakers 1 to 12, the rest are disabled,
    ''' and the rows are redrawn.
    ''' </summary>
    Private Sub cmdDefaultWC_Click()
        Dim i As Integer
        For i = 1 To 12
            mTB(i) = i
        Next i
        For i = 13 To 20
            mTB(i) = 0
        Next i
        OrderTBWC()
    End Sub
    Public Sub ShowWCTB()
        Dim i As Integer
        ' mNoTBs becomes the count of names before the first empty glTBWCN entry; for example, it
        ' is 9 when entry 10 is empty.
        For i = 1 To 20
            If glTBWCN(i) = "" Then mNoTBs = i - 1 : Exit For
        Next i
        For i = 1 To 20
            mTB(i) = glTBWC(i)
        Next i
        glSeasonW.stk_options3.Children.Clear()
        OrderTBWC()
        mOK = True
    End Sub

    Public Sub OrderTBWC()
        glSeasonW.stk_options2.Children.Clear()
        ReDim mTags(20)
        ReDim mText(20)
        Dim i, cnt As Integer
        Dim gd As Grid = AddGridStructureOption("Wild Card Tie-Breaker Order", glSeasonW.stk_options2, glSeasonW)
        ' t is indexed by tie-breaker number, so every nonzero mTB entry must be at most mNoTBs.
        Dim t(mNoTBs) As Boolean
        ' Active tie-breakers come first, in their current order. The box shows the place in that
        ' order, and its tag sends edits to mText(cnt), the row's own entry.
        For i = 1 To mNoTBs
            If mTB(i) > 0 Then
                cnt = cnt + 1
                Dim stkptop As New StackPanel

                stkptop.Orientation = Orientation.Horizontal
                Dim tb As TextBox = GetTextBox()
                tb.Width = glSeasonW.ActualWidth / 40
                tb.VerticalAlignment = VerticalAlignment.Top
                ' The text is set before the handler is attached, so no TextChanged event fires;
                ' mText is filled directly below.
                tb.Text = cnt
                AddHandler tb.TextChanged, AddressOf TBWC_Changed
                stkptop.Children.Add(tb)
                stkptop.Height = glSeasonW.ActualHeight / 20
                stkptop.CanVerticallyScroll = True
                gd.RowDefinitions.Add(New RowDefinition())
                Grid.SetRow(stkptop, gd.RowDefinitions.Count - 1)
                gd.Children.Add(stkptop)
                AddStkTB(stkptop, glTBWCN(mTB(i)), 0, "W", "")
                tb.Tag = cnt
                mText(cnt) = cnt
                mTags(cnt) = mTB(i)
                t(mTB(i)) = True
            End If
        Next i
        ' Disabled tie-breakers follow in the next rows with a blank box, which Val reads as 0
        ' unless a position is typed.
        For i = 1 To mNoTBs
            If t(i) = False Then
                cnt = cnt + 1
                Dim stkptop As New StackPanel

                stkptop.Orientation = Orientation.Horizontal
                Dim tb As TextBox = GetTextBox()
                tb.Width = glSeasonW.ActualWidth / 40
                tb.Text = ""
                AddHandler tb.TextChanged, AddressOf TBWC_Changed
                stkptop.Children.Add(tb)
                gd.Children.Add(stkptop)
                gd.RowDefinitions.Add(New RowDefinition())
                Grid.SetRow(stkptop, gd.RowDefinitions.Count - 1)
                AddStkTB(stkptop, glTBWCN(i), 0, "W", "")
                tb.Tag = cnt
                mText(cnt) = ""
                mTags(cnt) = i
            End If
        Next i
        gd.RowDefinitions.Add(New RowDefinition())
        AddGridTB(gd, "To change the order of the tie-breakers, change the numbers so they are in the new sequence" _
                  & " and then click 'Order'.  Clicking 'Default' will revert the order back to the default order." _
                  & "  To prevent a tie-breaker from being used, enter 0 and then 'Order'.",
                   glGlobal.hbrush, gd.RowDefinitions.Count - 1, 0, "IW",
                   16, 1, 1, "", "", 0, 0, 0)
        gd.RowDefinitions.Add(New RowDefinition())
        Dim stkp As New StackPanel
        stkp.Orientation = Orientation.Horizontal
        stkp.HorizontalAlignment = Windows.HorizontalAlignment.Center
        Grid.SetRow(stkp, gd.RowDefinitions.Count - 1)
        gd.Children.Add(stkp)
        stkp.Children.Add(AddButton("Order", "", 41, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 15, 1, True, False, False, False, 1, ""))
        stkp.Children.Add(AddButton("Default", "", 42, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 15, 1, True, False, False, False, 1, ""))
    End Sub

    Private Sub TBWC_Changed(sender As Object, e As System.Windows.Controls.TextChangedEventArgs)
        e.Handled = True
        ' The box's tag is its row, so the typed text lands in that row's mText entry.
        mText(Val(CType(sender, FrameworkElement).Tag)) = sender.text
    End Sub

    ''' <summary>
    ''' Performs the same reset to the default order as cmdDefaultWC_Click.
    ''' </summary>
    Public Sub cmdOrderWCDef_Click()
        Dim i As Integer
        For i = 1 To 12
            mTB(i) = i
        Next i
        For i = 13 To 20
            mTB(i) = 0
        Next i
        OrderTBWC()
    End Sub

    Public Sub cmdOrderWC_Click()
        mOK = True
        Dim i, cnt, posn, tagVal As Integer
        ' One flag per position. A position's character turns to 0 once it is claimed, so a second
        ' row typing the same number fails.
        Dim check As String = "111111111111111111111"
        For i = 1 To mNoTBs
            ' Non-numeric text reads as 0 through Val, which disables the row.
            If Val(mText(i)) > mNoTBs Or Val(mText(i)) < 0 Then
                mOK = False
            ElseIf Val(mText(i)) > 0 Then
                If Mid(check, Val(mText(i)), 1) = "0" Then
                    mOK = False
                Else
                    cnt = cnt + 1
                    Mid(check, Val(mText(i)), 1) = "0"
                End If
            End If
        Next i
        ' With no duplicates and cnt active rows, requiring every position to be at most cnt
        ' forces the positions to be exactly 1 to cnt. For example, five rows typed 2, 1, 0, 3, 0
        ' are accepted, but 1, 3, 0, 0, 0 fails because 3 exceeds cnt = 2.
        If mOK Then
            For i = 1 To mNoTBs
                If Val(mText(i)) > cnt Then mOK = False
            Next i
        End If
        If mOK Then
            For i = 1 To 20
                mTB(i) = 0
            Next
            ' Rows typed 0 write into mTB(0), which the copy to glTBWC skips, so disabled
            ' tie-breakers drop out.
            For i = 1 To mNoTBs
                posn = Val(mText(i))
                tagVal = mTags(i)
                mTB(posn) = tagVal
            Next
            For i = 1 To 20
                glTBWC(i) = mTB(i)
            Next
            ' Standings are recalculated with the new order before the rows are redrawn in it.
            SetStandingsMaster()
            OrderTBWC()
        Else
            RooMessage("Error", "Non-Sequential Order", "Ensure you have ordered the tie breakers correctly", 2, True)
        End If
    End Sub


End Module
