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

''' <summary>
''' Reads the test's App.config before any test starts System.Web: from then on, Mono's
''' ConfigurationManager reads the web configuration instead, which holds neither setting.
''' </summary>
Public Class TestSettings

    Public ReadOnly Site As String = System.Configuration.ConfigurationManager.AppSettings("site")

    Public Sub New()
        ' MySQLAccessor reads its connection string once, when the class is first used.
        DBFactory.CreateDBAccessor()
    End Sub

End Class

''' <summary>
''' The tests that use the database or the site run in this collection, one at a time, after
''' TestSettings has read the configuration.
''' </summary>
<CollectionDefinition("database")>
Public Class DatabaseCollection
    Implements ICollectionFixture(Of TestSettings)
End Class
