' Mouse-down handlers on several data grids open a detail view for the row the user has selected:
' a player, a team summary, a coach or a stat summary. Each handler does nothing when no row is
' selected. The four draft grids share one handler, which picks the grid by the sender's name.
Imports Bass.Net
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports System.Windows.Threading
Imports System.Windows.Controls.Primitives

Partial Public Class w_Season
    Inherits Window
#Region "Help"
    ''' <summary>
    ''' SelectedItem is an Object, so Number and Team.TeamLong are looked up at run time on whatever
    ''' row type the grid is bound to.
    ''' </summary>
    Private Sub StatsGrid_MouseDown(sender As Object, e As MouseButtonEventArgs)
        If dg_Stats.SelectedItem IsNot Nothing Then ShowPlayer(dg_Stats.SelectedItem.Number, dg_Stats.SelectedItem.Team.TeamLong)
    End Sub
    Private Sub DraftGrid_MouseDown(sender As Object, e As MouseButtonEventArgs)
        ' Any sender whose name matches none of the four cases falls through and does nothing.
        Select Case CType(sender, DataGrid).Name
            Case "dg_Draft"
                ' While Show_Progress is set and TheChamp is still Nothing, the team name comes
                ' from the drafted Player; otherwise it comes from the Veteran.
                If dg_Draft.SelectedItem IsNot Nothing Then ShowPlayer(dg_Draft.SelectedItem.Veteran.Number, If(Show_Progress And TheChamp Is Nothing, dg_Draft.SelectedItem.Player.TeamName, dg_Draft.SelectedItem.Veteran.TeamName))
            Case "dg_DraftR1"
                If dg_DraftR1.SelectedItem IsNot Nothing Then ShowPlayer(dg_DraftR1.SelectedItem.Veteran.Number, If(Show_Progress And TheChamp Is Nothing, dg_DraftR1.SelectedItem.Player.TeamName, dg_DraftR1.SelectedItem.Veteran.TeamName))
            Case "dg_DraftR27"
                If dg_DraftR27.SelectedItem IsNot Nothing Then ShowPlayer(dg_DraftR27.SelectedItem.Veteran.Number, If(Show_Progress And TheChamp Is Nothing, dg_DraftR27.SelectedItem.Player.TeamName, dg_DraftR27.SelectedItem.Veteran.TeamName))
            Case "dg_DraftR8"
                If dg_DraftR8.SelectedItem IsNot Nothing Then ShowPlayer(dg_DraftR8.SelectedItem.Veteran.Number, If(Show_Progress And TheChamp Is Nothing, dg_DraftR8.SelectedItem.Player.TeamName, dg_DraftR8.SelectedItem.Veteran.TeamName))
        End Select
    End Sub
    Private Sub EncStandGrid_MouseDown(sender As Object, e As MouseButtonEventArgs)
        If dg_EncStandings.SelectedItem IsNot Nothing Then EncShowTeamSummary(dg_EncStandings.SelectedItem.Team)
    End Sub
    Private Sub EncCoachesGrid_MouseDown(sender As Object, e As MouseButtonEventArgs)
        If dg_EncCoaches.SelectedItem IsNot Nothing Then ShowCoach(dg_EncCoaches.SelectedItem)
    End Sub
    Private Sub EncStatsGrid_MouseDown(sender As Object, e As MouseButtonEventArgs)
        If dg_EncStats.SelectedItem IsNot Nothing Then EncShowSummary(dg_EncStats.SelectedItem.Stat)
    End Sub
#End Region
End Class
