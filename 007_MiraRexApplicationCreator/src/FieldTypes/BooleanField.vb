' Represents a yes/no column. Its default is stored as a boxed Boolean in the inherited untyped
' slot, and its values are rendered three ways: as Visual Basic literals, as SQL Server BIT
' literals and as German display text. The typed DefaultValue property is the only place this
' class writes that slot. It reads back False when nothing is stored. Every formatter deals with
' Nothing and DBNull first, so only a real value reaches DirectCast or Convert.
Imports System.ComponentModel
Imports System.Data
Imports System.Data.SqlClient

Namespace FieldTypes
Public Class BooleanField

    Inherits DefaultableField

    Public Sub New(ByVal name As String)
        ' The base constructor gets False as its second argument here and in the other overload.
        ' The default is assigned afterwards, so a new field always has a stored default.
        MyBase.New(name, False)
        Me.DefaultValue = False
    End Sub

    Public Sub New(ByVal name As String, ByVal defaultValue As Boolean)
        MyBase.New(name, False)
        Me.DefaultValue = defaultValue
    End Sub

    Public Property DefaultValue() As Boolean
        Get
            If Me.UntypedDefaultValue Is Nothing Then
                Return False
            Else
                Return CBool(Me.UntypedDefaultValue)
            End If
        End Get
        Set(ByVal value As Boolean)
            Me.UntypedDefaultValue = value
        End Set
    End Property

    Public Overrides ReadOnly Property IsIndexable() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property VbTypeName() As String
        Get
            Return "Boolean"
        End Get
    End Property

    Public Overrides Function FormatValueForVb(ByVal value As Object) As String
        ' Nothing or DBNull gives no literal at all. Any other value must be a boxed Boolean, or
        ' DirectCast throws.
        If (value Is Nothing) OrElse Convert.IsDBNull(value) Then
            Return String.Empty
        ElseIf DirectCast(value, Boolean) Then
            Return "True"
        Else
            Return "False"
        End If
    End Function

    Public Overrides Function FormatValueForSqlServer(ByVal value As Object) As String
        If (value Is Nothing) OrElse Convert.IsDBNull(value) Then
            ' A missing value becomes SQL NULL, and a present one becomes the BIT literal 1 or 0.
            Return "NULL"
        Else
            If DirectCast(value, Boolean) Then
                Return "1"
            Else
                Return "0"
            End If
        End If
    End Function

    Public Overrides Function FormatValue(ByVal transaction As IDbTransaction, ByVal ignoreArbitraryRestrictions As Boolean, ByVal value As Object) As String
        Const InputRequested As Boolean = True

        If (value Is Nothing) OrElse Convert.IsDBNull(value) Then
            Return String.Empty
        Else
            ' Convert.ToBoolean also accepts strings such as "True" and nonzero numbers, so a
            ' value of 5 is shown as "ja".
            Dim b As Boolean = Convert.ToBoolean(value)
            If Not b Then
                Return "nein"
            ElseIf b = InputRequested Then
                Return "ja"
            Else
                Return String.Empty
            End If
        End If
    End Function

    Public Overrides ReadOnly Property DataType() As System.Type
        Get
            Dim dummy As Boolean
            Return dummy.GetType
        End Get
    End Property

    Public Overrides ReadOnly Property SqlServerTypeName() As String
        Get
            Return "BIT"
        End Get
    End Property

    Public Overrides Function CreateSqlServerParameter() As System.Data.SqlClient.SqlParameter
        Return New SqlParameter(Me.Name, SqlDbType.Bit)
    End Function

    Protected Overrides ReadOnly Property DataGateNullValueCode() As String
        Get
            Return Boolean.FalseString
        End Get
    End Property

End Class
End Namespace
