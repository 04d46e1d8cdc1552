''' <summary>
''' BasePage's request lifecycle without a web server: the events a request raises, in their order.
''' </summary>
<Collection("database")>
Public Class BasePageTests

    Private Class InsertItemPage
        Inherits BasePage

        ''' <summary>
        ''' Raises Load, inserts through the dbAccessor that BasePage holds, optionally raises
        ''' Error, then raises Unload, in the order a request would raise them.
        ''' </summary>
        Public Sub Serve(ByVal id As Long, ByVal fails As Boolean)
            OnLoad(EventArgs.Empty)
            Dim item As New Item With {.DBAccessor = dbAccessor, .Id = id}
            item.ExecInsert()
            If fails Then
                OnError(EventArgs.Empty)
            End If
            OnUnload(EventArgs.Empty)
        End Sub
    End Class

    <Fact>
    Public Sub LoadConnectsUnloadCommitsAndErrorRollsBack()
        Try
            Call New InsertItemPage().Serve(9301, False)
            Call New InsertItemPage().Serve(9302, True)
            Assert.Equal(1, TestDb.CommittedItems(9301))
            Assert.Equal(0, TestDb.CommittedItems(9302))
        Finally
            ' Only 9301 is deleted, because the test expects the insert for 9302 never to have
            ' been committed.
            TestDb.DeleteItem(9301)
        End Try
    End Sub

End Class
