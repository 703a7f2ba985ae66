#Region " Options "

' Strictly disallow implicit type conversions between all types (e.g. Object to String, Double to Integer, etc.).
' This makes the language type-safe.
Option Strict On

' Disallow the declaration of any variable without an explicit data type
' (i.e. prohibit a Dim statement that declares a variable without an As clause).
' This avoids the bug-prone default data type.
Option Explicit On

Option Infer On

#End Region

#Region " Imports "

Imports System.IO.Packaging
Imports Un4seen.Bass
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation
Imports System.Windows.Media.Effects
Imports System.Windows.Threading
Imports Microsoft.Win32
Imports System.Security.Permissions
Imports System.IO.Directory
Imports System.IO.File
Imports System.IO.Path
Imports System.Xml.Serialization
Imports System.Xml.XPath

#End Region

Partial Public Class w_Season
    Inherits System.Windows.Window

#Region " Declarations "

    ''' <summary>
    ''' Both flags start as False, because Visual Basic gives a Boolean field that default. Any
    ''' check of mFirstNew or mResized sees False until some code sets it.
    ''' </summary>
    Dim mFirstNew As Boolean
    Dim mResized As Boolean

#End Region

#Region " Controls "

    ''' <summary>
    ''' Every control below is Friend WithEvents. Friend lets any code in the same assembly reach
    ''' it, so renaming or removing one needs a search beyond this window. WithEvents turns each
    ''' field into a property: a Handles clause follows whatever instance is assigned, and assigning
    ''' Nothing detaches those handlers. Until a field is assigned it is Nothing, and using it
    ''' throws a NullReferenceException.
    ''' </summary>
    ''' <summary>
    ''' sv_help and sv_help1 are two independent ScrollViewers. Scrolling or resetting one does not
    ''' affect the other.
    ''' </summary>
    Friend WithEvents stk_help As System.Windows.Controls.StackPanel
    Friend WithEvents sv_help1 As System.Windows.Controls.ScrollViewer
    ''' <summary>
    ''' A RichTextBox holds a FlowDocument, not a string. Its text is read or replaced through the
    ''' Document property, and it has no Text property.
    ''' </summary>
    Friend WithEvents rtbhelpmain As System.Windows.Controls.RichTextBox
    Friend WithEvents dp_mainscreen As System.Windows.Controls.DockPanel
    Friend WithEvents g_mainscreen As System.Windows.Controls.Grid
    Friend WithEvents img_splash As System.Windows.Controls.Image
    Friend WithEvents bdr_Internet As System.Windows.Controls.Border
    Friend WithEvents bdr_Internet_Connect As System.Windows.Controls.Border
    Friend WithEvents stk_mainmenu As System.Windows.Controls.StackPanel
    Friend WithEvents dp_Schedule As System.Windows.Controls.DockPanel
    Friend WithEvents bdrschedule As System.Windows.Controls.Border
    Friend WithEvents g_Schedule_Header As System.Windows.Controls.Grid
    Friend WithEvents imgScheduleLogo As System.Windows.Controls.Image
    Friend WithEvents lblScheduleName As System.Windows.Controls.Label
    Friend WithEvents stk_Schedule_Header As System.Windows.Controls.StackPanel
    Friend WithEvents grd_autoplay1 As System.Windows.Controls.Grid
    Friend WithEvents stk_autoplay As System.Windows.Controls.StackPanel
    Friend WithEvents stk_nav As System.Windows.Controls.StackPanel
    Friend WithEvents sv_schedule As System.Windows.Controls.ScrollViewer
    Friend WithEvents g_Schedule As System.Windows.Controls.Grid
    ''' <summary>
    ''' sv_Weekly holds the weekly schedule grid. It is a different ScrollViewer from sv_schedule,
    ''' so each keeps its own scroll offset.
    ''' </summary>
    Friend WithEvents sv_Weekly As System.Windows.Controls.ScrollViewer
    Friend WithEvents g_Weekly As System.Windows.Controls.Grid
    Friend WithEvents stk_Weekly1 As System.Windows.Controls.StackPanel
    Friend WithEvents stk_Weekly2 As System.Windows.Controls.StackPanel
    Friend WithEvents stk_Weekly3 As System.Windows.Controls.StackPanel
    Friend WithEvents stk_Weekly4 As System.Windows.Controls.StackPanel
    Friend WithEvents dp_Standings As System.Windows.Controls.DockPanel
    Friend WithEvents bdrstandings As System.Windows.Controls.Border
    Friend WithEvents g_standings_Header As System.Windows.Controls.Grid
    Friend WithEvents imgstandingsLogo As System.Windows.Controls.Image
    Friend WithEvents lblstandingsName As System.Windows.Controls.Label
    Friend WithEvents stk_standings_menu As System.Windows.Controls.StackPanel
    Friend WithEvents sv_Standings As System.Windows.Controls.ScrollViewer
    Friend WithEvents stk_standings As System.Windows.Controls.StackPanel
    Friend WithEvents dp_stats As System.Windows.Controls.DockPanel
    Friend WithEvents bdrstats As System.Windows.Controls.Border
    Friend WithEvents g_statsHeaderg As System.Windows.Controls.Grid
    Friend WithEvents imgstatsLogo As System.Windows.Controls.Image
    Friend WithEvents lblstatsName As System.Windows.Controls.Label
    Friend WithEvents bdr_stats_all As System.Windows.Controls.Border
    Friend WithEvents stk_stats As System.Windows.Controls.StackPanel
    ''' <summary>
    ''' g_statsheader and g_stats_header differ only by an underscore, and both are separate from
    ''' g_statsHeaderg. Check which one is meant before editing. Visual Basic names ignore case, so
    ''' a new field that differs from an existing one only in case will not compile.
    ''' </summary>
    Friend WithEvents g_statsheader As System.Windows.Controls.Grid
    Friend WithEvents g_statsdg As System.Windows.Controls.Grid
    ''' <summary>
    ''' This is a third stats header grid, distinct from g_statsheader despite the near-identical
    ''' name.
    ''' </summary>
    Friend WithEvents g_stats_header As System.Windows.Controls.Grid
    ''' <summary>
    ''' dg_Stats, dg_Draft, dg_Encstand, dg_EncCoaches and dg_EncStats are separate DataGrids, each
    ''' with its own columns and ItemsSource. Replacing the ItemsSource of one leaves the others
    ''' untouched.
    ''' </summary>
    Friend WithEvents dg_Stats As System.Windows.Controls.DataGrid
    Friend WithEvents g_stats_footer As System.Windows.Controls.Grid
    Friend WithEvents dp_Team As System.Windows.Controls.DockPanel
    Friend WithEvents bdrteam As System.Windows.Controls.Border
    Friend WithEvents g_Team_Header As System.Windows.Controls.Grid
    Friend WithEvents stk_teamMenu As System.Windows.Controls.StackPanel
    ''' <summary>
    ''' For every ComboBox here, SelectionChanged also fires when the selection or items change from
    ''' code. Handlers must therefore cope with being called while the list is being filled, and
    ''' SelectedItem is Nothing when nothing is selected.
    ''' </summary>
    Friend WithEvents cmbTTeam As System.Windows.Controls.ComboBox
    Friend WithEvents sv_teamsummary As System.Windows.Controls.ScrollViewer
    Friend WithEvents dp_TeamStuff As System.Windows.Controls.DockPanel
    Friend WithEvents dp_team_AV As System.Windows.Controls.DockPanel
    Friend WithEvents stk_TeamAV_Header As System.Windows.Controls.StackPanel
    Friend WithEvents g_Team_AV_Header As System.Windows.Controls.Grid
    Friend WithEvents sv_av_Transactions As System.Windows.Controls.ScrollViewer
    Friend WithEvents g_Team_AV As System.Windows.Controls.Grid
    Friend WithEvents dp_teamRoster As System.Windows.Controls.DockPanel
    Friend WithEvents stk_Team_Roster_Header As System.Windows.Controls.StackPanel
    Friend WithEvents sv_Team_Roster As System.Windows.Controls.ScrollViewer
    Friend WithEvents stk_Team_Roster As System.Windows.Controls.StackPanel
    Friend WithEvents dp_Player As System.Windows.Controls.DockPanel
    Friend WithEvents g_Player_Header As System.Windows.Controls.Grid
    Friend WithEvents stk_PlayerMenu As System.Windows.Controls.StackPanel
    Friend WithEvents sv_playerstats As System.Windows.Controls.ScrollViewer
    Friend WithEvents g_Playerstats As System.Windows.Controls.Grid
    Friend WithEvents dp_menu6 As System.Windows.Controls.DockPanel
    Friend WithEvents g_season_options As System.Windows.Controls.Grid
    Friend WithEvents stk_rules_options As System.Windows.Controls.StackPanel
    Friend WithEvents stk_replay_options As System.Windows.Controls.StackPanel
    Friend WithEvents stk_other_options As System.Windows.Controls.StackPanel
    Friend WithEvents dp_menu7 As System.Windows.Controls.DockPanel
    Friend WithEvents g_SetupMain As System.Windows.Controls.Grid
    Friend WithEvents dp_High As System.Windows.Controls.DockPanel
    Friend WithEvents bdrHighlights As System.Windows.Controls.Border
    Friend WithEvents g_Highlights_Header As System.Windows.Controls.Grid
    Friend WithEvents imgHighlightLogo As System.Windows.Controls.Image
    Friend WithEvents lblHighlightName As System.Windows.Controls.Label
    Friend WithEvents stk_highlights As System.Windows.Controls.StackPanel
    Friend WithEvents sv_highlights_menu As System.Windows.Controls.ScrollViewer
    Friend WithEvents stk_highlights_menu As System.Windows.Controls.StackPanel
    Friend WithEvents sv_highlights As System.Windows.Controls.ScrollViewer
    Friend WithEvents stk_highlights_Detail As System.Windows.Controls.StackPanel
    Friend WithEvents dp_menu9 As System.Windows.Controls.DockPanel
    Friend WithEvents bdrweb As System.Windows.Controls.Border
    Friend WithEvents g_web_Header As System.Windows.Controls.Grid
    Friend WithEvents lblwebName As System.Windows.Controls.Label
    Friend WithEvents imgwebLogo As System.Windows.Controls.Image
    Friend WithEvents stk_web_menu As System.Windows.Controls.StackPanel
    Friend WithEvents bdrmenuweb1 As System.Windows.Controls.Border
    Friend WithEvents lblmenuweb1 As System.Windows.Controls.Label
    Friend WithEvents bdrmenuweb2 As System.Windows.Controls.Border
    Friend WithEvents lblmenuweb2 As System.Windows.Controls.Label
    Friend WithEvents g_webcreate As System.Windows.Controls.Grid
    Friend WithEvents stk_reports1 As System.Windows.Controls.StackPanel
    Friend WithEvents stk_reports2 As System.Windows.Controls.StackPanel
    Friend WithEvents stk_reports3 As System.Windows.Controls.StackPanel
    Friend WithEvents stk_webcontrol As System.Windows.Controls.StackPanel
    Friend WithEvents stk_webnav As System.Windows.Controls.StackPanel
    ''' <summary>
    ''' The WPF WebBrowser hosts a native window. It is always drawn above other WPF content in the
    ''' same area and ignores WPF opacity, clipping and transforms, so a popup or border placed over
    ''' it will not show.
    ''' </summary>
    Friend WithEvents webControl As System.Windows.Controls.WebBrowser
    Friend WithEvents dp_Leaders As System.Windows.Controls.DockPanel
    Friend WithEvents bdrLeaders As System.Windows.Controls.Border
    Friend WithEvents g_Leaders_Header As System.Windows.Controls.Grid
    Friend WithEvents lblLeadersName As System.Windows.Controls.Label
    Friend WithEvents imgLeadersLogo As System.Windows.Controls.Image
    Friend WithEvents stk_Leaders_menu As System.Windows.Controls.StackPanel
    ''' <summary>
    ''' Despite the sb prefix, this is a ScrollViewer. It holds a single content element, so items
    ''' go into the panel inside it, not into it directly.
    ''' </summary>
    Friend WithEvents sb_Leaders As System.Windows.Controls.ScrollViewer
    Friend WithEvents g_Leaders As System.Windows.Controls.Grid
    Friend WithEvents dp_Create_Exhibition As System.Windows.Controls.DockPanel
    Friend WithEvents bdrExhibition As System.Windows.Controls.Border
    Friend WithEvents g_Exhibition_Header As System.Windows.Controls.Grid
    Friend WithEvents imgExhibitionLogo As System.Windows.Controls.Image
    Friend WithEvents lblExhibitionName As System.Windows.Controls.Label
    Friend WithEvents g_Exhibition As System.Windows.Controls.Grid
    Friend WithEvents dp_Bracket As System.Windows.Controls.DockPanel
    Friend WithEvents bdrBracket As System.Windows.Controls.Border
    Friend WithEvents g_Bracket_Header As System.Windows.Controls.Grid
    Friend WithEvents imgBracketLogo As System.Windows.Controls.Image
    Friend WithEvents lblBracketName As System.Windows.Controls.Label
    Friend WithEvents sv_Bracket As System.Windows.Controls.ScrollViewer
    Friend WithEvents g_Bracket As System.Windows.Controls.Grid
    Friend WithEvents dp_RTS As System.Windows.Controls.DockPanel
    Friend WithEvents bdrRTS As System.Windows.Controls.Border
    Friend WithEvents g_RTS_Header As System.Windows.Controls.Grid
    Friend WithEvents imgRTSLogo As System.Windows.Controls.Image
    Friend WithEvents lblRTSName As System.Windows.Controls.Label
    Friend WithEvents sv_RTS As System.Windows.Controls.ScrollViewer
    Friend WithEvents g_RTS As System.Windows.Controls.Grid
    Friend WithEvents dp_DraftStart As System.Windows.Controls.DockPanel
    Friend WithEvents bdrDraftStart As System.Windows.Controls.Border
    Friend WithEvents g_DraftStart_Header As System.Windows.Controls.Grid
    Friend WithEvents imgDraftStartLogo As System.Windows.Controls.Image
    Friend WithEvents lblDraftStartName As System.Windows.Controls.Label
    Friend WithEvents sv_DraftStart As System.Windows.Controls.ScrollViewer
    Friend WithEvents g_DraftStart As System.Windows.Controls.Grid
    Friend WithEvents dp_DraftPool As System.Windows.Controls.DockPanel
    Friend WithEvents bdrDraftPool As System.Windows.Controls.Border
    Friend WithEvents g_DraftPool_Header As System.Windows.Controls.Grid
    Friend WithEvents imgDraftPoolLogo As System.Windows.Controls.Image
    Friend WithEvents lblDraftPoolName As System.Windows.Controls.Label
    Friend WithEvents sv_DraftPool As System.Windows.Controls.ScrollViewer
    Friend WithEvents g_DraftPool As System.Windows.Controls.Grid
    Friend WithEvents dp_DraftReview As System.Windows.Controls.DockPanel
    Friend WithEvents bdrDraftReview As System.Windows.Controls.Border
    Friend WithEvents g_DraftReview_Header As System.Windows.Controls.Grid
    Friend WithEvents imgDraftReviewLogo As System.Windows.Controls.Image
    Friend WithEvents lblDraftReviewName As System.Windows.Controls.Label
    Friend WithEvents sv_DraftReview As System.Windows.Controls.ScrollViewer
    ''' <summary>
    ''' In a WrapPanel, children flow in order and wrap at the available width. The number of items
    ''' per row changes with the window size, so code must not assume a fixed column count.
    ''' </summary>
    Friend WithEvents w_DraftReview As System.Windows.Controls.WrapPanel
    Friend WithEvents dp_Trades As System.Windows.Controls.DockPanel
    Friend WithEvents bdrTrades As System.Windows.Controls.Border
    Friend WithEvents g_Trades_Header As System.Windows.Controls.Grid
    Friend WithEvents imgTradesLogo As System.Windows.Controls.Image
    Friend WithEvents lblTradesName As System.Windows.Controls.Label
    Friend WithEvents dp_trades1 As System.Windows.Controls.DockPanel
    Friend WithEvents stk_trades_Header As System.Windows.Controls.StackPanel
    Friend WithEvents sv_trades As System.Windows.Controls.ScrollViewer
    Friend WithEvents stk_trades As System.Windows.Controls.StackPanel
    Friend WithEvents dp_AllPro As System.Windows.Controls.DockPanel
    Friend WithEvents bdrAllPro As System.Windows.Controls.Border
    Friend WithEvents g_AllPro_Header As System.Windows.Controls.Grid
    Friend WithEvents imgAllProLogo As System.Windows.Controls.Image
    Friend WithEvents lblAllProName As System.Windows.Controls.Label
    Friend WithEvents sv_AllPro As System.Windows.Controls.ScrollViewer
    ''' <summary>
    ''' This is a WrapPanel like w_DraftReview, so the same rule applies: items per row depend on
    ''' the current width.
    ''' </summary>
    Friend WithEvents w_AllPro As System.Windows.Controls.WrapPanel
    Friend WithEvents dp_Draft As System.Windows.Controls.DockPanel
    Friend WithEvents bdrDraft As System.Windows.Controls.Border
    Friend WithEvents g_Draft_Header As System.Windows.Controls.Grid
    Friend WithEvents stkDraftRoster As System.Windows.Controls.StackPanel
    Friend WithEvents imgDraftLogo As System.Windows.Controls.Image
    Friend WithEvents lblDraftName As System.Windows.Controls.Label
    Friend WithEvents g_Draft As System.Windows.Controls.Grid
    Friend WithEvents g_Draft_Left As System.Windows.Controls.Grid
    Friend WithEvents g_Draft_Top As System.Windows.Controls.Grid
    Friend WithEvents dg_Draft As System.Windows.Controls.DataGrid
    Friend WithEvents dp_boxscore As System.Windows.Controls.DockPanel
    Friend WithEvents stk_BoxHeader As System.Windows.Controls.StackPanel
    Friend WithEvents stk_BoxOptions As System.Windows.Controls.StackPanel
    Friend WithEvents stk_BoxDetail As System.Windows.Controls.StackPanel
    Friend WithEvents stk_BoxDetailMenu As System.Windows.Controls.StackPanel
    Friend WithEvents bdr_BoxDetail As System.Windows.Controls.Border
    Friend WithEvents sv_BoxDetail As System.Windows.Controls.ScrollViewer
    Friend WithEvents g_BoxDetail As System.Windows.Controls.Grid
    Friend WithEvents dp_SeasonTools As System.Windows.Controls.DockPanel
    Friend WithEvents bdrSeasonTools As System.Windows.Controls.Border
    Friend WithEvents g_SeasonTools_Header As System.Windows.Controls.Grid
    Friend WithEvents lblSeasonToolsName As System.Windows.Controls.Label
    Friend WithEvents imgSeasonToolsLogo As System.Windows.Controls.Image
    Friend WithEvents sv_SeasonTools As System.Windows.Controls.ScrollViewer
    Friend WithEvents g_SeasonTools As System.Windows.Controls.Grid
    Friend WithEvents stk_SeasonTools1 As System.Windows.Controls.StackPanel
    Friend WithEvents stk_SeasonTools2 As System.Windows.Controls.StackPanel
    Friend WithEvents stk_SeasonTools3 As System.Windows.Controls.StackPanel
    Friend WithEvents dp_SeasonCreation As System.Windows.Controls.DockPanel
    Friend WithEvents bdrSeasonCreation As System.Windows.Controls.Border
    Friend WithEvents g_SeasonCreation_Header As System.Windows.Controls.Grid
    Friend WithEvents lblSeasonCreationName As System.Windows.Controls.Label
    Friend WithEvents imgSeasonCreationLogo As System.Windows.Controls.Image
    Friend WithEvents sv_SeasonCreation As System.Windows.Controls.ScrollViewer
    Friend WithEvents dp_Output As System.Windows.Controls.DockPanel
    Friend WithEvents bdrOutput As System.Windows.Controls.Border
    Friend WithEvents g_Output_Header As System.Windows.Controls.Grid
    Friend WithEvents lblOutputName As System.Windows.Controls.Label
    Friend WithEvents imgOutputLogo As System.Windows.Controls.Image
    Friend WithEvents sv_Output As System.Windows.Controls.ScrollViewer
    Friend WithEvents g_season_Outputnew As System.Windows.Controls.Grid
    Friend WithEvents stk_Output1 As System.Windows.Controls.StackPanel
    Friend WithEvents stk_Output2 As System.Windows.Controls.StackPanel
    Friend WithEvents stk_Output3 As System.Windows.Controls.StackPanel
    Friend WithEvents dp_Options As System.Windows.Controls.DockPanel
    Friend WithEvents bdroptions As System.Windows.Controls.Border
    Friend WithEvents g_options_Header As System.Windows.Controls.Grid
    Friend WithEvents lblOptionsName As System.Windows.Controls.Label
    Friend WithEvents imgOptionsLogo As System.Windows.Controls.Image
    Friend WithEvents stk_options_menu As System.Windows.Controls.StackPanel
    Friend WithEvents sv_options As System.Windows.Controls.ScrollViewer
    Friend WithEvents g_season_optionsnew As System.Windows.Controls.Grid
    Friend WithEvents stk_options1 As System.Windows.Controls.StackPanel
    Friend WithEvents stk_options2 As System.Windows.Controls.StackPanel
    Friend WithEvents stk_options3 As System.Windows.Controls.StackPanel
    Friend WithEvents sv_Team_Edit As System.Windows.Controls.ScrollViewer
    Friend WithEvents g_Team_Edit As System.Windows.Controls.Grid
    ''' <summary>
    ''' The film controls, from dp_film through stk_filmnotes, are separate instances from the
    ''' live-game controls such as cnv_field, stk_comm, stk_dice and stk_notes. Updating one view
    ''' leaves the other unchanged.
    ''' </summary>
    Friend WithEvents dp_film As System.Windows.Controls.DockPanel
    Friend WithEvents g_film As System.Windows.Controls.Grid
    Friend WithEvents bdr_filmplaycall As System.Windows.Controls.Border
    Friend WithEvents g_filmplaycall As System.Windows.Controls.Grid
    Friend WithEvents g_filmstadium_right As System.Windows.Controls.Grid
    Friend WithEvents g_filmscoreboard As System.Windows.Controls.Grid
    Friend WithEvents bdr_filmfield As System.Windows.Controls.Border
    Friend WithEvents cnv_filmfield As System.Windows.Controls.Canvas
    Friend WithEvents bdr_filmcomm As System.Windows.Controls.Border
    Friend WithEvents g_filmcomm As System.Windows.Controls.Grid
    Friend WithEvents g_filmPreview2 As System.Windows.Controls.Grid
    Friend WithEvents sv_filmcomm As System.Windows.Controls.ScrollViewer
    Friend WithEvents stk_filmcomm As System.Windows.Controls.StackPanel
    Friend WithEvents stk_filmdice As System.Windows.Controls.StackPanel
    Friend WithEvents stk_filmnotes As System.Windows.Controls.StackPanel
    ''' <summary>
    ''' The Enc-prefixed controls repeat the layout of the plain screens: standings, coaches, stats,
    ''' team, player, options and highlights. Each is a separate instance, so a change made to one
    ''' screen's fields does not carry over to its counterpart.
    ''' </summary>
    Friend WithEvents dp_EncSummary As System.Windows.Controls.DockPanel
    Friend WithEvents bdrEncSummary As System.Windows.Controls.Border
    Friend WithEvents g_EncSummary_Header As System.Windows.Controls.Grid
    Friend WithEvents imgEncsummaryLogo As System.Windows.Controls.Image
    Friend WithEvents lblEncsummaryName As System.Windows.Controls.Label
    Friend WithEvents stk_EncSummaryMenu As System.Windows.Controls.StackPanel
    Friend WithEvents sv_EncSummary As System.Windows.Controls.ScrollViewer
    ''' <summary>
    ''' Despite the dp_ prefix, this field is typed WrapPanel, not DockPanel. DockPanel.Dock set on
    ''' its children has no effect, and code that treats it as a DockPanel will not compile.
    ''' </summary>
    Friend WithEvents dp_EncSummaryStuff As System.Windows.Controls.WrapPanel
    Friend WithEvents dp_EncStandings As System.Windows.Controls.DockPanel
    Friend WithEvents bdrEncstandings As System.Windows.Controls.Border
    Friend WithEvents g_Encstandings_Header As System.Windows.Controls.Grid
    Friend WithEvents imgEncstandingsLogo As System.Windows.Controls.Image
    Friend WithEvents lblEncstandingsName As System.Windows.Controls.Label
    Friend WithEvents stk_Encstandings_menu As System.Windows.Controls.StackPanel
    Friend WithEvents bdr_Encstand_all As System.Windows.Controls.Border
    Friend WithEvents stk_Encstand As System.Windows.Controls.StackPanel
    ''' <summary>
    ''' g_Encstandheader and g_Encstand_header differ only by an underscore; they are two separate
    ''' grids.
    ''' </summary>
    Friend WithEvents g_Encstandheader As System.Windows.Controls.Grid
    Friend WithEvents g_Encstanddg As System.Windows.Controls.Grid
    Friend WithEvents g_Encstand_header As System.Windows.Controls.Grid
    Friend WithEvents dg_Encstand As System.Windows.Controls.DataGrid
    Friend WithEvents dp_EncCoaches As System.Windows.Controls.DockPanel
    Friend WithEvents bdrEncCoaches As System.Windows.Controls.Border
    Friend WithEvents g_EncCoaches_Header As System.Windows.Controls.Grid
    Friend WithEvents imgEncCoachesLogo As System.Windows.Controls.Image
    Friend WithEvents lblEncCoachesName As System.Windows.Controls.Label
    Friend WithEvents stk_EncCoaches_menu As System.Windows.Controls.StackPanel
    Friend WithEvents bdr_EncCoaches_all As System.Windows.Controls.Border
    Friend WithEvents stk_EncCoaches As System.Windows.Controls.StackPanel
    ''' <summary>
    ''' g_EncCoachesheader, g_EncCoachesdg and g_EncCoach_header are three different grids with
    ''' close names. Check which one a change targets.
    ''' </summary>
    Friend WithEvents g_EncCoachesheader As System.Windows.Controls.Grid
    Friend WithEvents g_EncCoachesdg As System.Windows.Controls.Grid
    Friend WithEvents g_EncCoach_header As System.Windows.Controls.Grid
    Friend WithEvents dg_EncCoaches As System.Windows.Controls.DataGrid
    Friend WithEvents dp_Encstats As System.Windows.Controls.DockPanel
    Friend WithEvents bdrEncstats As System.Windows.Controls.Border
    Friend WithEvents g_EncstatsHeaderg As System.Windows.Controls.Grid
    Friend WithEvents imgEncstatsLogo As System.Windows.Controls.Image
    Friend WithEvents lblEncstatsName As System.Windows.Controls.Label
    Friend WithEvents stk_Encstats_menu As System.Windows.Controls.StackPanel
    Friend WithEvents bdr_Encstats_all As System.Windows.Controls.Border
    Friend WithEvents stk_Encstats As System.Windows.Controls.StackPanel
    ''' <summary>
    ''' g_Encstatsheader and g_Encstats_header differ only by an underscore. This mirrors the pair
    ''' on the stats screen, but each is its own control.
    ''' </summary>
    Friend WithEvents g_Encstatsheader As System.Windows.Controls.Grid
    Friend WithEvents g_Encstatsdg As System.Windows.Controls.Grid
    Friend WithEvents g_Encstats_header As System.Windows.Controls.Grid
    Friend WithEvents dg_EncStats As System.Windows.Controls.DataGrid
    Friend WithEvents dp_EncTeam As System.Windows.Controls.DockPanel
    Friend WithEvents bdrEncteam As System.Windows.Controls.Border
    Friend WithEvents g_EncTeam_Header As System.Windows.Controls.Grid
    Friend WithEvents stk_EncteamMenu As System.Windows.Controls.StackPanel
    ''' <summary>
    ''' cmbEncTTeam is separate from cmbTTeam, so each keeps its own items and selection.
    ''' </summary>
    Friend WithEvents cmbEncTTeam As System.Windows.Controls.ComboBox
    Friend WithEvents sv_Encteamsummary As System.Windows.Controls.ScrollViewer
    Friend WithEvents dp_EncTeamStuff As System.Windows.Controls.DockPanel
    Friend WithEvents dp_EncCoachScreen As System.Windows.Controls.DockPanel
    Friend WithEvents bdrEncCoachScreen As System.Windows.Controls.Border
    Friend WithEvents g_EncCoachScreen_Header As System.Windows.Controls.Grid
    Friend WithEvents stk_EncCoachScreenMenu As System.Windows.Controls.StackPanel
    Friend WithEvents cmbTEncCoachScreen As System.Windows.Controls.ComboBox
    Friend WithEvents sv_EncCoachScreensummary As System.Windows.Controls.ScrollViewer
    Friend WithEvents dp_EncCoachScreenStuff As System.Windows.Controls.DockPanel
    Friend WithEvents dp_EncPlayer As System.Windows.Controls.DockPanel
    Friend WithEvents g_EncPlayer_Header As System.Windows.Controls.Grid
    Friend WithEvents stk_EncPlayerMenu As System.Windows.Controls.StackPanel
    Friend WithEvents sv_Encplayerstats As System.Windows.Controls.ScrollViewer
    Friend WithEvents g_EncPlayerstats As System.Windows.Controls.Grid
    Friend WithEvents dp_EncOptions As System.Windows.Controls.DockPanel
    Friend WithEvents bdrEncoptions As System.Windows.Controls.Border
    Friend WithEvents g_Encoptions_Header As System.Windows.Controls.Grid
    Friend WithEvents sv_Encoptions As System.Windows.Controls.ScrollViewer
    Friend WithEvents g_season_Encoptionsnew As System.Windows.Controls.Grid
    Friend WithEvents stk_Encoptions1 As System.Windows.Controls.StackPanel
    Friend WithEvents stk_Encoptions2 As System.Windows.Controls.StackPanel
    Friend WithEvents stk_Encoptions3 As System.Windows.Controls.StackPanel
    Friend WithEvents dp_EncHigh As System.Windows.Controls.DockPanel
    Friend WithEvents bdrEncHighlights As System.Windows.Controls.Border
    Friend WithEvents g_EncHighlights_Header As System.Windows.Controls.Grid
    Friend WithEvents imgEncHighlightLogo As System.Windows.Controls.Image
    Friend WithEvents lblEncHighlightName As System.Windows.Controls.Label
    ''' <summary>
    ''' These three combo boxes filter the same highlight list. A handler on any one of them may run
    ''' while the others are still empty.
    ''' </summary>
    Friend WithEvents cmbEncHighFor As System.Windows.Controls.ComboBox
    Friend WithEvents cmbEncHighAgainst As System.Windows.Controls.ComboBox
    Friend WithEvents cmbEncHighFilter As System.Windows.Controls.ComboBox
    Friend WithEvents stk_Enchighlights As System.Windows.Controls.StackPanel
    Friend WithEvents sv_Enchighlights_menu As System.Windows.Controls.ScrollViewer
    Friend WithEvents stk_Enchighlights_menu As System.Windows.Controls.StackPanel
    Friend WithEvents sv_Enchighlights As System.Windows.Controls.ScrollViewer
    Friend WithEvents stk_Enchighlights_Detail As System.Windows.Controls.StackPanel
    ''' <summary>
    ''' These are the live-game stadium controls. They are distinct from the film set above, even
    ''' where the names match apart from the film prefix.
    ''' </summary>
    Friend WithEvents dp_stadium As System.Windows.Controls.DockPanel
    Friend WithEvents g_Stadium As System.Windows.Controls.Grid
    Friend WithEvents bdr_Tables As System.Windows.Controls.Border
    Friend WithEvents bdr_playcall As System.Windows.Controls.Border
    Friend WithEvents g_playcall As System.Windows.Controls.Grid
    Friend WithEvents bdr_OtherStuff As System.Windows.Controls.Border
    Friend WithEvents g_OtherStuff As System.Windows.Controls.Grid
    Friend WithEvents bdr_RTS As System.Windows.Controls.Border
    ''' <summary>
    ''' sv_RTSGame and sv_RTS are separate ScrollViewers on different screens. Scrolling one does
    ''' not move the other.
    ''' </summary>
    Friend WithEvents sv_RTSGame As System.Windows.Controls.ScrollViewer
    Friend WithEvents stk_RTS As System.Windows.Controls.StackPanel
    Friend WithEvents g_stadium_right As System.Windows.Controls.Grid
    Friend WithEvents g_scoreboard As System.Windows.Controls.Grid
    Friend WithEvents bdr_popup As System.Windows.Controls.Border
    Friend WithEvents bdr_field As System.Windows.Controls.Border
    ''' <summary>
    ''' cnv_field, cnv_overlay and cnv_mud are three separate canvases. A Canvas places each child
    ''' at its Canvas.Left and Canvas.Top values, 0 when unset, and does not size itself to its
    ''' children. A child moved to another canvas keeps those values relative to the new parent.
    ''' </summary>
    Friend WithEvents cnv_field As System.Windows.Controls.Canvas
    Friend WithEvents cnv_overlay As System.Windows.Controls.Canvas
    Friend WithEvents cnv_mud As System.Windows.Controls.Canvas
    Friend WithEvents bdr_Referee As System.Windows.Controls.Border
    Friend WithEvents bdr_toss As System.Windows.Controls.Border
    Friend WithEvents g_toss As System.Windows.Controls.Grid
    Friend WithEvents bdr_comm As System.Windows.Controls.Border
    Friend WithEvents g_comm As System.Windows.Controls.Grid
    Friend WithEvents g_Preview2 As System.Windows.Controls.Grid
    ''' <summary>
    ''' sv_comm is the live-game commentary scroller and sv_filmcomm is the film one. Scrolling to
    ''' the newest line has to be done on the one that matches the view being shown.
    ''' </summary>
    Friend WithEvents sv_comm As System.Windows.Controls.ScrollViewer
    Friend WithEvents stk_comm As System.Windows.Controls.StackPanel
    Friend WithEvents stk_dice As System.Windows.Controls.StackPanel
    Friend WithEvents stk_notes As System.Windows.Controls.StackPanel
    Friend WithEvents bdr_AICall As System.Windows.Controls.Border
    Friend WithEvents sv_AICall As System.Windows.Controls.ScrollViewer
    Friend WithEvents tb_AICall As System.Windows.Controls.TextBlock
    Friend WithEvents bdr_DefEffects As System.Windows.Controls.Border
    Friend WithEvents g_DefEffects As System.Windows.Controls.Grid

#End Region

End Class
