Module Engine_HurrySlow


    ''' <summary>
    ''' Checks run in order and later ones overwrite earlier ones. In overtime both blocks can
    ''' apply, so the final reset can cancel a late-game True.
    ''' </summary>
    Public Function fGetHurryDef() As Boolean

        Dim DefaultValue As Boolean = False

        Dim sScore As Integer
        Dim sSituation As Integer

        With glGame(glGlobal.RTSGame)
            sSituation = GetSituation()

            ' Score Games Situations 
            sScore = glGA(glGlobal.RTSGame).Pts(0, .Poss) - glGA(glGlobal.RTSGame).Pts(0, 1 - .Poss)

            ' If Quarter = 4 or OT   Massive Adjustment.
            If glGA(glGlobal.RTSGame).Quarter = 4 Or _
                                (glGA(glGlobal.RTSGame).Quarter = 5 And (Not glSeasonOpt.Playoff)) Then
                If .Seconds < 300 Then
                    ' Under 5 minutes a situation below -2 is enough. Under 3 minutes anything at
                    ' or below 0 is.
                    If sSituation < -2 Then DefaultValue = True
                End If

                If .Seconds < 180 Then
                    If sSituation <= 0 Then DefaultValue = True
                End If

            End If

            If glGA(glGlobal.RTSGame).Quarter = 2 Or _
                               (glGA(glGlobal.RTSGame).Quarter = 5 And .ActualQuarters Mod 2 = 0) Then
                ' With 100 seconds left at the 40, the 120-second rule gives True. With 150
                ' seconds left at the 40, no rule matches and the result is False.
                If .Seconds < 30 Then ' Attempt to Score from anywhere since Chance May be 2nd Quarter and Time EQ Situation
                    If .YardLine < 70 Then DefaultValue = True
                End If

                If .Seconds < 120 Then ' Attempt to Score from anywhere since Chance May be 2nd Quarter and Time EQ Situation
                    If .YardLine < 50 Then DefaultValue = True
                End If
                If .Seconds < 180 Then ' Attempt to Score from anywhere since Chance May be 2nd Quarter and Time EQ Situation
                    If .YardLine < 30 Then DefaultValue = True
                End If

                'Fewer Seconds if getting too Close for FG only...
                If .Seconds > 60 Then ' OK to get Closer
                    ' With more than a minute left, a ball inside the 10 turns the hurry scheme
                    ' off again.
                    If .YardLine < 10 Then DefaultValue = False
                End If
            End If


        End With

        Return DefaultValue

    End Function

End Module
