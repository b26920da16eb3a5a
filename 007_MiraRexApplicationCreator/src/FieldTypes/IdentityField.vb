' Describes an integer key that the database numbers itself. The range 1 to Integer.MaxValue and
' non-nullability make the inherited SQL type INTEGER. The field reports its value as
' server-determined and accepts any value in validation. It emits no check constraint and appends
' IDENTITY(1, 1) to the column script, so numbering starts at 1 and steps by 1.
Imports System.ComponentModel
Imports System.Data.SqlClient

Namespace FieldTypes
Public Class IdentityField

    Inherits IntegerField

    Public Sub New(ByVal name As String)
        MyBase.New(name, False, 1, Integer.MaxValue)
    End Sub

    Public Overrides ReadOnly Property IsServerDetermined() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides Function GetValueErrorMessage(ByVal value As Object) As String
        Return String.Empty
    End Function

    Public Overrides Sub AddSqlServerCheckExpression(ByVal conditionBuilder As ConditionBuilder, ByVal serverFieldName As String)
        ' Prevent irrelevant check constraint on identity fields
    End Sub

    Public Overrides Function GetSqlServerFieldScript(ByVal fieldNameFillLength As Integer) As String
        Return MyBase.GetSqlServerFieldScript(fieldNameFillLength) & " IDENTITY(1, 1)"
    End Function

    Public Overrides ReadOnly Property SupportsStatisticalComputations() As Boolean
        Get
            Return False
        End Get
    End Property

End Class
End Namespace
