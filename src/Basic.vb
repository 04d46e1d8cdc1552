''' <summary>
''' Master page whose layout holds two content placeholders for pages to fill, plus two hyperlinks
''' and two images; its Load handler is empty, so it only provides markup.
''' </summary>
Public Class Basic
    Inherits System.Web.UI.MasterPage

    Protected WithEvents head As System.Web.UI.WebControls.ContentPlaceHolder
    Protected WithEvents HyperLink1 As System.Web.UI.WebControls.HyperLink
    Protected WithEvents Image1 As System.Web.UI.WebControls.Image
    Protected WithEvents Image2 As System.Web.UI.WebControls.Image
    Protected WithEvents HyperLink2 As System.Web.UI.WebControls.HyperLink
    Protected WithEvents contents As System.Web.UI.WebControls.ContentPlaceHolder

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

End Class
