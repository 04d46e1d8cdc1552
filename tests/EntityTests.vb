''' <summary>
''' Insert, update, delete and select through the entities, each in a transaction that disconnect
''' rolls back, so the tables stay as they were.
''' </summary>
<Collection("database")>
Public Class EntityTests

    <Fact>
    Public Sub InsertThenSelectRoundTripsEveryColumnKind()
        Dim db As DBAccessor = TestDb.Connect()
        Try
            Dim stamp As New DateTime(2024, 5, 6, 7, 8, 9)
            ' The values cover non-ASCII text with markup characters, a byte array holding 0 and
            ' 255, and a date with seconds, so each column kind must survive the round trip.
            Dim item As New Item With {.DBAccessor = db, .Id = 9101, .ItemName = "りんご <b>", .Price = 120,
                                       .Image = New Byte() {0, 1, 255}, .RegistDate = stamp, .Version = 1}
            Assert.Equal(1, item.ExecInsert())
            ' Orders and OrderDetails reuse id 9101, and the detail's OrderId is given the order's
            ' id.
            Dim order As New Orders With {.DBAccessor = db, .Id = 9101, .NameFirst = "Taro", .Address1 = "1-2-3"}
            Assert.Equal(1, order.ExecInsert())
            Dim detail As New OrderDetails With {.DBAccessor = db, .Id = 9101, .OrderId = 9101, .Quantity = 2}
            Assert.Equal(1, detail.ExecInsert())

            ' RegistUserId is preset to "before", so the assertion below shows that ExecSelect
            ' overwrites it with Nothing for a column the insert left NULL, instead of keeping the
            ' old value.
            Dim read As New Item With {.DBAccessor = db, .Id = 9101, .RegistUserId = "before"}
            Assert.Equal(1, read.ExecSelect())
            Assert.Equal("りんご <b>", read.ItemName)
            Assert.Equal(120L, read.Price.Value)
            Assert.Equal(New Byte() {0, 1, 255}, read.Image)
            Assert.Equal(stamp, read.RegistDate.Value)
            Assert.Null(read.RegistUserId)
            Assert.Null(read.UpdateDate)

            Dim readOrder As New Orders With {.DBAccessor = db, .Id = 9101}
            Assert.Equal(1, readOrder.ExecSelect())
            Assert.Equal("1-2-3", readOrder.Address1)
            Dim readDetail As New OrderDetails With {.DBAccessor = db, .Id = 9101}
            Assert.Equal(1, readDetail.ExecSelect())
            Assert.Equal(9101L, readDetail.OrderId.Value)
        Finally
            ' Nothing in this method commits, so no delete is needed for the 9101 rows.
            db.disconnect()
        End Try
    End Sub

    <Fact>
    Public Sub UpdateWritesEveryColumnOrOnlyThoseSet()
        Dim db As DBAccessor = TestDb.Connect()
        Try
            Dim item As New Item With {.DBAccessor = db, .Id = 9102, .ItemName = "first", .Price = 10, .Version = 1}
            item.ExecInsert()

            ' ExecUpdateNullValueIgnore writes only the properties that are set: with just Price =
            ' 20, ItemName stays "first" and Version stays 1.
            Dim onlyPrice As New Item With {.DBAccessor = db, .Id = 9102, .Price = 20}
            Assert.Equal(1, onlyPrice.ExecUpdateNullValueIgnore())
            Dim read As New Item With {.DBAccessor = db, .Id = 9102}
            read.ExecSelect()
            Assert.Equal("first", read.ItemName)
            Assert.Equal(20L, read.Price.Value)
            Assert.Equal(1L, read.Version.Value)

            ' ExecUpdate writes every column, so Price and Version, left Nothing here, become
            ' NULL, as the asserts below check.
            Dim whole As New Item With {.DBAccessor = db, .Id = 9102, .ItemName = "second"}
            Assert.Equal(1, whole.ExecUpdate())
            ' The same read object is refreshed in place by calling ExecSelect again.
            read.ExecSelect()
            Assert.Equal("second", read.ItemName)
            Assert.Null(read.Price)
            Assert.Null(read.Version)

            ' A PrimaryKey(False) property is set like any other column, not matched in WHERE.
            Dim named As New NotKeyed.Item With {.DBAccessor = db, .Id = 9102, .ItemName = "third", .Price = 30}
            ' The row still holds ItemName "second", so a count of 1 shows the update found it by
            ' Id alone and then overwrote the name with "third".
            Assert.Equal(1, named.ExecUpdate())
            read.ExecSelect()
            Assert.Equal("third", read.ItemName)
        Finally
            db.disconnect()
        End Try
    End Sub

    <Fact>
    Public Sub DeleteByKeyThenSelectFindsNothing()
        Dim db As DBAccessor = TestDb.Connect()
        Try
            Dim item As New Item With {.DBAccessor = db, .Id = 9103, .ItemName = "gone"}
            item.ExecInsert()
            ' The returned 1 is the number of rows deleted by key.
            Assert.Equal(1, item.ExecDelete())

            ' ItemName is preset to "kept", so the assert below shows that ExecSelect leaves
            ' properties untouched when it finds no row and returns 0.
            Dim read As New Item With {.DBAccessor = db, .Id = 9103, .ItemName = "kept"}
            Assert.Equal(0, read.ExecSelect())
            Assert.Equal("kept", read.ItemName)
        Finally
            db.disconnect()
        End Try
    End Sub

End Class

''' <summary>
''' Serves only as a container, so the nested Item can share its name with entity.Item.
''' </summary>
Public Class NotKeyed

    ''' <summary>
    ''' Maps to table ITEM like entity.Item, with ItemName marked PrimaryKey(False).
    ''' </summary>
    Public Class Item
        Inherits entity.Entity

        ''' <summary>
        ''' Id keeps PrimaryKey(True), and the update test relies on it alone to find the row.
        ''' </summary>
        <PrimaryKey(True)>
        Public Property Id() As Long?

        <PrimaryKey(False)>
        Public Property ItemName() As String

        Public Property Price() As Long?
    End Class

End Class
