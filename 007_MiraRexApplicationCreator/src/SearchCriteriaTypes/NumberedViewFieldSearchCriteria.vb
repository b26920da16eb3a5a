Imports MiraRex.ApplicationCreator.SQLServer

Namespace SearchCriteriaTypes
Public Class NumberedViewFieldSearchCriteria
    Inherits ViewFieldSearchCriteriaBase

#Region "Construction"

    Private Sub SetNumber(ByVal parameterNumber As Integer)
        ' A negative value throws before anything is assigned, so both the stored number and the
        ' parameter name keep their previous values.
        If parameterNumber < 0 Then
            Throw New ArgumentOutOfRangeException("parameterNumber", "parameterNumber must not be negative.")
        End If
        myParameterNumber = parameterNumber
        ' The name is built from the stored number, so setting 3 gives "@P3" and 12 gives "@P12";
        ' this replaces the base name of "@" plus the view field name, and setting the same number
        ' again yields the same name.
        MyBase.ParameterName = "@P" & myParameterNumber.ToString
    End Sub

    ''' <summary>
    ''' These constructors look the table up in the global
    ''' DefaultObjects.ApplicationDescription.Database, so that must be filled before use.
    ''' </summary>
    Private Shared Function GetFindViewField(ByVal tableName As String, ByVal fieldName As String) As ApplicationCreator.ViewField
        ' The Field passed to FindViewField comes from this table's own Fields collection, so it
        ' belongs to the same table whose find view is searched.
        Dim t As ApplicationCreator.Table = DefaultObjects.ApplicationDescription.Database.Tables(tableName)
        Return t.FindView.FindViewField(t.Fields(fieldName))
    End Function

    ''' <summary>
    ''' This overload and the next take the view field and comparison as given; they differ only in
    ''' a fixed constant versus an IConstantGetter, which is handed to the base unchanged.
    ''' </summary>
    Public Sub New(ByVal viewField As ApplicationCreator.ViewField, ByVal comparison As ApplicationCreator.ComparisonType, ByVal constant As Object)
        MyBase.New(viewField, comparison, constant)
    End Sub

    Public Sub New(ByVal viewField As ApplicationCreator.ViewField, ByVal comparison As ApplicationCreator.ComparisonType, ByVal constantGetter As IConstantGetter)
        MyBase.New(viewField, comparison, constantGetter)
    End Sub

    Public Sub New(ByVal findViewField As ApplicationCreator.Field, ByVal constant As Object)
        ' This uses FindViewField on the field's parent table's find view. It does not use the
        ' filter-then-display lookup of SearchCriteriaCollection.Add.
        MyBase.New(findViewField.Parent.FindView.FindViewField(findViewField), ApplicationCreator.ComparisonType.Equals, constant)
    End Sub

    ''' <summary>
    ''' Like the previous overload, this resolves the view field through the parent table's find
    ''' view and fixes the comparison to Equals, but it hands the base an IConstantGetter instead of
    ''' a fixed value.
    ''' </summary>
    Public Sub New(ByVal findViewField As ApplicationCreator.Field, ByVal constantGetter As IConstantGetter)
        MyBase.New(findViewField.Parent.FindView.FindViewField(findViewField), ApplicationCreator.ComparisonType.Equals, constantGetter)
    End Sub

    ''' <summary>
    ''' For the same table and field, the string overloads reach the same find view field as the
    ''' Field overloads, but by name through the global database.
    ''' </summary>
    Public Sub New(ByVal tableName As String, ByVal findFieldName As String, ByVal constant As Object)
        MyBase.New(GetFindViewField(tableName, findFieldName), ApplicationCreator.ComparisonType.Equals, constant)
    End Sub

    Public Sub New(ByVal tableName As String, ByVal findFieldName As String, ByVal constantGetter As IConstantGetter)
        MyBase.New(GetFindViewField(tableName, findFieldName), ApplicationCreator.ComparisonType.Equals, constantGetter)
    End Sub

    ''' <summary>
    ''' Resolves the view field like the Field overloads above, but uses the caller's comparison
    ''' instead of Equals.
    ''' </summary>
    Public Sub New(ByVal findViewField As ApplicationCreator.Field, ByVal comparison As ApplicationCreator.ComparisonType, ByVal constant As Object)
        MyBase.New(findViewField.Parent.FindView.FindViewField(findViewField), comparison, constant)
    End Sub

    Public Sub New(ByVal findViewField As ApplicationCreator.Field, ByVal comparison As ApplicationCreator.ComparisonType, ByVal constantGetter As IConstantGetter)
        MyBase.New(findViewField.Parent.FindView.FindViewField(findViewField), comparison, constantGetter)
    End Sub

    Public Sub New(ByVal tableName As String, ByVal findFieldName As String, ByVal comparison As ApplicationCreator.ComparisonType, ByVal constant As Object)
        MyBase.New(GetFindViewField(tableName, findFieldName), comparison, constant)
    End Sub

    Public Sub New(ByVal tableName As String, ByVal findFieldName As String, ByVal comparison As ApplicationCreator.ComparisonType, ByVal constantGetter As IConstantGetter)
        MyBase.New(GetFindViewField(tableName, findFieldName), comparison, constantGetter)
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' ParameterNumber reads 0 before it is set, while the parameter is still named "@" plus the
    ''' view field name. Only setting the number renames it.
    ''' </summary>
    Private myParameterNumber As Integer
    Public Property ParameterNumber() As Integer
        Get
            Return myParameterNumber
        End Get
        Set(value As Integer)
            ' Routing through SetNumber keeps the range check and the rename together, so the
            ' number and the parameter name cannot get out of step.
            SetNumber(value)
        End Set
    End Property

#End Region


End Class
End Namespace
