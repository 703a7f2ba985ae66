Imports System
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
''' <summary>
''' Decides the program's licence state and runs its registration dialog. RegisterAppSen configures
''' the globjAppSentinel licensing object and builds the machine ID in glRegister.MID. SetDemo then
''' derives the demo flag and one registered flag per module, each through fFindRegister, which
''' combines a per-module code with characters of that machine ID and looks for the result in the
''' registration file. ShowRegistrationScreen builds a dialog inside the module-level w_message
''' window msg, and Register_Click handles its buttons, writing the entered ID to the registration
''' file and rerunning SetDemo. RegisterAppSen must run before SetDemo or the dialog, since both
''' read glRegister.MID.
''' </summary>
Module Register
    Dim RegButton As Border
    ''' <summary>
    ''' Registration ID text shared by the dialog builder, the text box handlers and Register_Click;
    ''' ShowRegistrationScreen clears it each time it builds the dialog.
    ''' </summary>
    Dim RegText As String
    ''' <summary>
    ''' Kept at module level so a reshow can rebuild the content of the open window in place and
    ''' Register_Click can close it.
    ''' </summary>
    Dim msg As w_message
#Region "Subs"
    'work with the new registration checking system
    Sub RegisterAppSen()
        ' Set some registration properties.
        With globjAppSentinel
            .UserLevelSecurity = True  ' Multi-user security is ON
            .TrialDays = "3"
            .TrialRuns = "0"
            .RememberMID = True
            .UseMACAddress = False      ' Do not adapt to changed hardware
            .ApplicationRental = False
            .LogFile = glUserPath & "data\apps.dat"
            .RentalNoticeDays = "3"
            .FileMask = "SATV10"
            .RegistrySubkey = "Fenlato\Second and Ten V10\"
            ' All properties are assigned before this call so the check runs with this
            ' configuration, and EvaluationID and MachineID are read only after it.
            .CheckRegistration()
        End With

        'set ID to be used in registration
        glRegister.MID = Trim(globjAppSentinel.EvaluationID) & Trim(globjAppSentinel.MachineID)

        ' When this file exists under the program path (not the user path), the computed ID is
        ' replaced by a fixed one, so every machine with that file gets the same ID and therefore
        ' the same expected registration entries.
        If System.IO.File.Exists(glPath & "data\Timing99.xml") Then
            glRegister.MID = "B48A3E6E-ECBF-46E0-8590-DEB8FEDF91B8WUUZTYRWS57D2A338C4A79QQ7"
        End If

        ' Fallback when the licensing object gave neither ID; with an empty MID every character
        ' lookup in fFindRegister returns nothing, so no entry could ever match.
        If glRegister.MID = "" Then
            glRegister.MID = "C712035F-0BD7-4E2F-96CD-0E7D94530020RTTYTTWSSR321C7B336DEB78QQ7"
        End If
        Dim Stat As Integer = globjAppSentinel.CheckRegistration
        ' Only an expired status sets Demo; any other status leaves Demo as it was.
        If Stat = globjAppSentinel.STATUS_EXPIRED Then
            glRegister.Demo = True
        End If
    End Sub

    ''' <summary>
    ''' Recomputes the licence flags; Register_Click calls it again after saving a new ID. Demo is
    ''' set only on expiry and is cleared when the base product check succeeds, so a registered base
    ''' overrides an expired trial. Every module flag is re-read from the registration file on each
    ''' call, and GetSeasons runs last, after all flags are set.
    ''' </summary>
    Sub SetDemo()
        'check the LYAPP-Sentinel set up to see if the program is registered (or if the trial has run out)
        globjAppSentinel.CheckRegistration()
        Dim Stat As Integer = globjAppSentinel.CheckRegistration
        If Stat = globjAppSentinel.STATUS_EXPIRED Then
            glRegister.Demo = True
        End If
        'see if any module is registered
        glRegister.Registered = fV10Registered()
        If glRegister.Registered = True Then
            glRegister.Demo = False
        End If
        glRegister.Register1988 = f1988Registered()
        glRegister.Register2012 = f2012Registered()
        glRegister.Register2013 = f2013Registered()
        glRegister.Register2014 = f2014Registered()
        glRegister.Register2015 = f2015Registered()
        glRegister.Register1973 = f1973Registered()
        glRegister.Register2016 = f2016Registered()
        glRegister.Register1962 = f1962Registered()
        glRegister.Register1968 = f1968Registered()
        glRegister.Register2017 = f2017Registered()
        glRegister.Register1992 = f1992Registered()
        glRegister.Register1982 = f1982Registered()
        glRegister.Register2018 = f2018Registered()
        glRegister.Register2019 = f2019Registered()
        glRegister.Register1964 = f1964Registered()
        glRegister.Register1987 = f1987Registered()
        glRegister.Register2020 = f2020Registered()
        glRegister.Register1980 = f1980Registered()
        glRegister.Register2021 = f2021Registered()
        glRegister.Register1967 = f1967Registered()
        glRegister.Register1971 = f1971Registered()
        glRegister.Register2022 = f2022Registered()
        glRegister.Register1993 = f1993Registered()
        glRegister.Register2023 = f2023Registered()
        glRegister.Register1981 = f1981Registered()
        GetSeasons()
    End Sub

    ''' <summary>
    ''' Each module check passes its own fixed code to fFindRegister and returns the result; the Reg
    ''' local is never used. A new module needs a new function with its own code plus an assignment
    ''' in SetDemo.
    ''' </summary>
    Function f1964Registered() As Boolean
        Dim bITem As Boolean = False
        Dim Reg As String = ""
        Dim Test As String = "26080523211418"
        bITem = fFindRegister(Test)
        Return bITem
    End Function

    Function f1987Registered() As Boolean
        Dim bITem As Boolean = False
        Dim Reg As String = ""
        Dim Test As String = "27090624221519"
        bITem = fFindRegister(Test)
        Return bITem
    End Function

    Function f2020Registered() As Boolean
        Dim bITem As Boolean = False
        Dim Reg As String = ""
        Dim Test As String = "28100725231620"
        bITem = fFindRegister(Test)
        Return bITem
    End Function

    Function f2021Registered() As Boolean
        Dim bITem As Boolean = False
        Dim Reg As String = ""
        Dim Test As String = "30120927251822"
        bITem = fFindRegister(Test)
        Return bITem
    End Function
    Function f2022Registered() As Boolean
        Dim bITem As Boolean = False
        Dim Reg As String = ""
        Dim Test As String = "33151213182125"
        bITem = fFindRegister(Test)
        Return bITem
    End Function
    Function f1981Registered() As Boolean
        Dim bITem As Boolean = False
        Dim Reg As String = ""
        Dim Test As String = "36181514211110"
        bITem = fFindRegister(Test)
        Return bITem
    End Function

    Function f2023Registered() As Boolean
        Dim bITem As Boolean = False
        Dim Reg As String = ""
        Dim Test As String = "35171413201908"
        bITem = fFindRegister(Test)
        Return bITem
    End Function
    Function f1993Registered() As Boolean
        Dim bITem As Boolean = False
        Dim Reg As String = ""
        Dim Test As String = "34161312192226"
        bITem = fFindRegister(Test)
        Return bITem
    End Function

    Function f1967Registered() As Boolean
        Dim bITem As Boolean = False
        Dim Reg As String = ""
        Dim Test As String = "31131028261923"
        bITem = fFindRegister(Test)
        Return bITem
    End Function


    Function f1971Registered() As Boolean
        Dim bITem As Boolean = False
        Dim Reg As String = ""
        Dim Test As String = "32141129272024"
        bITem = fFindRegister(Test)
        Return bITem
    End Function

    Function f1980Registered() As Boolean
        Dim bITem As Boolean = False
        Dim Reg As String = ""
        Dim Test As String = "29110826241721"
        bITem = fFindRegister(Test)
        Return bITem
    End Function

    Function f1982Registered() As Boolean
        Dim bITem As Boolean = False
        Dim Reg As String = ""
        ' fFindRegister reads only the first 14 characters of a code (two prefix characters and
        ' six two-digit positions), so characters after those have no effect.
        Dim Test As String = "2305022018121523"
        bITem = fFindRegister(Test)
        Return bITem
    End Function

    Function f2018Registered() As Boolean
        Dim bITem As Boolean = False
        Dim Reg As String = ""
        Dim Test As String = "24060321191216"
        bITem = fFindRegister(Test)
        Return bITem
    End Function

    Function f2019Registered() As Boolean
        Dim bITem As Boolean = False
        Dim Reg As String = ""
        Dim Test As String = "25070422201317"
        bITem = fFindRegister(Test)
        Return bITem
    End Function


    Function f2016Registered() As Boolean
        Dim bITem As Boolean = False
        Dim Reg As String = ""
        Dim Test As String = "18090630091720"
        bITem = fFindRegister(Test)
        Return bITem
    End Function

    Function f1992Registered() As Boolean
        Dim bITem As Boolean = False
        Dim Reg As String = ""
        Dim Test As String = "22090826101522"
        bITem = fFindRegister(Test)
        Return bITem
    End Function

    Function f2017Registered() As Boolean
        Dim bITem As Boolean = False
        Dim Reg As String = ""
        Dim Test As String = "21120933122023"
        bITem = fFindRegister(Test)
        Return bITem
    End Function


    Function f1962Registered() As Boolean
        Dim bITem As Boolean = False
        Dim Reg As String = ""
        Dim Test As String = "19100731101821"
        bITem = fFindRegister(Test)
        Return bITem
    End Function


    Function f1968Registered() As Boolean
        Dim bITem As Boolean = False
        Dim Reg As String = ""
        Dim Test As String = "20110832111922"
        bITem = fFindRegister(Test)
        Return bITem
    End Function


    Function f2015Registered() As Boolean
        Dim bITem As Boolean = False
        Dim Reg As String = ""
        Dim Test As String = "1607042809172016"
        bITem = fFindRegister(Test)
        Return bITem
    End Function

    Function f1973Registered() As Boolean
        Dim bITem As Boolean = False
        Dim Reg As String = ""
        Dim Test As String = "1708052910182117"
        bITem = fFindRegister(Test)
        Return bITem
    End Function

    Function f1988Registered() As Boolean
        Dim bITem As Boolean = False
        Dim Reg As String = ""
        Dim Test As String = "1506032708161915"
        bITem = fFindRegister(Test)
        Return bITem
    End Function

    Function f2012Registered() As Boolean
        Dim bITem As Boolean = False
        Dim Reg As String = ""
        Dim Test As String = "12321133371205"
        bITem = fFindRegister(Test)
        Return bITem
    End Function

    Function f2013Registered() As Boolean
        Dim bITem As Boolean = False
        Dim Reg As String = ""
        Dim Test As String = "13280609172811"
        bITem = fFindRegister(Test)
        Return bITem
    End Function
    Function f2014Registered() As Boolean
        Dim bITem As Boolean = False
        Dim Reg As String = ""
        Dim Test As String = "14050226071518"
        bITem = fFindRegister(Test)
        Return bITem
    End Function

    ''' <summary>
    ''' Base product check; its result alone sets glRegister.Registered and can clear Demo in
    ''' SetDemo.
    ''' </summary>
    Function fV10Registered() As Boolean
        Dim bITem As Boolean = False
        Dim Reg As String = ""
        Dim Test As String = "11054131461325"
        bITem = fFindRegister(Test)
        Return bITem
    End Function
    ''' <summary>
    ''' True only when this file exists in the user path; otherwise bKill keeps its default of
    ''' False.
    ''' </summary>
    Function KillReg() As Boolean
        Dim bKill As Boolean
        If File.Exists(glUserPath & "FinalWhistle.txt") Then
            bKill = True
        Else
        End If
        Return bKill
    End Function
    Function fFindRegister(ByVal sCode As String) As Boolean
        Dim b As Boolean
        Dim StrReader As StreamReader
        Dim fsread As FileStream
        Dim sCurrentString As String

        ' While that file exists, every module check returns True without reading the registration
        ' file.
        If KillReg() = True Then
            b = True
            Return b
        End If

        b = False

        ' No registration file means no module is registered.
        If Not File.Exists(glUserPath & "\data\registration.txt") Then
            Exit Function
        End If
        fsread = New FileStream(glUserPath & "\data\registration.txt", FileMode.OpenOrCreate, FileAccess.Read)
        StrReader = New StreamReader(fsread)
        ' Only the first line of the file is searched.
        sCurrentString = StrReader.ReadLine
        StrReader.Close()
        fsread.Close()
        Dim sTest As String
        ' The expected entry is 8 characters: the code's first two characters followed by six
        ' characters taken from glRegister.MID.
        sTest = Left(sCode, 2)
        Dim i As Integer
        Dim num As Integer
        ' The digits 341256 set the order in which the code's six two-digit pairs (characters 3-4,
        ' 5-6, up to 13-14) are used, and each pair is a 1-based position in MID. Example: for a
        ' code whose pairs are 01,02,03,04,05,06, the first pass has num 3 and reads characters
        ' 7-8, giving 03, so the positions taken are 3,4,1,2,5,6 and the result is the prefix plus
        ' those MID characters.
        For i = 1 To 6
            num = Val(Mid("341256", i, 1))
            sTest = sTest & Mid(glRegister.MID, Val(Mid(sCode, 3 + ((num - 1) * 2), 2)), 1)
        Next


        Dim iLoop As Double
        ' The line is treated as back-to-back 8-character entries. The bound Len/8 is a Double, so
        ' for a 20-character line iLoop runs 1 and 2 and the last 4 characters are never compared.
        ' An empty or missing line gives a bound of 0 and no match.
        For iLoop = 1 To Len(sCurrentString) / (8)
            'check to see if string matches
            If sTest = Mid(sCurrentString, 1 + ((iLoop - 1) * 8), 8) Then
                b = True
                Exit For
            End If
        Next
        Return b
    End Function


    ''' <summary>
    ''' Builds the registration dialog. With bReshow False it creates a new window and shows it
    ''' modally, owned by glSeasonW. With True it rebuilds the content of the existing msg, which
    ''' must already be open. Sizes are fractions of the main window: the width is two thirds of it,
    ''' the height is 25/30 of it, and there are 15 rows, each one thirtieth of its height.
    ''' </summary>
    Sub ShowRegistrationScreen(Optional ByVal bReshow As Boolean = False)
        RegText = ""
        If bReshow = False Then
            msg = New w_message
        End If
        With msg
            .bdr_message.Child = Nothing
            SetMsgFormat(msg)
            .Width = glSeasonW.ActualWidth / 1.5
            .SizeToContent = SizeToContent.Height
            .Height = glSeasonW.ActualHeight / 30 * 25

            Dim grd As New Grid
            .bdr_message.Child = grd
            Dim rd As RowDefinition
            Dim iRows As Integer
            For iRows = 1 To 15
                rd = New RowDefinition
                rd.Height = New GridLength(glSeasonW.ActualHeight / 30)
                grd.RowDefinitions.Add(rd)
            Next
            Dim stk As New StackPanel
            ' One stack spanning all 15 rows holds every control, so the row definitions only set
            ' the grid's height.
            Grid.SetRowSpan(stk, 15)
            grd.Children.Add(stk)
            With stk
                .Children.Clear()
                .Orientation = Orientation.Vertical
                AddStkTB(stk, "Second and Ten Registration Screen", 0, "CY", "")
                Dim lFontSize As Integer = 16
                Dim text As String
                text = "You must purchase the game from www.gamevendor.example prior to requesting a Registration ID." & vbCr
                AddStkTB(stk, text, 0, "C", "")
                ' The tags 1 to 4 on this and the later buttons match the cases in Register_Click.
                .Children.Add(AddButton("Visit gamevendor.example", "1", 9000, 0, 0, True, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 10), 1, False, False, False, False, 1, ""))
                text = vbCr & "To initially register the program, click the copy to clipboard button.  Then open an e-mail," & vbCr & "click on the body of the e-mail, right-click and select paste." & vbCr
                AddStkTB(stk, text, 0, "C", "")
                text = "e-mail this code to registration@gamevendor.example" & vbCr
                AddStkTB(stk, text, 0, "C", "")
                text = "Machine ID: " & glRegister.MID & vbCr
                AddStkTB(stk, text, 0, "C", "")
                .Children.Add(AddButton("Copy to Clipboard", "2", 9000, 0, 0, True, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 10), 1, False, False, False, False, 1, ""))
                text = vbCr & "Registration ID"
                AddStkTB(stk, text, 0, "C", "")
                Dim txtBx As TextBox
                txtBx = GetTextBox()
                txtBx.HorizontalAlignment = Windows.HorizontalAlignment.Center
                txtBx.Margin = New Thickness(10)
                txtBx.FontSize = GetFontSize(16, False)
                txtBx.Width = glSeasonW.ActualWidth / 1.75
                txtBx.TextWrapping = TextWrapping.Wrap
                ' Because RegText was cleared at the start, this branch always runs: the box is
                ' filled from the clipboard only when the clipboard text starts with the SATV10:
                ' prefix, and otherwise starts empty.
                If RegText <> "" Then
                    txtBx.Text = RegText
                Else
                    txtBx.Text = ""
                    Dim sClipBoard As String
                    sClipBoard = Trim(Clipboard.GetText)
                    If Left(sClipBoard, 7) = "SATV10:" Then
                        txtBx.Text = sClipBoard
                        RegText = sClipBoard
                    End If

                End If
                ' Right-clicking can pull a clipboard ID into the box, and each edit is copied to
                ' RegText, which is the value Register_Click saves.
                AddHandler txtBx.PreviewMouseDown, AddressOf ID_Mousedown
                AddHandler txtBx.TextChanged, AddressOf ID_TextChanged
                .Children.Add(txtBx)
            End With
            Dim stkH As StackPanel
            stkH = New StackPanel
            stkH.Orientation = Orientation.Horizontal

            stkH.HorizontalAlignment = Windows.HorizontalAlignment.Center
            Dim txt As String
            txt = ""
            If RegText = "" Then txt = "D"
            If Len(RegText) < 7 Then
                txt = "D"
            ElseIf Left(RegText, 7) <> "SATV10:" Then
                txt = "D"
            End If
            stkH.Children.Add(AddButton("Register", "3", 9000, 0, 0, True, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 20), 1, False, False, False, False, 1, ""))
            stkH.Children.Add(AddButton("Cancel", "4", 9000, 0, 0, True, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 20), 1, False, False, False, False, 1, ""))
            stk.Children.Add(stkH)

        End With
        ' Only the first show opens the window; a reshow relies on the window already being open.
        If bReshow = False Then
            msg.Owner = glSeasonW
            msg.ShowDialog()
        End If

    End Sub

    ''' <summary>
    ''' Keeps RegText in step with the text box; sender is read late-bound, so it must be an object
    ''' with a Text member.
    ''' </summary>
    Private Sub ID_TextChanged(sender As Object, e As TextChangedEventArgs)
        e.Handled = True
        RegText = sender.text
    End Sub
    ''' <summary>
    ''' On a right button press, clipboard text with the SATV10: prefix replaces RegText and the
    ''' dialog content is rebuilt in place, which refills the box from the clipboard.
    ''' </summary>
    Sub ID_Mousedown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        If Mouse.RightButton = MouseButtonState.Pressed Then
            Dim sClipBoard As String
            sClipBoard = Trim(Clipboard.GetText)
            If Left(sClipBoard, 7) = "SATV10:" Then
                RegText = sClipBoard
                ShowRegistrationScreen(True)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Dispatches on the clicked element's Tag: 1 opens the web site, 2 copies the product and
    ''' machine ID, 3 saves the ID and refreshes the licence state, and 4 closes the dialog. A Tag
    ''' that is not numeric gives Val 0 and matches no case.
    ''' </summary>
    Sub Register_Click(sender As Object, e As RoutedEventArgs)
        e.Handled = True
        Select Case CInt(Val(CType(sender, FrameworkElement).Tag))
            Case 1
                Try
                    ' A failure to start the browser is ignored and the dialog stays as it is.
                    Process.Start("www.gamevendor.example")
                Catch ex As Exception
                End Try
            Case 2
                Clipboard.Clear()
                Clipboard.SetText("Product: SAT V10" & vbCrLf & "Machine ID: " & Trim(glRegister.MID))
            Case 3
                Dim Text As String
                Text = RegText
                ' Text without the 7-character prefix is rejected and the dialog stays open.
                If Left(Text, 7) <> "SATV10:" Then
                    Exit Sub
                End If
                msg.Close()
                Dim fsF As FileStream
                fsF = New FileStream(glUserPath & "\data\registration.txt", FileMode.OpenOrCreate, FileAccess.Write)
                Dim StrF As StreamWriter = New StreamWriter(fsF)
                ' Only the part after the prefix is stored. For SATV10:ABCDEFGH the file line
                ' becomes ABCDEFGH, which fFindRegister reads as one 8-character entry.
                StrF.WriteLine(Right(Text, Len(Text) - 7))
                StrF.Close()
                fsF.Close()
                ' The licence flags are recomputed from the new file before the main screen and
                ' title are rebuilt, so both reflect the saved ID.
                SetDemo()
                SetUpMainScreen()
                ' Registered takes precedence over Demo, and Evaluation is shown only when neither
                ' flag is set.
                If glRegister.Registered = True Then
                    glSeasonW.Title = "Second and Ten " & My.Application.Info.Version.ToString & " (Registered)"
                ElseIf glRegister.Demo = True Then
                    glSeasonW.Title = "Second and Ten " & My.Application.Info.Version.ToString & " (Demo)"
                Else
                    glSeasonW.Title = "Second and Ten " & My.Application.Info.Version.ToString & " (Evaluation)"
                End If
            Case 4
                msg.Close()
        End Select
    End Sub
#End Region
End Module
