' Offers a Boolean search option that, when ticked, restricts a find to rows whose given field is
' null, or not null, through a SQL subquery over the table's find view.
Option Explicit On 
Option Strict On

Imports MiraRex.ApplicationCreator.SearchCriteriaTypes

Namespace FindViewSupplementTypes
Public Class FieldIsNull
  Inherits FindViewSupplementBase

  Private myField As Field
  Private myTrueFindsNull As Boolean
  ''' <summary>
  ''' The template is a BooleanField carrying the supplement's name, default and friendly name. The
  ''' field must already belong to a table, because the SQL is built from its Parent's find view,
  ''' and an empty friendlyName is refused too.
  ''' </summary>
  Public Sub New(ByVal field As Field, ByVal defaultValue As Boolean, ByVal trueFindsNull As Boolean, ByVal name As String, ByVal friendlyName As String)
    MyBase.New(name, New FieldTypes.BooleanField(name, defaultValue) With {.FriendlyName = friendlyName})
    If field Is Nothing Then Throw New ArgumentNullException("field")
    If field.Parent Is Nothing Then Throw New ArgumentException("field must belong to a table.", "field")
    If String.IsNullOrEmpty(friendlyName) Then Throw New ArgumentNullException("friendlyName")
    Me.FriendlyName = friendlyName
    myField = field
    myTrueFindsNull = trueFindsNull
  End Sub

  Public Overrides Function CreateCriteria(ByVal enteredValue As Object, ByVal parameterName As String) As SupplementalSearchCriteria
    ' Only a boxed True yields a criteria.
    If True.Equals(enteredValue) Then
      Return New IsNullCriteria(Me, myField, myTrueFindsNull, parameterName)
    Else
      Return Nothing
    End If
  End Function

  Private Class IsNullCriteria
    Inherits SupplementalSearchCriteria

    Public Sub New(ByVal parentSupplement As FindViewSupplementBase, ByVal field As Field, ByVal trueFindsNull As Boolean, ByVal parameterName As String)
      ' The SQL comes from a lambda, so find-view column names are looked up only when the
      ' statement is generated, and the style argument is ignored. The ID column is the primary
      ' key's display field; with trueFindsNull False the filter reads IS NOT NULL.
      MyBase.New(parentSupplement, parameterName, New RowIsInQueryCriteria(field.Parent, _
        Function(style As SqlServer.SqlServerCriteriaStatementStyle) String.Format("SELECT {0} AS ID FROM {1} WHERE {2} IS{3} NULL", _
                                            field.Parent.FindView.FindDisplayField(field.Parent.PrimaryKeyField).Name, _
                                            SqlServer.SqlScriptCreator.GetFindViewName(field.Parent.FindView), _
                                            field.Parent.FindView.FindDisplayField(field).Name, _
                                            IIf(trueFindsNull, String.Empty, " NOT")), parameterName), DBNull.Value)
    End Sub
  End Class
End Class
End Namespace
