Imports System.Net
Imports System.Text.RegularExpressions

''' <summary>
''' The start page as run.sh serves it, at the address that App.config's "site" setting gives.
''' </summary>
<Collection("database")>
Public Class SiteTests

    Private ReadOnly site As String

    Public Sub New(ByVal settings As TestSettings)
        site = settings.Site
    End Sub

    Private Shared Function Label(ByVal page As String, ByVal id As String) As String
        ' Returns the inner text of the span whose client id is built from id, or an empty string
        ' when the pattern finds no match.
        Return Regex.Match(page, "id=""ctl00_contents_" & id & "_lblText"">([^<]*)</span>").Groups(1).Value
    End Function

    <Fact>
    Public Sub StartPageShowsAnItemAndKeepsItAcrossAPostback()
        Dim db As DBAccessor = TestDb.Connect()
        Dim item As New Item With {.DBAccessor = db, .Id = 9401, .ItemName = "<b>Tea & Cake</b>", .Price = 1200}
        item.ExecInsert()
        ' The item is committed and the connection closed before the request, because the site
        ' reads through its own connection, which sees committed rows only.
        db.commit()
        db.disconnect()
        Try
            Dim web As New WebClient()
            Dim page As String = web.DownloadString(site & "Default.aspx?id=9401")
            Assert.Contains("id=""ctl00_HyperLink1"" href=""Default.aspx""", page)
            Assert.Contains("id=""ctl00_HyperLink2"" href=""Default.aspx""", page)
            Assert.Contains("src=""images/Image1.png""", page)
            Assert.Contains("src=""images/Image2.png""", page)
            ' The expected text is HTML-encoded, so the markup in ItemName appears as text rather
            ' than as tags.
            Assert.Equal("&lt;b&gt;Tea &amp; Cake&lt;/b&gt;", Label(page, "lblItemName"))
            Assert.Equal("Price: 1200", Label(page, "lblPrice"))

            ' The item is gone before the postback, so only ViewState can bring its text back.
            TestDb.DeleteItem(9401)
            Dim form As New Specialized.NameValueCollection()
            ' Posting the __VIEWSTATE value taken from the first response turns the request into a
            ' postback, so the labels must come back from ViewState.
            form("__VIEWSTATE") = Regex.Match(page, "id=""__VIEWSTATE"" value=""([^""]*)""").Groups(1).Value
            Dim postBack As String = Text.Encoding.UTF8.GetString(web.UploadValues(site & "Default.aspx?id=9401", form))
            Assert.Equal("&lt;b&gt;Tea &amp; Cake&lt;/b&gt;", Label(postBack, "lblItemName"))
            Assert.Equal("Price: 1200", Label(postBack, "lblPrice"))

            ' A non-numeric id selects nothing, so neither label is filled: the name is empty and
            ' the price label shows only its "Price: " text.
            Dim noItem As String = web.DownloadString(site & "Default.aspx?id=abc")
            Assert.Equal("", Label(noItem, "lblItemName"))
            Assert.Equal("Price: ", Label(noItem, "lblPrice"))
        Finally
            TestDb.DeleteItem(9401)
        End Try
    End Sub

End Class
