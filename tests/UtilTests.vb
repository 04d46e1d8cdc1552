Public Class UtilTests

    <Fact>
    Public Sub ConvertToFollowsTheExactTargetType()
        ' Exact type match: each type takes its own helper.
        Assert.Equal(12, Util.convertTo(GetType(Integer), "12"))
        Assert.Equal(New Date(2024, 1, 2), Util.convertTo(GetType(Date?), New Date(2024, 1, 2)))
        ' Nullable against plain: DBNull gives Nothing for Long? but 0 for Long.
        Assert.Null(Util.convertTo(GetType(Long?), DBNull.Value))
        Assert.Equal(0L, Util.convertTo(GetType(Long), DBNull.Value))
        ' Bad input gives Nothing.
        Assert.Null(Util.convertTo(GetType(Integer?), "abc"))
        Assert.Null(Util.convertTo(GetType(String), DBNull.Value))
        Assert.Null(Util.convertTo(GetType(Byte()), "abc"))
        ' A type it does not know gives Nothing.
        Assert.Null(Util.convertTo(GetType(Boolean), True))
    End Sub

End Class
