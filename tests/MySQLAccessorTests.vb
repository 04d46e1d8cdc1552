''' <summary>
''' Drives DBAccessor directly against table ITEM, using named parameters written with a ?-prefix in
''' the SQL. The tests check that bound values reach executeUpdate, executeQuery and
''' executeQueryDataset, that DBNullable gives DBNull only while empty, and how rollback, commit and
''' disconnect act on the connection. Parameters stay bound across calls until resetParameters
''' clears them, so each query either reuses the same set or resets it first. The rollback test
''' commits a row and removes it in Finally through a separate connection.
''' </summary>
<Collection("database")>
Public Class MySQLAccessorTests

    <Fact>
    Public Sub BoundParametersReachUpdatesReadersAndDatasets()
        Dim db As DBAccessor = TestDb.Connect()
        Try
            db.addParameter("ID", 9201L)
            db.addParameter("NAME", "bound")
            Assert.Equal(1, db.executeUpdate("INSERT INTO ITEM (ID, ITEM_NAME) VALUES (?ID, ?NAME)"))

            db.resetParameters()
            db.addParameter("ID", DbType.Int64, 9201L)
            Dim reader As IDataReader = db.executeQuery("SELECT ITEM_NAME FROM ITEM WHERE ID = ?ID")
            Assert.True(reader.Read())
            Assert.Equal("bound", reader.GetString(0))
            db.closeReader(reader)

            db.resetParameters()
            db.addParameter("ID", 9202L)
            Assert.Equal(0, db.executeQueryDataset("SELECT ITEM_NAME FROM ITEM WHERE ID = ?ID").Tables(0).Rows.Count)
        Finally
            db.disconnect()
        End Try
    End Sub

    <Fact>
    Public Sub DBNullableIsNullOnlyUntilAValueIsSet()
        Assert.Equal(DBNull.Value, New DBNullable(Of Long)().ValueNull)
        Assert.Null(New DBNullable(Of Long)(5).ValueNull)
    End Sub

    <Fact>
    Public Sub RollbackDiscardsCommitKeepsAndDisconnectClosesReaders()
        Dim db As DBAccessor = TestDb.Connect()
        Try
            db.addParameter("ID", 9203L)
            db.executeUpdate("INSERT INTO ITEM (ID) VALUES (?ID)")
            db.rollback()
            Assert.Equal(0, TestDb.CommittedItems(9203))

            ' After the rollback, a new transaction is begun, so the second insert can be
            ' committed; it is still bound to ID 9203 because no reset happens in between.
            db.beginTransaction()
            db.executeUpdate("INSERT INTO ITEM (ID) VALUES (?ID)")
            db.commit()
            Assert.Equal(1, TestDb.CommittedItems(9203))

            Dim reader As IDataReader = db.executeQuery("SELECT ID FROM ITEM WHERE ID = ?ID")
            db.disconnect()
            Assert.True(reader.IsClosed)
            Assert.False(db.isConnect())
        Finally
            TestDb.DeleteItem(9203)
        End Try
    End Sub

End Class
