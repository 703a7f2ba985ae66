' Sets up a simulcast: it picks the day's unplayed games and shows a modal dialog where the user
' chooses the watched game and each game's quarter delay. SetupRTS fills glRTS and opens the
' dialog through ShowRTS(True). Clicking an image changes glRTS and calls ShowRTS(False), which
' rebuilds the same window's contents while it stays open. The Start button leads to StartRTS, and
' Cancel restores the season buttons.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

Module RTS_Setup


    Private msg As New w_message
    Public Sub SetupRTS()

        ' Index 0 of Games, Delay and Paused holds a placeholder, so game entries start at 1 and
        ' line up with NoGames.
        glRTS = New c_RTSDB
        glRTS.Games.Add(0)
        glRTS.Delay.Add(0)
        glRTS.Paused.Add(False)

        'start with the first non archived game on the current day

        Dim Day, Month, myno, Week As Integer

        ' Scans in glScheduleNos order for the first game not archived, not in progress and with
        ' two teams above 0. If none is found, Day, Month and Week stay 0.
        For i = 1 To glScheduleDB.Count - 1
            myno = glScheduleNos(i)
            With glScheduleDB(myno)
                If .Archived = False And .InProgress = False Then
                    If .t(0) > 0 And .t(1) > 0 Then
                        Day = .Day : Month = .Month : Week = .Week
                        Exit For
                    End If
                End If
            End With
        Next

        'now we have day the first non arhcived game
        'go through the list below and add all non archived games on that day
        'Furthermore load simulcast week games

        For i = 1 To glScheduleDB.Count - 1
            myno = glScheduleNos(i)
            With glScheduleDB(myno)
                Dim AddGame As Boolean = False
                Dim simulcast As Boolean = False
                ' A game joins if it shares the month and day. With the SimulcastWeek option on,
                ' it can also join by sharing the week. It must still pass the same unplayed,
                ' two-team test.
                If .Month = Month Then If .Day = Day Then AddGame = True
                If .Week = Week Then simulcast = glUserOpt.SimulcastWeek

                If AddGame = True Or simulcast = True Then
                    If .Archived = False Then
                        If .InProgress = False Then
                            If .t(0) > 0 And .t(1) > 0 Then
                                glRTS.NoGames += 1
                                glRTS.Games.Add(myno) : glRTS.Paused.Add(False)
                                ' Night games start with a 4-quarter delay; all others start with
                                ' none.
                                If .Night = True Then
                                    glRTS.Delay.Add(4)
                                Else
                                    glRTS.Delay.Add(0)
                                End If
                            End If
                        End If
                    End If
                End If
            End With
        Next

        ' With no eligible games, the dialog is not shown; the season buttons come back and the
        ' cursor is reset.
        If glRTS.NoGames = 0 Then
            AddAPButtons() : Mouse.OverrideCursor = Nothing
            Exit Sub
        End If

        ' The first listed game is the default watched game.
        glRTS.StartGame = glRTS.Games(1)

        ShowRTS(True)

    End Sub

    Public Sub ShowRTS(ByVal bFirst As Boolean)

        Dim RowSize As Integer = 20

        ' The first call creates and sizes the window to a third of the season window's width and
        ' two thirds of its height. Later calls reuse it and only replace its content.
        If bFirst = True Then msg = New w_message
        With msg
            .bdr_message.Child = Nothing
            If bFirst = True Then
                SetMsgFormat(msg)
                .Width = glSeasonW.ActualWidth / 3 : .Height = glSeasonW.ActualHeight / 30 * 20
            End If
            Dim mygrid As New Grid
            .bdr_message.Child = mygrid

            Dim myrow As RowDefinition
            ' RowSize 20 yields 21 rows, indexes 0 to 20, each a thirtieth of the season window's
            ' height.
            For i = 0 To RowSize
                myrow = New RowDefinition
                myrow.Height = New GridLength(glSeasonW.ActualHeight / 30)
                mygrid.RowDefinitions.Add(myrow)
            Next

            'SET COLUMNS
            Dim mycol As ColumnDefinition
            ' Star widths 1, 8, 0, 2, 2, 2, 2, 2: a margin, the game name, a zero-width spacer,
            ' the Start column (3) and the four delay columns (4 to 7).
            For i = 0 To 7
                mycol = New ColumnDefinition
                Select Case i
                    Case 0 : mycol.Width = New GridLength(1, GridUnitType.Star)
                    Case 1 : mycol.Width = New GridLength(8, GridUnitType.Star)

                    Case 2 : mycol.Width = New GridLength(0, GridUnitType.Star)  'SPACER COLUMN
                    Case Else : mycol.Width = New GridLength(2, GridUnitType.Star)
                End Select
                mygrid.ColumnDefinitions.Add(mycol)
            Next




            AddGridTB(mygrid, "Game Simulcast", glGlobal.hbrush, 0, 0, "BL", 16, 1, 3)
            AddGridTB(mygrid, "Start", glGlobal.hbrush, 0, 3, "BC", 16, 1, 1)
            AddGridTB(mygrid, "Qtr Delay", glGlobal.hbrush, 0, 4, "BC", 16, 1, 4)

            AddGridTB(mygrid, "1", glGlobal.hbrush, 1, 4, "BC", 16, 1, 1)
            AddGridTB(mygrid, "2", glGlobal.hbrush, 1, 5, "BC", 16, 1, 1)
            AddGridTB(mygrid, "3", glGlobal.hbrush, 1, 6, "BC", 16, 1, 1)
            AddGridTB(mygrid, "4", glGlobal.hbrush, 1, 7, "BC", 16, 1, 1)

            Dim sv1 As New ScrollViewer
            sv1.VerticalScrollBarVisibility = ScrollBarVisibility.Auto
            sv1.VerticalAlignment = VerticalAlignment.Top
            ' The scroller fills rows 2 to 17 (RowSize-4 rows) and spans every column, so a long
            ' game list scrolls between the header and the buttons.
            Grid.SetRow(sv1, 2) : Grid.SetRowSpan(sv1, RowSize - 4) : Grid.SetColumnSpan(sv1, 10)
            mygrid.Children.Add(sv1)

            Dim mySubGrid As New Grid
            sv1.Content = mySubGrid : mySubGrid.VerticalAlignment = VerticalAlignment.Top

            For i = 0 To glRTS.NoGames - 1
                Dim myrow2 As New RowDefinition
                myrow2.Height = New GridLength(glSeasonW.ActualHeight / 30)
                mySubGrid.RowDefinitions.Add(myrow2)
            Next

            ' The inner grid repeats the outer column widths so each game row lines up under its
            ' header.
            For i = 0 To 7
                Dim mycol2 As New ColumnDefinition
                Select Case i
                    Case 0 : mycol2.Width = New GridLength(1, GridUnitType.Star)
                    Case 1 : mycol2.Width = New GridLength(8, GridUnitType.Star)
                    Case 2 : mycol2.Width = New GridLength(0, GridUnitType.Star)  'SPACER COLUMN
                    Case Else : mycol2.Width = New GridLength(2, GridUnitType.Star)
                End Select
                mySubGrid.ColumnDefinitions.Add(mycol2)
            Next
            For i = 1 To glRTS.NoGames
                ' Team t(0) is shown first and t(1) after the @.
                Dim gametext As String = fGetYearName(glScheduleDB(glRTS.Games(i)).t(0)) & " @ " & fGetYearName(glScheduleDB(glRTS.Games(i)).t(1))
                AddGridTB(mySubGrid, gametext, glGlobal.fBrush, i - 1, 1, "L", 16, 1, 1)

                Dim myimg As Image = GetYesNo(glRTS.StartGame = glRTS.Games(i))
                ' The tag "S" plus the 1-based entry number tells the click handler which game to
                ' make the watched one.
                myimg.Tag = "S" & Format(i)
                AddHandler myimg.MouseDown, AddressOf RTS_Setup_Click
                Grid.SetRow(myimg, i - 1) : Grid.SetColumn(myimg, 3) : mySubGrid.Children.Add(myimg)

                For j = 1 To 4
                    myimg = GetYesNo(glRTS.Delay(i) = j)
                    ' Tag layout is "D", one delay digit, then the entry number. Example: "D312"
                    ' is delay 3 for entry 12. This parsing works because delays never exceed one
                    ' digit. A delay of 0 shows No in all four columns.
                    myimg.Tag = "D" & Format(j) & Format(i)
                    AddHandler myimg.MouseDown, AddressOf RTS_Setup_Click
                    Grid.SetRow(myimg, i - 1) : Grid.SetColumn(myimg, j + 3) : mySubGrid.Children.Add(myimg)
                Next
            Next

            'SET BLANK ROW BEFORE BUTTONS
            mygrid.RowDefinitions(RowSize - 2).Height = New GridLength(glSeasonW.ActualHeight / 45)

            Dim aps As New StackPanel
            Grid.SetRow(aps, RowSize - 1) : Grid.SetColumnSpan(aps, 7)
            aps.HorizontalAlignment = HorizontalAlignment.Center
            aps.Orientation = Orientation.Horizontal
            aps.Children.Add(AddButton("Start Simulcast", "RTS_Start", 68))

            aps.Children.Add(AddButton("Cancel", "RTS_Cancel", 68))
            mygrid.Children.Add(aps)

            'SET BLANK ROW AFTER BUTTONS
            mygrid.RowDefinitions(RowSize).Height = New GridLength(glSeasonW.ActualHeight / 45)


        End With

        If bFirst = True Then
            Mouse.OverrideCursor = Nothing
            ' ShowDialog blocks until one of the buttons closes the window.
            msg.Owner = glSeasonW : msg.ShowDialog()
        End If


    End Sub


    Public Sub RTS_Start_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim MyTag = CType(sender, FrameworkElement).Tag
        ' Any tag other than RTS_Start is treated as Cancel.
        Select Case MyTag
            Case "RTS_Start"
                msg.Close()
                glSeasonW.Refresh() : StartRTS()
            Case Else
                msg.Close()
                AddAPButtons()
        End Select
    End Sub

    Public Sub RTS_Setup_Click(ByVal sender As Object, ByVal e As Input.MouseButtonEventArgs)

        Dim MyTag = CType(sender, FrameworkElement).Tag
        Dim MyAction As String = Left(MyTag, 1)

        Select Case MyAction
            Case "S"
                Dim myno As Integer = Val(Right(MyTag, Len(MyTag) - 1))
                glRTS.StartGame = glRTS.Games(myno)


            Case "D"
                Dim num As Integer = Val(Mid(MyTag, 2, 1))
                Dim myno As Integer = Val(Right(MyTag, Len(MyTag) - 2))
                ' Clicking the delay already selected clears it to 0; clicking another replaces
                ' it. Example: delay 4, click "D4…", delay becomes 0.
                If glRTS.Delay(myno) = num Then glRTS.Delay(myno) = 0 Else glRTS.Delay(myno) = num

        End Select


        ' The whole grid is rebuilt so the Yes/No images reflect the new choice.
        ShowRTS(False)


    End Sub

    Public Function GetYesNo(ByVal bYes As Boolean) As Image
        Dim MyImage As New Image
        Dim MyWord As String = "No" : If bYes = True Then MyWord = "Yes"

        Dim MyPicture As New System.Windows.Media.Imaging.BitmapImage()
        MyPicture.BeginInit()
        ' The image is Yes.jpg or No.jpg under glPath's pictures folder.
        MyPicture.UriSource = New Uri(glPath & "pictures\" & MyWord & ".jpg")
        ' OnLoad reads the whole bitmap at EndInit, so the file is not kept open afterward.
        MyPicture.CacheOption = System.Windows.Media.Imaging.BitmapCacheOption.OnLoad
        MyPicture.EndInit()
        MyImage.Source = MyPicture
        MyImage.Style = MyImage.FindResource("DisplayImage")
        MyImage.Margin = New Thickness(1)
        ' The image is square, 95% of a fortieth of the season window's height, so it fits inside
        ' the thirtieth-height rows.
        MyImage.Height = glSeasonW.ActualHeight / 40 * 0.95 : MyImage.Width = MyImage.Height

        GetYesNo = MyImage
    End Function

End Module
