' Builds and runs the defensive play-calling panel for the current game, glGame(glGlobal.RTSGame).
' ShowDefense creates the buttons, and the click handlers write the chosen defense and its option
' flags into that game's Defense object. Every button goes into mDef in a fixed order, and code
' reaches them by position: 0–15 are base defenses whose Tag holds the defense number, and 16–22
' are option toggles. After any change the same refresh runs: ReShowDefButtons, then SetDefoptions
' (which hides options that do not apply, clears their flags and rehighlights), then SetKeyOptions
' and ShowDefFormation. ShowDefense must run before the other members, because they index mDef and
' mDefDes directly.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Collections.ObjectModel
Imports System.ComponentModel

Module Stadium_Defense

    ''' <summary>
    ''' Buttons in creation order. The index is a positional contract: 0 Run Def, 1 Sht Yds, 2 Run
    ''' Blz, 3 Inside RD, 4 Outside RD, 5 AP, 6 AP Tight, 7–9 the blitzes, 10–12 the man looks,
    ''' 13–15 the zone looks, then 16 Tight, 17 Std, 18 Extra DB, 19 Triple C, 20 Sidelines, 21
    ''' Shadow QB, 22 AGG. Adding or reordering buttons shifts every hard-coded index below.
    ''' </summary>
    Private mDef As Collection(Of Border) = New Collection(Of Border)
    ''' <summary>
    ''' Two slots (0 and 1): the title text block and the longer description text block for the
    ''' selected defense. ReShowDefButtons rewrites both on every change.
    ''' </summary>
    Private mDefDes(1) As TextBlock

    Public Sub ShowDefense()
        ' ShowTeam is called for the team in possession, and then a fresh c_Def replaces any
        ' earlier call, so each time the panel opens the defense starts from that object's
        ' defaults.
        With Globals.glGame(Globals.glGlobal.RTSGame)
            ShowTeam(.Poss, True, False)

            .Defense = New c_Def
        End With

        'Set Team
        Dim spSeason As New Grid
        ' The panel sits at row 21 of the parent and spans 19 rows. Its own grid has 19 rows and 5
        ' columns, and each row height is the window height divided by 41.
        Grid.SetRow(spSeason, 21)
        Grid.SetRowSpan(spSeason, 19)
        Grid.SetColumnSpan(spSeason, 99)
        SetGrid(spSeason, 19, 5, CSng(Globals.glSeasonW.ActualHeight / 41), "11111")

        'Teams
        Dim iButW As Integer = CInt(Globals.glSeasonW.ActualWidth / 2 / 6)

        Dim bdName As New Border

        'Def Team
        Dim iTeamID As Integer = Globals.glGame(Globals.glGlobal.RTSGame).Teams(1 - Globals.glGame(Globals.glGlobal.RTSGame).Poss).ID
        ' Poss indexes the two-element Teams array, so 1 - Poss is the other side: the defending
        ' team whose name and colours fill the banner.
        bdName.Background = GetTeamBrushB(iTeamID, 1 - Globals.glGame(Globals.glGlobal.RTSGame).Poss)
        bdName.HorizontalAlignment = System.Windows.HorizontalAlignment.Stretch
        bdName.Margin = New Thickness(GetThickness(3), 0, GetThickness(3), 0)
        Grid.SetColumnSpan(bdName, 5)
        Grid.SetRow(bdName, 0)
        spSeason.Children.Add(bdName)
        Library_WPFDisplay.AddBorderTB(bdName, Globals.glTeamDB(iTeamID).Name & " " & Globals.glTeamDB(iTeamID).Nickname, GetTeamBrushF(iTeamID, 1 - Globals.glGame(Globals.glGlobal.RTSGame).Poss), "CB", 18, "", "", 0, 0.0F, 0)

        'Blank
        mDef.Clear()

        Dim stkOffSel As New StackPanel
        Grid.SetColumn(stkOffSel, 0)
        Grid.SetRow(stkOffSel, 1)
        Grid.SetRowSpan(stkOffSel, 10)

        Globals.glSeasonW.g_playcall.Children.Add(spSeason)
        spSeason.Children.Add(stkOffSel)

        stkOffSel.Orientation = Orientation.Vertical
        stkOffSel.HorizontalAlignment = System.Windows.HorizontalAlignment.Center
        AddStkTB(stkOffSel, "Run", 0, "CH", "")
        ' The Tag given to each base button is the defense number that DefPC_Click stores in
        ' DDefense and that ReShowDefButtons compares against. Tags are unique across buttons
        ' 0–15, so at most one button is highlighted.
        mDef.Add(AddButton("Run Def", "2", 998, 0, 0, True, False, False, False, 1, 0, iButW, 1, False, False, False, False, 1, ""))
        stkOffSel.Children.Add(mDef(mDef.Count - 1))
        mDef.Add(AddButton("Sht Yds", "1", 998, 0, 0, True, False, False, False, 1, 0, iButW, 1, False, False, False, False, 1, ""))
        stkOffSel.Children.Add(mDef(mDef.Count - 1))
        mDef.Add(AddButton("Run Blz", "12", 998, 0, 0, True, False, False, False, 1, 0, iButW, 1, False, False, False, False, 1, ""))
        stkOffSel.Children.Add(mDef(mDef.Count - 1))
        mDef.Add(AddButton("Inside RD", "13", 998, 0, 0, True, False, False, False, 1, 0, iButW, 1, False, False, False, False, 1, ""))
        stkOffSel.Children.Add(mDef(mDef.Count - 1))
        mDef.Add(AddButton("Outside RD", "14", 998, 0, 0, True, False, False, False, 1, 0, iButW, 1, False, False, False, False, 1, ""))
        stkOffSel.Children.Add(mDef(mDef.Count - 1))

        stkOffSel = New StackPanel
        Grid.SetColumn(stkOffSel, 1)
        Grid.SetRow(stkOffSel, 1)
        Grid.SetRowSpan(stkOffSel, 10)
        spSeason.Children.Add(stkOffSel)

        stkOffSel.Orientation = Orientation.Vertical
        stkOffSel.HorizontalAlignment = System.Windows.HorizontalAlignment.Center
        AddStkTB(stkOffSel, "All Purpose", 0, "CH", "")
        mDef.Add(AddButton("AP", "3", 998, 0, 0, True, False, False, False, 1, 0, iButW, 1, False, False, False, False, 1, ""))
        stkOffSel.Children.Add(mDef(mDef.Count - 1))
        mDef.Add(AddButton("AP Tight", "5", 998, 0, 0, True, False, False, False, 1, 0, iButW, 1, False, False, False, False, 1, ""))
        stkOffSel.Children.Add(mDef(mDef.Count - 1))

        stkOffSel = New StackPanel
        Grid.SetColumn(stkOffSel, 2)
        Grid.SetRow(stkOffSel, 1)
        Grid.SetRowSpan(stkOffSel, 10)
        spSeason.Children.Add(stkOffSel)

        stkOffSel.Orientation = Orientation.Vertical
        stkOffSel.HorizontalAlignment = System.Windows.HorizontalAlignment.Center
        AddStkTB(stkOffSel, "Blitz", 0, "CH", "")
        mDef.Add(AddButton("Blitz LB", "8", 998, 0, 0, True, False, False, False, 1, 0, iButW, 1, False, False, False, False, 1, ""))
        stkOffSel.Children.Add(mDef(mDef.Count - 1))
        mDef.Add(AddButton("Blitz DB", "9", 998, 0, 0, True, False, False, False, 1, 0, iButW, 1, False, False, False, False, 1, ""))
        stkOffSel.Children.Add(mDef(mDef.Count - 1))
        mDef.Add(AddButton("Blitz ALL", "10", 998, 0, 0, True, False, False, False, 1, 0, iButW, 1, False, False, False, False, 1, ""))
        stkOffSel.Children.Add(mDef(mDef.Count - 1))

        stkOffSel = New StackPanel
        Grid.SetColumn(stkOffSel, 3)
        Grid.SetRow(stkOffSel, 1)
        Grid.SetRowSpan(stkOffSel, 10)
        spSeason.Children.Add(stkOffSel)

        stkOffSel.Orientation = Orientation.Vertical
        stkOffSel.HorizontalAlignment = System.Windows.HorizontalAlignment.Center
        AddStkTB(stkOffSel, "Man", 0, "CH", "")
        mDef.Add(AddButton("Bump & Run", "4", 998, 0, 0, True, False, False, False, 1, 0, iButW, 1, False, False, False, False, 1, ""))
        stkOffSel.Children.Add(mDef(mDef.Count - 1))
        mDef.Add(AddButton("Standard", "15", 998, 0, 0, True, False, False, False, 1, 0, iButW, 1, False, False, False, False, 1, ""))
        stkOffSel.Children.Add(mDef(mDef.Count - 1))
        mDef.Add(AddButton("Soft", "6", 998, 0, 0, True, False, False, False, 1, 0, iButW, 1, False, False, False, False, 1, ""))
        stkOffSel.Children.Add(mDef(mDef.Count - 1))

        stkOffSel = New StackPanel
        Grid.SetColumn(stkOffSel, 4)
        Grid.SetRow(stkOffSel, 1)
        Grid.SetRowSpan(stkOffSel, 10)
        spSeason.Children.Add(stkOffSel)

        stkOffSel.Orientation = Orientation.Vertical
        stkOffSel.HorizontalAlignment = System.Windows.HorizontalAlignment.Center
        AddStkTB(stkOffSel, "Zone", 0, "CH", "")
        mDef.Add(AddButton("Standard", "16", 998, 0, 0, True, False, False, False, 1, 0, iButW, 1, False, False, False, False, 1, ""))
        stkOffSel.Children.Add(mDef(mDef.Count - 1))
        mDef.Add(AddButton("Deep", "7", 998, 0, 0, True, False, False, False, 1, 0, iButW, 1, False, False, False, False, 1, ""))
        stkOffSel.Children.Add(mDef(mDef.Count - 1))
        mDef.Add(AddButton("Prevent", "11", 998, 0, 0, True, False, False, False, 1, 0, iButW, 1, False, False, False, False, 1, ""))
        stkOffSel.Children.Add(mDef(mDef.Count - 1))

        'Set common sits
        With Globals.glGame(Globals.glGlobal.RTSGame)
            ' Exactly one of Run Def or Sht Yds stays visible. On short yardage past second down
            ' (for example 3rd and 1), inside the 5 (YardLine above 95), or when TE3 is set for
            ' the offense, Run Def is hidden. Otherwise Sht Yds is hidden.
            If (.Down > 2 And .ToGo = 1) Or .YardLine > 95 Or .TE3(.Poss) = True Then
                mDef(0).Visibility = Visibility.Collapsed
            Else
                mDef(1).Visibility = Visibility.Collapsed
            End If
            ' Past the 80 yard line, Soft (index 12) and Deep (index 14) are removed. Past 70,
            ' Prevent (index 15) is also removed. At YardLine 85 all three are hidden.
            If .YardLine > 80 Then mDef(12).Visibility = Visibility.Collapsed
            If .YardLine > 80 Then mDef(14).Visibility = Visibility.Collapsed

            If .YardLine > 70 Then mDef(15).Visibility = Visibility.Collapsed

            ' Inside RD and Outside RD (indices 3 and 4) stay visible only when at least one of
            ' fOutRun, the season OptionPlay setting or fInHU is true.
            If fOutRun() = False And glSeasonOpt.OptionPlay = False And Engine_Defense.fInHU() = False Then
                mDef(3).Visibility = Visibility.Collapsed
                mDef(4).Visibility = Visibility.Collapsed
            End If
        End With

        'OSpread
        stkOffSel = New StackPanel
        Grid.SetColumn(stkOffSel, 0)
        Grid.SetColumnSpan(stkOffSel, 99)
        Grid.SetRow(stkOffSel, 6)
        Grid.SetRowSpan(stkOffSel, 3)
        spSeason.Children.Add(stkOffSel)

        stkOffSel.Orientation = Orientation.Vertical
        stkOffSel.HorizontalAlignment = System.Windows.HorizontalAlignment.Center
        AddStkTB(stkOffSel, "Additional Options", 0, "CH", "")
        Dim stkOV As New StackPanel
        stkOV.Orientation = Orientation.Horizontal
        stkOV.HorizontalAlignment = System.Windows.HorizontalAlignment.Center
        stkOffSel.Children.Add(stkOV)

        ' Option buttons use a widened base of 1.25 times the width, then take 0.6 of it. With the
        ' 100 pixel example, CInt(100 * 1.25) = 125 and CInt(125 * 0.6) = 75.
        iButW = CInt(iButW * 1.25)
        ' These Tags are text codes, not numbers. DefPCOpt_Click switches on them, and their
        ' positions 16–22 are fixed by this order.
        mDef.Add(AddButton("Tight", "BLT", 997, 0, 0, True, False, False, False, 1, 0, CInt(iButW * 0.6), 1, False, False, False, False, 1, ""))
        stkOV.Children.Add(mDef(mDef.Count - 1))
        mDef.Add(AddButton("Std", "BLS", 997, 0, 0, True, False, False, False, 1, 0, CInt(iButW * 0.6), 1, False, False, False, False, 1, ""))
        stkOV.Children.Add(mDef(mDef.Count - 1))
        mDef.Add(AddButton("Extra DB", "xDB", 997, 0, 0, True, False, False, False, 1, 0, CInt(iButW * 0.6), 1, False, False, False, False, 1, ""))
        stkOV.Children.Add(mDef(mDef.Count - 1))
        mDef.Add(AddButton("Triple C", "TC", 997, 0, 0, True, False, False, False, 1, 0, CInt(iButW * 0.6), 1, False, False, False, False, 1, ""))
        stkOV.Children.Add(mDef(mDef.Count - 1))
        mDef.Add(AddButton("Sidelines", "OUT", 997, 0, 0, True, False, False, False, 1, 0, CInt(iButW * 0.6), 1, False, False, False, False, 1, ""))
        stkOV.Children.Add(mDef(mDef.Count - 1))
        mDef.Add(AddButton("Shadow QB", "SHD", 997, 0, 0, True, False, False, False, 1, 0, CInt(iButW * 0.6), 1, False, False, False, False, 1, ""))
        stkOV.Children.Add(mDef(mDef.Count - 1))
        mDef.Add(AddButton("AGG", "AGG", 997, 0, 0, True, False, False, False, 1, 0, CInt(iButW * 0.6), 1, False, False, False, False, 1, ""))
        stkOV.Children.Add(mDef(mDef.Count - 1))


        stkOffSel = New StackPanel
        Grid.SetColumn(stkOffSel, 4)
        Grid.SetColumnSpan(stkOffSel, 99)
        Grid.SetRow(stkOffSel, 9)
        Grid.SetRowSpan(stkOffSel, 2)
        spSeason.Children.Add(stkOffSel)

        stkOffSel.Orientation = Orientation.Vertical
        stkOffSel.HorizontalAlignment = System.Windows.HorizontalAlignment.Center
        ' The OK button is not added to mDef, so it does not shift the option indices.
        stkOffSel.Children.Add(AddButton("OK", "OK", 1000, 0, 0, True, False, False, False, 1, 0, CInt(iButW * 0.6), 1, False, True, False, False, 1, ""))

        ' A DDefense of 0 means nothing is chosen yet, so AP (defense 3) is preselected. Every
        ' later lookup and highlight then has a real defense number.
        If glGame(glGlobal.RTSGame).Defense.DDefense = 0 Then glGame(glGlobal.RTSGame).Defense.DDefense = 3

        AddGridTB(spSeason, CStr(GetDefenseDescriptions(glGame(glGlobal.RTSGame).Defense.DDefense, True)), glGlobal.fBrush, 9, 0, "LBUM", 16, 1, 2, "", "", 0, 0.0F, 0.0F)
        ' This takes the last child of spSeason as the text block just created, so it relies on
        ' AddGridTB appending to spSeason.Children. Nothing may be added between the two calls.
        mDefDes(0) = spSeason.Children(spSeason.Children.Count - 1)

        AddGridTB(spSeason, CStr(GetDefenseDescriptions(glGame(glGlobal.RTSGame).Defense.DDefense, False)), glGlobal.fBrush, 10, 0, "LWM^", 15, 8, 99, "", "", 0, 0.0F, 0.0F)
        mDefDes(1) = spSeason.Children(spSeason.Children.Count - 1)

        ' Order matters here. mDefDes must already be assigned because ReShowDefButtons writes to
        ' it. SetDefoptions must run before the key and formation refreshes so that cleared flags
        ' are not shown.
        ReShowDefButtons()
        SetDefoptions()

        SetKeyOptions()

        'Set av
        ShowDefFormation()
    End Sub


    ''' <summary>
    ''' Reads the descriptions file from disk on every call, finds the def element whose Number
    ''' attribute equals iDef, and returns the text of the first title (bTitle True) or description
    ''' child. If no element matches, it returns an empty string.
    ''' </summary>
    Public Function GetDefenseDescriptions(ByVal iDef As Integer, Optional ByVal bTitle As Boolean = True) As Object
        GetDefenseDescriptions = ""

        Dim xmlD As New Xml.XmlDocument

        xmlD.Load(glPath & "data\defense\descriptions.xml")

        Dim xmlSt As Xml.XmlNodeList = xmlD.SelectNodes("/defense/def")

        Dim Nde As Xml.XmlNode
        Dim xmlN As Xml.XmlNode

        Dim sTit As String = "title"
        If bTitle = False Then sTit = "description"
        For Each Nde In xmlSt
            ' The attribute string is compared with an Integer, so VB converts it and compares
            ' numerically; for example, the attribute "3" matches iDef 3.
            If Nde.Attributes.GetNamedItem("Number").Value = iDef Then
                For Each xmlN In Nde.SelectNodes(sTit)
                    ' Only the first matching child is used. Its first child node supplies the
                    ' text, so an element whose text is wrapped in another node returns that inner
                    ' node's text.
                    GetDefenseDescriptions = xmlN.ChildNodes.Item(0).InnerText
                    Exit For
                Next
                Exit For
            End If
        Next
    End Function

    Public Sub Def_Set_Click()

        ' ShowTeam is called again for the offense. The final argument is True here, where
        ' ShowDefense passed False.
        ShowTeam(glGame(glGlobal.RTSGame).Poss, True, True)

        If glInternet.Connected = True Then SendDefPlay()

        ' With a network connection the play is sent first, and only the server calls Snap, so a
        ' client waits. Offline, Snap is always called.
        If glInternet.Connected = True Then
            If glInternet.AmIServer = True Then Snap()
        Else
            Snap()
        End If
    End Sub
    ''' <summary>
    ''' Handles every base defense button. The clicked button's Tag becomes the new DDefense, and
    ''' then the full refresh sequence runs.
    ''' </summary>
    Public Sub DefPC_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        e.Handled = True

        Dim Tab As String = CStr(CType(sender, FrameworkElement).Tag)
        ' Val reads the leading number from the Tag, so "12" gives 12. A Tag with no leading
        ' digits would give 0.
        glGame(glGlobal.RTSGame).Defense.DDefense = CInt(Val(Tab))


        ReShowDefButtons()
        SetDefoptions()

        SetKeyOptions()

        'Set av
        ShowDefFormation()
    End Sub
    ''' <summary>
    ''' Decides which option buttons apply to the current DDefense. It clears Defense flags and keys
    ''' that cannot combine with that defense, applies the extra-DB rules, and finally rehighlights
    ''' the option buttons to match.
    ''' </summary>
    Public Sub SetDefoptions()
        'In HU?
        Dim bInHU As Boolean = Engine_Defense.fInHU()
        Dim bAGG As Boolean = False

        With glGA(glGlobal.RTSGame)
            ' AGG is offered only after the third quarter and with under 300 seconds left. It also
            ' requires the offense to be level or ahead, or the defense to lead by less than
            ' TDValue. With TDValue 7, a defense ahead 20–14 qualifies (20 < 21), while one ahead
            ' 21–14 does not.
            If .Quarter > 3 And ((.Pts(0, glGame(glGlobal.RTSGame).Poss) >= .Pts(0, 1 - glGame(glGlobal.RTSGame).Poss)) Or (.Pts(0, 1 - glGame(glGlobal.RTSGame).Poss) > .Pts(0, glGame(glGlobal.RTSGame).Poss) And .Pts(0, 1 - glGame(glGlobal.RTSGame).Poss) < .Pts(0, glGame(glGlobal.RTSGame).Poss) + glGame(glGlobal.RTSGame).TDValue)) Then
                If glGame(glGlobal.RTSGame).Seconds < 300 Then bAGG = True
            End If
        End With

        If bAGG = True Then
            mDef(22).Visibility = Visibility.Visible
        Else
            mDef(22).Visibility = Visibility.Collapsed
        End If

        With glGame(glGlobal.RTSGame).Defense
            'Disable DC
            'Disable BLT STD
            'Disable Triple Coverage


            Select Case .DDefense
                ' Run-oriented defenses (1, 2, 13, 14) allow no option buttons. Their option
                ' flags, both DC slots and PassKey are reset. RunKey is left as it was.
                Case 1, 2, 13, 14
                    mDef(16).Visibility = Visibility.Collapsed 'BLT
                    mDef(17).Visibility = Visibility.Collapsed 'BLS
                    mDef(18).Visibility = Visibility.Collapsed 'Xtra DB
                    mDef(19).Visibility = Visibility.Collapsed 'Trip Coverage
                    mDef(20).Visibility = Visibility.Collapsed 'Outside Runs
                    mDef(21).Visibility = Visibility.Collapsed 'Shadow QB

                    .D2DB = False
                    .TRP = False
                    .ShadowQB = False
                    .Outside = False

                    .DC(1) = 0
                    .DC(2) = 0
                    .PassKey = 0

                ' For the AP defenses only one key survives, in priority order: RunKey first, then
                ' DC(1), then PassKey. The lower ones are zeroed. DC(2) is always cleared.
                Case 3, 5 'AP 2DB/Tight (No Man Cov)
                    mDef(16).Visibility = Visibility.Collapsed 'BLT
                    mDef(17).Visibility = Visibility.Collapsed 'BLS
                    mDef(18).Visibility = Visibility.Collapsed 'Xtra DB   
                    mDef(19).Visibility = Visibility.Collapsed 'Trip Coverage
                    mDef(21).Visibility = Visibility.Collapsed 'Shadow QB
                    ' Sidelines is forced visible only when fInHU is true. Otherwise its
                    ' visibility is left as it already was, and the Outside flag is not touched.
                    If bInHU = True Then
                        mDef(20).Visibility = Visibility.Visible 'Outside Runs
                    End If

                    .D2DB = False
                    .TRP = False
                    .ShadowQB = False

                    .DC(2) = 0
                    If .RunKey > 0 Then
                        .PassKey = 0
                        .DC(1) = 0
                    ElseIf .DC(1) > 0 Then
                        .PassKey = 0
                    End If

                ' Blitzes show the Tight/Std pair. Blitz ALL (10) also drops Extra DB. DC(1)
                ' survives only when D2DB is set, and the code's own comment calls that a three-DB
                ' blitz.
                Case 8, 9, 10 'Blitz DC>0
                    mDef(16).Visibility = Visibility.Visible 'BLT
                    mDef(17).Visibility = Visibility.Visible 'BLS
                    If .DDefense = 10 Then
                        mDef(18).Visibility = Visibility.Collapsed 'Xtra DB
                        .D2DB = False
                    Else
                        mDef(18).Visibility = Visibility.Visible 'Xtra DB
                    End If
                    mDef(19).Visibility = Visibility.Collapsed 'Trip Coverage
                    mDef(21).Visibility = Visibility.Collapsed 'Shadow QB
                    mDef(20).Visibility = Visibility.Collapsed 'Outside Runs

                    .TRP = False
                    .ShadowQB = False
                    .Outside = False

                    .RunKey = 0
                    .PassKey = 0

                    If Not .D2DB Then .DC(1) = 0 'Otherwise its a 3 DB Blitz
                    .DC(2) = 0


                ' Man coverages keep Extra DB and Shadow QB available. DC(2) survives only with
                ' D2DB set and TRP off. Triple C is then shown only for D2DB with DC(1) > 0 and
                ' DC(2) = 0, and otherwise TRP is cleared. For example, D2DB True, TRP True,
                ' DC(1)=2, DC(2)=3 clears DC(2) and keeps Triple C. The same values with TRP False
                ' keep DC(2), which hides Triple C.
                Case 4, 6, 15 'Coverage
                    mDef(16).Visibility = Visibility.Collapsed 'BLT
                    mDef(17).Visibility = Visibility.Collapsed 'BLS
                    mDef(18).Visibility = Visibility.Visible 'Xtra DB
                    mDef(19).Visibility = Visibility.Visible 'Trip Coverage
                    mDef(21).Visibility = Visibility.Visible 'Shadow QB
                    If bInHU = True Then
                        mDef(20).Visibility = Visibility.Visible 'Outside Runs
                    End If

                    .RunKey = 0
                    .PassKey = 0
                    If Not .D2DB Or .TRP Then
                        .DC(2) = 0
                    End If
                    If .D2DB = True And .DC(1) > 0 And .DC(2) = 0 Then
                        mDef(19).Visibility = Visibility.Visible
                    Else
                        mDef(19).Visibility = Visibility.Collapsed
                        .TRP = False

                    End If

                ' Deep and zone Standard keep Extra DB and leave D2DB and Outside as they were.
                ' TRP, ShadowQB, both DC slots and both keys are reset.
                Case 7, 16 'Deep, Standard
                    mDef(16).Visibility = Visibility.Collapsed 'BLT
                    mDef(17).Visibility = Visibility.Collapsed 'BLS
                    mDef(18).Visibility = Visibility.Visible 'Xtra DB
                    mDef(19).Visibility = Visibility.Collapsed 'Trip Coverage
                    mDef(21).Visibility = Visibility.Collapsed 'Shadow QB
                    If bInHU = True Then
                        mDef(20).Visibility = Visibility.Visible 'Outside Runs
                    End If

                    .TRP = False
                    .ShadowQB = False

                    .DC(1) = 0
                    .DC(2) = 0

                    .PassKey = 0
                    .RunKey = 0

                Case 11 'Prevent
                    mDef(16).Visibility = Visibility.Collapsed 'BLT
                    mDef(17).Visibility = Visibility.Collapsed 'BLS
                    mDef(18).Visibility = Visibility.Collapsed 'Xtra DB
                    mDef(19).Visibility = Visibility.Collapsed 'Trip Coverage
                    mDef(20).Visibility = Visibility.Collapsed 'Outside Runs
                    mDef(21).Visibility = Visibility.Collapsed 'Shadow QB

                    .TRP = False
                    .D2DB = False
                    .ShadowQB = False

                    .DC(1) = 0
                    .DC(2) = 0
                    .PassKey = 0
                    .RunKey = 0

                Case 12 'Run Blitz
                    mDef(16).Visibility = Visibility.Collapsed 'BLT
                    mDef(17).Visibility = Visibility.Collapsed 'BLS
                    mDef(18).Visibility = Visibility.Collapsed 'Xtra DB
                    mDef(19).Visibility = Visibility.Collapsed 'Trip Coverage
                    mDef(20).Visibility = Visibility.Collapsed 'Outside Runs
                    mDef(21).Visibility = Visibility.Collapsed 'Shadow QB

                    .D2DB = False
                    .TRP = False
                    .ShadowQB = False
                    .Outside = False

                    .DC(1) = 0
                    .DC(2) = 0
                    .PassKey = 0
                    .RunKey = 0

            End Select

            ' The season NoDB option overrides the cases above. Otherwise, when the game's UseXDB
            ' is off, only Soft (6) and Deep (7) keep the extra DB. Every other defense hides it
            ' and clears D2DB.
            If glSeasonOpt.NoDB Then
                mDef(18).Visibility = Visibility.Collapsed
                .D2DB = False
            Else
                If glGame(glGlobal.RTSGame).UseXDB = False Then
                    Select Case .DDefense
                        Case 6, 7 'Soft/deep keep xdb
                        Case Else
                            mDef(18).Visibility = Visibility.Collapsed
                            .D2DB = False
                    End Select
                End If
            End If


        End With

        ' Highlights are redrawn last, so they reflect any flags cleared above rather than the
        ' values before this call.
        ReShowDefOptButtons()
    End Sub
    ''' <summary>
    ''' Handles the option buttons by Tag code. Most codes toggle their flag, while BLT and BLS act
    ''' as a pair that sets or clears the single BLT flag. SetDefoptions then runs, and it can
    ''' immediately clear a flag just toggled on if the current defense does not allow it.
    ''' </summary>
    Public Sub DefPCOpt_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        e.Handled = True

        Dim Tab As String = CStr(CType(sender, FrameworkElement).Tag)
        Dim bBor As Border = CType(FindAncestor(sender), Border)

        With glGame(glGlobal.RTSGame)

            Select Case Tab
                Case "xDB"
                    ' The highlight set here is only provisional. ReShowDefOptButtons, called from
                    ' SetDefoptions below, redraws every option from the final flags.
                    .Defense.D2DB = Not .Defense.D2DB

                    HighlightButton(mDef(18), .Defense.D2DB)
                Case "BLT"
                    .Defense.BLT = True
                    HighlightButton(mDef(16), True)
                    HighlightButton(mDef(17), False)
                Case "BLS"
                    .Defense.BLT = False
                    HighlightButton(mDef(17), True)
                    HighlightButton(mDef(16), False)
                Case "TC"
                    .Defense.TRP = Not .Defense.TRP
                    HighlightButton(mDef(19), .Defense.TRP)
                Case "SHD"
                    .Defense.ShadowQB = Not .Defense.ShadowQB
                    HighlightButton(mDef(21), .Defense.ShadowQB)
                Case "OUT"
                    .Defense.Outside = Not .Defense.Outside
                    HighlightButton(mDef(20), .Defense.Outside)
                Case "AGG"
                    .Defense.AGG = Not .Defense.AGG
                    HighlightButton(mDef(22), .Defense.AGG)
            End Select

            SetDefoptions()

            SetKeyOptions()

            'Set av
            ShowDefFormation()
        End With
    End Sub

    ''' <summary>
    ''' Buttons 0–15 are highlighted when their Tag equals DDefense as plain text. For example,
    ''' DDefense 16 lights only the zone Standard button, since man Standard carries Tag 15. The
    ''' title and description text are then reloaded for that defense.
    ''' </summary>
    Public Sub ReShowDefButtons()
        For iCount As Integer = 0 To 15
            HighlightButton(mDef(iCount), (mDef(iCount).Tag = Format(glGame(glGlobal.RTSGame).Defense.DDefense, "")))
        Next

        mDefDes(0).Text = CStr(GetDefenseDescriptions(glGame(glGlobal.RTSGame).Defense.DDefense, True))
        mDefDes(1).Text = CStr(GetDefenseDescriptions(glGame(glGlobal.RTSGame).Defense.DDefense, False))
    End Sub
    Public Sub ReShowDefOptButtons()
        With glGame(glGlobal.RTSGame)
            'OPTIONS
            HighlightButton(mDef(18), .Defense.D2DB)
            HighlightButton(mDef(16), .Defense.BLT)
            ' Std has no flag of its own. It lights whenever BLT is false, so exactly one of Tight
            ' or Std is always highlighted.
            HighlightButton(mDef(17), Not .Defense.BLT)
            HighlightButton(mDef(19), .Defense.TRP)
            HighlightButton(mDef(21), .Defense.ShadowQB)
            HighlightButton(mDef(20), .Defense.Outside)
            HighlightButton(mDef(22), .Defense.AGG)
        End With
    End Sub

    ''' <summary>
    ''' The Border's Child must be a Button, or the CType fails. Off gives a Back_D background with
    ''' Fore text. On swaps to a Yellow background with Back_D text. New brushes are built on each
    ''' call.
    ''' </summary>
    Public Sub HighlightButton(ByVal Border As Border, ByVal bON As Boolean)

        'Off
        Dim Btn As Button = CType(Border.Child, Button)
        With Border
            .Background = New SolidColorBrush(glSkin.Back_D)
            .BorderBrush = New SolidColorBrush(glSkin.Fore)
            If bON = True Then
                .BorderBrush = New SolidColorBrush(glSkin.Fore)
                .Background = New SolidColorBrush(glSkin.Yellow)
            End If
        End With

        Btn.Foreground = New SolidColorBrush(glSkin.Fore)
        If bON = True Then
            Btn.Foreground = New SolidColorBrush(glSkin.Back_D)
        End If

    End Sub

End Module
