' Base for criteria that bind a value to a named SQL parameter. It validates the name and holds
' either a fixed constant or an IConstantGetter that supplies the value whenever Constant is read.
' Subclasses build the matching SqlParameter through CreateSqlParameter.
Imports System.Data.SqlClient

Namespace SearchCriteriaTypes
Public MustInherit Class ParameterizedSearchCriteriaBase
    Inherits SearchCriteriaBase

    Private myParameterName As String
    Private myConstant As Object
    Private myConstantGetter As IConstantGetter

    Private Sub SetName(ByVal parameterName As String)
        ' Examples: "@Id" passes, "@" fails the length check and "Id" fails the prefix check,
        ' while Nothing or "" raise ArgumentNullException.
        If String.IsNullOrEmpty(parameterName) Then
            Throw New ArgumentNullException("parameterName")
        ElseIf Not parameterName.StartsWith("@") Or parameterName.Length < 2 Then
            Throw New ArgumentException("parameterName must start with an @ sign and have at least 1 character following.", "parameterName")
        End If
        myParameterName = parameterName
    End Sub

    Protected Sub New(ByVal parameterName As String, ByVal constant As Object)
        SetName(parameterName)
        ' Nothing is stored as DBNull.Value, which ViewFieldSearchCriteriaBase's Convert.IsDBNull
        ' test turns into IS NULL or IS NOT NULL.
        If constant Is Nothing Then
            myConstant = DBNull.Value
        Else
            myConstant = constant
        End If
    End Sub

    Protected Sub New(ByVal parameterName As String, ByVal constantGetter As IConstantGetter)
        SetName(parameterName)
        If constantGetter Is Nothing Then
            Throw New ArgumentNullException("constantGetter")
        End If
        ' DBNull is only a placeholder here, because while a getter is set, Constant returns the
        ' getter's value instead.
        myConstant = DBNull.Value
        myConstantGetter = constantGetter
    End Sub

    Public MustOverride Function CreateSqlParameter() As SqlClient.SqlParameter

    Public Property ParameterName() As String
        Get
            Return myParameterName
        End Get
        Set(value As String)
            SetName(value)
        End Set
    End Property

    Public Property Constant() As Object
        Get
            ' The getter wins whenever it is present, so values stored through the protected
            ' setter stay hidden until ConstantGetter is set to Nothing.
            If myConstantGetter Is Nothing Then
                Return myConstant
            Else
                Return myConstantGetter.GetValue
            End If
        End Get
        Protected Set(value As Object)
            If value Is Nothing Then
                myConstant = DBNull.Value
            Else
                myConstant = value
            End If
        End Set
    End Property

    Public Property ConstantGetter() As IConstantGetter
        Get
            Return myConstantGetter
        End Get
        Set(value As IConstantGetter)
            myConstantGetter = value
        End Set
    End Property
End Class
End Namespace
