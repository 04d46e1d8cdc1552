''' <summary>
''' Wraps an inner label: setting Text saves the value in view state under this control's client ID,
''' then copies it inward, HTML-encoding it when Sanitize is true and, if Format is non-empty,
''' passing the result as argument {0} to String.Format. Sanitize and Format act only at copy time,
''' so they must be set before Text to affect it, and they are not kept in view state. On first load
''' the current text is copied; on postback the saved text is restored and copied again. Example:
''' Format "[{0}]", sanitized text "a&lt;b" gives "[a&amp;lt;b]".
''' </summary>
Public Class Label
    Inherits System.Web.UI.UserControl

    Protected WithEvents lblText As System.Web.UI.WebControls.Label

    Private mText As String = ""
    Private mSanitize As Boolean = False
    Private mFormat As String = ""

    Public Property Text() As String
        Get
            Return mText
        End Get
        Set(ByVal value As String)
            mText = value
            copyOuterToInner()
        End Set
    End Property

    Public Property Sanitize() As Boolean
        Get
            Return mSanitize
        End Get
        Set(ByVal value As Boolean)
            mSanitize = value
        End Set
    End Property

    Public Property Format() As String
        Get
            Return mFormat
        End Get
        Set(ByVal value As String)
            mFormat = value
        End Set
    End Property

    Private Sub copyOuterToInner()

        storeViewState(mText)

        If (mSanitize) Then
            Me.lblText.Text = System.Web.HttpUtility.HtmlEncode(mText)
        Else
            Me.lblText.Text = mText
        End If

        If (Not mFormat Is Nothing) And (mFormat <> "") Then
            Me.lblText.Text = String.Format(mFormat, Me.lblText.Text)
        End If
    End Sub

    Private Sub storeViewState(ByVal text As String)
        ViewState(Me.ClientID) = text
    End Sub

    Private Sub restoreViewState()

        If (Not ViewState(Me.ClientID) Is Nothing) Then
            mText = ViewState(Me.ClientID).ToString
            copyOuterToInner()
        End If

    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        If (Not IsPostBack) Then
            Me.copyOuterToInner()
        Else
            restoreViewState()
        End If

    End Sub

End Class
