Imports Xunit
Imports Second_and_Ten

''' <summary>
''' Rules that take their inputs as arguments: commentary wording (Comm_Show), the draft's spread
''' of values (Draft_DV) and the date check of an imported schedule (Library_AllProjects).
''' </summary>
Public Class RulesTests

    ''' <summary>
    ''' When a team token becomes "the" and a nickname, the verb right after it turns plural;
    ''' a later verb and text with no listed verb stay as they are.
    ''' </summary>
    <Fact> Public Sub CommentaryVerbAfterATeamTurnsPlural()
        Assert.Equal("x *OPP* are ahead, it is said", fParseString("x *OPP* is ahead, it is said", 3, 5))
        Assert.Equal("*OFFN* have the ball", fParseString("*OFFN* has the ball", 1, 6))
        Assert.Equal("*OPP* punts", fParseString("*OPP* punts", 1, 5))
    End Sub

    ''' <summary>
    ''' Sample deviation over slots 1 up, slot 0 unread; 1 when it would be 0, so the draft's
    ''' division by it stays defined.
    ''' </summary>
    <Fact> Public Sub DraftDeviationSkipsSlotZeroAndNeverGivesZero()
        Assert.Equal(2.0, STDEV_Ave(New Double() {1000, 2, 4, 6}), 6)
        Assert.Equal(1.0, STDEV_Ave(New Double() {0, 5, 5, 5}))
        Assert.Equal(1.0, STDEV_Ave(New Double() {0, 5}))
    End Sub

    ''' <summary> Imported dates are day, month, year; 29 February only in a leap year. </summary>
    <Fact> Public Sub ImportedScheduleDatesAreDayMonthYear()
        Assert.True(IsValidDate(13, 1, 2021))
        Assert.False(IsValidDate(1, 13, 2021))
        Assert.True(IsValidDate(29, 2, 2020))
        Assert.False(IsValidDate(29, 2, 2021))
    End Sub

End Class
