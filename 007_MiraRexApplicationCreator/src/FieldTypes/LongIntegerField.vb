' Holds a 64-bit integer column with an inclusive range and an optional default, both stored in
' inherited untyped slots. SetRange is the only writer of the range: both constructors and the
' bound properties go through it, and it drops a default outside the new range. The range picks
' one of four SQL Server column types. Validation runs the base check first, then checks the
' value's type and range.
Imports System.Data
Imports System.Data.SqlClient

Namespace FieldTypes
Public Class LongIntegerField

    Inherits NumericField

    Public Sub SetRange(ByVal minValue As Long, ByVal maxValue As Long)
        ' Equal bounds are allowed; only a minimum above the maximum throws.
        If minValue > maxValue Then Throw New ArgumentException("minValue darf nicht größer als maxValue sein.")

        Me.MinObject = minValue
        Me.MaxObject = maxValue

        If Me.HasDefault AndAlso (Me.DefaultValue < minValue Or Me.DefaultValue > maxValue) Then Me.RemoveDefaultValue()
    End Sub

    Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal minValue As Long, ByVal maxValue As Long)
        MyBase.New(name, isNullable)
        Me.SetRange(minValue, maxValue)
    End Sub

    Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal minValue As Long, ByVal maxValue As Long, ByVal defaultValue As Long)
        MyBase.New(name, isNullable)
        Me.SetRange(minValue, maxValue)
        ' The default is set after the range, so SetRange cannot prune it.
        Me.DefaultValue = defaultValue
    End Sub

    Public Property MinValue() As Long
        Get
            Return DirectCast(Me.MinObject, Long)
        End Get
        Set(ByVal value As Long)
            Me.SetRange(value, Me.MaxValue)
        End Set
    End Property

    Public Property MaxValue() As Long
        Get
            Return DirectCast(Me.MaxObject, Long)
        End Get
        Set(ByVal value As Long)
            Me.SetRange(Me.MinValue, value)
        End Set
    End Property

    Public Property DefaultValue() As Long
        Get
            If Me.UntypedDefaultValue Is Nothing Then
                ' Long.MinValue is returned when no default is stored.
                Return Long.MinValue
            Else
                Return CLng(Me.UntypedDefaultValue)
            End If
        End Get
        Set(ByVal value As Long)
            Me.UntypedDefaultValue = value
        End Set
    End Property

    Public Overrides Function GetValueErrorMessage(ByVal value As Object) As String
        Dim message As String = MyBase.GetValueErrorMessage(value)

        If message.Length = 0 And Not Convert.IsDBNull(value) Then
            ' Long, the narrower integer types and Decimal are accepted. CLng rounds a Decimal
            ' half to even, so 2.5 is checked as 2. A Decimal beyond Long range overflows and
            ' returns the range message.
            If TypeOf value Is Long OrElse TypeOf value Is Integer OrElse TypeOf value Is Short OrElse TypeOf value Is Byte OrElse TypeOf value Is Decimal Then
                Try
                    Dim longValue As Long = CLng(value)
                    If longValue < Me.MinValue Or longValue > Me.MaxValue Then Return Me.RangeErrorMessage
                Catch ex As InvalidCastException
                    Return Me.RangeErrorMessage
                Catch ex As OverflowException
                    Return Me.RangeErrorMessage
                End Try
            Else
                Return "Das Feld " & Me.FriendlyName & " ist keine ganze Zahl."
            End If
        End If

        Return message
    End Function

    Public Overrides ReadOnly Property VbTypeName() As String
        Get
            Return "Long"
        End Get
    End Property

    Public Overrides ReadOnly Property DataType() As System.Type
        Get
            Dim dummy As Long
            Return dummy.GetType
        End Get
    End Property

    Public Overrides ReadOnly Property SqlServerTypeName() As String
        Get
            ' Four tiers are tried from narrowest to widest. For example, 0..100000 gives INTEGER
            ' and 0..Long.MaxValue gives BIGINT.
            If Me.MinValue >= 0 And Me.MaxValue <= 255 Then
                Return "TINYINT"
            ElseIf Me.MinValue >= -32768 And Me.MaxValue <= 32767 Then
                Return "SMALLINT"
            ElseIf Me.MinValue >= -2147483648 And Me.MaxValue <= 2147483647 Then
                Return "INTEGER"
            Else
                Return "BIGINT"
            End If
        End Get
    End Property

    Public Overrides Function CreateSqlServerParameter() As System.Data.SqlClient.SqlParameter
        ' The parameter is BigInt whatever column type SqlServerTypeName chose.
        Return New SqlParameter(Me.Name, SqlDbType.BigInt)
    End Function

End Class
End Namespace
