' Drives the encyclopedia screen's left-side menu. A click reads the clicked item's Tag as a page
' number. SetEncMenu then rebuilds the menu with that item highlighted, builds the chosen page
' only on its first visit (tracked in glGlobal.EncVisited), and switches the visible panel through
' HideShow. Choosing Options sets glGlobal.ToOptions, so options are saved at the start of the
' next selection. The Teams page is also rebuilt whenever the summary's showing value has changed
' since its last load.
Imports System.Windows
Imports System.Windows.Input

Module Display_Enc

	'============================================================================================================
	'   Display encyclopedia                                                                          Apr 25/12
	'------------------------------------------------------------------------------------------------------------
	Public Sub DisplayEnc()

		glGlobal.EncMenu = 1
		SetEncMenu(1)

	End Sub

	' Team-page value (2 counted as 1) that the summary's showing value gave at the last Teams load.
	Private mTeamLoadShowing As Integer

	'============================================================================================================
	'   Set the Enc menu to iSel                                                                      Apr 20/11
	'------------------------------------------------------------------------------------------------------------
	Public Sub SetEncMenu(iSel As Integer)

		' Options are saved on the selection after Options was opened, including when Options
		' itself is chosen again.
		If glGlobal.ToOptions Then
			Enc_LoadSave.SaveEncOptions()
			glGlobal.ToOptions = False
		End If
		glGlobal.SubMenu = iSel
		ShowEncMenuNew(iSel)

		Select Case glGlobal.SubMenu
			Case 1
				If glGlobal.EncVisited(1) = False Then
					Display_Enc_Summary.ShowEncSummary()
					glGlobal.EncVisited(1) = True
				End If
				' HideShow runs on every selection, so a revisited page shows whatever content was
				' built on its first visit.
				Display_MainScreen.HideShow(24)

			Case 2
				If glGlobal.EncVisited(2) = False Then
					glEncReport = New c_Report
					glEncReport.Sort = 0
					Mouse.OverrideCursor = Cursors.Wait
					Display_Enc_Standings.DisplayEncStandings()
					glGlobal.EncVisited(2) = True
				End If
				Display_MainScreen.HideShow(25)
				' The wait cursor is cleared outside the If, so it is reset even when the page was
				' already built.
				Mouse.OverrideCursor = Nothing

			Case 3
				Mouse.OverrideCursor = Cursors.Wait
				If glGlobal.EncVisited(3) = False Then
					' Stats starts at the summary's showing value with 2 mapped to 1: summary 2
					' gives stats 1, while 3 stays 3.
					glGlobal.EncStatsShowing = glGlobal.EncSummaryShowing
					If glGlobal.EncSummaryShowing = 2 Then glGlobal.EncStatsShowing = 1
					Display_Enc_Stats.DisplayEncStats(False)
					glGlobal.EncVisited(3) = True
				End If
				Display_MainScreen.HideShow(26)
				Mouse.OverrideCursor = Nothing

			Case 4
				If glGlobal.EncVisited(4) = False Then
					Display_Enc_Highlights.ShowEncHighlights()
					glGlobal.EncVisited(4) = True
				End If
				Display_MainScreen.HideShow(32)

			Case 5 	'Teams
				' Uses the same 2-to-1 mapping as mTeamLoadShowing. If the last load used 1 and
				' the summary now shows 2, the mapped value is still 1 and nothing is rebuilt. If
				' the summary now shows 3, the page is rebuilt.
				If glGlobal.EncVisited(5) = False Or mTeamLoadShowing <> If(glGlobal.EncSummaryShowing = 2, 1, glGlobal.EncSummaryShowing) Then
					glGlobal.Team = glEncFranchiseSort(1)
					Display_Enc_Team.AddEncTeamCombo(False)
					glGlobal.EncTeamShowing = glGlobal.EncSummaryShowing
					If glGlobal.EncSummaryShowing = 2 Then glGlobal.EncTeamShowing = 1
					mTeamLoadShowing = glGlobal.EncTeamShowing
					Display_Enc_Team.DisplayEncTeam(1)
					glGlobal.EncVisited(5) = True
				End If
				Display_MainScreen.HideShow(27)

			Case 6	'Coaches
				If glGlobal.EncVisited(6) = False Then
					glEncCoachReport = New c_Report
					glEncCoachReport.Sort = 0
					Mouse.OverrideCursor = Cursors.Wait
					Display_Enc_Coaches.DisplayEncCoaches()
					glGlobal.EncVisited(6) = True
				End If
				Display_MainScreen.HideShow(29)
				Mouse.OverrideCursor = Nothing

			Case 7	'Options
				' Options is rebuilt on every selection rather than gated by EncVisited.
				glGlobal.ToOptions = True
				Display_Enc_Options.ShowEncOptions()
				Display_MainScreen.HideShow(28)

			Case 8	'Menu of this screen
				' Page 8 leaves the menu redrawn but changes no panel.
				Return

		End Select

	End Sub

	'============================================================================================================
	'   Show lower left menu for enc pages                                                            Apr 09/11
	'------------------------------------------------------------------------------------------------------------
	Public Sub ShowEncMenuNew(iSel As Integer, Optional APOverRide As Boolean = False)

		glGlobal.SubMenu = iSel
		With glSeasonW.stk_Menu
			.Children.Clear()

			' Items are numbered "1" to "7" in this order, matching the cases in SetEncMenu.
			Dim sChoices As String = "Summary*Standings*Stats*Highlights*Teams*Coaches*Options"
			Dim sTemp() As String = Split(sChoices, "*")
			Dim iChoiceCount As Integer = UBound(sTemp)
			For ix As Integer = 0 To iChoiceCount
				' The item at ix = iSel - 1 is highlighted, so iSel 0 or 8 highlights nothing.
				.Children.Add(MenuBorder(Format(ix + 1), sTemp(ix), ix = iSel - 1, "ENC", 0, 0, False))
			Next

		End With

	End Sub

	'============================================================================================================
	'   Respond to Left side Enc selection                                                            Apr 25/12
	'------------------------------------------------------------------------------------------------------------
	Public Sub EncMenu_Click(ByVal sender As System.Object, _
							 ByVal e As System.Windows.Input.MouseButtonEventArgs)
		e.Handled = True
		' Val returns 0 for a non-numeric tag, which matches no case, so only the menu is redrawn.
		Dim iSel As Integer = CInt(Val(CType(sender, FrameworkElement).Tag))
		SetEncMenu(iSel)
	End Sub

End Module
