Imports Misario.Utility.Data

Public Class DataHelpersTests

    <Fact>
    Public Sub NullDatesAndUtcStrings()
        Assert.True(NullHandler.IsNullDate(NullHandler.NullDate))
        Assert.True(NullHandler.IsNullDate(Date.MinValue))
        Assert.False(NullHandler.IsNullDate(New Date(2015, 6, 3)))

        Dim dt As New Date(2015, 6, 3, 14, 25, 7, DateTimeKind.Utc)
        Assert.Equal("2015-06-03T14:25:07+00:00", DataHelpers.ToUTCTimeString(dt))
        Assert.Equal(New Date(2015, 6, 3, 14, 25, 7), DataHelpers.FromUTCTimeString("2015-06-03T14:25:07+00:00"))
        Assert.True(DataHelpers.IsUTCTimeString("2015-06-03T14:25:07+00:00"))
        Assert.False(DataHelpers.IsUTCTimeString("03/06/2015 14:25"))
        Assert.Equal(Date.MinValue, DataHelpers.FromUTCTimeString("no date"))
        ' An offset is taken off to give UTC, and a date that does not exist is not a UTC string.
        Assert.Equal(New Date(2015, 6, 3, 12, 25, 7), DataHelpers.FromUTCTimeString("2015-06-03T14:25:07+02:00"))
        Assert.False(DataHelpers.IsUTCTimeString("2015-02-30T14:25:07+00:00"))
    End Sub

    <Fact>
    Public Sub GuidHelpers()
        Assert.Equal("{AB-CD}", DataHelpers.InsertGUID(" ab-cd "))
        Assert.Equal(DBNull.Value, DataHelpers.InsertGUID("", True))
        Assert.True(DataHelpers.GuidsEqual("{0f8fad5b-d9cb-469f-a165-70867728950e}", "0F8FAD5B-D9CB-469F-A165-70867728950E"))
        Assert.True(DataHelpers.IsGUID("0f8fad5bd9cb469fa16570867728950e"))
        Assert.False(DataHelpers.IsGUID("not a guid"))
        Assert.Equal(0, DataHelpers.Len(Nothing))
    End Sub
End Class
