Option Strict On
Option Explicit On

Imports System.Data.SqlClient
Imports System.Data
Imports MiraRex.Utilities

Namespace FieldTypes

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Represents a field capable of storing any integer numbers. The storage size 
	''' depends on the allowed range of values.
	''' </summary>
	''' <remarks>
	''' The default value is <b>Integer.MinValue</b>.
	''' </remarks>
	''' -----------------------------------------------------------------------------
	Public Class IntegerField
		Inherits NumericField

		'''*****************************************************************************
		''' <summary>
		''' Sets the range for values for the Field.
		''' </summary>
		''' <remarks>
		''' If the current DefaultValue is out of range, it is cleared.
		''' </remarks>
		'''*****************************************************************************
		Public Sub SetRange(ByVal minValue As Integer, ByVal maxValue As Integer)
			' min = max is allowed and gives a field with a single valid value. Float and decimal
			' fields reject it.
			If minValue > maxValue Then
				Throw New ArgumentException("minValue darf nicht größer als maxValue sein.")
			End If
			' The new range is stored before the check below, so the default is tested against the
			' new bounds.
			MyBase.MinObject = minValue
			MyBase.MaxObject = maxValue
			'Reset DefaultValue if out of range
			If HasDefault AndAlso (DefaultValue < minValue Or DefaultValue > maxValue) Then RemoveDefaultValue()
		End Sub

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' Creates a new IntegerField.
		''' </summary>
		''' <param name="name">Name of the field.</param>
		''' <param name="isNullable">
		''' A Boolean value that indicates whether the field should store <b>NULL</b>.
		''' </param>
		''' <param name="minValue">The minimum value accepted by the Field.</param>
		''' <param name="maxValue">The maximum value accepted by the Field.</param>
		''' <remarks>
		''' </remarks>
		''' -----------------------------------------------------------------------------
		Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal minValue As Integer, ByVal maxValue As Integer)
			MyBase.New(name, isNullable)
			' SetRange throws ArgumentException when minValue > maxValue, so construction fails
			' with it.
			SetRange(minValue, maxValue)
		End Sub

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' Creates a new IntegerField.
		''' </summary>
		''' <param name="name">Name of the field.</param>
		''' <param name="isNullable">
		''' A Boolean value that indicates whether the field should store <b>NULL</b>.
		''' </param>
		''' <param name="minValue">The minimum value accepted by the Field.</param>
		''' <param name="maxValue">The maximum value accepted by the Field.</param>
		''' <param name="defaultValue">The default value.</param>
		''' <remarks>
		''' </remarks>
		''' -----------------------------------------------------------------------------
		Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal minValue As Integer, ByVal maxValue As Integer, ByVal defaultValue As Integer)
			MyBase.New(name, isNullable)
			SetRange(minValue, maxValue)
			' The default is set after the range, and the setter does not check it. An
			' out-of-range default is cleared only by a later SetRange.
			Me.DefaultValue = defaultValue
		End Sub

		Public Property MinValue() As Integer
			Get
				Return CInt(MinObject)
			End Get
			Set(ByVal Value As Integer)
				' Each bound is set against the other's current value. Raising MinValue above the
				' current MaxValue throws, so move both through SetRange.
				SetRange(Value, MaxValue)
			End Set
		End Property

		Public Property MaxValue() As Integer
			Get
				Return CInt(MaxObject)
			End Get
			Set(ByVal Value As Integer)
				SetRange(MinValue, Value)
			End Set
		End Property

		Public Property DefaultValue() As Integer
			Get
				' Integer.MinValue stands for "no default", so an explicit default of
				' Integer.MinValue cannot be told apart here.
				If UntypedDefaultValue Is Nothing Then Return Integer.MinValue Else Return CInt(UntypedDefaultValue)
			End Get
			Set(ByVal Value As Integer)
				UntypedDefaultValue = Value
			End Set
		End Property

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' Checks the specified value and returns an error message
		''' if the check fails, returns <b>String.Empty</b> otherwise.
		''' </summary>
		''' <param name="value">The value to be checked.</param>
		''' <returns>The error message string or <b>String.Empty</b>.</returns>
		''' <remarks>
		''' </remarks>
		''' -----------------------------------------------------------------------------
		Public Overrides Function GetValueErrorMessage(ByVal value As Object) As String
			Dim _intValue As Int32

			Dim errorMessage As String = MyBase.GetValueErrorMessage(value)

			' The check runs only when the base reported no error. DBNull is never range-checked
			' here.
			If errorMessage.Length = 0 And Not Convert.IsDBNull(value) Then
				' Long is rejected as "not a whole number" even when it fits in range. Decimal is
				' accepted.
				If TypeOf value Is Int32 OrElse TypeOf value Is Int16 OrElse TypeOf value Is Byte OrElse TypeOf value Is Decimal Then
					Try
						' CInt rounds a Decimal to the nearest even integer, e.g. 2.5 becomes 2
						' and 3.5 becomes 4. The range check sees the rounded value.
						_intValue = CInt(value)
						If _intValue < MinValue Or _intValue > MaxValue Then
							Return RangeErrorMessage
						End If
					Catch ex As InvalidCastException
						Return RangeErrorMessage
					Catch ex As OverflowException
						Return RangeErrorMessage
					End Try
				Else
					Return "Das Feld " & FriendlyName & " ist keine ganze Zahl."
				End If
			End If
			Return errorMessage

		End Function

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' Gets the type of the Field in the target language.
		''' </summary>
		''' <remarks>
		''' The value returned by this Property is <b>Integer</b>.
		''' </remarks>
		''' -----------------------------------------------------------------------------
		Public Overrides ReadOnly Property VbTypeName() As String
			Get
				Return "Integer"
			End Get
		End Property

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' The System.Type of the data this field contains.
		''' </summary>
		''' <value></value>
		''' <remarks>
		''' The value returned by this Property is <b>System.Int32</b>.
		''' </remarks>
		''' -----------------------------------------------------------------------------
		Public Overrides ReadOnly Property DataType() As System.Type
			Get
				Return (CType(Nothing, Int32)).GetType
			End Get
		End Property

		Public Overrides ReadOnly Property SqlServerTypeName() As String
			Get
				' The smallest type covering the range is used, e.g. 0..200 gives TINYINT, -5..100
				' SMALLINT and 0..40000 INTEGER.
				If MinValue >= 0 And MaxValue <= 255 Then
					Return "TINYINT"
				ElseIf MinValue >= Int16.MinValue And MaxValue <= 32767 Then
					Return "SMALLINT"
				Else
					Return "INTEGER"
				End If
			End Get
		End Property

		Public Overrides Function CreateSqlServerParameter() As System.Data.SqlClient.SqlParameter
			' The parameter type follows the same range rule as SqlServerTypeName, so the two stay
			' in step.
			If MinValue >= 0 And MaxValue <= 255 Then
				Return New SqlParameter(Name, SqlDbType.TinyInt)
			ElseIf MinValue >= Int16.MinValue And MaxValue <= 32767 Then
				Return New SqlParameter(Name, SqlDbType.SmallInt)
			Else
				Return New SqlParameter(Name, SqlDbType.Int)
			End If
		End Function
	End Class

End Namespace
