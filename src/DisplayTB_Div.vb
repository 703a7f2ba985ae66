' Builds and applies the panel that sets the divisional tie-breaker order. ShowDivTB loads the
' tie-breaker count and the current order from the globals. OrderTB draws one numbered text box
' per tie-breaker, TBDiv_Changed records each edit, and cmdOrder_Click checks the numbers and
' writes the new order back to glTBDiv. mTB is indexed by position, while mTags and mText are
' indexed by displayed row, so OrderTB must rebuild the rows before any edit is read.
Imports System.Windows
Imports System.Windows.Controls

Module DisplayTB_Div
''' <summary>
''' mTB(p) holds the tie-breaker index at order position p, or 0 if the position is empty. mTags(k)
''' and mText(k) hold the tie-breaker index and the typed text for row k. mNoTBs bounds every loop
''' over rows.
''' </summary>
Private mNoTBs As Integer, mTB(20) As Integer, mOK As Boolean, mTags() As Integer, mText() As String

    ''' <summary>
    ''' Resets only the local order to positions 1 to 12 and redraws. glTBDiv stays unchanged until
    ''' cmdOrder_Click succeeds.
    ''' </summary>
    Private Sub cmdDefault_Click()

        For i = 1 To 12
            mTB(i) = i
        Next

        For i = 13 To 20
            mTB(i) = 0
        Next

        OrderTB()

    End Sub

    Public Sub ShowDivTB()

            ' Counts the names before the first blank one. For example, if names 1 to 9 are filled
            ' and name 10 is blank, mNoTBs becomes 9.
            For i = 1 To 20
                If glTBDivN(i) = "" Then
                    mNoTBs = i - 1
                    Exit For
                End If
            Next

            For i = 1 To 20
                mTB(i) = glTBDiv(i)
            Next

            glSeasonW.stk_options3.Children.Clear()

            OrderTB()

            mOK = True

    End Sub

    Sub OrderTB()

        Dim k As Integer

        glSeasonW.stk_options1.Children.Clear()
        ' Clearing the row maps on every redraw stops edits from an earlier layout leaking into
        ' the next Order click.
        ReDim mTags(20), mText(20)

        Dim g As Grid = AddGridStructureOption("Divisional Tie-Breaker Order", glSeasonW.stk_options1, glSeasonW)

        ' Indexed by tie-breaker index, so every mTB value must lie between 0 and mNoTBs.
        Dim mUsed(mNoTBs) As Boolean

        ' Example: with mNoTBs = 5 and mTB = 3,1,0,0,0, rows 1 and 2 show "1" and "2" for
        ' tie-breakers 3 and 1. Tie-breakers 2, 4 and 5 then become blank rows 3 to 5.
        For i = 1 To mNoTBs
            If mTB(i) > 0 Then
                k += 1
                Dim stk As New StackPanel
                stk.Orientation = Orientation.Horizontal

                Dim t As TextBox = GetTextBox()

                t.Width = glSeasonW.ActualWidth / 40
                t.VerticalAlignment = VerticalAlignment.Top
                ' Active rows show their place in the current order, so clicking Order without
                ' changes keeps the same order.
                t.Text = k
                AddHandler t.TextChanged, AddressOf TBDiv_Changed

                stk.Children.Add(t)

                stk.Height = glSeasonW.ActualHeight / 20

                stk.CanVerticallyScroll = True

                g.RowDefinitions.Add(New System.Windows.Controls.RowDefinition)
                System.Windows.Controls.Grid.SetRow(stk, g.RowDefinitions.Count - 1)
                g.Children.Add(stk)

                AddStkTB(stk, glTBDivN(mTB(i)), 0, "W", "")

                ' The tag is the row number, which TBDiv_Changed uses to find the mText slot to
                ' update.
                t.Tag = k
                mText(k) = k
                mTags(k) = mTB(i)
                mUsed(mTB(i)) = True

            End If
        Next

        ' A tie-breaker without a position gets a blank box in the rows after the active ones. Val
        ' reads a blank as 0, which means switched off.
        For i = 1 To mNoTBs
            If mUsed(i) = False Then
                k += 1
                Dim stk As New StackPanel
                stk.Orientation = Orientation.Horizontal

                Dim t As TextBox = GetTextBox()

                t.Width = glSeasonW.ActualWidth / 40
                t.Text = ""
                AddHandler t.TextChanged, AddressOf TBDiv_Changed

                stk.Children.Add(t)

                g.Children.Add(stk)
                g.RowDefinitions.Add(New System.Windows.Controls.RowDefinition)
                System.Windows.Controls.Grid.SetRow(stk, g.RowDefinitions.Count - 1)

                AddStkTB(stk, glTBDivN(i), 0, "W", "")

                t.Tag = k

                mText(k) = ""
                ' A blank row still maps to its tie-breaker, so typing a number into it switches
                ' that tie-breaker on.
                mTags(k) = i

            End If
        Next

        g.RowDefinitions.Add(New System.Windows.Controls.RowDefinition)
        AddGridTB(g, "To change the order of the tie-breakers, change the numbers so they are in the new sequence and then click 'Order'.  Clicking 'Default' will " _
                  & "revert the order back to the default order.  To prevent a tie-breaker from being used, enter 0 and then 'Order'.", glGlobal.hbrush, g.RowDefinitions.Count - 1, 0, "IW", 16, 1, 1, "", "", 0, 0.0F, 0.0F)

        g.RowDefinitions.Add(New System.Windows.Controls.RowDefinition)

        Dim stk1 As New StackPanel
        stk1.Orientation = Orientation.Horizontal
        stk1.HorizontalAlignment = Windows.HorizontalAlignment.Center
        System.Windows.Controls.Grid.SetRow(stk1, g.RowDefinitions.Count - 1)
        g.Children.Add(stk1)

        ' Order and Default are added as a centred pair in the last grid row.
        stk1.Children.Add(AddButton("Order", "", 39, 0, 0, True, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 15), 1, True, False, False, False, 1, ""))
        stk1.Children.Add(AddButton("Default", "", 40, 0, 0, True, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 15), 1, True, False, False, False, 1, ""))

    End Sub

    Private Sub TBDiv_Changed(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs)

        ' Marks the routed event handled so it does not bubble up to parent elements.
        e.Handled = True

        ' Stores the raw text. Parsing and range checks wait until cmdOrder_Click.
        mText(Val(CType(sender, Windows.FrameworkElement).Tag)) = sender.text

    End Sub

    ''' <summary>
    ''' Does the same as cmdDefault_Click.
    ''' </summary>
    Sub cmdOrderDef_Click()

        For i = 1 To 12
            mTB(i) = i
        Next

        For i = 13 To 20
            mTB(i) = 0
        Next

        OrderTB()

    End Sub

    Sub cmdOrder_Click()

        mOK = True

        Dim k As Integer
        Dim a As Integer, b As Integer
        ' One flag character per position. A character turns to "0" once its position is taken, so
        ' a second use of that number is caught as a duplicate.
        Dim f As String = "111111111111111111111"

        For i = 1 To mNoTBs
            ' Val reads non-numeric text as 0, which makes such rows count as switched off rather
            ' than as errors.
            If Val(mText(i)) > mNoTBs Or Val(mText(i)) < 0 Then
                mOK = False
            ElseIf Val(mText(i)) > 0 Then
                If Mid(f, CInt(Val(mText(i))), 1) = "0" Then
                    mOK = False
                Else
                    k = k + 1
                    Mid(f, CInt(Val(mText(i))), 1) = "0"
                End If
            End If
        Next

        If mOK Then

            For i = 1 To mNoTBs
                ' With no duplicates and every value at most k, the positive values are exactly 1
                ' to k. For example, "1" and "3" give k = 2 and fail because 3 > 2.
                If Val(mText(i)) > k Then mOK = False
            Next

        End If

        If mOK Then

            For i = 1 To 20
                mTB(i) = 0
            Next

            ' Off rows write to mTB(0), which the loops starting at 1 never read. Example: texts
            ' "2","0","1" set mTB(2) = mTags(1) and mTB(1) = mTags(3).
            For i = 1 To mNoTBs
                a = CInt(Val(mText(i)))
                b = mTags(i)
                mTB(a) = b
            Next

            ' The global order changes only after validation has passed. The standings are then
            ' recalculated and the panel is redrawn.
            For i = 1 To 20
                glTBDiv(i) = mTB(i)
            Next

            Call SetStandingsMaster()

            OrderTB()

        Else

            ' On failure mTB and glTBDiv are left untouched, so the user can correct the numbers
            ' and click Order again.
            RooMessage("Error", "Non-Sequential Order", "Ensure you have ordered the tie breakers correctly", 2, True)

        End If
    End Sub

End Module
