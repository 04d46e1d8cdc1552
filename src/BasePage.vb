Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class BasePage
    Inherits System.Web.UI.Page

    ''' <summary>
    '''   <para> 
    '''     All subclasses will have this variable made accessible to use
    '''     for (new upon a null (not used) or disconnected(already used "used"))
    '''     database connections. 
    '''   </para>
    ''' </summary>
    ''' <remarks></remarks>
    Protected dbAccessor As DBAccessor

    ''' <summary>
    ''' An accessor handed in already connected is reused rather than opened again.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        If (dbAccessor Is Nothing) Then
            dbAccessor = DBFactory.CreateDBAccessor
        End If
        If (Not dbAccessor.isConnect) Then
            dbAccessor.connect()
        End If
    End Sub

    Private Sub Page_UnLoad(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        ' Commit comes before disconnect, so the request's work is kept.
        If (Not dbAccessor Is Nothing) Then
            dbAccessor.commit()
            dbAccessor.disconnect()
            dbAccessor = Nothing
        End If
    End Sub

    Private Sub Page_Error(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Error
        If (Not dbAccessor Is Nothing) Then
            dbAccessor.rollback()
            dbAccessor.disconnect()
            ' Clearing the field stops the Unload handler, which runs after Error, from committing
            ' the rolled-back connection.
            dbAccessor = Nothing
        End If
    End Sub
End Class
