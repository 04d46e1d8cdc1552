''' <summary>
''' The start page: shows the item whose id is in the query string, for example Default.aspx?id=1.
''' The labels are filled on the first request only; a postback shows them again from ViewState.
''' </summary>
Public Class _Default
    Inherits BasePage

    Protected WithEvents lblItemName As Label
    Protected WithEvents lblPrice As Label

    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not IsPostBack Then
            Dim item As New entity.Item With {.DBAccessor = dbAccessor, .Id = Util.convertToNullableLong(Request.QueryString("id"))}
            If item.ExecSelect() = 1 Then
                lblItemName.Text = item.ItemName
                lblPrice.Text = Util.convertToString(item.Price)
            End If
        End If
    End Sub

End Class
