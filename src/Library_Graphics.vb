''' <summary>
''' Resolves image file paths for teams, players, coaches, uniforms and fields by searching fixed
''' folders under glGraphicsPath, and loads WPF bitmaps from those paths. Most lookups build a
''' "Name_Nickname" base from glTeamDB and use VB's Dir enumeration to pick one file. Priority goes
''' to a file whose trailing "SSSS_EEEE" year range covers the team's or player's year; otherwise
''' the plain-named file or the range ending latest is used. Dir keeps one shared search state, so
''' each wildcard loop must run to its end before another Dir pattern starts. Callers such as
''' AddLogo turn the returned path into an image, and an empty string means nothing was found.
''' </summary>
Module Library_Graphics
    ''' <summary>
    ''' O is late-bound, so the Background assignment is resolved at run time and fails for an
    ''' object with no Background property. New Uri needs an absolute path and throws on a relative
    ''' one. OnLoad decodes the whole file during EndInit, so the file is not held open afterwards.
    ''' </summary>
    Public Sub LoadBackground(ByVal sPic As String, ByVal O As Object)

        Dim uriSource As New Uri(sPic)

        Dim image As New System.Windows.Media.Imaging.BitmapImage()
        image.BeginInit()
        image.UriSource = uriSource
        image.CacheOption = System.Windows.Media.Imaging.BitmapCacheOption.OnLoad
        image.EndInit()

        Dim bg As New System.Windows.Media.ImageBrush(image)
        O.Background = bg

    End Sub
    ''' <summary>
    ''' BallC remembers which football image is loaded (1 college, 0 pro), so Ball is rebuilt only
    ''' when the mode changes. The three mud images are reloaded on every call.
    ''' </summary>
    Public Sub LoadFootballs()

        If glUserOpt.College Then
            If glGlobal.BallC <> 1 Then
                glGlobal.BallC = 1
                glGlobal.Ball = New System.Windows.Media.Imaging.BitmapImage(New Uri(glPath & "pictures\FootballC.png"))
            End If
        Else
            If glGlobal.BallC <> 0 Then
                glGlobal.BallC = 0
                glGlobal.Ball = New System.Windows.Media.Imaging.BitmapImage(New Uri(glPath & "pictures\Football.png"))
            End If
        End If

        glGlobal.Mud(0) = New System.Windows.Media.Imaging.BitmapImage(New Uri(glPath & "pictures\satmud.png"))
        glGlobal.Mud(1) = New System.Windows.Media.Imaging.BitmapImage(New Uri(glPath & "pictures\satmud1.png"))
        glGlobal.Mud(2) = New System.Windows.Media.Imaging.BitmapImage(New Uri(glPath & "pictures\satmud2.png"))

    End Sub
    ''' <summary>
    ''' Unless bOverrideHelmet is set, a helmet is tried first when the current mode (college or
    ''' pro) prefers helmets. The logo search runs only when no helmet path came back.
    ''' </summary>
    Public Function fGetTeamLogo(ByVal sT As Integer, Optional ByVal bOverrideHelmet As Boolean = False) As String

        Dim sPic As String = ""
        Dim sPicN As String = ""
        Dim sPicO As String = ""
        Dim sPicX As String = ""

        fGetTeamLogo = ""

        Dim bUseHelmet As Boolean = glUserOpt.PreferHelmetsP
        If glUserOpt.College Then bUseHelmet = glUserOpt.PreferHelmetsC
        If bOverrideHelmet = False And bUseHelmet Then
            sPic = LoadHelmet(sT)
        End If

        If sPic = "" Then
            Dim sXPic As String = ""
            Dim iXEndYear As Integer = 0
            Dim sTN As String
            Dim TYear As String

            sTN = Trim(glTeamDB(sT).Name) & "_" & Trim(glTeamDB(sT).Nickname)
            TYear = Trim(glTeamDB(sT).Year)

            ' sPicN is the exact "Name_Nickname.png" file, and sPicO starts a wildcard enumeration
            ' that also matches that same plain file.
            sPicN = Dir(glGraphicsPath & "pictures\logos\" & Trim(sTN) & ".png", vbNormal)
            sPicO = Dir(glGraphicsPath & "pictures\logos\" & Trim(sTN) & "*.png", vbNormal)

            Dim iStartY As Integer
            Dim iEndY As Integer
            Dim sTemp As String
            Dim sYear As String

            If sPicO <> "" Then
                While sPicO <> ""
                    ' Year suffix parsing: for "Name_Nick_1960_1969.png" the extension is cut,
                    ' Right(…, 9) gives "1960_1969", and Val yields 1960 and 1969. A team year of
                    ' 1965 then selects this file. A name with no year suffix gives Val results
                    ' that normally cannot match a real year.
                    If InStr(sPicO, "_") Then

                        sTemp = Left(sPicO, Len(sPicO) - 4)
                        sYear = Right(sTemp, 9)

                        iStartY = Val(Left(sYear, 4))
                        iEndY = Val(Right(sYear, 4))
                        ' When several ranges cover the year, the last one Dir returns wins.
                        If Val(TYear) >= iStartY And Val(TYear) <= iEndY Then sPicX = sPicO

                        ' Separately tracks the file with the highest end year as a fallback for
                        ' years outside every range.
                        If iEndY > iXEndYear Then
                            iXEndYear = iEndY
                            sXPic = sPicO
                        End If

                    End If
                    sPicO = Dir()
                End While
            End If

            ' Priority is a year-matching file, then the exact plain file, then the latest-ending
            ' range. The folder is prefixed only when a file was found, so "" means no logo.
            If sPicX <> "" Then
                sPic = sPicX
            ElseIf sPicN <> "" Then
                sPic = sPicN
            End If

            If sPic = "" Then sPic = sXPic
            If sPic <> "" Then sPic = glGraphicsPath & "pictures\logos\" & sPic

        End If

        fGetTeamLogo = sPic

    End Function
    ''' <summary>
    ''' Uses the same year-range search as the logo lookup, but in the Helmets folder. Returns a
    ''' full path or "".
    ''' </summary>
    Public Function LoadHelmet(ByVal sT As Integer) As String

        Dim sPic As String = ""
        Dim sPicN As String
        Dim sPicO As String
        Dim sPicX As String = ""

        LoadHelmet = ""

        Dim sTN As String
        sTN = Trim(glTeamDB(sT).Name) & "_" & Trim(glTeamDB(sT).Nickname)
        Dim TYear As String
        TYear = Trim(glTeamDB(sT).Year)

        Dim sPath As String
        sPath = glGraphicsPath & "pictures\Helmets\"

        Dim sXPic As String = ""
        Dim iXEndYear As Integer = 0

        sPicN = Dir(sPath & Trim(sTN) & ".png", vbNormal)
        sPicO = Dir(sPath & Trim(sTN) & "*.png", vbNormal)

        Dim iStartY As Integer
        Dim iEndY As Integer
        Dim sTemp As String
        Dim sYear As String

        If sPicO <> "" Then
            While sPicO <> ""
                If InStr(sPicO, "_") Then

                    sTemp = Left(sPicO, Len(sPicO) - 4)
                    sYear = Right(sTemp, 9)

                    iStartY = Val(Left(sYear, 4))
                    iEndY = Val(Right(sYear, 4))
                    ' TYear is a String here, so VB converts it to a number at run time to compare
                    ' it with the Integer bounds.
                    If TYear >= iStartY And TYear <= iEndY Then sPicX = sPicO

                    If iEndY > iXEndYear Then
                        iXEndYear = iEndY
                        sXPic = sPicO
                    End If

                End If
                sPicO = Dir()
            End While
        End If

        If sPicX <> "" Then
            sPic = sPicX
        ElseIf sPicN <> "" Then
            sPic = sPicN
        End If

        If sPic = "" Then sPic = sXPic
        If sPic <> "" Then sPic = sPath & sPic

        LoadHelmet = sPic

    End Function
    ''' <summary>
    ''' Unlike the other lookups, this never returns "". When no stadium file matches, it keeps the
    ''' default_stadium.jpg path under glPath, without checking that the file exists.
    ''' </summary>
    Public Function fGetBackgroundPic(ByVal sT As Integer) As String

        Dim sPic As String = ""
        Dim sPicN As String
        Dim sPicO As String
        Dim sPicX As String = ""

        sPic = glPath & "pictures\default_stadium.jpg"

        Dim sTN As String
        sTN = Trim(glTeamDB(sT).Name) & "_" & Trim(glTeamDB(sT).Nickname)
        Dim TYear As Integer
        ' The trimmed year text is converted implicitly to Integer by this assignment.
        TYear = Trim(glTeamDB(sT).Year)

        Dim sPath As String
        sPath = glGraphicsPath & "pictures\stadiums\"

        Dim sXPic As String = ""
        Dim iXEndYear As Integer = 0

        sPicN = Dir(sPath & Trim(sTN) & ".jpg", vbNormal)
        sPicO = Dir(sPath & Trim(sTN) & "*.jpg", vbNormal)

        Dim iStartY As Integer
        Dim iEndY As Integer
        Dim sTemp As String
        Dim sYear As String

        If sPicO <> "" Then
            While sPicO <> ""
                If InStr(sPicO, "_") Then

                    sTemp = Left(sPicO, Len(sPicO) - 4)
                    sYear = Right(sTemp, 9)

                    iStartY = Val(Left(sYear, 4))
                    iEndY = Val(Right(sYear, 4))
                    If TYear >= iStartY And TYear <= iEndY Then sPicX = sPicO

                    If iEndY > iXEndYear Then
                        iXEndYear = iEndY
                        sXPic = sPicO
                    End If

                End If
                sPicO = Dir()
            End While
        End If

        ' The order differs from the logo lookup: after a year match, the latest-ending range is
        ' preferred over the plain "Name_Nickname.jpg" file.
        If sPicX <> "" Then
            sPic = sPicX
            sPic = glGraphicsPath & "pictures\stadiums\" & sPic
        ElseIf sXPic <> "" Then
            sPic = sXPic
            sPic = glGraphicsPath & "pictures\stadiums\" & sPic
        ElseIf sPicN <> "" Then
            sPic = sPicN
            sPic = glGraphicsPath & "pictures\stadiums\" & sPic
        End If

        fGetBackgroundPic = sPic

    End Function
    ''' <summary>
    ''' Returns the full path of "fields\&lt;Name&gt;.jpg" if Dir finds it, otherwise "".
    ''' </summary>
    Public Function fGetNamedGamePic(ByVal Name As String) As String

        Dim sPic As String
        sPic = Dir(glGraphicsPath & "pictures\fields\" & Name & ".jpg", vbNormal)
        If sPic <> "" Then sPic = glGraphicsPath & "pictures\fields\" & sPic

        fGetNamedGamePic = sPic

    End Function
    ''' <summary>
    ''' Looks up the field image assigned to the current game's schedule entry, found through
    ''' glGA(glGlobal.RTSGame).id.
    ''' </summary>
    Public Function fGetStadiumFile() As String

        fGetStadiumFile = ""

        Dim sG As Integer = glGA(glGlobal.RTSGame).id
        ' The stadium number's sign is ignored, and 0 means no assigned stadium, so the result
        ' stays "".
        If Math.Abs(glScheduleDB(sG).Stadium) > 0 Then

            If glUserOpt.College Then
                ' The index must lie within the college or pro stadium table for the current mode.
                ' The file name is the record's Team text followed by its Years text, and the
                ' result is blanked when that file does not exist.
                If Math.Abs(glScheduleDB(sG).Stadium) <= glStadiumsCDB.Count - 1 Then
                    fGetStadiumFile = glGraphicsPath & "pictures\fields\" & glStadiumsCDB(Math.Abs(glScheduleDB(sG).Stadium)).Team & glStadiumsCDB(Math.Abs(glScheduleDB(sG).Stadium)).Years
                    If IO.File.Exists(fGetStadiumFile) = False Then fGetStadiumFile = ""
                End If
            Else
                If Math.Abs(glScheduleDB(sG).Stadium) <= glStadiumsPDB.Count - 1 Then
                    fGetStadiumFile = glGraphicsPath & "pictures\fields\" & glStadiumsPDB(Math.Abs(glScheduleDB(sG).Stadium)).Team & glStadiumsPDB(Math.Abs(glScheduleDB(sG).Stadium)).Years
                    If IO.File.Exists(fGetStadiumFile) = False Then fGetStadiumFile = ""
                End If
            End If

        End If

    End Function
    ''' <summary>
    ''' A stadium assigned by the schedule takes precedence. Only without one is the team-named
    ''' field image searched, with the same priority as the logo lookup.
    ''' </summary>
    Public Function fGetStadiumPic(ByVal sT As Integer) As String

        Dim sPic As String = ""
        Dim sPicN As String
        Dim sPicO As String
        Dim sPicX As String = ""

        sPic = fGetStadiumFile()
        If sPic <> "" Then
            fGetStadiumPic = sPic
            Exit Function
        End If

        fGetStadiumPic = ""

        Dim sTN As String
        sTN = Trim(glTeamDB(sT).Name) & "_" & Trim(glTeamDB(sT).Nickname)
        Dim TYear As Integer
        TYear = Trim(glTeamDB(sT).Year)

        Dim sPath As String
        sPath = glGraphicsPath & "pictures\fields\"

        Dim sXPic As String = ""
        Dim iXEndYear As Integer = 0

        sPicN = Dir(sPath & Trim(sTN) & ".jpg", vbNormal)
        sPicO = Dir(sPath & Trim(sTN) & "*.jpg", vbNormal)

        Dim iStartY As Integer
        Dim iEndY As Integer
        Dim sTemp As String
        Dim sYear As String

        If sPicO <> "" Then
            While sPicO <> ""
                If InStr(sPicO, "_") Then

                    sTemp = Left(sPicO, Len(sPicO) - 4)
                    sYear = Right(sTemp, 9)

                    iStartY = Val(Left(sYear, 4))
                    iEndY = Val(Right(sYear, 4))
                    If TYear >= iStartY And TYear <= iEndY Then sPicX = sPicO

                    If iEndY > iXEndYear Then
                        iXEndYear = iEndY
                        sXPic = sPicO
                    End If

                End If
                sPicO = Dir()
            End While
        End If

        If sPicX <> "" Then
            sPic = sPicX
        ElseIf sPicN <> "" Then
            sPic = sPicN
        End If

        If sPic = "" Then sPic = sXPic
        If sPic <> "" Then sPic = glGraphicsPath & "pictures\fields\" & sPic

        fGetStadiumPic = sPic

    End Function
    ''' <summary>
    ''' image is changed only when a logo path is found. Otherwise its existing Source is left as it
    ''' was.
    ''' </summary>
    Public Sub AddLogo(ByVal iT As Integer, ByRef image As System.Windows.Controls.Image)

        Dim sPic As String = ""

        sPic = fGetTeamLogo(iT)
        If sPic <> "" Then
            Dim uriSource As New Uri(sPic)
            Dim logo As New System.Windows.Media.Imaging.BitmapImage()
            logo.BeginInit()
            logo.UriSource = uriSource
            logo.CacheOption = System.Windows.Media.Imaging.BitmapCacheOption.OnLoad
            logo.EndInit()

            image.Source = logo
        End If

    End Sub
    ''' <summary>
    ''' iHA 0 prefers an "_A" variant and iHA 1 an "_H" variant of the chosen uniform file. Any
    ''' other value, or a missing variant, keeps the base file.
    ''' </summary>
    Public Function LoadUniform(ByVal sT As Integer, ByVal iHA As Integer) As String

        Dim sPic As String = ""
        Dim sAltPic As String = ""

        Dim sUni As String

        sUni = fGetUniformFileNew(Trim(glTeamDB(sT).Name) & "_" & Trim(glTeamDB(sT).Nickname), glTeamDB(sT).Year)
        If sUni <> "" Then

            sPic = sUni

            If iHA = 0 Then
                ' The last four characters (".png") are replaced: ".../Name_Nick_1960_1969.png"
                ' becomes ".../Name_Nick_1960_1969_A.png".
                If IO.File.Exists(Left(sUni, Len(sUni) - 4) & "_A.png") Then
                    sPic = Left(sUni, Len(sUni) - 4) & "_A.png"
                End If
            End If

            If iHA = 1 Then
                If IO.File.Exists(Left(sUni, Len(sUni) - 4) & "_H.png") Then
                    sPic = Left(sUni, Len(sUni) - 4) & "_H.png"
                End If
            End If

        End If

        LoadUniform = sPic

    End Function
    ''' <summary>
    ''' Periods are removed from the name before every lookup. The plain "&lt;name&gt;.png" file is
    ''' the default result, and it is overridden only by a year-specific file when sY &gt; 0.
    ''' </summary>
    Public Function fGetUniformFileNew(ByVal sN As String, ByVal sY As Integer) As String

        fGetUniformFileNew = ""

        Dim sPath1 As String = glGraphicsPath & "pictures\uniforms\" & Replace(sN, ".", "") & ".png"
        Dim File As String
        File = Dir(sPath1, vbNormal)
        If File <> "" Then fGetUniformFileNew = glGraphicsPath & "pictures\uniforms\" & Replace(sN, ".", "") & ".png"

        If sY > 0 Then

            'Pass 1
            Dim sPath As String
            sPath = glGraphicsPath & "pictures\uniforms\" & Replace(sN, ".", "") & "*.png"

            Dim sPic As String
            Dim tPic As String

            Dim iStartYear As Integer
            Dim iEndYear As Integer

            sPic = Dir(sPath, vbNormal)
            Do Until sPic = ""
                tPic = glGraphicsPath & "pictures\uniforms\" & sPic

                ' Skips the plain default file so that it is not parsed for years.
                If tPic <> fGetUniformFileNew Then

                    ' Positions are counted from the end. For "X_1960_1969.png" of length L, Mid
                    ' at L-12 reads "1960" and Mid at L-7 reads "1969".
                    iStartYear = Val(Mid(sPic, Len(sPic) - 12, 4))
                    iEndYear = Val(Mid(sPic, Len(sPic) - 7, 4))

                    ' Pass 1 accepts only a single-year file such as "X_1965_1965.png". The first
                    ' one Dir returns ends the search.
                    If sY = iStartYear And sY = iEndYear Then
                        fGetUniformFileNew = glGraphicsPath & "pictures\uniforms\" & sPic
                        Exit Function
                    End If

                End If
                sPic = Dir()
            Loop

            'Pass 2
            sPath = glGraphicsPath & "pictures\uniforms\" & Replace(sN, ".", "") & "*.png"

            ' Pass 2 restarts the enumeration and takes the first range containing sY. Because
            ' this runs only after pass 1, an exact single-year file beats a wider range.
            sPic = Dir(sPath, vbNormal)
            Do Until sPic = ""
                tPic = glGraphicsPath & "pictures\uniforms\" & sPic

                If tPic <> fGetUniformFileNew Then

                    iStartYear = Val(Mid(sPic, Len(sPic) - 12, 4))
                    iEndYear = Val(Mid(sPic, Len(sPic) - 7, 4))

                    If sY >= iStartYear And sY <= iEndYear Then
                        fGetUniformFileNew = glGraphicsPath & "pictures\uniforms\" & sPic
                        Exit Function
                    End If

                End If
                sPic = Dir()
            Loop

        End If

    End Function
    ''' <summary>
    ''' Returns a coach picture path when bFile is set, or a display name with spaces otherwise. sG
    ''' is compared with whatever value it holds after the GetTeamGames call.
    ''' </summary>
    Public Function fGetCoach(ByVal sT As Integer, ByVal bFile As Boolean, ByVal bOverRide As Boolean) As String

        Dim sPic As String = ""

        Dim sG As Integer, eG As Integer
        GetTeamGames(sG, eG, sT, 0)

        Dim S As Integer

        ' Checks coach slots 0 to 2 and takes the first non-empty coach whose CoachIN is at or
        ' before sG and whose CoachOUT is 0 (still in charge) or at or after sG.
        For S = 0 To 2
            If glTeamDB(sT).CoachIN(S) <= sG Then
                If glTeamDB(sT).CoachOUT(S) = 0 Or glTeamDB(sT).CoachOUT(S) >= sG Then
                    If Trim(glTeamDB(sT).CoachC(S)) <> "" Then
                        sPic = Trim(glTeamDB(sT).CoachC(S)) & "_" & Trim(glTeamDB(sT).CoachS(S))
                        Exit For
                    End If
                End If
            End If
        Next S

        ' When the user has coach name parts set, the user's own name replaces the team coach if
        ' the user-coach option is on for a ControlNew team, or whenever glInternet reports a
        ' connection. This name is built from CoachC and CoachN.
        If glUserOpt.CoachC <> "" Or glUserOpt.CoachS <> "" Then
            If glUserOpt.Coach And glTeamDB(sT).ControlNew Then sPic = glUserOpt.CoachC & "_" & glUserOpt.CoachN
            If glInternet.Connected Then sPic = glUserOpt.CoachC & "_" & glUserOpt.CoachN
        End If

        If bFile Then
            ' An empty name stays empty instead of becoming a bare folder path.
            If sPic <> "" Then sPic = glGraphicsPath & "pictures\coaches\" & sPic & ".jpg"
        Else
            sPic = Replace(sPic, "_", " ")
        End If

        fGetCoach = sPic

    End Function
    ''' <summary>
    ''' Priority: a team-and-year file, then a team file with any year, then a name-only file, then
    ''' default_player.jpg if present. A per-year override folder beats all of these. The default
    ''' path is returned even when that file is missing.
    ''' </summary>
    Public Function fGetPPic(ByVal sUID As Integer, ByVal sT As Integer) As String

        Dim sPicN As String = ""
        Dim sPicT As String = ""
        Dim sPicC As String = ""
        Dim sPicX As String = ""
        Dim sPic As String = glPath & "pictures\default_player.jpg"
        If Dir(glPath & "pictures\default_player.jpg", vbNormal) <> "" Then sPicN = glPath & "pictures\default_player.jpg"

        Dim Path As String
        Path = glGraphicsPath & "pictures\players\"
        If glUserOpt.College Then Path = glGraphicsPath & "pictures\playersC\"

        Dim sTN As String
        sTN = Trim(glUIDDB(sUID).cName) & "_" & Trim(glUIDDB(sUID).sName)
        ' Periods and double quotes are stripped so the name matches the stored file names.
        sTN = Replace(sTN, ".", "")
        sTN = Replace(sTN, Chr(34), "")

        If Dir(Path & sTN & ".jpg", vbNormal) <> "" Then sPicC = Path & sTN & ".jpg"
        ' If there is no exact "First_Last.jpg", the first file Dir returns starting with that
        ' name is used, which may carry a team or year suffix.
        If sPicC = "" Then
            Dim sPicO As String
            sPicO = Dir(Path & sTN & "*.jpg", vbNormal)
            If sPicO <> "" Then sPicC = Path & sPicO
        End If

        ' Team 0 skips the team-specific search.
        If sT > 0 Then

            'this will get a team version, no matter what the year
            Dim sTTN As String
            sTTN = Trim(glTeamDB(sT).sName)
            sTN = sTN & "_" & sTTN
            If Dir(Path & sTN & ".jpg", vbNormal) <> "" Then sPicT = Path & sTN & ".jpg"

            'this will look for the team version that fits
            Dim sPicH As String
            sPicH = Dir(Path & sTN & "*.jpg", vbNormal)
            Dim Year As Integer
            Dim sYear As String
            Dim iStartYear As Integer
            Dim iEndYear As Integer

            Year = glUIDDB(sUID).Year
            If sPicH <> "" Then
                Do Until sPicH = ""
                    If InStr(sPicH, "_") Then

                        sYear = Left(sPicH, Len(sPicH) - 4)
                        ' sTN is reused to hold the last nine characters, e.g. "1960_1969", after
                        ' the team pattern has already been used. The last range Dir returns that
                        ' covers the player's year wins.
                        sTN = Right(sYear, 9)

                        iStartYear = Val(Left(sTN, 4))
                        iEndYear = Val(Right(sTN, 4))

                        If Year >= iStartYear And Year <= iEndYear Then sPicX = Path & sPicH

                    End If
                    sPicH = Dir()
                Loop
            End If

        End If

        If sPicX <> "" Then
            sPic = sPicX
        ElseIf sPicT <> "" Then
            sPic = sPicT
        ElseIf sPicC <> "" Then
            sPic = sPicC
        ElseIf sPicN <> "" Then
            sPic = sPicN
        End If

        Dim sTempPath As String
        sTempPath = GetOverRideYear(sUID)
        If sTempPath <> "" Then sPic = sTempPath

        fGetPPic = sPic

    End Function
    ''' <summary>
    ''' Looks in a subfolder named after the player's year, e.g. players\1985\First_Last.jpg, or
    ''' under playersC in college mode. Returns "" when no such file exists.
    ''' </summary>
    Public Function GetOverRideYear(ByVal sUID As Integer) As String

        Dim sPath As String
        Dim sFile As String

        GetOverRideYear = ""
        sPath = glGraphicsPath & "pictures\players\"
        If glUserOpt.College Then sPath = glGraphicsPath & "pictures\playersC\"
        sPath = sPath & Format(glUIDDB(sUID).Year, "") & "\"

        sFile = Trim(glUIDDB(sUID).cName) & "_" & Trim(glUIDDB(sUID).sName)
        sFile = Replace(sFile, ".", "")
        sFile = Replace(sFile, Chr(34), "")

        If Dir(sPath & sFile & ".jpg", vbNormal) <> "" Then GetOverRideYear = sPath & sFile & ".jpg"

    End Function
    ''' <summary>
    ''' Name-only lookup with no team, year or override search. Only periods are stripped here, not
    ''' quotes. Returns "" when neither a name file nor default_player.jpg exists.
    ''' </summary>
    Public Function fGetPPicbyName(ByVal cName As String, ByVal sName As String) As String

        Dim sPicN As String = ""
        Dim sPicT As String = ""
        Dim sPicC As String = ""
        Dim sPic As String = ""
        If Dir(glPath & "pictures\default_player.jpg", vbNormal) <> "" Then sPicN = glPath & "pictures\default_player.jpg"

        Dim sTN As String
        sTN = Trim(cName) & "_" & Trim(sName)
        sTN = Replace(sTN, ".", "")

        Dim Path As String
        Path = glGraphicsPath & "pictures\players\"
        If glUserOpt.College Then Path = glGraphicsPath & "pictures\playersC\"

        Dim sPicO As String

        If Dir(Path & sTN & ".jpg", vbNormal) <> "" Then sPicC = Path & sTN & ".jpg"
        If sPicC = "" Then
            sPicO = Dir(Path & sTN & "*.jpg", vbNormal)
            If sPicO <> "" Then sPicC = Path & sPicO
        End If

        If sPicT <> "" Then
            sPic = sPicT
        ElseIf sPicC <> "" Then
            sPic = sPicC
        ElseIf sPicN <> "" Then
            sPic = sPicN
        End If

        fGetPPicbyName = sPic

    End Function

End Module
