' Offers a Boolean search option that, when ticked, restricts a find to rows whose field holds a
' fixed value chosen when the supplement is built.
Option Explicit On 
Option Strict On

Imports MiraRex.ApplicationCreator.SearchCriteriaTypes

Namespace FindViewSupplementTypes
Public Class FieldMustHaveValue
  Inherits FindViewSupplementBase

  Private myField As Field
  Private myValue As Object
  Public Sub New(ByVal name As String, ByVal friendlyName As String, ByVal defaultValue As Boolean, ByVal field As Field, ByVal value As Object)
    MyBase.New(name, New FieldTypes.BooleanField(name, defaultValue) With {.FriendlyName = friendlyName})
    If field Is Nothing Then Throw New ArgumentNullException("field")
    ' Nothing is stored as DBNull.Value and validated by the field like any other value, so a bad
    ' value fails at construction rather than at search time.
    If value Is Nothing Then value = DBNull.Value
    Dim errorMessage As String = field.GetValueErrorMessage(value)
    If errorMessage.Length > 0 Then Throw New ArgumentException("Invalid value: " & errorMessage, "value")
    myField = field
    myValue = value
  End Sub

  Public Overrides Function CreateCriteria(ByVal enteredValue As Object, ByVal parameterName As String) As SupplementalSearchCriteria
    ' The parameter name is validated before the entered value is looked at, so a bad name throws
    ' even when the option is unticked.
    If String.IsNullOrEmpty(parameterName) Then Throw New ArgumentNullException("parameterName")
    If Not parameterName.StartsWith("@") Then Throw New ArgumentException("parameterName must start with an @ sign.", "parameterName")

    If True.Equals(enteredValue) Then
      Return New SupplementalSearchCriteria(Me, parameterName, New NumberedViewFieldSearchCriteria(myField, myValue) With {.ParameterName = parameterName}, myValue)
    Else
      Return Nothing
    End If
  End Function
End Class
End Namespace
