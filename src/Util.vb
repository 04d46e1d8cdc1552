''' <summary>
''' Converts loosely typed values, such as database column values, to a requested target type and
''' swallows every conversion failure. convertTo picks a converter by exact Type equality, so only
''' the listed numeric, Date, String and Byte() types and their Nullable forms are handled; any
''' other type, Boolean for example, returns Nothing. The Nullable converters turn a failure into a
''' null, while the plain ones turn it into the type's default value.
''' </summary>
Public Class Util
	Public Shared Function convertTo(ByVal t As Type, ByVal value As Object) As Object
		' Nullable(Of Byte) is a different Type from Byte, so each Nullable form needs its own
		' branch.
		If t.Equals(GetType(Nullable(Of Byte))) Then
			Return convertToNullableByte(value)

		ElseIf t.Equals(GetType(Nullable(Of Short))) Then
			Return convertToNullableShort(value)

		ElseIf t.Equals(GetType(Nullable(Of Integer))) Then
			Return convertToNullableInteger(value)

		ElseIf t.Equals(GetType(Nullable(Of Long))) Then
			Return convertToNullableLong(value)

		ElseIf t.Equals(GetType(Nullable(Of Decimal))) Then
			Return convertToNullableDecimal(value)

		ElseIf t.Equals(GetType(Nullable(Of Single))) Then
			Return convertToNullableSingle(value)

		ElseIf t.Equals(GetType(Nullable(Of Double))) Then
			Return convertToNullableDouble(value)

		ElseIf t.Equals(GetType(Nullable(Of Date))) Then
			Return convertToNullableDate(value)

		ElseIf t.Equals(GetType(Byte)) Then
			Return convertToByte(value)

		ElseIf t.Equals(GetType(Short)) Then
			Return convertToShort(value)

		ElseIf t.Equals(GetType(Integer)) Then
			Return convertToInteger(value)

		ElseIf t.Equals(GetType(Long)) Then
			Return convertToLong(value)

		ElseIf t.Equals(GetType(Decimal)) Then
			Return convertToDecimal(value)

		ElseIf t.Equals(GetType(Single)) Then
			Return convertToSingle(value)

		ElseIf t.Equals(GetType(Double)) Then
			Return convertToDouble(value)

		ElseIf t.Equals(GetType(Date)) Then
			Return convertToDate(value)

		ElseIf t.Equals(GetType(String)) Then
			Return convertToString(value)

		ElseIf t.Equals(GetType(Byte())) Then
			Return convertToByteArray(value)

		Else
			'not found, return nothing
			Return Nothing
		End If


	End Function

	Public Shared Function convertToNullableByte(ByVal value As Object) As Byte?
		Try
			' DBNull.Value makes CByte throw InvalidCastException, which ends as null;
			' out-of-range input such as 300 overflows and also gives null. Nothing itself
			' converts to 0, not to null.
			Return CByte(value)
		Catch ex As Exception
			Return Nothing
		End Try
	End Function

	Public Shared Function convertToNullableShort(ByVal value As Object) As Short?
		Try
			Return CShort(value)
		Catch ex As Exception
			Return Nothing
		End Try
	End Function

	Public Shared Function convertToNullableInteger(ByVal value As Object) As Integer?
		Try
			' CInt rounds halves to even: 2.5 gives 2 and 3.5 gives 4, while "abc" fails and gives
			' null.
			Return CInt(value)
		Catch ex As Exception
			Return Nothing
		End Try
	End Function

	Public Shared Function convertToNullableLong(ByVal value As Object) As Long?
		Try
			Return CLng(value)
		Catch ex As Exception
			Return Nothing
		End Try
	End Function

	Public Shared Function convertToNullableDecimal(ByVal value As Object) As Decimal?
		Try
			Return CDec(value)
		Catch ex As Exception
			Return Nothing
		End Try
	End Function

	Public Shared Function convertToNullableSingle(ByVal value As Object) As Single?
		Try
			Return CSng(value)
		Catch ex As Exception
			Return Nothing
		End Try
	End Function

	Public Shared Function convertToNullableDouble(ByVal value As Object) As Double?
		Try
			Return CDbl(value)
		Catch ex As Exception
			Return Nothing
		End Try
	End Function

	Public Shared Function convertToNullableDate(ByVal value As Object) As DateTime?
		Try
			' CDate parses string input according to the current culture.
			Return CDate(value)
		Catch ex As Exception
			Return Nothing
		End Try
	End Function

	Public Shared Function convertToByte(ByVal value As Object) As Byte
		Try
			Return CByte(value)
		Catch ex As Exception
			' Return Nothing in a Byte function yields 0, so a failed conversion looks the same as
			' a real 0.
			Return Nothing
		End Try
	End Function

	Public Shared Function convertToShort(ByVal value As Object) As Short
		Try
			Return CShort(value)
		Catch ex As Exception
			Return Nothing
		End Try
	End Function

	Public Shared Function convertToInteger(ByVal value As Object) As Integer
		Try
			' Fractions round as in the nullable version, so 7.5 gives 8; a failure returns 0.
			Return CInt(value)
		Catch ex As Exception
			Return Nothing
		End Try
	End Function

	Public Shared Function convertToLong(ByVal value As Object) As Long
		Try
			Return CLng(value)
		Catch ex As Exception
			Return Nothing
		End Try
	End Function

	Public Shared Function convertToDecimal(ByVal value As Object) As Decimal
		Try
			Return CDec(value)
		Catch ex As Exception
			Return Nothing
		End Try
	End Function

	Public Shared Function convertToSingle(ByVal value As Object) As Single
		Try
			Return CSng(value)
		Catch ex As Exception
			Return Nothing
		End Try
	End Function

	Public Shared Function convertToDouble(ByVal value As Object) As Double
		Try
			Return CDbl(value)
		Catch ex As Exception
			Return Nothing
		End Try
	End Function

	Public Shared Function convertToDate(ByVal value As Object) As Date
		Try
			Return CDate(value)
		Catch ex As Exception
			' A failure yields Date.MinValue, the default value of Date.
			Return Nothing
		End Try
	End Function

	Public Shared Function convertToString(ByVal value As Object) As String
		Try
			' CStr(Nothing) returns Nothing, and a value CStr cannot convert also ends as Nothing,
			' so callers cannot tell the two apart.
			Return CStr(value)
		Catch ex As Exception
			Return Nothing
		End Try
	End Function

	Public Shared Function convertToByteArray(ByVal value As Object) As Byte()
		Try
			' DirectCast does no conversion: only an actual Byte() passes, while anything else, a
			' String for example, raises InvalidCastException and yields Nothing.
			Return DirectCast(value, Byte())
		Catch ex As Exception
			Return Nothing
		End Try
	End Function

    
End Class
