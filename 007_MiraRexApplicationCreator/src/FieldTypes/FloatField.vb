' Holds a double-precision column written to SQL Server as FLOAT. Its range is kept as boxed
' Doubles in the inherited MinObject and MaxObject, and its default is in the untyped default
' slot. SetRange is the only writer of the range; the constructors and both bound properties call
' it, so min stays strictly below max and an out-of-range default is dropped. Validation defers to
' the base message first and only then checks type and range.
Imports System.Data
Imports System.Data.SqlClient

Namespace FieldTypes
Public Class FloatField

    Inherits NonIntegerField

    Public Sub SetRange(ByVal minValue As Double, ByVal maxValue As Double)
        ' Equal bounds throw, so SetRange(0, 0) is rejected.
        If minValue >= maxValue Then Throw New ArgumentException("minValue muss kleiner als maxValue sein.")

        Me.MinObject = minValue
        Me.MaxObject = maxValue

        If Me.HasDefault AndAlso (Me.DefaultValue < minValue Or Me.DefaultValue > maxValue) Then Me.RemoveDefaultValue()
    End Sub

    Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal minValue As Double, ByVal maxValue As Double)
        MyBase.New(name, isNullable)
        Me.SetRange(minValue, maxValue)
    End Sub

    Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal minValue As Double, ByVal maxValue As Double, ByVal defaultValue As Double)
        MyBase.New(name, isNullable)
        Me.SetRange(minValue, maxValue)
        ' The range comes first, so this default is stored without being checked against it.
        Me.DefaultValue = defaultValue
    End Sub

    Public Property MinValue() As Double
        Get
            Return DirectCast(Me.MinObject, Double)
        End Get
        Set(ByVal value As Double)
            ' The other bound is kept, so a new minimum at or above the current maximum throws.
            Me.SetRange(value, Me.MaxValue)
        End Set
    End Property

    Public Property MaxValue() As Double
        Get
            Return DirectCast(Me.MaxObject, Double)
        End Get
        Set(ByVal value As Double)
            Me.SetRange(Me.MinValue, value)
        End Set
    End Property

    Public Property DefaultValue() As Double
        Get
            If Me.UntypedDefaultValue Is Nothing Then
                ' Double.NaN is what the getter gives when no default is stored.
                Return Double.NaN
            Else
                Return CDbl(Me.UntypedDefaultValue)
            End If
        End Get
        Set(ByVal value As Double)
            Me.UntypedDefaultValue = value
        End Set
    End Property

    Public Overrides Function GetValueErrorMessage(ByVal value As Object) As String
        Dim message As String = MyBase.GetValueErrorMessage(value)

        If message.Length = 0 And Not Convert.IsDBNull(value) Then
            ' TypeOf matches the exact runtime type, so only a boxed Double is range-checked. An
            ' Integer such as 5, or a Decimal, takes the not-a-number branch.
            If TypeOf value Is Double Then
                Dim doubleValue As Double = CDbl(value)
                ' With the range 0 to 1, a value of 1.5 returns the range message, while 1.0
                ' passes.
                If doubleValue < Me.MinValue Or doubleValue > Me.MaxValue Then Return Me.RangeErrorMessage
            Else
                Return "Das Feld " & Me.FriendlyName & " ist keine Zahl."
            End If
        End If

        Return message
    End Function

    Public Overrides ReadOnly Property VbTypeName() As String
        Get
            Return "Double"
        End Get
    End Property

    Public Overrides ReadOnly Property DataType() As System.Type
        Get
            Dim dummy As Double
            Return dummy.GetType
        End Get
    End Property

    Public Overrides ReadOnly Property SqlServerTypeName() As String
        Get
            Return "FLOAT"
        End Get
    End Property

    Public Overrides Function CreateSqlServerParameter() As System.Data.SqlClient.SqlParameter
        Return New SqlParameter(Me.Name, SqlDbType.Float)
    End Function

End Class
End Namespace
