' Resolves image file paths for the encyclopedia screens and builds WPF brushes from franchise
' colours. Logo and photo lookups probe the graphics folders with the VB Dir function. They prefer
' an exact file name, and otherwise scan wildcard matches whose names end, before the extension,
' in a nine-character year range such as 1990-2005. Player photos choose among several candidates
' in a fixed preference order, and then a per-year folder can override the result. Logo and coach
' lookups return a full path, or an empty string when nothing is found, while the player photo
' falls back to a default path.
Imports System.Windows.Media

Module Enc_Graphics

#Region "General"
    ''' <summary>
    ''' Returns the logo for franchise sT. It takes the exact LogoName.png if present, else the
    ''' LogoName*.png file with the latest end year, else an empty string. For Lions_1990-2005.png,
    ''' the name minus .png is Lions_1990-2005, whose last nine characters are 1990-2005, so first
    ''' is 1990 and second is 2005.
    ''' </summary>
    Public Function fGetFranchiseLogo(ByVal sT As Integer) As String
        Dim sLogo As String = "" 'file path + file name
        Dim sFileName As String 'File Name in the graphics directory
        Dim sLogoName As String = Trim$(glEncFranchises(sT).LogoName)
        ' The exact probe must run before the wildcard Dir call, because the argument-less Dir()
        ' in the loop continues whichever pattern was given last.
        sFileName = Dir(glGraphicsPath & "pictures\logos\" & Trim$(sLogoName) & ".png")
        Dim sFileNameWcard As String = Dir(glGraphicsPath & "pictures\logos\" & Trim$(sLogoName) & "*.png")
        Dim default_name As String = ""
        Dim highest As Integer = 0
        If sFileNameWcard <> "" Then
            Dim sTrimmedName As String
            Dim sTrimmedYears As String
            Dim first As Integer
            Dim second As Integer
            Do
                'validate year data
                If InStr(sFileNameWcard, "_") = 0 Then GoTo Next_Year
                sTrimmedName = Left$(sFileNameWcard, Len(sFileNameWcard) - 4)
                sTrimmedYears = Right$(sTrimmedName, 9)
                first = Val(Left$(sTrimmedYears, 4))
                second = Val(Right$(sTrimmedYears, 4))
                ' Only a strictly later end year replaces the candidate, so on a tie the first
                ' file listed wins; a tail that is not numeric gives Val 0 and never beats the
                ' starting 0.
                If second > highest Then
                    highest = second
                    default_name = sFileNameWcard
                End If
Next_Year:
                sFileNameWcard = Dir()
            Loop Until sFileNameWcard = ""
        End If

        If sFileName <> "" Then sLogo = sFileName

        If sLogo = "" Then sLogo = default_name

        If sLogo <> "" Then sLogo = glGraphicsPath & "pictures\logos\" & sLogo
        Return sLogo
    End Function

    ''' <summary>
    ''' Works like fGetFranchiseLogo but keys on team sT's Name_Nickname, so every wildcard match
    ''' contains an underscore and the underscore check never skips one.
    ''' </summary>
    Public Function fGetFranchiseTeamLogo(ByVal sT As Integer) As String
        Dim sLogo As String = "" 'file path + file name
        Dim sFileName As String 'File Name in the graphics directory
        Dim sLogoName As String = Trim$(glEncTeams(sT).Name & "_" & glEncTeams(sT).Nickname)
        sFileName = Dir(glGraphicsPath & "pictures\logos\" & Trim$(sLogoName) & ".png")
        Dim sFileNameWcard As String = Dir(glGraphicsPath & "pictures\logos\" & Trim$(sLogoName) & "*.png")
        Dim default_name As String = ""
        Dim highest As Integer = 0
        If sFileNameWcard <> "" Then
            Dim sTrimmedName As String
            Dim sTrimmedYears As String
            Dim first As Integer
            Dim second As Integer
            Do
                'validate year data
                If InStr(sFileNameWcard, "_") = 0 Then GoTo Next_Year
                sTrimmedName = Left$(sFileNameWcard, Len(sFileNameWcard) - 4)
                sTrimmedYears = Right$(sTrimmedName, 9)
                first = Val(Left$(sTrimmedYears, 4))
                second = Val(Right$(sTrimmedYears, 4))
                If second > highest Then
                    highest = second
                    default_name = sFileNameWcard
                End If
Next_Year:
                sFileNameWcard = Dir()
            Loop Until sFileNameWcard = ""
        End If

        If sFileName <> "" Then sLogo = sFileName

        If sLogo = "" Then sLogo = default_name

        If sLogo <> "" Then sLogo = glGraphicsPath & "pictures\logos\" & sLogo
        Return sLogo
    End Function

    Public Function GetFranchiseBrushF(ByVal iT As Integer) As Brush
        ' fRGB_R, fRGB_G and fRGB_B take the franchise's stored FColour value apart into the three
        ' channels for Color.FromRgb; the B and H variants below do the same with BColour and
        ' HColour.
        Return New SolidColorBrush(Color.FromRgb(fRGB_R(glEncFranchises(iT).FColour), fRGB_G(glEncFranchises(iT).FColour), fRGB_B(glEncFranchises(iT).FColour)))
    End Function

    Public Function GetFranchiseBrushB(ByVal iT As Integer) As Brush
        Return New SolidColorBrush(Color.FromRgb(fRGB_R(glEncFranchises(iT).BColour), fRGB_G(glEncFranchises(iT).BColour), fRGB_B(glEncFranchises(iT).BColour)))
    End Function

    Public Function GetFranchiseBrushH(ByVal iT As Integer) As Brush
        Return New SolidColorBrush(Color.FromRgb(fRGB_R(glEncFranchises(iT).HColour), fRGB_G(glEncFranchises(iT).HColour), fRGB_B(glEncFranchises(iT).HColour)))
    End Function

    Public Function fGetEncCoachPhoto(ByVal iC As Long) As String
        Dim photo_path As String
        photo_path = glEncCoaches(iC).cName & "_" & glEncCoaches(iC).sName
        ' Coach names are neither trimmed nor stripped of periods here, unlike player names, so
        ' the file must be named cName_sName exactly.
        photo_path = glGraphicsPath & "pictures\coaches\" & photo_path & ".jpg"
        If System.IO.File.Exists(photo_path) Then Return photo_path Else Return ""
    End Function

    ''' <summary>
    ''' Picks the photo for player ID in year iY with team iT. The order is a team file whose year
    ''' range covers iY, then a plain team file, a player-only file, the default_player image, and
    ''' finally that default path even if the file is absent. A year-folder file from
    ''' GetOverRideEncYear beats all of them.
    ''' </summary>
    Public Function fGetEncPlayerPhoto(ByVal ID As Long, ByVal iY As Integer, ByVal iT As Integer) As String
        Dim sIT As String = "" 'image preference by team of each year
        Dim sITY As String = "" 'image preference by team and date
        Dim sI As String = "" 'default image regardless of team
        Dim sIY As String = "" 'image preference by date only and No Team designation
        Dim sDefault As String 'fail safe, the default image used when all else fails

        '1st check for default image, set by users in their encyclopedia preferences section
        sDefault = glPath & "pictures\default_player.jpg"
        If (Dir$(glPath & "pictures\default_player.jpg") <> "") Then
            sI = glPath & "pictures\default_player.jpg"
        End If

        Dim sTrimmedName As String
        Dim sTrimmedYears As String
        Dim sYN As Integer
        Dim sYH As Integer
        '2nd set up for specific graphics
        Dim sPictureFilePath As String = glGraphicsPath & "pictures\players\"
        Dim sFirstLast As String
        Dim sPictureName As String
        Dim sPictureFileName As String
        sFirstLast = Trim(glEncPlayers(ID).cName) & "_" & Trim(glEncPlayers(ID).sName)
        ' Periods are dropped so the file name is matched without them.
        sFirstLast = Replace(sFirstLast, ".", "")
        sPictureFileName = Dir$(sPictureFilePath & sFirstLast & ".jpg")
        If sPictureFileName <> "" Then
            sIY = sPictureFilePath & sFirstLast & ".jpg"
        End If

        If sIY = "" Then
            ' Without an exact player file, the first name-prefixed match is taken, which may be a
            ' team or dated variant.
            sPictureName = Dir$(sPictureFilePath & sFirstLast & "*.jpg")
            If sPictureName <> "" Then
                sIY = sPictureFilePath & sPictureName
            End If
        End If

        If iT > 0 Then
            Dim sSN As String = Trim$(glEncTeams(iT).SName)
            Dim sTeamFirstLast As String = sFirstLast & "_" & sSN
            'first check for teams with no date preferences
            sPictureFileName = Dir$(sPictureFilePath & sTeamFirstLast & ".jpg")
            If sPictureFileName <> "" Then
                sIT = sPictureFilePath & sTeamFirstLast & ".jpg"
            End If

            If iY > 0 Then
                sPictureName = Dir$(sPictureFilePath & sTeamFirstLast & "*.jpg")
                If sPictureName <> "" Then
                    'found teams for that year, go through each one to see if iY is in range
                    Do
                        'find out what the year data is and change to integers
                        ' for easy lookup
                        If InStr(sPictureName, "_") = 0 Then GoTo No_Team_Year

                        ' The plain team file Joe_Smith_NYG.jpg also matches the wildcard; its
                        ' last nine characters, Smith_NYG, give Val 0 for both ends, so it never
                        ' covers a positive iY.
                        sTrimmedName = Left$(sPictureName, Len(sPictureName) - 4)
                        sTrimmedYears = Right$(sTrimmedName, 9)

                        sYN = Val(Left$(sTrimmedYears, 4))
                        sYH = Val(Right$(sTrimmedYears, 4))

                        ' The range is inclusive at both ends: Joe_Smith_NYG_2001-2004.jpg covers
                        ' iY 2001 through 2004. When several ranges cover iY, the last one listed
                        ' is kept.
                        If iY >= sYN And iY <= sYH Then
                            sITY = sPictureFilePath & sPictureName
                        End If
No_Team_Year:
                        sPictureName = Dir$()
                    Loop Until sPictureName = ""
                End If
            End If
        End If

        'order of preferences: team and years, team, player only, default image
        If sITY <> "" Then
            fGetEncPlayerPhoto = sITY
        ElseIf sIT <> "" Then
            fGetEncPlayerPhoto = sIT
        ElseIf sIY <> "" Then
            fGetEncPlayerPhoto = sIY
        ElseIf sI <> "" Then
            fGetEncPlayerPhoto = sI
        Else
            fGetEncPlayerPhoto = sDefault
        End If

        ' The year-folder check runs last so a match there replaces whatever the preference chain
        ' chose.
        Dim photoY As String = GetOverRideEncYear(ID, iY)
        If photoY <> "" Then fGetEncPlayerPhoto = photoY
    End Function

    ''' <summary>
    ''' Returns players\&lt;iY&gt;\First_Last.jpg under the graphics path if that file exists, using
    ''' the same trimmed, period-free name as fGetEncPlayerPhoto. Year 0 returns an empty string
    ''' without touching the disk.
    ''' </summary>
    Public Function GetOverRideEncYear(ByVal ID As Long, ByVal iY As Integer) As String
        Dim image_get As String = ""
        If iY = 0 Then
            Return image_get
        End If
        Dim sPictureFolderPath As String = glGraphicsPath & "pictures\players\"
        sPictureFolderPath = sPictureFolderPath & Format$(iY, "") & "\"
        'rootdir/year
        Dim sPictureFirstLast As String
        sPictureFirstLast = Trim(glEncPlayers(ID).cName) & "_" & Trim(glEncPlayers(ID).sName)
        sPictureFirstLast = Replace(sPictureFirstLast, ".", "")
        If Dir$(sPictureFolderPath & sPictureFirstLast & ".jpg") <> "" Then
            'to lessen the confusion edit the files within the folders and adjust the names and team
            image_get = sPictureFolderPath & sPictureFirstLast & ".jpg"
        End If
        Return image_get
    End Function
#End Region

End Module
