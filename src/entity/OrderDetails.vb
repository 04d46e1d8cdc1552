Imports System

Namespace entity
''' <summary>
''' Maps to table ORDER_DETAILS, and OrderId becomes ORDER_ID. Id, marked PrimaryKey(True), alone
''' forms the WHERE of update, delete and select.
''' </summary>
Public Class OrderDetails
    Inherits Entity

    ''' <summary>
    ''' 内部ID
    ''' </summary>
    <PrimaryKey(True)> _
    Public Property Id() As Long?

    Public Property OrderId() As Long?

    Public Property ItemName() As String

    Public Property Quantity() As Long?

    ''' <summary>
    ''' 登録日
    ''' </summary>
    Public Property RegistDate() As DateTime?

    ''' <summary>
    ''' 登録ユーザID
    ''' </summary>
    Public Property RegistUserId() As String

    ''' <summary>
    ''' 更新日時
    ''' </summary>
    Public Property UpdateDate() As DateTime?

    ''' <summary>
    ''' 更新ユーザーID
    ''' </summary>
    Public Property UpdateUserId() As String

    ''' <summary>
    ''' バージョン
    ''' </summary>
    Public Property Version() As Long?

End Class
End Namespace
