Option Strict On
Option Explicit On

Imports System.ComponentModel
Imports System.Data.SqlClient

Namespace FieldTypes

  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' Implements a field capable of storing one of the two values 
  ''' <b>True</b> or <b>False</b>.
  ''' </summary>
  ''' <remarks>
  ''' </remarks>
  ''' -----------------------------------------------------------------------------
  Public Class BooleanField
    Inherits DefaultableField

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Creates a new BooleanField.
    ''' </summary>
    ''' <remarks>
    ''' The default value is <b>False</b>.
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Sub New(ByVal name As String)
      MyBase.New(name, False)
      ' The default is stored explicitly, so HasDefault is true for a new BooleanField.
      DefaultValue = False
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Creates a new BooleanField.
    ''' </summary>
    ''' <param name="defaultValue">The default value for this field.</param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Sub New(ByVal name As String, ByVal defaultValue As Boolean)
      MyBase.New(name, False)
      Me.DefaultValue = defaultValue
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Gets or sets the Default Value for this field.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Property DefaultValue() As Boolean
      Get
        ' With no default stored, False is reported, the same as an explicit False default.
        If UntypedDefaultValue Is Nothing Then Return False Else Return CBool(UntypedDefaultValue)
      End Get
      Set(ByVal value As Boolean)
        UntypedDefaultValue = value
      End Set
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Gets a Boolean value that indicates whether the Field can be used 
    ''' for looking up DataRow instances.
    ''' </summary>
    ''' <remarks>
    ''' The value returned by this Property is <b>False</b>.
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Overrides ReadOnly Property IsIndexable() As Boolean
      Get
        ' A yes/no column has only two values and is never offered for row lookup.
        Return False
      End Get
    End Property

    Public Overrides ReadOnly Property VbTypeName() As String
      Get
        Return "Boolean"
      End Get
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Returns a string representing the specified value of the Field.
    ''' </summary>
    ''' <param name="value">The value to be formatted as string.</param>
    ''' <returns>The String representing the Value.</returns>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Overrides Function FormatValueForVb(ByVal value As Object) As String
      If value Is Nothing OrElse Convert.IsDBNull(value) Then
        Return String.Empty
      ElseIf DirectCast(value, Boolean) Then
        Return "True"
      Else
        Return "False"
      End If

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' See inherited from Field.
    ''' </summary>
    ''' <param name="value">The value to be formatted as string.</param>
    ''' <returns>The String representing the Value.</returns>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Overrides Function FormatValueForSqlServer(ByVal value As Object) As String
      ' BIT literals are 1 and 0. A missing value gives the NULL keyword.
      If value Is Nothing OrElse Convert.IsDBNull(value) Then
        Return "NULL"
      ElseIf DirectCast(value, Boolean) Then
        Return "1"
      Else
        Return "0"
      End If
    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' See inherited from Field.
    ''' </summary>
    ''' <param name="value">The value to be formatted as string.</param>
    ''' <returns>The String representing the Value.</returns>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Overrides Function FormatValue(ByVal transaction As System.Data.IDbTransaction, ByVal ignoreArbitraryRestrictions As Boolean, ByVal value As Object) As String
      Dim actual As Boolean
      Dim _true As Boolean = True
      If value Is Nothing OrElse Convert.IsDBNull(value) Then
        Return String.Empty
      Else
        ' Convert.ToBoolean also accepts numbers and strings, e.g. 0 or "False" both give False,
        ' unlike the DirectCast used in the other formatters.
        actual = Convert.ToBoolean(value)
        If actual = False Then
          ' German display text for False and True.
          Return "nein"
        ElseIf actual = _true Then
          Return "ja"
        End If
      End If
      ' Reached only if neither branch above returned. The two branches together cover every
      ' Boolean.
      Return String.Empty
    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' The System.Type of the data this field contains.
    ''' </summary>
    ''' <value></value>
    ''' <remarks>
    ''' The value returned by this Property is <b>System.Boolean</b>.
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Overrides ReadOnly Property DataType() As System.Type
      Get
        ' Returns the Type of a boxed Boolean, i.e. System.Boolean.
        Return (CType(Nothing, Boolean)).GetType
      End Get
    End Property

    Public Overrides ReadOnly Property SqlServerTypeName() As String
      Get
        Return "BIT"
      End Get
    End Property

    Public Overrides Function CreateSqlServerParameter() As System.Data.SqlClient.SqlParameter
      Return New SqlParameter(Name, SqlDbType.Bit)
    End Function

    Protected Overrides ReadOnly Property DataGateNullValueCode() As String
      Get
        ' Generated code uses False where the value is null.
        Return "False"
      End Get
    End Property
  End Class
End Namespace
