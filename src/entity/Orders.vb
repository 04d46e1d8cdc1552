' Maps to the ORDERS table through Entity's name conversion, e.g. NameFirstKana to NAME_FIRST_KANA
' and ZipCode to ZIP_CODE. Id carries PrimaryKey(True), so it alone forms the WHERE clause in
' update, delete and select, while every other property is an ordinary column.
Imports System

Namespace entity

Public Class Orders
    Inherits Entity

    ''' <summary>
    ''' 内部ID
    ''' </summary>
    <PrimaryKey(True)> _
    Public Property Id() As Long?

    Public Property NameFirst() As String

    Public Property NameLast() As String

    Public Property NameFirstKana() As String

    Public Property NameLastKana() As String

    Public Property ZipCode() As String

    Public Property Region() As String

    Public Property City() As String

    ''' <summary>
    ''' Becomes ADDRESS1, since a digit gets no underscore; Tel1 and Tel2 likewise map to TEL1 and
    ''' TEL2.
    ''' </summary>
    Public Property Address1() As String

    Public Property Address2() As String

    Public Property Tel1() As String

    Public Property Tel2() As String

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
