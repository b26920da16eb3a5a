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
  ''' The default value is <b>Long.MinValue</b>
  ''' </remarks>
  ''' -----------------------------------------------------------------------------
  Public Class LongIntegerField
    Inherits NumericField

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Sets the range for values for the Field.
    ''' </summary>
    ''' <param name="minValue"></param>
    ''' <param name="maxValue"></param>
    ''' <remarks>
    ''' Resets the DefaultValue if out of range.
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Sub SetRange(ByVal minValue As Long, ByVal maxValue As Long)
      ' min = max is allowed, as in IntegerField.
      If minValue > maxValue Then
        Throw New ArgumentException("minValue darf nicht größer als maxValue sein.")
      End If
      ' The new range is stored before the check below, so the default is tested against the new
      ' bounds.
      MyBase.MinObject = minValue
      MyBase.MaxObject = maxValue
      'Reset DefaultValue if out of range
      If HasDefault AndAlso (DefaultValue < minValue Or DefaultValue > maxValue) Then RemoveDefaultValue()
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Creates a new LongIntegerField.
    ''' </summary>
    ''' <param name="name">Name of the field.</param>
    ''' <param name="isNullable">
    ''' A Boolean value that indicates whether the Field should store
    ''' <b>NULL</b>
    ''' </param>
    ''' <param name="minValue">The minimum value accepted by the Field.</param>
    ''' <param name="maxValue">The maximum value accepted by the Field.</param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal minValue As Long, ByVal maxValue As Long)
      MyBase.new(name, isNullable)
      SetRange(minValue, maxValue)
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Creates a new LongIntegerField
    ''' </summary>
    ''' <param name="name">Name of the field.</param>
    ''' <param name="isNullable">
    ''' A Boolean value that indicates whether the Field should store <b>NULL</b>
    ''' </param>
    ''' <param name="minValue">The minimum value accepted by the Field.</param>
    ''' <param name="maxValue">The maximum value accepted by the Field.</param>
    ''' <param name="defaultValue">The default value.</param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal minValue As Long, ByVal maxValue As Long, ByVal defaultValue As Long)
      MyBase.New(name, isNullable)
      SetRange(minValue, maxValue)
      ' The default is set after the range and not checked by the setter. Only a later SetRange
      ' clears it if it lies out of range.
      Me.DefaultValue = defaultValue
    End Sub

    Public Property MinValue() As Long
      Get
        Return CType(Me.MinObject, Long)
      End Get
      Set(ByVal Value As Long)
        ' Raising MinValue above the current MaxValue throws. Move both bounds at once with
        ' SetRange.
        SetRange(Value, MaxValue)
      End Set
    End Property

    Public Property MaxValue() As Long
      Get
        Return CType(Me.MaxObject, Long)
      End Get
      Set(ByVal Value As Long)
        SetRange(MinValue, Value)
      End Set
    End Property

    Public Property DefaultValue() As Long
      Get
        ' Long.MinValue stands for "no default", so an explicit default of Long.MinValue cannot be
        ' told apart here.
        If UntypedDefaultValue Is Nothing Then Return Long.MinValue Else Return CType(UntypedDefaultValue, Long)
      End Get
      Set(ByVal Value As Long)
        UntypedDefaultValue = Value
      End Set
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Checks the specified value and returns an error message
    ''' if the check fails, returns <b>String.Empty</b> otherwise.
    ''' </summary>
    ''' <param name="value">The value to be checked.</param>
    ''' <returns>The error message string or <b>String.Empty</b></returns>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Overrides Function GetValueErrorMessage(ByVal value As Object) As String
      Dim _longValue As Long
      Dim errorMessage As String = MyBase.GetValueErrorMessage(value)

      ' The check runs only when the base reported no error. DBNull is never range-checked here.
      If errorMessage.Length = 0 And Not Convert.IsDBNull(value) Then
        ' Long, Int32, Int16, Byte and Decimal are accepted. Double and Single are reported as not
        ' whole numbers.
        If TypeOf value Is Long Or TypeOf value Is Int32 OrElse TypeOf value Is Int16 OrElse TypeOf value Is Byte OrElse TypeOf value Is Decimal Then
          Try
            ' CLng rounds a Decimal to the nearest even integer, e.g. 2.5 becomes 2. A Decimal
            ' beyond the Long range overflows and is reported as out of range.
            _longValue = CLng(value)
            If _longValue < MinValue Or _longValue > MaxValue Then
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

    Public Overrides ReadOnly Property VbTypeName() As String
      Get
        Return "Long"
      End Get
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' The System.Type of the data this field contains.
    ''' </summary>
    ''' <value></value>
    ''' <remarks>
    ''' The value returned by this Property is <b>System.Int64</b>.
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Overrides ReadOnly Property DataType() As System.Type
      Get
        Return (CType(Nothing, Long)).GetType
      End Get
    End Property

    Public Overrides ReadOnly Property SqlServerTypeName() As String
      Get
        ' The smallest type covering the range is used, e.g. 0..3000000000 gives BIGINT and
        ' -100..100 SMALLINT.
        If MinValue >= 0 And MaxValue <= 255 Then
          Return "TINYINT"
        ElseIf MinValue >= Int16.MinValue And MaxValue <= 32767 Then
          Return "SMALLINT"
        ElseIf MinValue >= Int32.MinValue And MaxValue <= 2147483647 Then
          Return "INTEGER"
        Else
          Return "BIGINT"
        End If
      End Get
    End Property

    Public Overrides Function CreateSqlServerParameter() As System.Data.SqlClient.SqlParameter
      ' The parameter is always BIGINT, whatever column type SqlServerTypeName picks.
      Return New SqlParameter(Name, SqlDbType.BigInt)
    End Function
  End Class
End Namespace
