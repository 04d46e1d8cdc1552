' Gives each derived entity class reflection-based insert, update, delete and single-row select
' against a table named after the class. Table and column names come from converting class and
' property names to upper snake case, and read-back columns are mapped to properties by the
' reverse conversion. Properties marked PrimaryKey(True) form the WHERE clause, and all other
' readable public properties except DBAccessor are columns. Each Exec method resets the accessor's
' bind parameters, builds SQL with ?COLUMN placeholders, adds one parameter per placeholder in the
' same order, and runs it through the DBAccessor, which must be assigned first.
Imports System
Imports System.Collections.Generic
Imports System.Text
Imports System.Data
Imports System.Reflection
Imports System.Web
Imports System.Web.Mail

Namespace entity
Public Class Entity

    ''' <summary>
    ''' Each SQL fragment ends in CRLF, so generated statements read one column per line.
    ''' </summary>
    Private Const NEW_LINE As String = vbCrLf

    ' DBアクセッサ
    Private dbAccessor_ As DBAccessor
    ''' <summary>
    ''' Must be set before any Exec method, which all call into it without a Nothing check;
    ''' isExceptProperty keeps this property out of the generated SQL.
    ''' </summary>
    Public Property DBAccessor() As DBAccessor
        Get
            Return dbAccessor_
        End Get
        Set(ByVal value As DBAccessor)
            dbAccessor_ = value
        End Set
    End Property


    ' デフォルトコンストラクタ
    Public Sub New()
    End Sub

    '##########################################################################################
    ' 各プロパティから選択したプロパティ情報を取得するメソッド
    '##########################################################################################
    ' クラス名をテーブル名に変換するメソッド
    Private Function ConvertClassToTableName(ByVal className As String) As String
        ' For example "OrderDetails" gives the table "ORDER_DETAILS" and "Orders" gives "ORDERS".
        Return ConvertCameltoSnake(className)
    End Function
    ' プロパティ名をカラム名に変換するメソッド
    Private Function ConvertPropToColumnName(ByVal propertyName As String) As String
        Return ConvertCameltoSnake(propertyName)
    End Function
    ' カラム名をプロパティ名に変換するメソッド
    Private Function ConvertColumnToPropName(ByVal columnName As String) As String
        ' Used only by ExecSelect to match result columns back to property names, e.g.
        ' "REGIST_USER_ID" to "RegistUserId".
        Return ConvertSnaketoCamel(columnName)
    End Function


    '##########################################################################################
    ' 任意の文字列cameCaseValueをスネークケースの文字列に変換して返す
    '-------------------------------------
    ' str = SnakeCase("getThisValue")
    ' str = "GET_THIS_VALUE"
    Private Function ConvertCameltoSnake(ByVal camelValue As String) As String

        ' ※変換する際に変数としてバッファを持つわけにはいかないので、毎回newして作る
        Dim ret As New System.Text.StringBuilder(30)

        ' 最初の1文字を混ぜっかえしてから残り文字列全体を操作
        Dim length As Integer = camelValue.Length
        ' Every character is upper-cased and an underscore goes before each upper-case letter
        ' after the first: "RegistUserId" becomes "REGIST_USER_ID", "Address1" becomes "ADDRESS1"
        ' since digits are not upper case, and an empty string gives an empty result.
        For ix As Integer = 0 To length - 1
            ' 大文字が見つかったらその文字の前にアンダーバーを入れる
            If Char.IsUpper(camelValue(ix)) AndAlso ix > 0 Then
                ret.Append("_" & Char.ToUpper(camelValue(ix)))
            Else
                ' それ以外の場合は、無条件で引き継ぐ
                ret.Append(Char.ToUpper(camelValue(ix)))
            End If
        Next

        Return ret.ToString()

    End Function


    '##########################################################################################
    ' 任意の文字列snakeValueをキャメルケースの文字列に変換して返すメソッド
    '-------------------------------------
    ' 実行サンプル
    ' str = CamelCase("GET_THIS_VALUE")
    ' str = "GetThisValue"
    Private Function ConvertSnaketoCamel(ByVal snakeValue As String) As String

        ' ※変換する際に変数としてバッファを持つわけにはいかないので、毎回newして作る
        Dim ret As New System.Text.StringBuilder(30)

        ' 最初の1文字だけを混ぜっかえしてから残り文字列全体を操作
        Dim beginFlg As Boolean = True
        Dim length As Integer = snakeValue.Length
        ' An underscore is dropped and marks the next character for upper case; all others are
        ' lower-cased, so "NAME_FIRST_KANA" becomes "NameFirstKana" and "TEL1" becomes "Tel1",
        ' matching the property names ConvertCameltoSnake started from.
        For ix As Integer = 0 To length - 1
            ' 「_」が見つかったらその文字列は捨てる
            If snakeValue(ix) = "_" Then
                beginFlg = True
            Else
                ' 最初の1文字であったら、大文字にする
                If beginFlg Then
                    ret.Append(Char.ToUpper(snakeValue(ix)))
                    beginFlg = False
                Else
                    ' それ以外の場合は、無条件で引き継ぐ
                    ret.Append(Char.ToLower(snakeValue(ix)))
                End If
            End If
        Next

        Return ret.ToString()

    End Function

    '##########################################################################################
    ' 挿入メソッド
    ' 自身のプロパティを解析し、挿入クエリを組み立てて実行するメソッド。
    '-------------------------------------
    Public Function ExecInsert() As Integer

        ' バインドパラメータをリセット
        Me.dbAccessor_.resetParameters()

        ' プロパティ文字列
        Dim colName As String = Nothing
        ' SQL生成用
        Dim cls As Type = Me.GetType()
        Dim tblName As String = ConvertClassToTableName(cls.Name)
        Dim sql As New System.Text.StringBuilder
        Dim comma As String = " "
        ' Both loops below walk this same array with the same filters, so the column list and the
        ' VALUES list stay in the same order.
        Dim props As PropertyInfo() = cls.GetProperties()

        sql.Append("INSERT INTO " + tblName + " ( " + NEW_LINE)
        comma = " "
        ' Key properties get no special treatment here, so Id is inserted like any other column.
        For Each prop As PropertyInfo In props

            ' 処理実行
            If isExceptProperty(prop.Name) Then
                ' 例外プロパティは除外
            ElseIf Not prop.CanRead Then
                ' 読込不可
            Else
                ' CalumnNameに変換
                colName = ConvertPropToColumnName(prop.Name)

                ' SQL組み立て
                sql.Append("   " + comma + colName + NEW_LINE)
                ' After the first column every entry is prefixed with a comma, giving " ID" then
                ' ",ITEM_NAME".
                comma = ","

            End If

        Next

        ' For Item this yields INSERT INTO ITEM ( ID ,ITEM_NAME ,PRICE ... ) VALUES ( ?ID
        ' ,?ITEM_NAME ,?PRICE ... ), each placeholder bound under the same column name.
        sql.Append(") VALUES ( " + NEW_LINE)
        comma = " "
        For Each prop As PropertyInfo In props

            ' 処理実行
            If isExceptProperty(prop.Name) Then
                ' 例外プロパティは除外
            ElseIf Not prop.CanRead Then
                ' 読込不可
            Else
                ' CalumnNameに変換
                colName = ConvertPropToColumnName(prop.Name)

                ' SQL組み立て
                sql.Append("   " + comma + "?" + colName + NEW_LINE)
                comma = ","

                ' パラメータ格納
                dbAccessor_.addParameter(colName, prop.GetGetMethod().Invoke(Me, New Object() {}))

            End If

        Next

        ' 最後にカッコ閉じ
        sql.Append(")")

        ' クエリ実行
        Return dbAccessor_.executeUpdate(sql.ToString())

    End Function

    '##########################################################################################
    ' 更新メソッド
    ' 自身のプロパティを解析し、更新クエリを組み立てて実行するメソッド。
    '-------------------------------------
    Public Function ExecUpdate() As Integer
        ' Writes every non-key column, including those whose property is Nothing.
        Return ExecuteUpdate(False)
    End Function

    Public Function ExecUpdateNullValueIgnore() As Integer
        ' Skips non-key properties that are Nothing; an empty Long? boxes to Nothing, so for an
        ' Item with Id 5 and only Price 100 set the statement is UPDATE ITEM SET PRICE = ?PRICE
        ' WHERE ID = ?ID.
        Return ExecuteUpdate(True)
    End Function

    ' 更新実行
    Private Function ExecuteUpdate(ByVal nullValueIgnore As Boolean) As Integer

        ' バインドパラメータをリセット
        Me.dbAccessor_.resetParameters()

        ' プロパティ情報
        Dim colName As String = Nothing
        ' SQL生成用
        Dim cls As Type = Me.GetType()
        Dim tblName As String = ConvertClassToTableName(cls.Name)
        Dim sql As New System.Text.StringBuilder
        Dim comma As String = " "
        Dim props As PropertyInfo() = cls.GetProperties()

        ' Key properties are collected here during the SET pass and written after it, so SET
        ' parameters are added before the WHERE parameters, matching their order in the SQL.
        Dim wherePropList As New List(Of PropertyInfo)

        ' SQL生成
        sql.Append("UPDATE " + tblName + " SET" + NEW_LINE)
        comma = " "
        For Each prop As PropertyInfo In props

            ' 処理実行
            If isExceptProperty(prop.Name) Then
                ' 例外プロパティは除外
            ElseIf Not prop.CanRead Then
                ' 読込不可
            Else

                ' PKアノテーションがある場合は、[WHERE]に回すようにする。
                Dim ann As Object() = prop.GetCustomAttributes(GetType(PrimaryKeyAttribute), True)
                ' Only PrimaryKey(True) properties move into WHERE, as in ExecDelete and ExecSelect.
                If ann IsNot Nothing AndAlso ann.Length > 0 AndAlso DirectCast(ann(0), PrimaryKeyAttribute).IsPk Then
                    wherePropList.Add(prop)
                    Continue For
                End If


                ' 値を取得
                Dim value As Object = prop.GetGetMethod().Invoke(Me, New Object() {})

                ' ヌル設定を無視するためのフラグをチェック
                Dim setFlg As Boolean = False
                ' Only the Nothing check applies: empty strings and zero values are still written.
                If nullValueIgnore Then
                    ' ヌル以外が設定されている場合
                    If value IsNot Nothing Then
                        setFlg = True
                    End If
                Else
                    ' フラグがなければ問答無用で設定
                    setFlg = True
                End If

                ' SET対象の場合
                If setFlg Then
                    ' column名に変換
                    colName = ConvertPropToColumnName(prop.Name)

                    ' SQL組み立て
                    sql.Append("   " + comma + colName + " = ?" + colName + NEW_LINE)
                    comma = ","

                    ' パラメータ格納
                    dbAccessor_.addParameter(colName, value)
                End If

            End If

        Next

        ' [WHERE]句
        sql.Append("WHERE" + NEW_LINE)
        comma = " "
        ' Keys are read again here, after the SET values, and each becomes a column = ?column
        ' condition, with later keys prefixed by AND.
        For Each prop As PropertyInfo In wherePropList

            ' column名に変換
            colName = ConvertPropToColumnName(prop.Name)

            ' SQL組み立て
            sql.Append("   " + comma + colName + " = ?" + colName + NEW_LINE)
            comma = "AND "

            ' パラメータ格納
            dbAccessor_.addParameter(colName, prop.GetGetMethod().Invoke(Me, New Object() {}))
        Next

        ' クエリ実行
        Return dbAccessor_.executeUpdate(sql.ToString())

    End Function

    '##########################################################################################
    ' 削除メソッド
    ' 自身のプロパティを解析し、削除クエリを組み立てて実行するメソッド。
    '-------------------------------------
    Public Function ExecDelete() As Integer

        ' バインドパラメータをリセット
        Me.dbAccessor_.resetParameters()

        ' プロパティ情報
        Dim colName As String = Nothing
        ' SQL生成用
        Dim cls As Type = Me.GetType()
        Dim tblName As String = ConvertClassToTableName(cls.Name)
        Dim sql As New System.Text.StringBuilder
        Dim comma As String = " "
        Dim props As PropertyInfo() = cls.GetProperties()

        ' SQL生成
        sql.Append("DELETE FROM " + tblName + NEW_LINE)
        ' WHERE
        sql.Append("WHERE" + NEW_LINE)
        comma = " "
        For Each prop As PropertyInfo In props

            ' 処理実行
            If isExceptProperty(prop.Name) Then
                ' 例外プロパティは除外
            ElseIf Not prop.CanRead Then
                ' 読込不可
            Else

                ' PKアノテーションがない場合は、対象外
                Dim ann As Object() = prop.GetCustomAttributes(GetType(PrimaryKeyAttribute), True)
                ' Properties without the attribute never join a delete condition, so for Orders
                ' with Id 7 the statement is DELETE FROM ORDERS WHERE ID = ?ID.
                If ann Is Nothing OrElse ann.Length <= 0 Then
                    Continue For
                End If

                ' PKであるか
                Dim primaryKeyAnnotation As PrimaryKeyAttribute = DirectCast(ann(0), PrimaryKeyAttribute)
                ' PrimaryKey(False) counts as no key, the same rule ExecUpdate and ExecSelect
                ' apply.
                If Not primaryKeyAnnotation.IsPk Then
                    Continue For
                End If

                ' column名に変換
                colName = ConvertPropToColumnName(prop.Name)

                ' SQL組み立て
                sql.Append("   " + comma + colName + " = ?" + colName + NEW_LINE)
                comma = "AND "

                ' パラメータ格納
                dbAccessor_.addParameter(colName, prop.GetGetMethod().Invoke(Me, New Object() {}))

            End If

        Next

        ' クエリ実行
        Return dbAccessor_.executeUpdate(sql.ToString())

    End Function

    '##########################################################################################
    ' 選択メソッド
    ' 自身のプロパティを解析し、選択クエリを組み立てて実行するメソッド。
    '-------------------------------------
    Public Function ExecSelect() As Integer

        ' バインドパラメータをリセット
        Me.dbAccessor_.resetParameters()

        ' プロパティ情報
        Dim columnPropMap As New Dictionary(Of String, PropertyInfo)

        Dim colName As String = Nothing
        ' SQL生成用
        Dim cls As Type = Me.GetType()
        Dim tblName As String = ConvertClassToTableName(cls.Name)
        Dim sql As New System.Text.StringBuilder
        Dim comma As String = " "
        Dim props As PropertyInfo() = cls.GetProperties()

        Dim wherePropList As New List(Of PropertyInfo)

        ' クエリ生成
        sql.Append("SELECT" + NEW_LINE)
        comma = " "
        ' Every readable property is selected, keys included, and recorded in columnPropMap by
        ' property name so read-back columns can be matched after conversion.
        For Each prop As PropertyInfo In props

            ' 処理実行
            If isExceptProperty(prop.Name) Then
                ' 例外プロパティは除外
            ElseIf Not prop.CanRead Then
                ' 読込不可
            Else

                ' PKアノテーションがある場合
                Dim ann As Object() = prop.GetCustomAttributes(GetType(PrimaryKeyAttribute), True)
                If ann IsNot Nothing AndAlso ann.Length > 0 Then
                    Dim primaryKeyAnnotation As PrimaryKeyAttribute = DirectCast(ann(0), PrimaryKeyAttribute)
                    If primaryKeyAnnotation.IsPk Then
                        wherePropList.Add(prop)
                    End If
                End If

                colName = ConvertPropToColumnName(prop.Name)
                sql.Append("   " + comma + colName + NEW_LINE)
                comma = ","

                columnPropMap.Add(prop.Name, prop)
            End If
        Next

        ' [FROM]句
        sql.Append("FROM " + tblName + NEW_LINE)

        ' [WHERE]句
        sql.Append("WHERE" + NEW_LINE)
        ' Four spaces keep the first condition aligned with later ones that start with "AND ".
        comma = "    "
        For Each prop As PropertyInfo In wherePropList

            ' column名に変換
            colName = ConvertPropToColumnName(prop.Name)

            ' SQL組み立て
            sql.Append("   " + comma + colName + " = ?" + colName + NEW_LINE)
            comma = "AND "

            ' パラメータ格納
            dbAccessor_.addParameter(colName, prop.GetGetMethod().Invoke(Me, New Object() {}))
        Next

        ' クエリ実行
        Dim reader As IDataReader = Nothing
        Try
            reader = dbAccessor_.executeQuery(sql.ToString())
            ' Only the first row is copied into the properties; any later rows are ignored.
            If reader.Read() Then

                ' カラム数分ループ
                Dim fieldCount As Integer = reader.FieldCount
                For ix As Integer = 0 To fieldCount - 1

                    ' フィールド名
                    Dim fieldName As String = reader.GetName(ix)

                    ' 値を取得
                    Dim value As Object = reader.GetValue(ix)

                    ' プロパティを取得
                    fieldName = ConvertColumnToPropName(fieldName)
                    ' フィールド名がプロパティマップに含まれていた場合取り出し
                    If columnPropMap.ContainsKey(fieldName) Then

                        ' プロパティ情報取得
                        Dim prop As PropertyInfo = columnPropMap(fieldName)
                        ' プロパティ名がセット可能であった場合
                        If prop.CanWrite Then
                            ' Util.convertTo receives the property's declared type and the raw
                            ' column value, and its result goes to the setter; read-only
                            ' properties are left unchanged.
                            prop.GetSetMethod().Invoke(Me, New Object() {Util.convertTo(prop.PropertyType, value)})
                        End If
                    End If
                Next

                ' Returns 1 when a row was copied and 0 when none matched, in which case no
                ' property changes.
                Return 1
            Else
                Return 0
            End If
        Finally
            ' Runs on both return paths and on exceptions; reader may still be Nothing if
            ' executeQuery threw, which closeReader accepts.
            dbAccessor_.closeReader(reader)
        End Try
    End Function

    ' 共通項目/ユーザーエンティティの例外追加のため
    Private Function isExceptProperty(ByVal propertyName As String) As Boolean
        ' Only the DBAccessor property is excluded from the column lists; any other public
        ' property of a derived entity becomes a column.
        If propertyName = "DBAccessor" Then
            Return True
        Else
            Return False
        End If
    End Function

End Class
End Namespace
