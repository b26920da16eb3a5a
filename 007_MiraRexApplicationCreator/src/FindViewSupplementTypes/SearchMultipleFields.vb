' Searches several fields of one table for a single entered value and matches a row when any of
' them meets the comparison. Each constructor checks that every target exists, has the template's
' data type and belongs to the same table. The Field overload first resolves each field to its
' display field in the table's FindView. CreateCriteria builds one field criteria per target, all
' sharing the same comparison and parameter, and combines them with OR.
Option Explicit On
Option Strict On

Namespace FindViewSupplementTypes

  Public Class SearchMultipleFields
    Inherits FindViewSupplementBase

    Public Sub New(ByVal template As Field, ByVal comparison As ComparisonType, ByVal parameterName As String, ByVal ParamArray targetFields() As ViewField)
      MyBase.New(parameterName, template)
      ' Because of this check, the list of target fields is never empty, and CreateCriteria can
      ' rely on index 0.
      If targetFields Is Nothing OrElse targetFields.Length = 0 Then Throw New ArgumentNullException("targetFields")
      For Each targetField As ViewField In targetFields
        If targetField Is Nothing Then Throw New ArgumentException("targetFields must not contain Nothing.")
        ' Data types are compared by the text of their type names, so two fields match only when
        ' their DataType reports the same type name.
        If targetField.Field.DataType.ToString <> template.DataType.ToString Then Throw New ArgumentException("targetFields must refer to same FieldType as templateField.")
      Next
      ' The first field's table is the reference; every field, the first included, must have that
      ' same table object as its parent.
      Dim table As Table = targetFields(0).Field.Parent
      For Each currField As ViewField In targetFields
        If currField.Field.Parent IsNot table Then Throw New ArgumentException("All targetFields must refer to same table.")
        myTargetFields.Add(currField)
      Next

      myComparison = comparison
    End Sub

    Public Sub New(ByVal template As Field, ByVal comparison As ComparisonType, ByVal parameterName As String, ByVal ParamArray targetFields() As Field)
      MyBase.New(parameterName, template)
      If targetFields Is Nothing OrElse targetFields.Length = 0 Then Throw New ArgumentNullException("targetFields")
      For Each targetField As Field In targetFields
        If targetField Is Nothing Then Throw New ArgumentException("targetFields must not contain Nothing.")
        If targetField.DataType.ToString <> template.DataType.ToString Then Throw New ArgumentException("targetFields must refer to same FieldType as templateField.")
      Next
      Dim table As Table = targetFields(0).Parent
      For Each currField As Field In targetFields
        If currField.Parent IsNot table Then Throw New ArgumentException("All targetFields must refer to same table.")
        ' Plain fields are turned into the view fields of their table's FindView, so both
        ' constructors end up storing ViewField objects.
        myTargetFields.Add(table.FindView.FindDisplayField(currField))
      Next

      myComparison = comparison
    End Sub

#Region "Providing SearchCriteria"

    Public Overrides Function CreateCriteria(ByVal enteredValue As Object, ByVal parameterName As String) As SearchCriteriaTypes.SupplementalSearchCriteria
      If enteredValue Is Nothing OrElse Convert.IsDBNull(enteredValue) Then Return Nothing
      If String.IsNullOrEmpty(parameterName) Then Throw New ArgumentNullException("parameterName")
      If Not parameterName.StartsWith("@") Then Throw New ArgumentException("parameterName must start with an @ sign.", "parameterName")

      ' Jetzt aber...
      Dim searchCriterium As New List(Of SearchCriteriaTypes.ViewFieldSearchCriteriaBase)
      For Each targetField As ViewField In myTargetFields
        Dim fieldSearchCriterium As New SearchCriteriaTypes.ViewFieldSearchCriteriaBase(targetField, myComparison, enteredValue, parameterName)
        ' LIKE comparisons get a trailing wildcard and wildcard replacement, so an entry such as
        ' "Mei" also matches "Meier".
        fieldSearchCriterium.UseReplaceWildcardExpressionForLike = True
        fieldSearchCriterium.AppendWildcardForLike = True
        searchCriterium.Add(fieldSearchCriterium)
      Next
      ' Every criteria was built from the same enteredValue, so the first one's Constant stands
      ' for all of them when the supplemental criteria is created.
      Dim value As Object = searchCriterium(0).Constant
      Return New SearchCriteriaTypes.SupplementalSearchCriteria(Me, parameterName, New SearchCriteriaTypes.OrSearchCriteria(searchCriterium.ToArray), value)
    End Function

    Private myComparison As ComparisonType
    Private myTargetFields As New List(Of ViewField)

#End Region ' Providing SearchCriteria

  End Class

End Namespace
