' Moves the program's data directory to a folder the user picks. It first shows a warning through
' RooMessage and stops if glGlobal.MessageReturn comes back as 2. It then asks for a folder and
' saves that path to SATUserDirectory.txt in Documents. It points glUserPath at the new folder and
' creates the expected folder tree there. Last, it reloads seasons and rebuilds the main screen.
' Existing data is not copied; the message tells the user to copy the old directory by hand before
' choosing the new one.
Imports System.IO
Imports System.Windows.Forms
Module File_UserDirectory
    Public Sub GetUserDirectoryNew()
        Dim lDirectory As String
        Dim lPath As String
        Dim lPathF As String
        Dim lCopy As Boolean
        Dim results As DialogResult
        ' The answer is not returned by the call; it is read afterwards from
        ' glGlobal.MessageReturn, and only the value 2 ends the routine here.
        Call RooMessage("Change Data Directory", "This should only be done if a) you have limited space on your c:\ drive or b) programs like onedrive are causing problems.  We stongly recommend you read the help file on this subject under the Welcome section.", "You should FIRST COPY the entire " & glUserPath & " directory to a new location and then select that location on the next screen. Make sure you keep your existing data in case there are any issues.", 1, True)
        If glGlobal.MessageReturn = 2 Then
            Exit Sub
        End If
        Dim fbd As New FolderBrowserDialog
        ' The dialog result is not consulted; the empty-path test below is what ends the routine
        ' when nothing was chosen.
        results = fbd.ShowDialog() 'this shows the dialog for selecting a folder
        If fbd.SelectedPath = "" Then
            Exit Sub
        End If
        lCopy = False
        lDirectory = My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\"
        lPath = lDirectory & "SATUserDirectory.txt"
        ' FileMode.Create truncates any existing pointer file, so it always holds just the latest
        ' choice. It is written before any folder below is created.
        Dim stfile As New FileStream(lPath, FileMode.Create)
        Dim strwrite As New StreamWriter(stfile)
        ' The stored path ends in a backslash, the same form glUserPath takes below, so callers
        ' can append folder and file names directly.
        strwrite.WriteLine(fbd.SelectedPath & "\")
        strwrite.Close()
        stfile.Close()
        ' Code that builds paths from glUserPath resolves against the new folder from this point
        ' on, including GetSeasons further down.
        glUserPath = fbd.SelectedPath & "\"
        ' Each call makes one folder under the new root. A parent such as data, Teams, teams_C,
        ' Pictures or Sounds is listed before its subfolders.
        Call CreateDir(glUserPath & "\CrashDump")
        Call CreateDir(glUserPath & "\Encyclopedia")
        Call CreateDir(glUserPath & "\data")
        Call CreateDir(glUserPath & "\data\Franchises")
        Call CreateDir(glUserPath & "\ScheduleImport")
        Call CreateDir(glUserPath & "\ScheduleImportC")
        Call CreateDir(glUserPath & "\seasons")
        Call CreateDir(glUserPath & "\Seasons_C")
        Call CreateDir(glUserPath & "\TempTeam")
        Call CreateDir(glUserPath & "\TempTeam_C")
        Call CreateDir(glUserPath & "\StatTeam")
        Call CreateDir(glUserPath & "\StatTeam_C")
        Call CreateDir(glUserPath & "\Draft")
        Call CreateDir(glUserPath & "\Draft_C")
        Call CreateDir(glUserPath & "\DraftPool")
        Call CreateDir(glUserPath & "\DraftPool_C")
        Call CreateDir(glUserPath & "\Teams")

        Call CreateDir(glUserPath & "\teams_C")
        ' The team folders are bucketed by year: ranges up to 1999, then one folder per year from
        ' 2000 to 2020, plus Other. The same list is repeated for teams below.
        Call CreateDir(glUserPath & "\teams_C\Other")
        Call CreateDir(glUserPath & "\teams_C\1900-1949")
        Call CreateDir(glUserPath & "\teams_C\1950-1959")
        Call CreateDir(glUserPath & "\teams_C\1960-1969")
        Call CreateDir(glUserPath & "\teams_C\1970-1979")
        Call CreateDir(glUserPath & "\teams_C\1980-1989")
        Call CreateDir(glUserPath & "\teams_C\1980-1989")
        Call CreateDir(glUserPath & "\teams_C\1990-1994")
        Call CreateDir(glUserPath & "\teams_C\1995-1999")
        Call CreateDir(glUserPath & "\teams_C\2000")
        Call CreateDir(glUserPath & "\teams_C\2001")
        Call CreateDir(glUserPath & "\teams_C\2002")
        Call CreateDir(glUserPath & "\teams_C\2003")
        Call CreateDir(glUserPath & "\teams_C\2004")
        Call CreateDir(glUserPath & "\teams_C\2005")
        Call CreateDir(glUserPath & "\teams_C\2006")
        Call CreateDir(glUserPath & "\teams_C\2007")
        Call CreateDir(glUserPath & "\teams_C\2008")
        Call CreateDir(glUserPath & "\teams_C\2009")
        Call CreateDir(glUserPath & "\teams_C\2010")
        Call CreateDir(glUserPath & "\teams_C\2011")
        Call CreateDir(glUserPath & "\teams_C\2012")
        Call CreateDir(glUserPath & "\teams_C\2013")
        Call CreateDir(glUserPath & "\teams_C\2014")
        Call CreateDir(glUserPath & "\teams_C\2015")
        Call CreateDir(glUserPath & "\teams_C\2016")
        Call CreateDir(glUserPath & "\teams_C\2017")
        Call CreateDir(glUserPath & "\teams_C\2018")
        Call CreateDir(glUserPath & "\teams_C\2019")
        Call CreateDir(glUserPath & "\teams_C\2020")

        ' Windows paths ignore case, so these land inside the Teams folder created above.
        Call CreateDir(glUserPath & "\teams\Other")
        Call CreateDir(glUserPath & "\teams\1900-1949")
        Call CreateDir(glUserPath & "\teams\1950-1959")
        Call CreateDir(glUserPath & "\teams\1960-1969")
        Call CreateDir(glUserPath & "\teams\1970-1979")
        Call CreateDir(glUserPath & "\teams\1980-1989")
        Call CreateDir(glUserPath & "\teams\1980-1989")
        Call CreateDir(glUserPath & "\teams\1990-1994")
        Call CreateDir(glUserPath & "\teams\1995-1999")
        Call CreateDir(glUserPath & "\teams\2000")
        Call CreateDir(glUserPath & "\teams\2001")
        Call CreateDir(glUserPath & "\teams\2002")
        Call CreateDir(glUserPath & "\teams\2003")
        Call CreateDir(glUserPath & "\teams\2004")
        Call CreateDir(glUserPath & "\teams\2005")
        Call CreateDir(glUserPath & "\teams\2006")
        Call CreateDir(glUserPath & "\teams\2007")
        Call CreateDir(glUserPath & "\teams\2008")
        Call CreateDir(glUserPath & "\teams\2009")
        Call CreateDir(glUserPath & "\teams\2010")
        Call CreateDir(glUserPath & "\teams\2011")
        Call CreateDir(glUserPath & "\teams\2012")
        Call CreateDir(glUserPath & "\teams\2013")
        Call CreateDir(glUserPath & "\teams\2014")
        Call CreateDir(glUserPath & "\teams\2015")
        Call CreateDir(glUserPath & "\teams\2016")
        Call CreateDir(glUserPath & "\teams\2017")
        Call CreateDir(glUserPath & "\teams\2018")
        Call CreateDir(glUserPath & "\teams\2019")
        Call CreateDir(glUserPath & "\teams\2020")

        Call CreateDir(glUserPath & "\Internet_Files")
        Call CreateDir(glUserPath & "\Backup")
        Call CreateDir(glUserPath & "\Backup_C")
        Call CreateDir(glUserPath & "\Master")
        Call CreateDir(glUserPath & "\Master_C")
        Call CreateDir(glUserPath & "\Import_V9")
        Call CreateDir(glUserPath & "\Import_V9C")
        Call CreateDir(glUserPath & "\Pictures")
        Call CreateDir(glUserPath & "\Pictures\Cheer")
        Call CreateDir(glUserPath & "\Pictures\Coaches")
        Call CreateDir(glUserPath & "\Pictures\Fields")
        Call CreateDir(glUserPath & "\Pictures\Helmets")
        Call CreateDir(glUserPath & "\Pictures\Logos")
        Call CreateDir(glUserPath & "\Pictures\Players")
        Call CreateDir(glUserPath & "\Pictures\PlayersC")
        Call CreateDir(glUserPath & "\Pictures\Stadiums")
        Call CreateDir(glUserPath & "\Pictures\Uniforms")
        Call CreateDir(glUserPath & "\Pictures\Commentary")
        Call CreateDir(glUserPath & "\Pictures\Splash")
        Call CreateDir(glUserPath & "\Sounds")
        Call CreateDir(glUserPath & "\Sounds\Songs")
        Call CreateDir(glUserPath & "\Sounds\Commercials")
        Call CreateDir(glUserPath & "\Sounds\Program_Intros")
        Call CreateDir(glUserPath & "\Sounds\Game_Intros")
        Call CreateDir(glUserPath & "\Sounds\Touchdown")
        Call CreateDir(glUserPath & "\Sounds\Custom")
        ' A WPF override cursor signals the wait while seasons are reloaded, and it is cleared to
        ' Nothing right after.
        System.Windows.Input.Mouse.OverrideCursor = System.Windows.Input.Cursors.Wait
        lDirectory = My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\"
        lPath = lDirectory & "SATUserDirectory.txt"
        Call GetSeasons()
        System.Windows.Input.Mouse.OverrideCursor = Nothing
        ' This confirmation passes 2 as the fourth argument, where the warning above passed 1.
        Call RooMessage("Change Data Directory", "Directory changed to " & glUserPath, "A file 'SATUserDirectory.txt' has been saved with this information in your documents folder. Please do not delete this.", 2, True)
        ' The main screen is rebuilt only after the new path and season data are in place, and
        ' then the About screen is shown.
        Call Display_MainScreen.SetUpMainScreen()
        Call Display_About.ShowAboutScreen()

    End Sub


End Module
