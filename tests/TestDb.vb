''' <summary>
''' Connections for the tests, opened the way the program opens them: DBFactory with the configured
''' "prilaro" connection string.
''' </summary>
Module TestDb

    Function Connect() As DBAccessor
        Dim db As DBAccessor = DBFactory.CreateDBAccessor()
        db.connect()
        Return db
    End Function

    ''' <summary>
    ''' Counts the ITEM rows with this id as a second connection sees them, that is committed work only.
    ''' </summary>
    Function CommittedItems(ByVal id As Long) As Integer
        Dim db As DBAccessor = Connect()
        Try
            db.addParameter("ID", id)
            Return CInt(db.executeQueryDataset("SELECT COUNT(*) FROM ITEM WHERE ID = ?ID").Tables(0).Rows(0)(0))
        Finally
            db.disconnect()
        End Try
    End Function

    Sub DeleteItem(ByVal id As Long)
        Dim db As DBAccessor = Connect()
        Dim item As New Item With {.DBAccessor = db, .Id = id}
        item.ExecDelete()
        db.commit()
        db.disconnect()
    End Sub

End Module
