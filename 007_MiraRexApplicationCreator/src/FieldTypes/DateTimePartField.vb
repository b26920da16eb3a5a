' Serves as the base for integer fields that hold a single component of a date or time. The
' constructors pass name, nullability, range and an optional default straight to IntegerField.
' These fields allow minimum and maximum computations but report no support for statistical ones.
Option Strict On 

Namespace FieldTypes
Public MustInherit Class DateTimePartField

    Inherits IntegerField

    Protected Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal minValue As Integer, ByVal maxValue As Integer)
        MyBase.New(name, isNullable, minValue, maxValue)
    End Sub

    Protected Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal minValue As Integer, ByVal maxValue As Integer, ByVal defaultValue As Integer)
        MyBase.New(name, isNullable, minValue, maxValue, defaultValue)
    End Sub

    Public Overrides ReadOnly Property SupportsStatisticalComputations() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property SupportsMinMaxComputations() As Boolean
        Get
            Return True
        End Get
    End Property

End Class
End Namespace
