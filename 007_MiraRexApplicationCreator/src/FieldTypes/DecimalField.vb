' Holds a decimal column written to SQL Server as MONEY. The range is kept as boxed Decimals in
' the inherited MinObject and MaxObject, and the default lives in the untyped default slot.
' SetRange is the only path that writes the range: both constructors and both range properties go
' through it, so the strict min-below-max rule always holds, and a stored default outside a new
' range is dropped. Validation runs the base check first and only then checks the numeric type and
' range.
Option Strict On 

Imports System.Data
Imports System.Data.SqlClient

Namespace FieldTypes
Public Class DecimalField

    Inherits NonIntegerField

    Public Sub SetRange(ByVal minValue As Decimal, ByVal maxValue As Decimal)
        ' Equal bounds are rejected too, so SetRange(5, 5) throws, whereas IntegerField accepts
        ' equal bounds.
        If minValue >= maxValue Then Throw New ArgumentException("minValue muss kleiner als maxValue sein.")

        Me.MinObject = minValue
        Me.MaxObject = maxValue

        If Me.HasDefault AndAlso (Me.DefaultValue < minValue Or Me.DefaultValue > maxValue) Then Me.RemoveDefaultValue()
    End Sub

    Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal minValue As Decimal, ByVal maxValue As Decimal)
        MyBase.New(name, isNullable)
        Me.SetRange(minValue, maxValue)
    End Sub

    Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal minValue As Decimal, ByVal maxValue As Decimal, ByVal defaultValue As Decimal)
        MyBase.New(name, isNullable)
        Me.SetRange(minValue, maxValue)
        ' The range is set before the default. SetRange only prunes a default that already exists,
        ' so this default is stored exactly as given.
        Me.DefaultValue = defaultValue
    End Sub


    Public Property MinValue() As Decimal
        Get
            Return DirectCast(Me.MinObject, Decimal)
        End Get
        Set(ByVal value As Decimal)
            ' Changing one bound reuses the other current bound, so a new minimum at or above the
            ' current maximum throws.
            Me.SetRange(value, Me.MaxValue)
        End Set
    End Property

    Public Property MaxValue() As Decimal
        Get
            Return DirectCast(Me.MaxObject, Decimal)
        End Get
        Set(ByVal value As Decimal)
            Me.SetRange(Me.MinValue, value)
        End Set
    End Property

    Public Property DefaultValue() As Decimal
        Get
            Dim result As Decimal
            If Me.UntypedDefaultValue Is Nothing Then
                ' With no default stored the getter returns Decimal.MinValue, so HasDefault is
                ' what distinguishes a missing default.
                result = Decimal.MinValue
            Else
                result = CDec(Me.UntypedDefaultValue)
            End If
            Return result
        End Get
        Set(ByVal value As Decimal)
            Me.UntypedDefaultValue = value
        End Set
    End Property

    Public Overrides Function GetValueErrorMessage(ByVal value As Object) As String
        Dim message As String = MyBase.GetValueErrorMessage(value)

        If message.Length = 0 And Not Convert.IsDBNull(value) Then
            ' Integer, Short, Byte and Decimal values are widened to Decimal and compared against
            ' the range. Any other runtime type, including Double and Long, gets the not-a-number
            ' message.
            If TypeOf value Is Integer OrElse TypeOf value Is Short OrElse TypeOf value Is Byte OrElse TypeOf value Is Decimal Then
                With CType(value, Decimal)
                    If (.CompareTo(Me.MinValue) < 0) Or (.CompareTo(Me.MaxValue) > 0) Then Return Me.RangeErrorMessage
                End With
            Else
                Return "Das Feld " & Me.FriendlyName & " ist keine Zahl."
            End If
        End If

        Return message
    End Function

    Public Overrides ReadOnly Property VbTypeName() As String
        Get
            Return "Decimal"
        End Get
    End Property

    Public Overrides ReadOnly Property DataType() As System.Type
        Get
            Dim dummy As Decimal
            Return dummy.GetType
        End Get
    End Property

    Public Overrides ReadOnly Property SqlServerTypeName() As String
        Get
            Return "MONEY"
        End Get
    End Property

    Public Overrides Function CreateSqlServerParameter() As System.Data.SqlClient.SqlParameter
        Return New SqlParameter(Me.Name, SqlDbType.Money)
    End Function

End Class
End Namespace
