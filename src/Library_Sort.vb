''' <summary>
''' Keeps several lists as parallel global arrays, each entry pairing an ID in a No array with a
''' numeric or text criterion and, for some lists, a qualifying flag. Callers reset a list with its
''' Clear routine, which leaves one unused slot at index 0, append entries with the matching Add
''' routine, run the matching sort, and then read the No array from index 1 upward. Each sort is a
''' bubble sort that repeats full passes until a pass makes no swap. Every parallel array moves
''' together, so an ID stays paired with its criterion and flag.
''' </summary>
Module Library_Sort
    ''' <summary>
    ''' Orders glSortNo with qualified entries first and, within each group, higher glSortCrit
    ''' first. For example, take (No 7, crit 3, not qualified), (No 2, crit 5, qualified) and (No 4,
    ''' crit 9, not qualified). Pass one swaps 7 and 2 on the flag, then 7 and 4 because 3 &lt; 9,
    ''' giving 2, 4, 7; pass two swaps nothing and ends the loop.
    ''' </summary>
    Public Sub SortIt()
        Dim bOK As Boolean
        Do
            bOK = True
            ' Index 0 is the unused slot, so comparisons start at 1. With zero or one entries,
            ' UBound - 1 is at most 0, the body never runs, and the sort ends after one pass.
            For e As Integer = 1 To UBound(glSortNo) - 1
                Dim bSort As Boolean = False
                If glSortQual(e) = False And glSortQual(e + 1) = True Then
                    bSort = True
                End If
                ' Entries with equal criteria and equal flags are never swapped, so ties keep the
                ' order in which they were added.
                If glSortQual(e) = glSortQual(e + 1) Then
                    If glSortCrit(e) < glSortCrit(e + 1) Then
                        bSort = True
                    End If
                End If

                If bSort Then
                    ' tmp holds the ID and then the criterion; all three arrays must swap at the
                    ' same index or IDs would drift from their values.
                    Dim tmp As Single = glSortNo(e)
                    glSortNo(e) = glSortNo(e + 1)
                    glSortNo(e + 1) = tmp
                    tmp = glSortCrit(e)
                    glSortCrit(e) = glSortCrit(e + 1)
                    glSortCrit(e + 1) = tmp

                    Dim tmpQ As Boolean = glSortQual(e)
                    glSortQual(e) = glSortQual(e + 1)
                    glSortQual(e + 1) = tmpQ

                    bOK = False
                End If
            Next e
        Loop Until bOK

    End Sub
    ''' <summary>
    ''' Sorts glEncHighSortNo by glEncHighSortCrit, highest first, with no qualifying flag; equal
    ''' values keep their added order.
    ''' </summary>
    Public Sub SortItEncHigh()
        Dim bOK As Boolean
        Do
            bOK = True
            For e As Integer = 1 To UBound(glEncHighSortNo) - 1
                Dim bSort As Boolean = False

                If glEncHighSortCrit(e) < glEncHighSortCrit(e + 1) Then
                    bSort = True
                End If

                If bSort Then
                    Dim tmp As Single = glEncHighSortNo(e)
                    glEncHighSortNo(e) = glEncHighSortNo(e + 1)
                    glEncHighSortNo(e + 1) = tmp
                    tmp = glEncHighSortCrit(e)
                    glEncHighSortCrit(e) = glEncHighSortCrit(e + 1)
                    glEncHighSortCrit(e + 1) = tmp

                    bOK = False
                End If
            Next e
        Loop Until bOK
    End Sub
    ''' <summary>
    ''' Uses the same descending bubble sort as SortItEncHigh, applied to the coach arrays.
    ''' </summary>
    Public Sub SortItCoach()
        Dim bOK As Boolean
        Do
            bOK = True
            For e As Integer = 1 To UBound(glCoachSortNo) - 1
                Dim bSort As Boolean = False

                If glCoachSortCrit(e) < glCoachSortCrit(e + 1) Then
                    bSort = True
                End If

                If bSort Then
                    Dim tmp As Single = glCoachSortNo(e)
                    glCoachSortNo(e) = glCoachSortNo(e + 1)
                    glCoachSortNo(e + 1) = tmp
                    tmp = glCoachSortCrit(e)
                    glCoachSortCrit(e) = glCoachSortCrit(e + 1)
                    glCoachSortCrit(e + 1) = tmp

                    bOK = False
                End If
            Next e
        Loop Until bOK
    End Sub
    ''' <summary>
    ''' Uses the same ordering as SortIt, qualified first and then highest criterion, on the
    ''' glEncStat arrays. The swap temporary is a Double because AddEncSort stores a Double
    ''' criterion.
    ''' </summary>
    Public Sub SortItEncStats()
        Dim bOK As Boolean
        Do
            bOK = True
            For e As Integer = 1 To UBound(glEncStatSortNo) - 1
                Dim bSort As Boolean = False

                If glEncStatSortQual(e) = False And glEncStatSortQual(e + 1) = True Then
                    bSort = True
                End If
                If glEncStatSortQual(e) = glEncStatSortQual(e + 1) Then
                    If glEncStatSortCrit(e) < glEncStatSortCrit(e + 1) Then
                        bSort = True
                    End If
                End If

                If bSort Then
                    Dim tmp As Double = glEncStatSortNo(e)
                    glEncStatSortNo(e) = glEncStatSortNo(e + 1)
                    glEncStatSortNo(e + 1) = tmp
                    tmp = glEncStatSortCrit(e)
                    glEncStatSortCrit(e) = glEncStatSortCrit(e + 1)
                    glEncStatSortCrit(e + 1) = tmp

                    Dim tmpQ As Boolean = glEncStatSortQual(e)
                    glEncStatSortQual(e) = glEncStatSortQual(e + 1)
                    glEncStatSortQual(e + 1) = tmpQ

                    bOK = False
                End If
            Next e
        Loop Until bOK
    End Sub
    ''' <summary>
    ''' Sorts glEncStatSortNo ascending by the text in glEncStatSortCritS, using VB's string &gt;
    ''' comparison. The loop bound comes from glEncStatSortNo, so each ID needs a matching text from
    ''' AddEncSortS at the same index.
    ''' </summary>
    Public Sub SortItEncStatsS()
        Dim bOK As Boolean
        Do
            bOK = True
            For e As Integer = 1 To UBound(glEncStatSortNo) - 1

                If glEncStatSortCritS(e) > glEncStatSortCritS(e + 1) Then
                    Dim tmp As Single = glEncStatSortNo(e)
                    glEncStatSortNo(e) = glEncStatSortNo(e + 1)
                    glEncStatSortNo(e + 1) = tmp

                    Dim tmpS As String = glEncStatSortCritS(e)
                    glEncStatSortCritS(e) = glEncStatSortCritS(e + 1)
                    glEncStatSortCritS(e + 1) = tmpS

                    bOK = False
                End If
            Next e
        Loop Until bOK
    End Sub

    ''' <summary>
    ''' ReDim without Preserve discards the old contents and leaves one slot at index 0, which the
    ''' sorts skip; the other Clear routines do the same for their lists.
    ''' </summary>
    Public Sub ClearSort()
        ReDim glSortNo(0)
        ReDim glSortCrit(0)
        ReDim glSortQual(0)
    End Sub
    Public Sub ClearEncHighSort()
        ReDim glEncHighSortNo(0)
        ReDim glEncHighSortCrit(0)
    End Sub
    Public Sub ClearCoachSort()
        ReDim glCoachSortNo(0)
        ReDim glCoachSortCrit(0)
    End Sub
    ''' <summary>
    ''' Grows both coach arrays by one and writes the ID and criterion at the new top index, so the
    ''' two arrays keep the same upper bound.
    ''' </summary>
    Public Sub AddCoachSort(ByVal sNo As Integer, ByVal sCrit As Single)
        ReDim Preserve glCoachSortNo(UBound(glCoachSortNo) + 1)
        ReDim Preserve glCoachSortCrit(UBound(glCoachSortCrit) + 1)

        glCoachSortNo(UBound(glCoachSortNo)) = sNo
        glCoachSortCrit(UBound(glCoachSortCrit)) = sCrit
    End Sub
    ''' <summary>
    ''' Appends one entry to the three general arrays. bQual defaults to False, so an entry added
    ''' without it sorts after every qualified one.
    ''' </summary>
    Public Sub AddSort(ByVal sNo As Integer, ByVal sCrit As Single, Optional ByVal bQual As Boolean = False)
        ReDim Preserve glSortNo(UBound(glSortNo) + 1)
        ReDim Preserve glSortCrit(UBound(glSortCrit) + 1)
        ReDim Preserve glSortQual(UBound(glSortQual) + 1)

        glSortNo(UBound(glSortNo)) = sNo
        glSortCrit(UBound(glSortCrit)) = sCrit
        glSortQual(UBound(glSortQual)) = bQual
    End Sub
    Public Sub AddEncHighSort(ByVal sNo As Integer, ByVal sCrit As Single)
        ReDim Preserve glEncHighSortNo(UBound(glEncHighSortNo) + 1)
        ReDim Preserve glEncHighSortCrit(UBound(glEncHighSortCrit) + 1)

        glEncHighSortNo(UBound(glEncHighSortNo)) = sNo
        glEncHighSortCrit(UBound(glEncHighSortCrit)) = sCrit
    End Sub
    ''' <summary>
    ''' Appends to the three glEncStat arrays together; the criterion is a Double, unlike the Single
    ''' used by the other lists.
    ''' </summary>
    Public Sub AddEncSort(ByVal sNo As Integer, ByVal sCrit As Double, Optional ByVal bQual As Boolean = False)
        ReDim Preserve glEncStatSortNo(UBound(glEncStatSortNo) + 1)
        ReDim Preserve glEncStatSortCrit(UBound(glEncStatSortCrit) + 1)
        ReDim Preserve glEncStatSortQual(UBound(glEncStatSortQual) + 1)

        glEncStatSortNo(UBound(glEncStatSortNo)) = sNo
        glEncStatSortCrit(UBound(glEncStatSortCrit)) = sCrit
        glEncStatSortQual(UBound(glEncStatSortQual)) = bQual
    End Sub
    ''' <summary>
    ''' Appends an ID with a text criterion for SortItEncStatsS; it shares glEncStatSortNo with
    ''' AddEncSort.
    ''' </summary>
    Public Sub AddEncSortS(ByVal sNo As Integer, ByVal sCrit As String)
        ReDim Preserve glEncStatSortNo(UBound(glEncStatSortNo) + 1)
        ReDim Preserve glEncStatSortCritS(UBound(glEncStatSortCritS) + 1)

        glEncStatSortNo(UBound(glEncStatSortNo)) = sNo
        glEncStatSortCritS(UBound(glEncStatSortCritS)) = sCrit
    End Sub

    ''' <summary>
    ''' Puts qualified entries first. For sSort 10 or 11 the criterion test is reversed, so the
    ''' lowest value rises to the top of each group; every other code puts the highest first. For
    ''' example, criteria 0.6 and 0.4 with equal flags end as 0.4, 0.6 under code 10 and as 0.6, 0.4
    ''' under code 3.
    ''' </summary>
    Public Sub SortItTeam(ByVal sSort As Integer)
        Dim bOK As Boolean
        Select Case sSort
            Case 10, 11             'Win & Loss Pct
                Do
                    bOK = True
                    For e As Integer = 1 To UBound(glSortTeamNo) - 1
                        Dim bSort As Boolean = False
                        If glSortTeamQual(e) = False And glSortTeamQual(e + 1) = True Then
                            bSort = True
                        End If
                        If glSortTeamQual(e) = glSortTeamQual(e + 1) Then
                            ' Greater-than here, where the Case Else branch uses less-than; this
                            ' is the only difference between the branches.
                            If glSortTeamCrit(e) > glSortTeamCrit(e + 1) Then
                                bSort = True
                            End If
                        End If

                        If bSort Then
                            Dim tmp As Single = glSortTeamNo(e)
                            glSortTeamNo(e) = glSortTeamNo(e + 1)
                            glSortTeamNo(e + 1) = tmp
                            tmp = glSortTeamCrit(e)
                            glSortTeamCrit(e) = glSortTeamCrit(e + 1)
                            glSortTeamCrit(e + 1) = tmp

                            Dim tmpQ As Boolean = glSortTeamQual(e)
                            glSortTeamQual(e) = glSortTeamQual(e + 1)
                            glSortTeamQual(e + 1) = tmpQ

                            bOK = False
                        End If
                    Next e
                Loop Until bOK
            Case Else
                Do
                    bOK = True
                    For e As Integer = 1 To UBound(glSortTeamNo) - 1
                        Dim bSort As Boolean = False
                        If glSortTeamQual(e) = False And glSortTeamQual(e + 1) = True Then
                            bSort = True
                        End If
                        If glSortTeamQual(e) = glSortTeamQual(e + 1) Then
                            If glSortTeamCrit(e) < glSortTeamCrit(e + 1) Then
                                bSort = True
                            End If
                        End If

                        If bSort Then
                            Dim tmp As Single = glSortTeamNo(e)
                            glSortTeamNo(e) = glSortTeamNo(e + 1)
                            glSortTeamNo(e + 1) = tmp
                            tmp = glSortTeamCrit(e)
                            glSortTeamCrit(e) = glSortTeamCrit(e + 1)
                            glSortTeamCrit(e + 1) = tmp

                            Dim tmpQ As Boolean = glSortTeamQual(e)
                            glSortTeamQual(e) = glSortTeamQual(e + 1)
                            glSortTeamQual(e + 1) = tmpQ

                            bOK = False
                        End If
                    Next e
                Loop Until bOK
        End Select
    End Sub

    Public Sub ClearTeamSort()
        ReDim glSortTeamNo(0)
        ReDim glSortTeamCrit(0)
        ReDim glSortTeamQual(0)
    End Sub
    ''' <summary>
    ''' Appends to the three team arrays in step; bQual defaults to False.
    ''' </summary>
    Public Sub AddTeamSort(ByVal sNo As Integer, ByVal sCrit As Single, Optional ByVal bQual As Boolean = False)
        ReDim Preserve glSortTeamNo(UBound(glSortTeamNo) + 1)
        ReDim Preserve glSortTeamCrit(UBound(glSortTeamCrit) + 1)
        ReDim Preserve glSortTeamQual(UBound(glSortTeamQual) + 1)

        glSortTeamNo(UBound(glSortTeamNo)) = sNo
        glSortTeamCrit(UBound(glSortTeamCrit)) = sCrit
        glSortTeamQual(UBound(glSortTeamQual)) = bQual
    End Sub

End Module
