' Base for supplements that keep rows of the main table whose key is found by a SELECT statement
' that a subclass builds from the entered value. CreateCriteria first asks for the statement with
' parameters rather than literals, only to find out whether any filter applies. If one does, the
' criteria receives a lambda that builds the statement again for whatever style later renders it.
Option Explicit On
Option Strict On

Namespace FindViewSupplementTypes

  Public MustInherit Class RowIsInQueryBase
    Inherits FindViewSupplementBase

    Protected Sub New(ByVal name As String, ByVal mainTable As Table, ByVal template As Field)
      MyBase.New(name, template)
      If mainTable Is Nothing Then Throw New ArgumentNullException("table")
      myMainTable = mainTable
    End Sub

#Region "Providing SearchCriteria"

    Public Overrides Function CreateCriteria(ByVal enteredValue As Object, ByVal parameterName As String) As SearchCriteriaTypes.SupplementalSearchCriteria
      ' A missing or DBNull entry means the user gave no value, so no criteria is produced rather
      ' than an error.
      If enteredValue Is Nothing OrElse Convert.IsDBNull(enteredValue) Then Return Nothing
      If String.IsNullOrEmpty(parameterName) Then Throw New ArgumentNullException("parameterName")
      If Not parameterName.StartsWith("@") Then Throw New ArgumentException("parameterName must start with an @ sign.", "parameterName")

      Dim selectStatement As String = Me.GetSelectStatement(enteredValue, parameterName, False)
      If String.IsNullOrEmpty(selectStatement) Then
        Return Nothing
      Else
        ' The lambda captures enteredValue and parameterName, so each rendering rebuilds the
        ' SELECT with the style's UseLiteralValues setting instead of reusing the statement built
        ' above.
        Return New SearchCriteriaTypes.SupplementalSearchCriteria(Me, parameterName, New SearchCriteriaTypes.RowIsInQueryCriteria(myMainTable, Function(style As SqlServer.SqlServerCriteriaStatementStyle) Me.GetSelectStatement(enteredValue, parameterName, style.UseLiteralValues), parameterName), enteredValue)
      End If
    End Function

    ''' <summary>
    ''' Subclasses return Nothing or an empty string when the entered value should not restrict the
    ''' search; CreateCriteria then returns Nothing.
    ''' </summary>
    Protected MustOverride Function GetSelectStatement(ByVal enteredValue As Object, ByVal parameterName As String, ByVal useLiteralValues As Boolean) As String

    Private myMainTable As Table
    Public ReadOnly Property MainTable() As Table
      Get
        Return myMainTable
      End Get
    End Property

#End Region ' Providing SearchCriteria

  End Class

End Namespace
