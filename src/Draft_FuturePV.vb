' Fills each player's and defender's future-year value strings from the season folders saved for
' the five years after the draft year. FuturePV clears every FYPV string in glPlayersDB and
' glDefDB. For each later year it then tries up to three folder variants. It loads each folder's
' player and defense files into the module collections, and CombineINOUTPV folds duplicate entries
' of one person into a single record and marks the spare copies with Team = -1. FuturePV then
' deletes the marked entries and copies each matching person's value into that year's
' three-character slot. The two module collections are the shared state, so CombineINOUTPV must
' run after each load and before the matching.
Imports System.Collections.ObjectModel

Module Draft_FuturePV
    ''' <summary>
    ''' Scratch copy of the loaded season's player records. LSBinary fills it, CombineINOUTPV merges
    ''' and marks it, and the matching loops read it. It is reloaded for every folder that exists.
    ''' </summary>
    Dim mPlayers As New Collection(Of c_PlayersDB)
    ''' <summary>
    ''' Scratch copy of the loaded season's defense records, handled the same way as mPlayers.
    ''' </summary>
    Dim mDef As New Collection(Of c_PlayersDefDB)
    ''' <summary>
    ''' Rebuilds every FYPV string in the global player and defense lists from saved future seasons.
    ''' When bFromOptions is False, each folder is announced in glGlobal.V9Msg before it is read.
    ''' Slots for years with no folder, or for people with no match in a folder, stay "000".
    ''' </summary>
    Public Sub FuturePV(Optional bFromOptions As Boolean = False)
        Dim i, z, l As Integer, dir, dirN As String, lYear As Integer, lAge As Integer
        ' The draft year of entry 1 in glPlayersDB is the base year. Years lYear+1 through lYear+5
        ' map to slots 1 through 5.
        lYear = glPlayersDB(1).DraftYear

        '(V5) RESET PLAYERS *AND* DEF *FUTURE PV* '(V5) RESET PLAYERS *AND* DEF *FUTURE PV*
        For l = 1 To glPlayersDB.Count - 1
            ' Each string is 15 characters, which is five 3-digit slots, one per future year.
            ' These loops start at index 1 and stop at Count-1, so entry 0 is never reset or
            ' matched anywhere in this file.
            With glPlayersDB(l)
                .FYPV = "000000000000000"
                .QB.FYPV = "000000000000000"
                .RB.FYPV = "000000000000000"
                .RB.FYPVR = "000000000000000"
                .Rec.FYPV = "000000000000000"
                .K.FYPV = "000000000000000"
                .KR.FYPV = "000000000000000"
                .P.FYPV = "000000000000000"
                .PR.FYPV = "000000000000000"
            End With
        Next l
        ' Defense records carry an overall slot string plus separate offensive (FYPVO) and
        ' defensive (FYPVD) strings, all in the same 15-character layout.
        For l = 1 To glDefDB.Count - 1
            With glDefDB(l)
                .FYPV = "000000000000000"
                .Def.FYPVO = "000000000000000"
                .Def.FYPVD = "000000000000000"
            End With
        Next l

        '(V4) READ ALL *FUTURE YEAR* STATS (V4) '(V4) READ ALL *FUTURE YEAR* STATS
        For i = lYear + 1 To lYear + 5
            ' The existence test uses the path from Library_SAT.fGetSeasonDir. The files are then
            ' loaded from the path built with Database_Reset.fSeasonDir, so both must resolve to
            ' the same folder for the load to find the files the test saw.
            dir = Library_AllProjects.glUserPath & Library_SAT.fGetSeasonDir() & "\" & i
            If System.IO.Directory.Exists(dir) = True Then
                ' The label is updated and repainted straight away so the year being processed
                ' shows while this loop keeps the thread busy.
                If bFromOptions = False Then glGlobal.V9Msg.Text = "SettingFuturePV - " & CStr(i) : glGlobal.V9Msg.Refresh()
                dir = Library_AllProjects.glUserPath & Database_Reset.fSeasonDir() & "\" & i
                ' Both collections must be loaded before CombineINOUTPV, which reads only mPlayers
                ' and mDef.
                Library_AllProjects.LSBinary(mPlayers, dir & "\" & "player.s10", True)
                Library_AllProjects.LSBinary(mDef, dir & "\" & "def.s10", True)

                'COMBINE IN/OUT STATS.
                CombineINOUTPV()

                'NORMALIZE NUMBERS.
                lAge = i - lYear
                ' The loop drops every record that CombineINOUTPV marked with Team = -1. After
                ' each RemoveAt the scan stops and starts again from index 1, because removal
                ' shifts later items down and the For bound was fixed when the scan began. The Do
                ' exits once a full pass removes nothing.
                Dim b As Boolean = True
                Do
                    b = True
                    For z = 1 To mPlayers.Count - 1
                        With mPlayers(z)
                            If .Team = -1 Then mPlayers.RemoveAt(z) : b = False : Exit For
                        End With
                    Next z
                Loop Until b = True

                Do
                    b = True
                    ' Same restart-after-removal sweep for the defense records.
                    For z = 1 To mDef.Count - 1
                        With mDef(z)
                            If .Team = -1 Then mDef.RemoveAt(z) : b = False : Exit For
                        End With
                    Next z
                Loop Until b = True

                'SEARCH GLOBAL FOR OLD PLAYER DB AND FOR NEWER NAMES/SEASON.
                Dim c As c_PlayersDB
                ' A global player matches a loaded one when both sName and cName are equal after
                ' lowercasing. DraftYear is not part of this match. The pass is a full nested
                ' scan, so its cost grows with the product of the two list sizes.
                For l = 1 To glPlayersDB.Count - 1
                    c = glPlayersDB(l)
                    For z = 1 To mPlayers.Count - 1
                        If LCase$(c.sName) = LCase$(mPlayers(z).sName) Then
                            If LCase$(c.cName) = LCase$(mPlayers(z).cName) Then
                                ' The slot for year offset lAge starts at character 1 +
                                ' (lAge-1)*3. For example, with base year 2010 and folder 2012,
                                ' lAge is 2, so characters 4-6 are replaced. Int drops the
                                ' fraction, and the "000" prefix plus Right$ keeps exactly three
                                ' characters: a PV of 7.8 becomes "007", and a PV of 1234 keeps
                                ' only "234".
                                Mid$(c.FYPV, 1 + ((lAge - 1) * 3), 3) = Right$("000" & Int(mPlayers(z).PV), 3)
                                Mid$(c.QB.FYPV, 1 + ((lAge - 1) * 3), 3) = Right$("000" & Int(mPlayers(z).QB.PV), 3)
                                Mid$(c.RB.FYPV, 1 + ((lAge - 1) * 3), 3) = Right$("000" & Int(mPlayers(z).RB.PV), 3)
                                Mid$(c.RB.FYPVR, 1 + ((lAge - 1) * 3), 3) = Right$("000" & Int(mPlayers(z).RB.PVR), 3)
                                Mid$(c.Rec.FYPV, 1 + ((lAge - 1) * 3), 3) = Right$("000" & Int(mPlayers(z).Rec.PV), 3)
                                Mid$(c.K.FYPV, 1 + ((lAge - 1) * 3), 3) = Right$("000" & Int(mPlayers(z).K.PV), 3)
                                Mid$(c.KR.FYPV, 1 + ((lAge - 1) * 3), 3) = Right$("000" & Int(mPlayers(z).KR.PV), 3)
                                Mid$(c.P.FYPV, 1 + ((lAge - 1) * 3), 3) = Right$("000" & Int(mPlayers(z).P.PV), 3)
                                Mid$(c.PR.FYPV, 1 + ((lAge - 1) * 3), 3) = Right$("000" & Int(mPlayers(z).PR.PV), 3)
                                ' Only the first matching loaded record is used for a given global
                                ' player.
                                Exit For
                            End If
                        End If
                    Next z
                    c = Nothing
                Next l

                'SEARCH GLOBAL FOR OLD DEF DB AND FOR NEWER NAMES/SEASON.
                Dim d As c_PlayersDefDB
                ' Defense matching uses the same lowercased sName and cName rule and the same
                ' first-match behavior.
                For l = 1 To glDefDB.Count - 1
                    d = glDefDB(l)
                    For z = 1 To mDef.Count - 1
                        If LCase$(d.sName) = LCase$(mDef(z).sName) Then
                            If LCase$(d.cName) = LCase$(mDef(z).cName) Then
                                ' The overall, offensive and defensive values go into the same
                                ' slot position that the player pass uses for this year.
                                Mid$(d.FYPV, 1 + ((lAge - 1) * 3), 3) = Right$("000" & Int(mDef(z).PV), 3)
                                Mid$(d.Def.FYPVO, 1 + ((lAge - 1) * 3), 3) = Right$("000" & Int(mDef(z).Def.PVO), 3)
                                Mid$(d.Def.FYPVD, 1 + ((lAge - 1) * 3), 3) = Right$("000" & Int(mDef(z).Def.PVD), 3)
                                Exit For
                            End If
                        End If
                    Next z
                    d = Nothing
                Next l
            End If

            'LET'S TRY/CATCH THE REGULAR SEASON IF POSSIBLE.
            dirN = Library_AllProjects.glUserPath & Library_SAT.fGetSeasonDir() & "\" & i & "N"
            If System.IO.Directory.Exists(dirN) = True Then
                If bFromOptions = False Then glGlobal.V9Msg.Text = "SettingFuturePV - " & CStr(i) & "N" : glGlobal.V9Msg.Refresh()
                dir = Library_AllProjects.glUserPath & Database_Reset.fSeasonDir() & "\" & i & "N"
                ' Loading reuses mPlayers and mDef, so the data from the plain-year folder is no
                ' longer what these collections hold.
                Library_AllProjects.LSBinary(mPlayers, dir & "\" & "player.s10", True)
                Library_AllProjects.LSBinary(mDef, dir & "\" & "def.s10", True)

                'COMBINE IN/OUT STATS.
                CombineINOUTPV()

                'NORMALIZE NUMBERS.
                lAge = i - lYear
                ' The same marked-record sweep is repeated because CombineINOUTPV marks spare
                ' copies afresh for this folder.
                Dim b As Boolean = True
                Do
                    b = True
                    For z = 1 To mPlayers.Count - 1
                        With mPlayers(z)
                            If .Team = -1 Then mPlayers.RemoveAt(z) : b = False : Exit For
                        End With
                    Next z
                Loop Until b = True

                Do
                    b = True
                    For z = 1 To mDef.Count - 1
                        With mDef(z)
                            If .Team = -1 Then mDef.RemoveAt(z) : b = False : Exit For
                        End With
                    Next z
                Loop Until b = True

                'SEARCH GLOBAL FOR OLD PLAYER DB AND FOR NEWER NAMES/SEASON.
                Dim c As c_PlayersDB
                ' Matching and slot writing are identical to the plain-year pass. Only the source
                ' folder differs.
                For l = 1 To glPlayersDB.Count - 1
                    c = glPlayersDB(l)
                    For z = 1 To mPlayers.Count - 1
                        If LCase$(c.sName) = LCase$(mPlayers(z).sName) Then
                            If LCase$(c.cName) = LCase$(mPlayers(z).cName) Then
                                ' The slot position is recomputed from the same lAge, so this
                                ' overwrites the same three characters.
                                Mid$(c.FYPV, 1 + ((lAge - 1) * 3), 3) = Right$("000" & Int(mPlayers(z).PV), 3)
                                Mid$(c.QB.FYPV, 1 + ((lAge - 1) * 3), 3) = Right$("000" & Int(mPlayers(z).QB.PV), 3)
                                Mid$(c.RB.FYPV, 1 + ((lAge - 1) * 3), 3) = Right$("000" & Int(mPlayers(z).RB.PV), 3)
                                Mid$(c.RB.FYPVR, 1 + ((lAge - 1) * 3), 3) = Right$("000" & Int(mPlayers(z).RB.PVR), 3)
                                Mid$(c.Rec.FYPV, 1 + ((lAge - 1) * 3), 3) = Right$("000" & Int(mPlayers(z).Rec.PV), 3)
                                Mid$(c.K.FYPV, 1 + ((lAge - 1) * 3), 3) = Right$("000" & Int(mPlayers(z).K.PV), 3)
                                Mid$(c.KR.FYPV, 1 + ((lAge - 1) * 3), 3) = Right$("000" & Int(mPlayers(z).KR.PV), 3)
                                Mid$(c.P.FYPV, 1 + ((lAge - 1) * 3), 3) = Right$("000" & Int(mPlayers(z).P.PV), 3)
                                Mid$(c.PR.FYPV, 1 + ((lAge - 1) * 3), 3) = Right$("000" & Int(mPlayers(z).PR.PV), 3)
                                Exit For
                            End If
                        End If
                    Next z
                    c = Nothing
                Next l

                'SEARCH GLOBAL FOR OLD DEF DB AND FOR NEWER NAMES/SEASON.
                Dim d As c_PlayersDefDB
                For l = 1 To glDefDB.Count - 1
                    d = glDefDB(l)
                    For z = 1 To mDef.Count - 1
                        If LCase$(d.sName) = LCase$(mDef(z).sName) Then
                            If LCase$(d.cName) = LCase$(mDef(z).cName) Then
                                ' Defense slots for the "N" folder are written to the same
                                ' position as the plain-year pass.
                                Mid$(d.FYPV, 1 + ((lAge - 1) * 3), 3) = Right$("000" & Int(mDef(z).PV), 3)
                                Mid$(d.Def.FYPVO, 1 + ((lAge - 1) * 3), 3) = Right$("000" & Int(mDef(z).Def.PVO), 3)
                                Mid$(d.Def.FYPVD, 1 + ((lAge - 1) * 3), 3) = Right$("000" & Int(mDef(z).Def.PVD), 3)
                                Exit For
                            End If
                        End If
                    Next z
                    d = Nothing
                Next l
            End If

            'LET'S TRY/CATCH THE REGULAR SEASON IF POSSIBLE.
            dirN = Library_AllProjects.glUserPath & Library_SAT.fGetSeasonDir() & "\" & i & "A"
            If System.IO.Directory.Exists(dirN) = True Then
                If bFromOptions = False Then glGlobal.V9Msg.Text = "SettingFuturePV - " & CStr(i) & "A" : glGlobal.V9Msg.Refresh()
                dir = Library_AllProjects.glUserPath & Database_Reset.fSeasonDir() & "\" & i & "A"
                ' The "A" folder's files replace the collections loaded from any earlier variant.
                Library_AllProjects.LSBinary(mPlayers, dir & "\" & "player.s10", True)
                Library_AllProjects.LSBinary(mDef, dir & "\" & "def.s10", True)

                'COMBINE IN/OUT STATS.
                CombineINOUTPV()

                'NORMALIZE NUMBERS.
                lAge = i - lYear
                ' The marked-record sweep runs again on the freshly combined "A" data.
                Dim b As Boolean = True
                Do
                    b = True
                    For z = 1 To mPlayers.Count - 1
                        With mPlayers(z)
                            If .Team = -1 Then mPlayers.RemoveAt(z) : b = False : Exit For
                        End With
                    Next z
                Loop Until b = True

                Do
                    b = True
                    For z = 1 To mDef.Count - 1
                        With mDef(z)
                            If .Team = -1 Then mDef.RemoveAt(z) : b = False : Exit For
                        End With
                    Next z
                Loop Until b = True

                'SEARCH GLOBAL FOR OLD PLAYER DB AND FOR NEWER NAMES/SEASON.
                Dim c As c_PlayersDB
                ' Matching and slot writing are repeated unchanged for the "A" folder.
                For l = 1 To glPlayersDB.Count - 1
                    c = glPlayersDB(l)
                    For z = 1 To mPlayers.Count - 1
                        If LCase$(c.sName) = LCase$(mPlayers(z).sName) Then
                            If LCase$(c.cName) = LCase$(mPlayers(z).cName) Then
                                ' Same slot formula as before. For example, folder 2015 "A" with
                                ' base year 2010 writes characters 13-15.
                                Mid$(c.FYPV, 1 + ((lAge - 1) * 3), 3) = Right$("000" & Int(mPlayers(z).PV), 3)
                                Mid$(c.QB.FYPV, 1 + ((lAge - 1) * 3), 3) = Right$("000" & Int(mPlayers(z).QB.PV), 3)
                                Mid$(c.RB.FYPV, 1 + ((lAge - 1) * 3), 3) = Right$("000" & Int(mPlayers(z).RB.PV), 3)
                                Mid$(c.RB.FYPVR, 1 + ((lAge - 1) * 3), 3) = Right$("000" & Int(mPlayers(z).RB.PVR), 3)
                                Mid$(c.Rec.FYPV, 1 + ((lAge - 1) * 3), 3) = Right$("000" & Int(mPlayers(z).Rec.PV), 3)
                                Mid$(c.K.FYPV, 1 + ((lAge - 1) * 3), 3) = Right$("000" & Int(mPlayers(z).K.PV), 3)
                                Mid$(c.KR.FYPV, 1 + ((lAge - 1) * 3), 3) = Right$("000" & Int(mPlayers(z).KR.PV), 3)
                                Mid$(c.P.FYPV, 1 + ((lAge - 1) * 3), 3) = Right$("000" & Int(mPlayers(z).P.PV), 3)
                                Mid$(c.PR.FYPV, 1 + ((lAge - 1) * 3), 3) = Right$("000" & Int(mPlayers(z).PR.PV), 3)
                                Exit For
                            End If
                        End If
                    Next z
                    c = Nothing
                Next l

                'SEARCH GLOBAL FOR OLD DEF DB AND FOR NEWER NAMES/SEASON.
                Dim d As c_PlayersDefDB
                For l = 1 To glDefDB.Count - 1
                    d = glDefDB(l)
                    For z = 1 To mDef.Count - 1
                        If LCase$(d.sName) = LCase$(mDef(z).sName) Then
                            If LCase$(d.cName) = LCase$(mDef(z).cName) Then
                                ' Defense values from the "A" folder land in the same slot as the
                                ' other variants for this year.
                                Mid$(d.FYPV, 1 + ((lAge - 1) * 3), 3) = Right$("000" & Int(mDef(z).PV), 3)
                                Mid$(d.Def.FYPVO, 1 + ((lAge - 1) * 3), 3) = Right$("000" & Int(mDef(z).Def.PVO), 3)
                                Mid$(d.Def.FYPVD, 1 + ((lAge - 1) * 3), 3) = Right$("000" & Int(mDef(z).Def.PVD), 3)
                                Exit For
                            End If
                        End If
                    Next z
                    d = Nothing
                Next l
            End If
        Next i

    End Sub
    ''' <summary>
    ''' Merges records in mPlayers and mDef that describe the same person with the same draft year.
    ''' These are people flagged as moving out or in through GOut and GIn. Each spare copy's stats
    ''' are folded into the first record that finds it, and the spare is then marked with Team = -1
    ''' for FuturePV to delete. The routine also recomputes an injury figure from games out and in.
    ''' </summary>
    Sub CombineINOUTPV()
        Dim i, h As Integer, dD As Single, dV1, dV2, dN2, dV4, dN4, dD2 As Single
        Dim ss2, dv3 As Integer
        Dim iLeagueGames As Integer, iModifier As Integer

        'START WITH REGULAR PLAYERS, BRING IN PLAYERS WHO WENT OUT/IN.
        For i = 1 To mPlayers.Count - 1
            With mPlayers(i)
                ' Only records with games out or in start a duplicate search. The other records
                ' just get GIn and GOut cleared at the end.
                If .GOut > 0 Or .GIn > 0 Then
                    ' GIn is reduced by one when positive, and one of three subtractions is
                    ' applied to the injury value. Example: InjRat 5, Games 10, GOut 6, GIn 0
                    ' gives 5 - (10 - 6) = 1. With GIn 1, the modifier becomes 0, so the record
                    ' falls into the games-out-only case, or no case at all if GOut is also 0.
                    iModifier = .GIn : iLeagueGames = .GOut : ss2 = .InjRat
                    If iModifier > 0 Then iModifier = iModifier - 1
                    dv3 = .Games
                    If iLeagueGames > 0 And iModifier = 0 Then ss2 = ss2 - (dv3 - iLeagueGames)
                    If iModifier > 0 And iLeagueGames = 0 Then ss2 = ss2 - iModifier
                    If iModifier > 0 And iLeagueGames > 0 Then ss2 = ss2 - (dv3 - (iLeagueGames - iModifier))
                    ' The adjusted value is floored at zero: a negative result leaves InjRat at 0.
                    .InjRat = 0
                    If ss2 > 0 Then .InjRat += ss2
                    'CHECK FOR AN ACTUAL DUPE AT THIS POINT.
                    For h = 1 To mPlayers.Count - 1
                        If i <> h Then
                            If LCase$(.cName) = LCase$(mPlayers(h).cName) Then
                                If LCase$(.sName) = LCase$(mPlayers(h).sName) Then
                                    If .DraftYear = mPlayers(h).DraftYear Then
                                        ' The spare copy's injury value is adjusted with the same
                                        ' three-case rule, and only a positive result is added to
                                        ' this record's InjRat.
                                        iModifier = mPlayers(h).GIn : iLeagueGames = mPlayers(h).GOut : ss2 = mPlayers(h).InjRat
                                        If iModifier > 0 Then iModifier = iModifier - 1
                                        dv3 = mPlayers(h).Games
                                        If iLeagueGames > 0 And iModifier = 0 Then ss2 = ss2 - (dv3 - iLeagueGames)
                                        If iModifier > 0 And iLeagueGames = 0 Then ss2 = ss2 - iModifier
                                        If iModifier > 0 And iLeagueGames > 0 Then ss2 = ss2 - (dv3 - (iLeagueGames - iModifier))
                                        If ss2 > 0 Then .InjRat += ss2
                                        ' Clearing the copy's GIn and GOut means the outer loop
                                        ' does not start a new merge from it when it reaches that
                                        ' index. Team = -1 queues it for deletion in FuturePV.
                                        mPlayers(h).GIn = 0 : mPlayers(h).GOut = 0 : mPlayers(h).Team = -1
                                        ' The rule is the same for every PV field. When both are
                                        ' positive, the result is their mean converted by CInt,
                                        ' which rounds halves to the even integer (10 and 15 give
                                        ' 12). Otherwise the copy's value is taken only if it is
                                        ' positive.
                                        If .QB.PV > 0 And mPlayers(h).QB.PV > 0 Then
                                            .QB.PV = CInt((.QB.PV + mPlayers(h).QB.PV) / 2)
                                        Else
                                            If mPlayers(h).QB.PV > 0 Then .QB.PV = mPlayers(h).QB.PV
                                        End If
                                        If .RB.PV > 0 And mPlayers(h).RB.PV > 0 Then
                                            .RB.PV = CInt((.RB.PV + mPlayers(h).RB.PV) / 2)
                                        Else
                                            If mPlayers(h).RB.PV > 0 Then .RB.PV = mPlayers(h).RB.PV
                                        End If
                                        If .Rec.PV > 0 And mPlayers(h).Rec.PV > 0 Then
                                            .Rec.PV = CInt((.Rec.PV + mPlayers(h).Rec.PV) / 2)
                                        Else
                                            If mPlayers(h).Rec.PV > 0 Then .Rec.PV = mPlayers(h).Rec.PV
                                        End If
                                        If .K.PV > 0 And mPlayers(h).K.PV > 0 Then
                                            .K.PV = CInt((.K.PV + mPlayers(h).K.PV) / 2)
                                        Else
                                            If mPlayers(h).K.PV > 0 Then .K.PV = mPlayers(h).K.PV
                                        End If
                                        If .P.PV > 0 And mPlayers(h).P.PV > 0 Then
                                            .P.PV = CInt((.P.PV + mPlayers(h).P.PV) / 2)
                                        Else
                                            If mPlayers(h).P.PV > 0 Then .P.PV = mPlayers(h).P.PV
                                        End If
                                        If .KR.PV > 0 And mPlayers(h).KR.PV > 0 Then
                                            .KR.PV = CInt((.KR.PV + mPlayers(h).KR.PV) / 2)
                                        Else
                                            If mPlayers(h).KR.PV > 0 Then .KR.PV = mPlayers(h).KR.PV
                                        End If
                                        If .PR.PV > 0 And mPlayers(h).PR.PV > 0 Then
                                            .PR.PV = CInt((.PR.PV + mPlayers(h).PR.PV) / 2)
                                        Else
                                            If mPlayers(h).PR.PV > 0 Then .PR.PV = mPlayers(h).PR.PV
                                        End If
                                        If .PV > 0 And mPlayers(h).PV > 0 Then
                                            .PV = CInt((.PV + mPlayers(h).PV) / 2)
                                        Else
                                            If mPlayers(h).PV > 0 Then .PV = mPlayers(h).PV
                                        End If

                                        'MERGE QB STATS.
                                        dV1 = .QB.ATTS + mPlayers(h).QB.ATTS
                                        ' Passing stats merge when either copy is a QB and the
                                        ' combined attempts are positive. This also guards every
                                        ' division by dV1 below.
                                        If (.QB.IsQB = True Or mPlayers(h).QB.IsQB = True) And dV1 > 0 Then
                                            dV1 = .QB.ATTS + mPlayers(h).QB.ATTS
                                            ' Rushing weight per copy: (RPG*16 - RPGAdd*8)/100, or
                                            ' RPG/100 when RPGS is 1. For example, RPG 5 with
                                            ' RPGAdd 1 gives 0.72, and RPG 30 with RPGS 1 gives
                                            ' 0.30.
                                            dV2 = ((.RB.RPG * 16) - (.RB.RPGAdd * 8)) / 100
                                            If .RB.RPGS = 1 Then dV2 = (.RB.RPG / 100)
                                            dN2 = ((mPlayers(h).RB.RPG * 16) - (mPlayers(h).RB.RPGAdd * 8)) / 100
                                            If mPlayers(h).RB.RPGS = 1 Then dN2 = (mPlayers(h).RB.RPG / 100)
                                            dD = dN2 + dV2

                                            ' Each rate is weighted by the attempts of its copy.
                                            ' For example, BaseHUR 6 over 100 attempts and 9 over
                                            ' 50 gives (600 + 450)/150 = 7.0. Most rates keep one
                                            ' decimal; Sack, Sneak and RZP round to whole numbers.
                                            .QB.BaseHUR = CSng(Math.Round(((.QB.BaseHUR * .QB.ATTS) + (mPlayers(h).QB.BaseHUR * mPlayers(h).QB.ATTS)) / dV1, 1))
                                            .QB.Intercept = CSng(Math.Round(((.QB.Intercept * .QB.ATTS) + (mPlayers(h).QB.Intercept * mPlayers(h).QB.ATTS)) / dV1, 1))
                                            .QB.PC(1) = CSng(Math.Round(((.QB.PC(1) * .QB.ATTS) + (mPlayers(h).QB.PC(1) * mPlayers(h).QB.ATTS)) / dV1, 1))
                                            .QB.PC(2) = CSng(Math.Round(((.QB.PC(2) * .QB.ATTS) + (mPlayers(h).QB.PC(2) * mPlayers(h).QB.ATTS)) / dV1, 1))
                                            .QB.PC(3) = CSng(Math.Round(((.QB.PC(3) * .QB.ATTS) + (mPlayers(h).QB.PC(3) * mPlayers(h).QB.ATTS)) / dV1, 1))
                                            .QB.PC(4) = CSng(Math.Round(((.QB.PC(4) * .QB.ATTS) + (mPlayers(h).QB.PC(4) * mPlayers(h).QB.ATTS)) / dV1, 1))
                                            .QB.PC(5) = CSng(Math.Round(((.QB.PC(5) * .QB.ATTS) + (mPlayers(h).QB.PC(5) * mPlayers(h).QB.ATTS)) / dV1, 1))
                                            .QB.SCR = CInt(Math.Round(((.QB.SCR * .QB.ATTS) + (mPlayers(h).QB.SCR * mPlayers(h).QB.ATTS)) / dV1, 1))
                                            .QB.Sack = CSng(Math.Round(((.QB.Sack * .QB.ATTS) + (mPlayers(h).QB.Sack * mPlayers(h).QB.ATTS)) / dV1, 0))
                                            .QBRB.Sneak = CInt(Math.Round(((.QBRB.Sneak * .QB.ATTS) + (mPlayers(h).QBRB.Sneak * mPlayers(h).QB.ATTS)) / dV1, 0))
                                            .QB.RZP = CSng(Math.Round(((.QB.RZP * .QB.ATTS) + (mPlayers(h).QB.RZP * mPlayers(h).QB.ATTS)) / dV1, 0))
                                            ' QB runs are weighted by the rushing weights from
                                            ' above, and are left unchanged when both weights are
                                            ' zero.
                                            If dD > 0 Then .QBRB.Runs = CSng(Math.Round(((.QBRB.Runs * dV2) + (mPlayers(h).QBRB.Runs * dN2)) / dD, 0))
                                            ' Attempts are summed only after all the weighted
                                            ' averages. The averages need each copy's own attempt
                                            ' count, so moving this line up would skew every one
                                            ' of them.
                                            .QB.ATTS = CInt(dV1)
                                            ' The injury value built up above is cleared once a QB
                                            ' merge happens.
                                            .GIn = 0 : .GOut = 0 : .InjRat = 0
                                            mPlayers(h).Team = -1
                                        End If

                                        'MERGE RB STATS - QB/RB CAN USE DOWN ABOVE.
                                        If .RB.Pos > 0 Or mPlayers(h).RB.Pos > 0 Then
                                            ' The rushing weights are recomputed here because the
                                            ' QB block runs only for QBs. The RB fields they read
                                            ' are not changed by that block.
                                            dV2 = ((.RB.RPG * 16) - (.RB.RPGAdd * 8)) / 100
                                            If .RB.RPGS = 1 Then dV2 = (.RB.RPG / 100)
                                            dN2 = ((mPlayers(h).RB.RPG * 16) - (mPlayers(h).RB.RPGAdd * 8)) / 100
                                            If mPlayers(h).RB.RPGS = 1 Then dN2 = (mPlayers(h).RB.RPG / 100)
                                            dD = dN2 + dV2
                                            dV1 = dN4 + dV4
                                            ' Fumble and the base ratings are weighted by the
                                            ' rushing weights. Long run (LGR) keeps the larger
                                            ' value together with its LGRD. RatA takes the copy's
                                            ' value when it is positive, and RatTD keeps the
                                            ' smaller value.
                                            If dD > 0 Then
                                                .RB.Fumble = CInt(Math.Round(((.RB.Fumble * dV2) + (mPlayers(h).RB.Fumble * dN2)) / dD, 0))
                                                If mPlayers(h).RB.LGR > .RB.LGR Then .RB.LGR = mPlayers(h).RB.LGR : .RB.LGRD = mPlayers(h).RB.LGRD
                                                .RB.BaseRat = CSng(Math.Round(((.RB.BaseRat * dV2) + (mPlayers(h).RB.BaseRat * dN2)) / dD, 0))
                                                .RB.BaseRatI = CSng(Math.Round(((.RB.BaseRatI * dV2) + (mPlayers(h).RB.BaseRatI * dN2)) / dD, 0))
                                                .RB.BaseRatO = CSng(Math.Round(((.RB.BaseRatO * dV2) + (mPlayers(h).RB.BaseRatO * dN2)) / dD, 0))
                                                If mPlayers(h).RB.RatA > 0 Then .RB.RatA = mPlayers(h).RB.RatA
                                                If mPlayers(h).RB.RatTD < .RB.RatTD Then .RB.RatTD = mPlayers(h).RB.RatTD
                                            End If
                                            ' RPG is rebuilt from the combined weight as a plain
                                            ' figure with the add and split flags cleared. For
                                            ' example, weights 0.72 and 0.30 give 1.02/16*100 =
                                            ' 6.375, which rounds to 6.
                                            .RB.RPG = CInt(Math.Round((dD / 16) * 100, 0))
                                            .RB.RPGAdd = 0 : .RB.RPGS = 0
                                            'SET WEAKNESS.
                                            Select Case .RB.RPG
                                                ' The new RPG sets WH: 0-2 gives 4, 3-8 gives 3,
                                                ' 9-14 gives 2, and anything else gives 1. RPG 6
                                                ' from the example gives WH 3.
                                                Case 0 To 2 : .RB.WH = 4
                                                Case 3 To 8 : .RB.WH = 3
                                                Case 9 To 14 : .RB.WH = 2
                                                Case Else : .RB.WH = 1
                                            End Select
                                            .InjRat = 0
                                            mPlayers(h).Team = -1
                                        End If

                                        'MERGE RECEIVER STATS - QB/RB CAN USE DOWN ABOVE.
                                        If .Rec.Pos > 0 Or mPlayers(h).Rec.Pos > 0 Then
                                            ' Catch weights use the same scheme as rushing:
                                            ' (CPG*16 - CPGAdd*8)/100, or CPG/100 when CPGS is 1.
                                            ' Their sum dV1 is the combined weight.
                                            dV4 = ((.Rec.CPG * 16) - (.Rec.CPGAdd * 8)) / 100
                                            If .Rec.CPGS = 1 Then dV4 = (.Rec.CPG / 100)
                                            dN4 = ((mPlayers(h).Rec.CPG * 16) - (mPlayers(h).Rec.CPGAdd * 8)) / 100
                                            If mPlayers(h).Rec.CPGS = 1 Then dN4 = (mPlayers(h).Rec.CPG / 100)
                                            dV1 = dN4 + dV4
                                            ' EARFreq adds up across the copies, while EARRat
                                            ' keeps the smaller of the two.
                                            .Rec.EARFreq += mPlayers(h).Rec.EARFreq
                                            If mPlayers(h).Rec.EARRat < .Rec.EARRat Then .Rec.EARRat = mPlayers(h).Rec.EARRat
                                            ' The catch rates are weighted only when the combined
                                            ' weight is positive. Long gain and YDSPM keep the
                                            ' larger value.
                                            If dV1 > 0 Then
                                                .Rec.PCRL = CSng(Math.Round(((.Rec.PCRL * dV4) + (mPlayers(h).Rec.PCRL * dN4)) / dV1, 0))
                                                .Rec.PCRS = CSng(Math.Round(((.Rec.PCRS * dV4) + (mPlayers(h).Rec.PCRS * dN4)) / dV1, 0))
                                                If mPlayers(h).Rec.LGR > .Rec.LGR Then .Rec.LGR = mPlayers(h).Rec.LGR
                                                If mPlayers(h).Rec.YDSPM > .Rec.YDSPM Then .Rec.YDSPM = mPlayers(h).Rec.YDSPM
                                                ' The two Yds entries move as a pair, taken from
                                                ' whichever copy has the larger Yds(1). Likewise
                                                ' RZRat and RZPlus come together from the copy with
                                                ' the larger sum.
                                                If mPlayers(h).Rec.Yds(1) > .Rec.Yds(1) Then .Rec.Yds(1) = mPlayers(h).Rec.Yds(1) : .Rec.Yds(0) = mPlayers(h).Rec.Yds(0)
                                                If (mPlayers(h).Rec.RZRat + mPlayers(h).Rec.RZPlus) > (.Rec.RZRat + .Rec.RZPlus) Then .Rec.RZRat = mPlayers(h).Rec.RZRat : .Rec.RZPlus = mPlayers(h).Rec.RZPlus
                                            End If
                                            ' dD2 converts the combined weight back to the CPG
                                            ' scale, and the encoding chosen here reverses the
                                            ' weight formula. Weight 1.2 gives dD2 7.5, so CPG is
                                            ' 7. The fraction 0.5 then raises CPG to 8 with CPGAdd
                                            ' 1, and (8*16 - 8)/100 = 1.2 again.
                                            dD2 = dV1 * 100 / 16
                                            .Rec.CPGS = 0
                                            ' Below 0.5 the small-value form is used: weight 0.05
                                            ' gives dD2 0.3125, so CPG is CInt(5) = 5 with CPGS 1,
                                            ' and 5/100 = 0.05. That branch does not reset CPGAdd.
                                            If dD2 < 0.5 Then .Rec.CPG = CInt(dD2 * 16) : .Rec.CPGS = 1 _
                                                        Else .Rec.CPG = CInt(Int(dD2)) : dD2 = dD2 - Int(dD2) : .Rec.CPGAdd = 0 : If dD2 >= 0.5 Then .Rec.CPG += 1 : .Rec.CPGAdd = 1 'GAMES PER GROUP.
                                            ' PRR is set from whatever CPG now holds: 5 or more
                                            ' gives 1, 3-4 gives 2, 2 gives 3, and anything else
                                            ' gives 4.
                                            Select Case .Rec.CPG
                                                Case Is >= 5 : .Rec.PRR = 1
                                                Case 3 To 4 : .Rec.PRR = 2
                                                Case 2 : .Rec.PRR = 3
                                                Case Else : .Rec.PRR = 4
                                            End Select
                                            .GIn = 0 : .GOut = 0 : .InjRat = 0
                                            mPlayers(h).Team = -1
                                        End If

                                        'MERGE KICKER STATS.
                                        If (.K.BaseFG_Att + .K.BaseKO_Att + .K.BaseXP_Att) > 0 Or (mPlayers(h).K.BaseFG_Att + mPlayers(h).K.BaseKO_Att + mPlayers(h).K.BaseXP_Att) Then
                                            ' Field-goal, extra-point and kickoff stats are each
                                            ' weighted by their own attempt counts. Each count is
                                            ' summed only after its weighted stats, and a category
                                            ' with no attempts on either copy is left unchanged.
                                            dV1 = .K.BaseFG_Att + mPlayers(h).K.BaseFG_Att
                                            If dV1 > 0 Then
                                                .K.R30 = CInt(Math.Round(((.K.R30 * .K.BaseFG_Att) + (mPlayers(h).K.R30 * mPlayers(h).K.BaseFG_Att)) / dV1, 0))
                                                .K.BaseFG_Att += mPlayers(h).K.BaseFG_Att
                                                .K.FG_Att = .K.BaseFG_Att
                                            End If
                                            dV1 = .K.BaseXP_Att + mPlayers(h).K.BaseXP_Att
                                            If dV1 > 0 Then
                                                .K.XP = CInt(Math.Round(((.K.XP * .K.BaseXP_Att) + (mPlayers(h).K.XP * mPlayers(h).K.BaseXP_Att)) / dV1, 0))
                                                .K.BaseXP_Att += mPlayers(h).K.BaseXP_Att
                                                .K.XP_Att = .K.BaseXP_Att
                                            End If
                                            dV1 = .K.BaseKO_Att + mPlayers(h).K.BaseKO_Att
                                            If dV1 > 0 Then
                                                .K.KOR = CInt(Math.Round(((.K.KOR * .K.BaseKO_Att) + (mPlayers(h).K.KOR * mPlayers(h).K.BaseKO_Att)) / dV1, 0))
                                                .K.TB = CInt(Math.Round(((.K.TB * .K.BaseKO_Att) + (mPlayers(h).K.TB * mPlayers(h).K.BaseKO_Att)) / dV1, 0))
                                                .K.BaseKO_Att += mPlayers(h).K.BaseKO_Att
                                                .K.KO_Att = .K.BaseKO_Att
                                            End If
                                            ' The longest kick keeps the larger of the two values.
                                            If mPlayers(h).K.LNG > .K.LNG Then .K.LNG = mPlayers(h).K.LNG
                                            .GIn = 0 : .GOut = 0 : .InjRat = 0
                                            mPlayers(h).Team = -1
                                        End If

                                        'MERGE PUNTER STATS.
                                        If .P.BaseP_Att > 0 Or mPlayers(h).P.BaseP_Att > 0 Then
                                            ' Punt attempts weight Rating and FakeRat, with dV1
                                            ' holding the total punts.
                                            dV4 = .P.BaseP_Att : dN4 = mPlayers(h).P.BaseP_Att
                                            dV1 = dN4 + dV4
                                            If dV1 > 0 Then
                                                .P.Rating = CInt(Math.Round(((.P.Rating * dV4) + (mPlayers(h).P.Rating * dN4)) / dV1, 0))
                                                ' Blk changes only when the copy has a positive
                                                ' value smaller than the current one.
                                                If mPlayers(h).P.Blk > 0 Then
                                                    If mPlayers(h).P.Blk < .P.Blk Then .P.Blk = mPlayers(h).P.Blk
                                                End If
                                                .P.FakeRat = CInt(Math.Round(((.P.FakeRat * dV4) + (mPlayers(h).P.FakeRat * dN4)) / dV1, 0))
                                            End If
                                            If mPlayers(h).P.LG > .P.LG Then .P.LG = mPlayers(h).P.LG
                                            .P.FakeFreq += mPlayers(h).P.FakeFreq
                                            ' Both attempt counters are set to the combined total,
                                            ' and FakeFreq has been summed.
                                            .P.BaseP_Att = CInt(dV1)
                                            .P.P_Att = CInt(dV1)
                                            .GIn = 0 : .GOut = 0 : .InjRat = 0
                                            mPlayers(h).Team = -1
                                        End If

                                        'MERGE PR STATS.
                                        If .PR.BasePR_Att > 0 Or mPlayers(h).PR.BasePR_Att > 0 Then
                                            ' Punt-return Rat, fc and TD are weighted by each
                                            ' copy's return attempts. Long return keeps the larger
                                            ' value with its LGRD.
                                            dV4 = .PR.BasePR_Att : dN4 = mPlayers(h).PR.BasePR_Att
                                            dV1 = dN4 + dV4
                                            If dV1 > 0 Then
                                                .PR.Rat = CInt(Math.Round(((.PR.Rat * dV4) + (mPlayers(h).PR.Rat * dN4)) / dV1, 0))
                                                .PR.fc = CInt(Math.Round(((.PR.fc * dV4) + (mPlayers(h).PR.fc * dN4)) / dV1, 0))
                                                .PR.TD = CInt(Math.Round(((.PR.TD * dV4) + (mPlayers(h).PR.TD * dN4)) / dV1, 0))
                                            End If
                                            If mPlayers(h).PR.LGR > .PR.LGR Then .PR.LGR = mPlayers(h).PR.LGR : .PR.LGRD = mPlayers(h).PR.LGRD
                                            ' Both return-attempt counters get the combined total,
                                            ' and the injury value is cleared as in the other
                                            ' position blocks.
                                            .PR.PR_Att = CInt(dV1) : .PR.BasePR_Att = CInt(dV1)
                                            .GIn = 0 : .GOut = 0 : .InjRat = 0
                                            mPlayers(h).Team = -1
                                        End If

                                        'MERGE KR STATS.
                                        If .KR.BaseKR_Att > 0 Or mPlayers(h).KR.BaseKR_Att > 0 Then
                                            ' Kick returns merge the same way as punt returns.
                                            ' This block clears GIn and GOut but does not reset
                                            ' InjRat.
                                            dV4 = .KR.BaseKR_Att : dN4 = mPlayers(h).KR.BaseKR_Att
                                            dV1 = dN4 + dV4
                                            If dV1 > 0 Then
                                                .KR.Rat = CInt(Math.Round(((.KR.Rat * dV4) + (mPlayers(h).KR.Rat * dN4)) / dV1, 0))
                                                .KR.TD = CInt(Math.Round(((.KR.TD * dV4) + (mPlayers(h).KR.TD * dN4)) / dV1, 0))
                                            End If
                                            If mPlayers(h).KR.LGR > .KR.LGR Then .KR.LGR = mPlayers(h).KR.LGR : .KR.LGRD = mPlayers(h).KR.LGRD
                                            .KR.BaseKR_Att = CInt(dV1) : .KR.KR_Att = CInt(dV1)
                                            .GIn = 0 : .GOut = 0
                                            mPlayers(h).Team = -1
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Next h
                End If
                ' This runs for every player, whether or not a merge happened, so no player leaves
                ' this routine with GIn or GOut set.
                .GIn = 0 : .GOut = 0
            End With
        Next i

        'NOW DO SAME WITH DEF.
        For i = 1 To mDef.Count - 1
            With mDef(i)
                ' Defense records use the same games out/in injury adjustment as players. The
                ' value is floored at zero before any duplicate search.
                If .GOut > 0 Or .GIn > 0 Then
                    iModifier = .GIn : iLeagueGames = .GOut : ss2 = .InjRat
                    If iModifier > 0 Then iModifier = iModifier - 1
                    dv3 = .Games
                    If iLeagueGames > 0 And iModifier = 0 Then ss2 = ss2 - (dv3 - iLeagueGames)
                    If iModifier > 0 And iLeagueGames = 0 Then ss2 = ss2 - iModifier
                    If iModifier > 0 And iLeagueGames > 0 Then ss2 = ss2 - (dv3 - (iLeagueGames - iModifier))
                    .InjRat = 0
                    If ss2 > 0 Then .InjRat += ss2

                    'CHECK FOR AN ACTUAL DUPE AT THIS POINT.
                    For h = 1 To mDef.Count - 1
                        If i <> h Then
                            ' For defense records, cName and sName are compared exactly as stored,
                            ' with no lowercasing. The draft year must also match.
                            If .cName = mDef(h).cName Then
                                If .sName = mDef(h).sName Then
                                    If .DraftYear = mDef(h).DraftYear Then
                                        ' The copy's adjusted injury value is added to this record
                                        ' only when positive. Its GIn and GOut are then cleared so
                                        ' the outer loop skips it later.
                                        ss2 = mDef(h).InjRat
                                        iModifier = mDef(h).GIn
                                        iLeagueGames = mDef(h).GOut
                                        If iModifier > 0 Then iModifier = iModifier - 1
                                        dv3 = mDef(h).Games
                                        If iLeagueGames > 0 And iModifier = 0 Then ss2 = ss2 - (dv3 - iLeagueGames)
                                        If iModifier > 0 And iLeagueGames = 0 Then ss2 = ss2 - iModifier
                                        If iModifier > 0 And iLeagueGames > 0 Then ss2 = ss2 - (dv3 - (iLeagueGames - iModifier))
                                        If ss2 > 0 Then .InjRat += ss2
                                        mDef(h).GIn = 0 : mDef(h).GOut = 0

                                        'MERGE INJ.
                                        dV4 = 16 - .InjRat : dN4 = 16 - mDef(h).InjRat
                                        dV1 = dN4 + dV4

                                        'PV
                                        If .PV > 0 And mDef(h).PV > 0 Then
                                            ' PV, PVD and PVO follow the player rule: the CInt
                                            ' mean when both are positive, otherwise the copy's
                                            ' value when it is positive.
                                            .PV = CInt((.PV + mDef(h).PV) / 2)
                                        Else
                                            If mDef(h).PV > 0 Then .PV = mDef(h).PV
                                        End If

                                        'PVD
                                        If .Def.PVD > 0 And mDef(h).Def.PVD > 0 Then
                                            .Def.PVD = CInt((.Def.PVD + mDef(h).Def.PVD) / 2)
                                        Else
                                            If mDef(h).Def.PVD > 0 Then .Def.PVD = mDef(h).Def.PVD
                                        End If

                                        'PVO
                                        If .Def.PVO > 0 And mDef(h).Def.PVO > 0 Then
                                            .Def.PVO = CInt((.Def.PVO + mDef(h).Def.PVO) / 2)
                                        Else
                                            If mDef(h).Def.PVO > 0 Then .Def.PVO = mDef(h).Def.PVO
                                        End If

                                        ' The weighted defense ratings are skipped when the
                                        ' combined weight is not positive, for instance when both
                                        ' injury values reach 8 or more.
                                        If dV1 > 0 Then
                                            .Def.IntDef = CInt(Math.Round(((.Def.IntDef * dV4) + (mDef(h).Def.IntDef * dN4)) / dV1, 0))
                                            .Def.IntNum = CInt(Math.Round(((.Def.IntNum * dV4) + (mDef(h).Def.IntNum * dN4)) / dV1, 0))
                                            .Def.IntRat = CInt(Math.Round(((.Def.IntRat * dV4) + (mDef(h).Def.IntRat * dN4)) / dV1, 0))
                                            .Def.LPCDef = CInt(Math.Round(((.Def.LPCDef * dV4) + (mDef(h).Def.LPCDef * dN4)) / dV1, 0))
                                            .Def.MPCDef = CInt(Math.Round(((.Def.MPCDef * dV4) + (mDef(h).Def.MPCDef * dN4)) / dV1, 0))
                                            .Def.PCDef = CInt(Math.Round(((.Def.PCDef * dV4) + (mDef(h).Def.PCDef * dN4)) / dV1, 0))
                                            .Def.PROff = CInt(Math.Round(((.Def.PROff * dV4) + (mDef(h).Def.PROff * dN4)) / dV1, 0))
                                            .Def.RunOff = CInt(Math.Round(((.Def.RunOff * dV4) + (mDef(h).Def.RunOff * dN4)) / dV1, 0))
                                            .Def.RunDef = CInt(Math.Round(((.Def.RunDef * dV4) + (mDef(h).Def.RunDef * dN4)) / dV1, 0))
                                            .Def.Penalty = CInt(Math.Round(((.Def.Penalty * dV4) + (mDef(h).Def.Penalty * dN4)) / dV1, 0))
                                            .Def.SackDef = CInt(Math.Round(((.Def.SackDef * dV4) + (mDef(h).Def.SackDef * dN4)) / dV1, 0))
                                            .Def.SackNum = CInt(Math.Round(((.Def.SackNum * dV4) + (mDef(h).Def.SackNum * dN4)) / dV1, 0))
                                        End If
                                        ' Both Star and Starter entries keep the larger value from
                                        ' either copy.
                                        If mDef(h).Def.Star(0) > .Def.Star(0) Then .Def.Star(0) = mDef(h).Def.Star(0)
                                        If mDef(h).Def.Star(1) > .Def.Star(1) Then .Def.Star(1) = mDef(h).Def.Star(1)
                                        If mDef(h).Def.Starter(0) > .Def.Starter(0) Then .Def.Starter(0) = mDef(h).Def.Starter(0)
                                        If mDef(h).Def.Starter(1) > .Def.Starter(1) Then .Def.Starter(1) = mDef(h).Def.Starter(1)
                                        .GIn = 0 : .GOut = 0
                                        ' The merged copy is marked for deletion by FuturePV's
                                        ' removal sweep.
                                        mDef(h).Team = -1
                                    End If
                                End If
                            End If
                        End If
                    Next h
                    ' For defense, GIn and GOut are cleared only inside the flagged branch.
                    ' Records never flagged keep whatever those fields held.
                    .GIn = 0 : .GOut = 0
                End If
            End With
        Next i

    End Sub
End Module
