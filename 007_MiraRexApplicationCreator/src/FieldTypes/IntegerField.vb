' Holds a 32-bit integer column with an inclusive range and an optional default, both kept in
' inherited untyped slots. SetRange is the only writer of the range: both constructors and the two
' bound properties call it, and it drops a default that falls outside the new range. The range
' also picks the narrowest SQL Server type, and CreateSqlServerParameter repeats the same
' thresholds. Validation checks the base message first, then the value's type, then the range.
Imports System.Data
Imports System.Data.SqlClient

Namespace FieldTypes
Public Class IntegerField

    Inherits NumericField

    Public Sub SetRange(ByVal minValue As Integer, ByVal maxValue As Integer)
        ' Equal bounds are allowed, so SetRange(7, 7) makes a single-value field.
        If minValue > maxValue Then Throw New ArgumentException("minValue darf nicht größer als maxValue sein.")

        Me.MinObject = minValue
        Me.MaxObject = maxValue

        ' A default that falls outside the new range is removed. For example, a default of 50 is
        ' dropped by SetRange(1, 31). In the constructors no default exists yet at this point.
        If Me.HasDefault AndAlso (Me.DefaultValue < minValue Or Me.DefaultValue > maxValue) Then Me.RemoveDefaultValue()
    End Sub

    Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal minValue As Integer, ByVal maxValue As Integer)
        MyBase.New(name, isNullable)
        Me.SetRange(minValue, maxValue)
    End Sub

    Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal minValue As Integer, ByVal maxValue As Integer, ByVal defaultValue As Integer)
        MyBase.New(name, isNullable)
        Me.SetRange(minValue, maxValue)
        Me.DefaultValue = defaultValue
    End Sub

    Public Property MinValue() As Integer
        Get
            Return DirectCast(Me.MinObject, Integer)
        End Get
        Set(ByVal value As Integer)
            Me.SetRange(value, Me.MaxValue)
        End Set
    End Property

    Public Property MaxValue() As Integer
        Get
            Return DirectCast(Me.MaxObject, Integer)
        End Get
        Set(ByVal value As Integer)
            Me.SetRange(Me.MinValue, value)
        End Set
    End Property

    Public Property DefaultValue() As Integer
        Get
            If Me.UntypedDefaultValue Is Nothing Then
                ' Integer.MinValue is returned when no default is stored.
                Return Integer.MinValue
            Else
                Return CInt(Me.UntypedDefaultValue)
            End If
        End Get
        Set(ByVal value As Integer)
            Me.UntypedDefaultValue = value
        End Set
    End Property

    Public Overrides Function GetValueErrorMessage(ByVal value As Object) As String
        Dim message As String = MyBase.GetValueErrorMessage(value)

        If message.Length = 0 And Not Convert.IsDBNull(value) Then
            ' Decimal values are accepted. CInt rounds them to the nearest integer with ties to
            ' even, so 2.5 is checked as 2 and 3.5 as 4. A Decimal beyond Integer range overflows
            ' and yields the range message instead of throwing.
            If TypeOf value Is Integer OrElse TypeOf value Is Short OrElse TypeOf value Is Byte OrElse TypeOf value Is Decimal Then
                Try
                    Dim intValue As Integer = CInt(value)
                    If intValue < Me.MinValue Or intValue > Me.MaxValue Then Return Me.RangeErrorMessage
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
            Return "Integer"
        End Get
    End Property

    Public Overrides ReadOnly Property DataType() As System.Type
        Get
            Dim dummy As Integer
            Return dummy.GetType
        End Get
    End Property

    Public Overrides ReadOnly Property SqlServerTypeName() As String
        Get
            ' The narrowest type that covers the range is chosen. For example, 1..31 gives
            ' TINYINT, 0..999 gives SMALLINT and 1..Integer.MaxValue gives INTEGER. Any negative
            ' minimum rules out TINYINT.
            If Me.MinValue >= 0 And Me.MaxValue <= 255 Then
                Return "TINYINT"
            ElseIf Me.MinValue >= -32768 And Me.MaxValue <= 32767 Then
                Return "SMALLINT"
            Else
                Return "INTEGER"
            End If
        End Get
    End Property

    Public Overrides Function CreateSqlServerParameter() As System.Data.SqlClient.SqlParameter
        ' Uses the same thresholds as SqlServerTypeName, so the parameter's type matches the
        ' generated column type.
        If Me.MinValue >= 0 And Me.MaxValue <= 255 Then Return New SqlParameter(Me.Name, SqlDbType.TinyInt)
        If Me.MinValue >= -32768 And Me.MaxValue <= 32767 Then Return New SqlParameter(Me.Name, SqlDbType.SmallInt)
        Return New SqlParameter(Me.Name, SqlDbType.Int)
    End Function

End Class
End Namespace
