Option Strict On
Option Explicit On

Imports System.Data
Imports MiraRex.Utilities

Namespace FieldTypes

  ''' <summary>
  ''' Field for decimal numbers, stored as SQL Server MONEY, which keeps four decimal places.
  ''' </summary>
  Public Class DecimalField
    Inherits NonIntegerField

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Sets the range of values for this field type.
    ''' </summary>
    ''' <param name="minValue">The minimum value for this field type.</param>
    ''' <param name="maxValue">The maximum value for this field type.</param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Sub SetRange(ByVal minValue As Decimal, ByVal maxValue As Decimal)
      ' min must be strictly below max, so a zero-width range throws.
      If minValue >= maxValue Then
        Throw New ArgumentException("minValue muss kleiner als maxValue sein.")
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
    ''' Creates a new DecimalField.
    ''' </summary>
    ''' <param name="name">Name of the Field</param>
    ''' <param name="isNullable">
    ''' A Boolean value that indicates whether the field should store NULL-values.
    ''' </param>
    ''' <param name="minValue">The minimum value accepted by the field.</param>
    ''' <param name="maxValue">The maximum value accepted by the field.</param>
    ''' <remarks>
    ''' The default value is <b>Decimal.MinValue</b>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal minValue As Decimal, ByVal maxValue As Decimal)
      MyBase.new(name, isNullable)
      SetRange(minValue, maxValue)
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Creates a new DecimalField.
    ''' </summary>
    ''' <param name="name">Name of the Field</param>
    ''' <param name="isNullable">
    ''' A Boolean value that indicates whether the field should store NULL-values.
    ''' </param>
    ''' <param name="minValue">The minimum value accepted by the field.</param>
    ''' <param name="maxValue">The maximum value accepted by the field.</param>
    ''' <param name="defaultValue">The default value.</param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal minValue As Decimal, ByVal maxValue As Decimal, ByVal defaultValue As Decimal)
      MyBase.new(name, isNullable)
      SetRange(minValue, maxValue)
      ' The default is set after the range and not checked by the setter. Only a later SetRange
      ' clears it if out of range.
      Me.DefaultValue = defaultValue
    End Sub

    Public Property MinValue() As Decimal
      Get
        Return CType(Me.MinObject, Decimal)
      End Get
      Set(ByVal Value As Decimal)
        ' Raising MinValue to or above the current MaxValue throws. Move both bounds with
        ' SetRange.
        SetRange(Value, MaxValue)
      End Set
    End Property

    Public Property MaxValue() As Decimal
      Get
        Return CType(MaxObject, Decimal)
      End Get
      Set(ByVal Value As Decimal)
        SetRange(MinValue, Value)
      End Set
    End Property

    Public Property DefaultValue() As Decimal
      Get
        ' Decimal.MinValue stands for "no default", so an explicit default of Decimal.MinValue
        ' cannot be told apart.
        If UntypedDefaultValue Is Nothing Then Return Decimal.MinValue Else Return CType(UntypedDefaultValue, Decimal)
      End Get
      Set(ByVal Value As Decimal)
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
      Dim decimalValue As Decimal

      Dim errorMessage As String = MyBase.GetValueErrorMessage(value)

      If errorMessage.Length = 0 And Not Convert.IsDBNull(value) Then
        ' Int32, Int16, Byte and Decimal are accepted. Double and Long are reported as "not a
        ' number".
        If TypeOf value Is Int32 OrElse _
              TypeOf value Is Int16 OrElse _
              TypeOf value Is Byte OrElse _
              TypeOf value Is Decimal Then
          decimalValue = CType(value, Decimal)
        Else
          Return "Das Feld " + FriendlyName + " ist keine Zahl."
        End If

        If decimalValue < MinValue Or decimalValue > MaxValue Then
          Return RangeErrorMessage
        End If
      End If
      Return errorMessage
    End Function

    Public Overrides ReadOnly Property VbTypeName() As String
      Get
        Return "Decimal"
      End Get
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' The System.Type of the data this field contains.
    ''' </summary>
    ''' <value></value>
    ''' <remarks>
    ''' The value returned by this Property is <b>System.Decimal</b>.
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Overrides ReadOnly Property DataType() As System.Type
      Get
        Return (CType(Nothing, Decimal)).GetType
      End Get
    End Property

    Public Overrides ReadOnly Property SqlServerTypeName() As String
      Get
        Return "MONEY"
      End Get
    End Property

    Public Overrides Function CreateSqlServerParameter() As System.Data.SqlClient.SqlParameter
      ' Matches the MONEY column type from SqlServerTypeName.
      Return New SqlClient.SqlParameter(Name, SqlDbType.Money)
    End Function
  End Class
End Namespace
