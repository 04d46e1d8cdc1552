Imports System

Namespace entity
''' <summary>
''' Maps to table ITEM, with each property becoming a column: RegistUserId becomes REGIST_USER_ID.
''' Nullable types let Nothing mean unset for ExecUpdateNullValueIgnore.
''' </summary>
Public Class Item
    Inherits Entity

    ''' <summary>
    ''' 内部ID
    ''' </summary>
    <PrimaryKey(True)> _
    Public Property Id() As Long?

    Public Property ItemName() As String

    Public Property Price() As Long?

    Public Property Image() As Byte()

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
