Option Strict On
Option Explicit On

Imports System.Data
Imports MiraRex.Utilities

Namespace FieldTypes

  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' Represents a field capable of storing floating point numbers.
  ''' </summary>
  ''' <remarks>
  ''' The default value is <b>Double.NaN</b>.
  ''' </remarks>
  ''' -----------------------------------------------------------------------------
  Public Class FloatField
    Inherits NonIntegerField


    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Sets the range of values for this field type.
    ''' </summary>
    ''' <param name="minValue">The minimum value for this field type.</param>
    ''' <param name="maxValue">The maximum value for this field type.</param>
    ''' <remarks>
    ''' Resets the Default-Value, if out of range 
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Sub SetRange(ByVal minValue As Double, ByVal maxValue As Double)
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
    ''' Creates a new FloatField.
    ''' </summary>
    ''' <param name="name">Name of the field.</param>
    ''' <param name="isNullable">
    ''' A Boolean value that indicates whether the Field should store
    ''' <b>NULL</b>.
    ''' </param>
    ''' <param name="minValue">The minimum value accepted by this Field.</param>
    ''' <param name="maxValue">The maximum value accepted by this Field.</param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal minValue As Double, ByVal maxValue As Double)
      MyBase.new(name, isNullable)
      SetRange(minValue, maxValue)
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Creates a new FloatField.
    ''' </summary>
    ''' <param name="name">Name of the field.</param>
    ''' <param name="isNullable">
    ''' A Boolean value that indicates whether the field should store 
    ''' <b>NULL</b>.
    ''' </param>
    ''' <param name="minValue">The minimum value accepted by this Field.</param>
    ''' <param name="maxValue">The maximum value accepted by this Field.</param>
    ''' <param name="defaultValue">The default value.</param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal minValue As Double, ByVal maxValue As Double, ByVal defaultValue As Double)
      MyBase.new(name, isNullable)
      SetRange(minValue, maxValue)
      ' The default is set after the range and not checked by the setter. Only a later SetRange
      ' clears it if out of range.
      Me.DefaultValue = defaultValue
    End Sub

    Public Property MinValue() As Double
      Get
        Return CType(Me.MinObject, Double)
      End Get
      Set(ByVal Value As Double)
        ' Raising MinValue to or above the current MaxValue throws. Move both bounds with
        ' SetRange.
        SetRange(Value, MaxValue)
      End Set
    End Property

    Public Property MaxValue() As Double
      Get
        Return CType(MaxObject, Double)
      End Get
      Set(ByVal Value As Double)
        SetRange(MinValue, Value)
      End Set
    End Property

    Public Property DefaultValue() As Double
      Get
        ' NaN stands for "no default". HasDefault guards the range test in SetRange.
        If UntypedDefaultValue Is Nothing Then Return Double.NaN Else Return CType(UntypedDefaultValue, Double)
      End Get
      Set(ByVal Value As Double)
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
      Dim doubleValue As Double

      Dim errorMessage As String = MyBase.GetValueErrorMessage(value)

      If errorMessage.Length = 0 And Not Convert.IsDBNull(value) Then
        ' Only a boxed Double is accepted. Integer, Single and Decimal values are reported as "not
        ' a number".
        If TypeOf value Is Double Then
          doubleValue = CType(value, Double)
        Else
          Return "Das Feld " + FriendlyName + " ist keine Zahl."
        End If

        If doubleValue < MinValue Or doubleValue > MaxValue Then
          Return RangeErrorMessage
        End If
      End If
      Return errorMessage
    End Function

    Public Overrides ReadOnly Property VbTypeName() As String
      Get
        Return "Double"
      End Get
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' The System.Type of the data this field contains.
    ''' </summary>
    ''' <value></value>
    ''' <remarks>
    ''' The value returned by this Property is <b>System.Double</b>.
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Overrides ReadOnly Property DataType() As System.Type
      Get
        Return (CType(Nothing, Double)).GetType
      End Get
    End Property

    Public Overrides ReadOnly Property SqlServerTypeName() As String
      Get
        Return "FLOAT"
      End Get
    End Property

    Public Overrides Function CreateSqlServerParameter() As System.Data.SqlClient.SqlParameter
      Return New SqlClient.SqlParameter(Name, SqlDbType.Float)
    End Function
  End Class
End Namespace
