' Defines the database layer the entities use: DBAccessor subclasses open the connection, hold
' bind parameters and run SQL, while the base keeps the shared connection and at most one
' transaction. Callers connect, may begin a transaction, then for each statement reset parameters,
' add them and execute, and finish with commit or rollback. disconnect rolls back anything still
' open before closing.
Imports System
Imports System.Data

Imports MySql.Data
Imports MySql.Data.Types
Imports MySql.Data.MySqlClient

Public MustInherit Class DBAccessor

    ' コネクション
    Protected conn As IDbConnection

    ' トランザクション
    Protected transaction As IDbTransaction

    ' 接続メソッド
    Public MustOverride Sub connect()

    ' 接続文字列を指定してのコネクションオープンメソッド
    ' ※primaryの接続文字列を変更してしまうため、接続文字列に間違いがあるとそのまま例外が送出される。その際はdisconnectという仕様とする。
    Public MustOverride Sub connect(ByVal connStr As String)

    ' バインドパラメータリセットメソッド
    Public MustOverride Sub resetParameters()

    ' バインドパラメータ格納メソッド
    Public MustOverride Sub addParameter(ByVal name As String, ByVal value As Object)
    Public MustOverride Sub addParameter(ByVal name As String, ByVal t As System.Data.DbType, ByVal value As Object)

    ' select発行メソッド
    Public MustOverride Function executeQuery(ByVal sql As String) As IDataReader

    ' select発行メソッド
    Public MustOverride Function executeQueryDataset(ByVal sql As String, Optional ByVal params As IDataParameterCollection = Nothing) As DataSet

    ' update発行メソッド
    Public MustOverride Function executeUpdate(ByVal sql As String) As Integer

    ' トランザクション開始メソッド
    Public Sub beginTransaction()
        ' A second call while a transaction is held, or a call before connect, does nothing, so
        ' nested callers share one transaction.
        If transaction Is Nothing Then
            If conn IsNot Nothing Then
                transaction = conn.BeginTransaction()
            End If
        End If
    End Sub

    ' コミットメソッド
    Public Sub commit()
        If transaction IsNot Nothing Then
            ' コミット
            If conn.State <> ConnectionState.Broken AndAlso conn.State <> ConnectionState.Closed Then
                transaction.Commit()
                transaction.Dispose()
            End If
            ' Cleared even when the connection is closed or broken and Commit is skipped, so the
            ' next beginTransaction can start afresh.
            transaction = Nothing
        End If
    End Sub

    ' ロールバックメソッド
    Public Sub rollback()
        If transaction IsNot Nothing Then
            ' ロールバック
            If conn.State <> ConnectionState.Broken AndAlso conn.State <> ConnectionState.Closed Then
                transaction.Rollback()
                transaction.Dispose()
            End If
            transaction = Nothing
        End If
    End Sub

    ' 切断メソッド
    Public Overridable Sub disconnect()
        ' ロールバック
        rollback()

        ' クローズ
        If conn IsNot Nothing Then
            ' クローズ
            If conn.State <> ConnectionState.Broken AndAlso conn.State <> ConnectionState.Closed Then
                conn.Close()
                conn.Dispose()
            End If
            ' Cleared in every case, so isConnect returns False afterwards and connect must run
            ' again before any query.
            conn = Nothing
        End If
    End Sub

    ' 接続状態チェックメソッド
    Public Overridable Function isConnect() As Boolean
        If conn IsNot Nothing Then
            ' Any state other than Closed or Broken, such as Open or Executing, counts as
            ' connected.
            If conn.State <> ConnectionState.Closed AndAlso conn.State <> ConnectionState.Broken Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    ' データリーダークローズメソッド
    Public Sub closeReader(ByVal reader As IDataReader)
        ' Accepts Nothing so it can run in a Finally block even when executeQuery threw before a
        ' reader existed.
        If reader IsNot Nothing Then
            reader.Close()
            reader.Dispose()
        End If
    End Sub

End Class

Public Class DBFactory

    Public Shared Function CreateDBAccessor() As DBAccessor
        ' The only place the concrete accessor type is chosen; callers see just the DBAccessor
        ' base.
        Return New MySQLAccessor()
    End Function

End Class

''' <summary>
''' Setting Value clears the DBNull marker, so ValueNull is Nothing once a value is assigned; New()
''' leaves Value at T's default, e.g. 0 for Integer, with ValueNull set to DBNull.Value.
''' </summary>
Public Class DBNullable(Of T)

    Private value_ As T
    Private valueNull_ As System.DBNull

    Public Property Value() As T
        Set(ByVal value As T)
            value_ = value
            valueNull_ = Nothing
        End Set
        Get
            Return value_
        End Get
    End Property

    Public Property ValueNull() As System.DBNull
        Set(ByVal value As System.DBNull)
            valueNull_ = value
        End Set
        Get
            Return valueNull_
        End Get
    End Property

    Public Sub New()
        ValueNull = DBNull.Value
    End Sub

    Public Sub New(ByVal value As T)
        Me.Value = value
    End Sub
End Class
