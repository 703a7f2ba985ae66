' Mouse handlers for the team roster grid cells, each of which reads a row index from the clicked
' element's Tag and edits a field in the shared global arrays glPlayersDB (skill rows) or glDefDB
' (defensive rows). A right click raises the value and any other click lowers it, toggles it or
' cycles it, and most fields stay within a floor and a cap. Handlers for attempt and count fields
' repaint only the clicked TextBlock. The defensive rating handlers recompute key defenders and
' redraw the whole defensive roster, while the fumble handler updates the player, then the team
' total, then the roster view. Two position handlers route a negative Tag with a right click to a
' position change, and every other click to the player editor.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Partial Module Display_TeamRoster


    ''' <summary>
    ''' Right click adds one to XP_Att but never above BaseXP_Att, and any other click takes one off
    ''' but never below 0. With a base of 30 and a value of 30, a right click changes nothing and a
    ''' left click gives 29, which is then drawn in hbrush.
    ''' </summary>
    Public Sub KXP_Click(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        ' Marking the routed mouse event handled keeps parent elements from also reacting to the
        ' same click.
        e.Handled = True

        ' Val gives 0 for a Tag that is not numeric, so such a cell would address element 0 of the
        ' array.
        Dim x As Integer = Val(CType(sender, FrameworkElement).Tag)
        ' The cast throws if the sender is not a TextBlock, so this handler only works when
        ' attached to TextBlock cells.
        Dim TB As TextBlock = CType(sender, TextBlock)

        Dim rightButton As Boolean = (e.RightButton = MouseButtonState.Pressed)
        With glPlayersDB(x).K
            If rightButton Then
                If .XP_Att < .BaseXP_Att Then .XP_Att += 1
            Else
                If .XP_Att > 0 Then .XP_Att -= 1
            End If

            ' A zero count is shown as blank spaces rather than "0".
            Dim s As String = "   "
            If .XP_Att > 0 Then s = Format(.XP_Att)

            TB.Text = s
            TB.Foreground = glGlobal.fBrush
            ' hbrush marks a value reduced below its base, and fBrush is the colour when it is at
            ' base.
            If .XP_Att < .BaseXP_Att Then TB.Foreground = glGlobal.hbrush
        End With


    End Sub

    ''' <summary>
    ''' Moves BaseRatO by whole steps and never below 0 on a left click. The new value is dropped,
    ''' with the cell left as it was, when BaseRatO plus BaseRatI would exceed twice BaseRat. For
    ''' example, with BaseRat 5, BaseRatI 6 and BaseRatO 4, a right click tries 5, and 5+6=11 is
    ''' above 10, so it exits.
    ''' </summary>
    Public Sub RBO_Click(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        e.Handled = True

        Dim x As Integer = Val(CType(sender, FrameworkElement).Tag)
        Dim TB As TextBlock = CType(sender, TextBlock)

        Dim rightButton As Boolean = (e.RightButton = MouseButtonState.Pressed)
        With glPlayersDB(x).RB
            Dim v2 As Single = .BaseRatO

            If rightButton Then
                v2 += 1.0
            Else
                If v2 > 0.0 Then v2 -= 1.0
            End If

            ' The sum test runs for decrements too, so a left click is also refused while the
            ' total would still be above the limit.
            If v2 + .BaseRatI > .BaseRat * 2 Then Exit Sub

            .BaseRatO = v2


            ' The cell shows the value after it passes through fGetRun for the current team, not
            ' the stored number itself.
            Dim s As String = Format(fGetRun(.BaseRatO, glGlobal.Team))
            TB.Text = s
            TB.Foreground = glGlobal.fBrush
        End With



    End Sub

    ''' <summary>
    ''' Either mouse button flips Starter(0): with 1 - value, a 0 becomes 1 and a 1 becomes 0. "Y"
    ''' is shown for 1 and blanks for 0.
    ''' </summary>
    Public Sub OffStarter_Click(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        e.Handled = True

        Dim x As Integer = Val(CType(sender, FrameworkElement).Tag)
        Dim TB As TextBlock = CType(sender, TextBlock)

        Dim rightButton As Boolean = (e.RightButton = MouseButtonState.Pressed)

        With glDefDB(x).Def


            .Starter(0) = 1 - .Starter(0)

            Dim s As String = "  "
            If .Starter(0) = 1 Then s = "Y"

            TB.Text = s

        End With
    End Sub

    ''' <summary>
    ''' Works the same way as the offensive starter flag, but on Starter(1).
    ''' </summary>
    Public Sub DefStarter_Click(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        e.Handled = True

        Dim x As Integer = Val(CType(sender, FrameworkElement).Tag)
        Dim TB As TextBlock = CType(sender, TextBlock)

        Dim rightButton As Boolean = (e.RightButton = MouseButtonState.Pressed)

        With glDefDB(x).Def


            .Starter(1) = 1 - .Starter(1)

            Dim s As String = "  "
            If .Starter(1) = 1 Then s = "Y"

            TB.Text = s

        End With
    End Sub

    ''' <summary>
    ''' Each click cycles Star(1) through 0, 1 and 2 and back to 0, shown as blank, "*" or "**".
    ''' </summary>
    Public Sub DefStar_Click(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        e.Handled = True

        Dim x As Integer = Val(CType(sender, FrameworkElement).Tag)
        Dim TB As TextBlock = CType(sender, TextBlock)

        Dim rightButton As Boolean = (e.RightButton = MouseButtonState.Pressed)

        With glDefDB(x).Def


            .Star(1) += 1
            If .Star(1) > 2 Then .Star(1) = 0

            Dim s As String = "  "
            If .Star(1) = 1 Then s = "*"
            If .Star(1) = 2 Then s = "**"


            TB.Text = s

        End With
    End Sub

    ''' <summary>
    ''' Changes RunDef by one and clamps it to 0..12. It then rebuilds the key defenders and redraws
    ''' the roster, so the clicked TextBlock is refreshed by the redraw rather than written here.
    ''' </summary>
    Public Sub DefRunDef_Click(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        e.Handled = True

        Dim x As Integer = Val(CType(sender, FrameworkElement).Tag)
        Dim TB As TextBlock = CType(sender, TextBlock)

        Dim rightButton As Boolean = (e.RightButton = MouseButtonState.Pressed)

        With glDefDB(x).Def

            If rightButton Then
                .RunDef += 1
            Else
                .RunDef -= 1
            End If

            If .RunDef < 0 Then .RunDef = 0
            If .RunDef > 12 Then .RunDef = 12


            ' In draft mode the team's key defenders come from GetKeyDefDraft, and otherwise from
            ' GetKeyDef. This runs before ShowDefensiveRoster so that the redraw shows the new
            ' selection.
            If glTeamDB(glGlobal.Team).Draft Then
                GetKeyDefDraft(False, False, glGlobal.Team, True)
            Else
                GetKeyDef(False, 0)
            End If

            ShowDefensiveRoster()

        End With
    End Sub

    ''' <summary>
    ''' Same clamp-and-recompute flow as RunDef, on PCDef within 0..12.
    ''' </summary>
    Public Sub DefPCDef_Click(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        e.Handled = True

        Dim x As Integer = Val(CType(sender, FrameworkElement).Tag)
        Dim TB As TextBlock = CType(sender, TextBlock)

        Dim rightButton As Boolean = (e.RightButton = MouseButtonState.Pressed)

        With glDefDB(x).Def

            If rightButton Then
                .PCDef += 1
            Else
                .PCDef -= 1
            End If

            If .PCDef < 0 Then .PCDef = 0
            If .PCDef > 12 Then .PCDef = 12

            If glTeamDB(glGlobal.Team).Draft Then
                GetKeyDefDraft(False, False, glGlobal.Team, True)
            Else
                GetKeyDef(False, 0)
            End If

            ShowDefensiveRoster()

        End With
    End Sub

    ''' <summary>
    ''' Same clamp-and-recompute flow, on SackDef within 0..12.
    ''' </summary>
    Public Sub DefSackDef_Click(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        e.Handled = True

        Dim x As Integer = Val(CType(sender, FrameworkElement).Tag)
        Dim TB As TextBlock = CType(sender, TextBlock)

        Dim rightButton As Boolean = (e.RightButton = MouseButtonState.Pressed)

        With glDefDB(x).Def

            If rightButton Then
                .SackDef += 1
            Else
                .SackDef -= 1
            End If

            If .SackDef < 0 Then .SackDef = 0
            If .SackDef > 12 Then .SackDef = 12


            If glTeamDB(glGlobal.Team).Draft Then
                GetKeyDefDraft(False, False, glGlobal.Team, True)
            Else
                GetKeyDef(False, 0)
            End If

            ShowDefensiveRoster()

        End With
    End Sub

    ''' <summary>
    ''' Same clamp-and-recompute flow, on LPCDef within 0..12.
    ''' </summary>
    Public Sub DefLPCDef_Click(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        e.Handled = True

        Dim x As Integer = Val(CType(sender, FrameworkElement).Tag)
        Dim TB As TextBlock = CType(sender, TextBlock)

        Dim rightButton As Boolean = (e.RightButton = MouseButtonState.Pressed)

        With glDefDB(x).Def

            If rightButton Then
                .LPCDef += 1
            Else
                .LPCDef -= 1
            End If

            If .LPCDef < 0 Then .LPCDef = 0
            If .LPCDef > 12 Then .LPCDef = 12

            If glTeamDB(glGlobal.Team).Draft Then
                GetKeyDefDraft(False, False, glGlobal.Team, True)
            Else
                GetKeyDef(False, 0)
            End If

            ShowDefensiveRoster()

        End With
    End Sub


    ''' <summary>
    ''' Works like the defensive ratings, but RunOff has a floor of 1 instead of 0, so a left click
    ''' at 1 leaves it at 1.
    ''' </summary>
    Public Sub OffRunDef_Click(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        e.Handled = True

        Dim x As Integer = Val(CType(sender, FrameworkElement).Tag)
        Dim TB As TextBlock = CType(sender, TextBlock)

        Dim rightButton As Boolean = (e.RightButton = MouseButtonState.Pressed)

        With glDefDB(x).Def

            If rightButton Then
                .RunOff += 1
            Else
                .RunOff -= 1
            End If

            If .RunOff < 1 Then .RunOff = 1
            If .RunOff > 12 Then .RunOff = 12

            If glTeamDB(glGlobal.Team).Draft Then
                GetKeyDefDraft(False, False, glGlobal.Team, True)
            Else
                GetKeyDef(False, 0)
            End If


            ShowDefensiveRoster()

        End With
    End Sub

    ''' <summary>
    ''' PROff also uses the range 1..12 before key defenders are recomputed and the roster is
    ''' redrawn.
    ''' </summary>
    Public Sub OffPRDef_Click(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        e.Handled = True

        Dim x As Integer = Val(CType(sender, FrameworkElement).Tag)
        Dim TB As TextBlock = CType(sender, TextBlock)

        Dim rightButton As Boolean = (e.RightButton = MouseButtonState.Pressed)

        With glDefDB(x).Def

            If rightButton Then
                .PROff += 1
            Else
                .PROff -= 1
            End If

            If .PROff < 1 Then .PROff = 1
            If .PROff > 12 Then .PROff = 12

            If glTeamDB(glGlobal.Team).Draft Then
                GetKeyDefDraft(False, False, glGlobal.Team, True)
            Else
                GetKeyDef(False, 0)
            End If

            ShowDefensiveRoster()

        End With
    End Sub

    ''' <summary>
    ''' Same clamp-and-recompute flow, on IntDef within 0..12.
    ''' </summary>
    Public Sub DefIntDef_Click(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        e.Handled = True

        Dim x As Integer = Val(CType(sender, FrameworkElement).Tag)
        Dim TB As TextBlock = CType(sender, TextBlock)

        Dim rightButton As Boolean = (e.RightButton = MouseButtonState.Pressed)

        With glDefDB(x).Def

            If rightButton Then
                .IntDef += 1
            Else
                .IntDef -= 1
            End If

            If .IntDef < 0 Then .IntDef = 0
            If .IntDef > 12 Then .IntDef = 12


            If glTeamDB(glGlobal.Team).Draft Then
                GetKeyDefDraft(False, False, glGlobal.Team, True)
            Else
                GetKeyDef(False, 0)
            End If

            ShowDefensiveRoster()

        End With
    End Sub

    ''' <summary>
    ''' Cycles Star(0) through 0, 1 and 2 in the same way as the defensive star cell.
    ''' </summary>
    Public Sub OffStar_Click(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        e.Handled = True

        Dim x As Integer = Val(CType(sender, FrameworkElement).Tag)
        Dim TB As TextBlock = CType(sender, TextBlock)

        Dim rightButton As Boolean = (e.RightButton = MouseButtonState.Pressed)

        With glDefDB(x).Def


            .Star(0) += 1
            If .Star(0) > 2 Then .Star(0) = 0

            Dim s As String = "  "
            If .Star(0) = 1 Then s = "*"
            If .Star(0) = 2 Then s = "**"


            TB.Text = s

        End With
    End Sub

    ''' <summary>
    ''' Fumble may go down to -1 by left clicks but no lower, and a right click has no cap. At -1
    ''' the rating is forced to 0 instead of being computed. The player's FumbRat is set first, then
    ''' the team total, then the roster is redrawn.
    ''' </summary>
    Public Sub RBFumble_Click(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        e.Handled = True

        Dim x As Integer = Val(CType(sender, FrameworkElement).Tag)
        Dim TB As TextBlock = CType(sender, TextBlock)

        Dim rightButton As Boolean = (e.RightButton = MouseButtonState.Pressed)

        With glPlayersDB(x).RB

            If rightButton Then
                .Fumble += 1
            Else
                If .Fumble > -1 Then .Fumble -= 1
            End If

            If .Fumble > -1 Then
                GetFumbleRating(x)
            Else
                .FumbRat = 0
            End If
            SetTeamFumble()
            ShowActualRoster()

        End With
    End Sub

    Public Sub GetFumbleRating(ByVal sP As Integer) 'Displayed as 2000 - Fumbs Lost per ball touch
        'Normal would be 10 - 18 or so. RPG is based on total rushes(including drawup), so the %
        'of ball touches for the RB would be roughly 90% anytime 1RB for now.

        With glPlayersDB(sP)
            ' With real touch stats the rating is Fumble / RealStatsT(12) * 2000. For example, 4
            ' fumbles over 400 gives 20. Math.Round to 0 digits rounds halves to the even number.
            If .RealStatsT(12) > 0 Then
                .RB.FumbRat = CInt(Math.Round(.RB.Fumble / .RealStatsT(12) * 2000, 0))
            Else
                ' Without real stats the touches are estimated from RPG. When RPG is 0, FumbRat is
                ' left unchanged.
                If .RB.RPG > 0 Then
                    Dim v As Integer
                    ' StatsO(60) gives the multiplier used for the game count. When it is 0,
                    ' GetTeamGames is called with it before use.
                    Dim team As Integer = glTeamDB(glGlobal.Team).StatsO(60)
                    If team = 0 Then Call GetTeamGames(v, team, glGlobal.Team, 0)
                    ' Any count below 12 is raised to 12, so the estimate never uses fewer than 12
                    ' games.
                    If team < 12 Then team = 12
                    ' Touches are RPG × games, minus half a carry per game when RPGAdd is set. For
                    ' example, with RPG 15, RPGAdd 1 and 16 games, 240 − 8 = 232, and 2 fumbles
                    ' give 2/232×2000 ≈ 17.
                    .RB.FumbRat = CInt(Math.Round(.RB.Fumble / (.RB.RPG * team - .RB.RPGAdd * team / 2) * 2000, 0))
                End If
            End If
        End With
    End Sub


    ''' <summary>
    ''' The mirror of RBO_Click for BaseRatI, with the same rule: the change is refused when
    ''' BaseRatI plus BaseRatO would pass twice BaseRat.
    ''' </summary>
    Public Sub RBI_Click(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        e.Handled = True

        Dim x As Integer = Val(CType(sender, FrameworkElement).Tag)
        Dim TB As TextBlock = CType(sender, TextBlock)

        Dim rightButton As Boolean = (e.RightButton = MouseButtonState.Pressed)
        With glPlayersDB(x).RB
            Dim v2 As Single = .BaseRatI

            If rightButton Then
                v2 += 1.0
            Else
                If v2 > 0.0 Then v2 -= 1.0
            End If

            If v2 + .BaseRatO > .BaseRat * 2 Then Exit Sub

            .BaseRatI = v2

            Dim s As String = "   "
            TB.Text = Format(fGetRun(.BaseRatI, glGlobal.Team))
            TB.Foreground = glGlobal.fBrush
        End With


    End Sub

    '
    '****  Key ATT

    '------------  K 

    Public Sub KKO_Click(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        ' Kickoff attempts follow the same rule as XP attempts: they are capped at BaseKO_Att,
        ' floored at 0, and drawn in hbrush below base.
        e.Handled = True

        Dim x As Integer = Val(CType(sender, FrameworkElement).Tag)
        Dim TB As TextBlock = CType(sender, TextBlock)

        Dim rightButton As Boolean = (e.RightButton = MouseButtonState.Pressed)
        With glPlayersDB(x).K
            If rightButton Then
                If .KO_Att < .BaseKO_Att Then .KO_Att += 1
            Else
                If .KO_Att > 0 Then .KO_Att -= 1
            End If

            Dim s As String = "   "
            If .KO_Att > 0 Then s = Format(.KO_Att)

            TB.Text = s
            TB.Foreground = glGlobal.fBrush
            If .KO_Att < .BaseKO_Att Then TB.Foreground = glGlobal.hbrush


        End With
    End Sub

    '------------  P 


    Public Sub PAtt_Click(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        ' Punt attempts are capped at BaseP_Att and floored at 0, with zero shown as blanks.
        e.Handled = True

        Dim x As Integer = Val(CType(sender, FrameworkElement).Tag)
        Dim TB As TextBlock = CType(sender, TextBlock)

        Dim rightButton As Boolean = (e.RightButton = MouseButtonState.Pressed)
        With glPlayersDB(x).P
            If rightButton Then
                If .P_Att < .BaseP_Att Then .P_Att += 1
            Else
                If .P_Att > 0 Then .P_Att -= 1
            End If

            Dim s As String = "   "
            If .P_Att > 0 Then s = Format(.P_Att)

            TB.Text = s
            TB.Foreground = glGlobal.fBrush
            If .P_Att < .BaseP_Att Then TB.Foreground = glGlobal.hbrush
        End With


    End Sub

    '------------  KR 


    Public Sub KRAtt_Click(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        ' Kick return attempts are capped at BaseKR_Att and floored at 0.
        e.Handled = True

        Dim x As Integer = Val(CType(sender, FrameworkElement).Tag)
        Dim TB As TextBlock = CType(sender, TextBlock)

        Dim rightButton As Boolean = (e.RightButton = MouseButtonState.Pressed)
        With glPlayersDB(x).KR
            If rightButton Then
                If .KR_Att < .BaseKR_Att Then .KR_Att += 1
            Else
                If .KR_Att > 0 Then .KR_Att -= 1
            End If

            Dim s As String = "   "
            If .KR_Att > 0 Then s = Format(.KR_Att)

            TB.Text = s
            TB.Foreground = glGlobal.fBrush
            If .KR_Att < .BaseKR_Att Then TB.Foreground = glGlobal.hbrush
        End With


    End Sub

    '------------  PR 


    Public Sub PRAtt_Click(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        ' Punt return attempts are capped at BasePR_Att and floored at 0.
        e.Handled = True

        Dim x As Integer = Val(CType(sender, FrameworkElement).Tag)
        Dim TB As TextBlock = CType(sender, TextBlock)

        Dim rightButton As Boolean = (e.RightButton = MouseButtonState.Pressed)
        With glPlayersDB(x).PR
            If rightButton Then
                If .PR_Att < .BasePR_Att Then .PR_Att += 1
            Else
                If .PR_Att > 0 Then .PR_Att -= 1
            End If

            Dim s As String = "   "
            If .PR_Att > 0 Then s = Format(.PR_Att)

            TB.Text = s
            TB.Foreground = glGlobal.fBrush
            If .PR_Att < .BasePR_Att Then TB.Foreground = glGlobal.hbrush
        End With


    End Sub

    '------------  QB

    Public Sub QBATT_Click(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        ' QB ATTS has no upper cap on a right click and a floor of 1 on a left click. It is always
        ' shown as a number and always in fBrush.
        e.Handled = True

        Dim x As Integer = Val(CType(sender, FrameworkElement).Tag)
        Dim TB As TextBlock = CType(sender, TextBlock)

        Dim rightButton As Boolean = (e.RightButton = MouseButtonState.Pressed)

        With glPlayersDB(x).QB

            If rightButton Then
                .ATTS += 1
            Else
                If .ATTS > 1 Then .ATTS -= 1
            End If

            Dim s As String = Format(.ATTS)

            TB.Text = s
            TB.Foreground = glGlobal.fBrush

        End With


    End Sub


    '------------------------------------------------------------------------------------------------

    Public Sub InjSkill_Click(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        ' InjRat moves by one and never goes below 0. When CrossDef is above 0, the same value is
        ' copied to that glDefDB row, so a player held in both arrays keeps one injury rating.
        e.Handled = True

        Dim x As Integer = Val(CType(sender, FrameworkElement).Tag)
        Dim TB As TextBlock = CType(sender, TextBlock)

        Dim rightButton As Boolean = (e.RightButton = MouseButtonState.Pressed)

        With glPlayersDB(x)

            If rightButton Then
                .InjRat += 1
            Else
                If .InjRat > 0 Then .InjRat -= 1
            End If

            Dim s As String = Format(.InjRat)
            If .CrossDef > 0 Then glDefDB(.CrossDef).InjRat = .InjRat

            ' A zero rating is shown as an empty cell.
            If s = "0" Then
                TB.Text = ""
            Else
                TB.Text = s
            End If
            TB.Foreground = glGlobal.fBrush
        End With
    End Sub


    ''' <summary>
    ''' The mirror of InjSkill_Click for defensive rows: it copies InjRat across to
    ''' glPlayersDB(CrossSkill) when CrossSkill is above 0.
    ''' </summary>
    Public Sub InjNonSkill_Click(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        e.Handled = True

        Dim x As Integer = Val(CType(sender, FrameworkElement).Tag)
        Dim TB As TextBlock = CType(sender, TextBlock)

        Dim rightButton As Boolean = (e.RightButton = MouseButtonState.Pressed)

        With glDefDB(x)

            If rightButton Then
                .InjRat += 1
            Else
                If .InjRat > 0 Then .InjRat -= 1
            End If

            Dim s As String = Format(.InjRat)

            If .CrossSkill > 0 Then glPlayersDB(.CrossSkill).InjRat = .InjRat

            If s = "0" Then
                TB.Text = ""
            Else
                TB.Text = s
            End If
            TB.Foreground = glGlobal.fBrush
        End With
    End Sub


    ''' <summary>
    ''' RPG is capped at BaseRPG and floored at 0.
    ''' </summary>
    Public Sub RBRPG_Click(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        e.Handled = True

        Dim x As Integer = Val(CType(sender, FrameworkElement).Tag)
        Dim TB As TextBlock = CType(sender, TextBlock)

        Dim rightButton As Boolean = (e.RightButton = MouseButtonState.Pressed)

        With glPlayersDB(x).RB

            If rightButton Then
                If .RPG < .BaseRPG Then .RPG += 1
            Else
                If .RPG > 0 Then .RPG -= 1
            End If

            Dim s As String = Format(.RPG)
            ' With RPGAdd = 1 the cell shows a range. For example, RPG 15 becomes "14-15", and
            ' with RPGS = 1 it becomes "14-15s".
            If .RPGAdd = 1 Then s = Format(.RPG - 1) & "-" & s
            If .RPGS = 1 Then s += "s"
            TB.Text = s
            TB.Foreground = glGlobal.fBrush
            If .RPG < .BaseRPG Then TB.Foreground = glGlobal.hbrush
        End With

    End Sub


    ''' <summary>
    ''' A negative Tag together with the right button changes a defensive position, using the Tag's
    ''' absolute value, so a Tag of "-2" calls ChangeDefPos(2). Every other click, including a left
    ''' click on a negative Tag, passes sP to EditPlayer.
    ''' </summary>
    Public Sub PlayerEdit_Click(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        e.Handled = True
        Dim button As MouseButtonState = e.RightButton

        Dim sP As Integer = Val(CType(sender, FrameworkElement).Tag)

        If sP < 0 AndAlso button = MouseButtonState.Pressed Then
            ChangeDefPos(-sP) 'NumPlayer 1,2
        Else
            EditPlayer(True, sP)
        End If

    End Sub

    ''' <summary>
    ''' Same routing as PlayerEdit_Click, but a right click on a negative Tag goes to ChangeOffPos.
    ''' </summary>
    Public Sub OffPos_Click(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        e.Handled = True
        Dim button As MouseButtonState = e.RightButton

        Dim sP As Integer = Val(CType(sender, FrameworkElement).Tag)

        If sP < 0 AndAlso button = MouseButtonState.Pressed Then
            ChangeOffPos(-sP) 'NumPlayer 1,2
        Else
            EditPlayer(True, sP)
        End If


    End Sub

End Module
