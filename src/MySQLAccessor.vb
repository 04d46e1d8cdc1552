' Runs SQL against MySQL through one open connection and transaction per instance, collecting
' parameters between statements. connect must run first: it ends any earlier session via
' disconnect, opens the connection, starts the transaction and creates the parameter and reader
' lists the other members use. Each addParameter call appends to a shared list that every execute
' method attaches to its command until resetParameters clears it. Readers returned by executeQuery
' are remembered, so disconnect can close any still open before the base class releases the
' connection.
Imports MySql.Data
Imports MySql.Data.MySqlClient
Imports System.Collections.Generic

 
Public Class MySQLAccessor
	Inherits DBAccessor


	''' <summary>
	''' Read once, when the class is first used. A missing "prilaro" entry makes the type
	''' initializer throw, so no instance can be created.
	''' </summary>
	Private Shared connStr As String = System.Configuration.ConfigurationManager.ConnectionStrings("prilaro").ConnectionString
	Private paramList As IList(Of MySqlParameter)
	Private dataReaderList As IList(Of IDataReader)

	Public Overloads Overrides Sub connect()
		' Passes the configured string; the overload's parameter of the same name shadows the
		' shared field.
		connect(connStr)

	End Sub

	Public Overloads Overrides Sub connect(ByVal connStr As String)
		disconnect()

		conn = New MySqlConnection(connStr)
		conn.Open()
		beginTransaction()

		' Both lists are created only after Open and beginTransaction succeed, and they are
		' Nothing before the first connect, so resetParameters, addParameter and the execute
		' methods throw if called earlier.
		paramList = New List(Of MySqlParameter)()
		dataReaderList = New List(Of IDataReader)()

	End Sub

	Public Overrides Sub disconnect()
		If dataReaderList IsNot Nothing Then
			' Readers the caller already closed are skipped.
			For Each r As IDataReader In dataReaderList
				If Not r.IsClosed Then
					closeReader(r)
				End If
			Next
			dataReaderList.Clear()
		End If
		MyBase.disconnect()
	End Sub

	Public Overrides Sub resetParameters()
		paramList.Clear()

	End Sub

#Region "addParameter() methods"

	Public Overloads Overrides Sub addParameter(ByVal name As String, ByVal value As Object)
		Dim p As New MySqlParameter(name, value)
		paramList.Add(p)

	End Sub

	Public Overloads Overrides Sub addParameter(ByVal name As String, ByVal t As DbType, ByVal value As Object)
		Dim p As New MySqlParameter()
		p.ParameterName = name
		p.DbType = t
		p.Value = value
		paramList.Add(p)

	End Sub

#End Region

#Region "executeQuery(), executeQueryDataset(), and executeUpdate() methods"

	Public Overrides Function executeQuery(ByVal sql As String) As IDataReader
		Dim cmd As IDbCommand = conn.CreateCommand()

		cmd.CommandText = sql

		' The list is not cleared here, so a later call sends the same parameters again unless
		' resetParameters ran in between.
		For Each p As MySqlParameter In paramList
			cmd.Parameters.Add(p)
		Next

		Dim dr As IDataReader = cmd.ExecuteReader()

		dataReaderList.Add(dr)

		Return dr

	End Function

	Public Overrides Function executeQueryDataset(ByVal sql As String, Optional ByVal params As IDataParameterCollection = Nothing) As DataSet
		Dim ds As New DataSet()

		Dim cmd As IDbCommand = conn.CreateCommand()

		cmd.CommandText = sql

		For Each p As MySqlParameter In paramList
			cmd.Parameters.Add(p)
		Next
		If params IsNot Nothing Then
			' For Each casts each entry to MySqlParameter, so a parameter of any other type raises
			' InvalidCastException.
			For Each p As MySqlParameter In params
				cmd.Parameters.Add(p)
			Next
		End If

		Dim adapter As IDbDataAdapter = New MySqlDataAdapter()
		adapter.SelectCommand = cmd
		adapter.Fill(ds)

		Return ds
	End Function


	Public Overrides Function executeUpdate(ByVal sql As String) As Integer
		Dim cmd As IDbCommand = conn.CreateCommand()

		cmd.CommandText = sql

		For Each p As MySqlParameter In paramList
			cmd.Parameters.Add(p)
		Next

		Return cmd.ExecuteNonQuery()

	End Function

#End Region

End Class
