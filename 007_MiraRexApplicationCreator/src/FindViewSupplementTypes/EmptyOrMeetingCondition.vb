Option Explicit On
Option Strict On

Namespace FindViewSupplementTypes

  ''' <summary>
  ''' Matches rows whose field meets the comparison with the entered value, or, for a nullable
  ''' field, whose field is empty.
  ''' </summary>
  Public Class EmptyOrMeetingCondition(Of TField As RangeValidatingField, TData)
    Inherits FindViewSupplementBase

#Region "Construction"

    Private Sub NewInternal(ByVal target As TField, ByVal comparison As ComparisonType, ByVal parameterName As String)
      If String.IsNullOrEmpty(parameterName) Then Throw New ArgumentNullException("parameterName")
      ' TData must be exactly the field's data type; a base or derived type is rejected.
      If Not GetType(TData) Is target.DataType Then Throw New ArgumentException("The target field must have TData as its data type.")
      ' The target must be shown in its table's FindView, because the criteria are built on that
      ' display field.
      myViewField = target.Parent.FindView.FindDisplayField(target)
      If myViewField Is Nothing Then
        Throw New ArgumentException("target must be a field in its parent table's FindView.", "target")
      Else
        myComparison = comparison
      End If
    End Sub

    Public Sub New(ByVal target As TField, ByVal comparison As ComparisonType, ByVal parameterName As String)
      ' The template is a nullable clone named after the parameter, so the search input may be
      ' left empty.
      MyBase.New(parameterName, CloneField(target, parameterName))
      NewInternal(target, comparison, parameterName)
    End Sub

    Public Sub New(ByVal target As TField, ByVal comparison As ComparisonType, ByVal parameterName As String, ByVal defaultValue As TData)
      ' This clone is not renamed here; Check later sets its name to the supplement's.
      MyBase.New(parameterName, target.Clone(True))
      NewInternal(target, comparison, parameterName)
      ' The default goes on the template, and only after the checks in NewInternal have passed.
      CType(Me.Template, TField).UntypedDefaultValue = defaultValue
    End Sub

#End Region ' Construction

#Region "Construction details"

    ''' <summary>
    ''' Creates a criteria for a field. If the <paramref name="viewField"/> <see cref="Field">.Field</see> <see cref="Field.IsNullable"/>,
    ''' the resulting criteria also allows for an empty field.
    ''' </summary>
    ''' <param name="viewField">The view field to be queried.</param>
    ''' <param name="comparison">The comparison that specifies which type of criteria to be created.</param>
    ''' <param name="enteredValue">The value entered by the user.</param>
    ''' <param name="parameterName">The parameter name to be used (e.g. <c>"@Customer_Company"</c>).</param>
    ''' <returns>A suitable criteria.</returns>
    Protected Function CreateNestedCriteria(ByVal viewField As ViewField, ByVal comparison As ComparisonType, ByVal enteredValue As Object, ByVal parameterName As String) As SearchCriteriaBase
      If viewField Is Nothing Then Throw New ArgumentNullException("viewField")
      If String.IsNullOrEmpty(parameterName) Then Throw New ArgumentNullException("parameterName")
      If Not parameterName.StartsWith("@") Then Throw New ArgumentException("parameterName must start with an @ sign.", "parameterName")

      Dim vfCrit As SearchCriteriaBase = New SearchCriteriaTypes.ViewFieldSearchCriteriaBase(viewField, comparison, enteredValue, parameterName)
      ' LIKE comparisons get wildcard replacement and a trailing wildcard, as in
      ' SearchMultipleFields.
      DirectCast(vfCrit, SearchCriteriaTypes.ViewFieldSearchCriteriaBase).UseReplaceWildcardExpressionForLike = True
      DirectCast(vfCrit, SearchCriteriaTypes.ViewFieldSearchCriteriaBase).AppendWildcardForLike = True
      Dim result As SearchCriteriaBase
      ' An empty value in a nullable field always matches, so the criterion is ORed with an IS
      ' NULL test on the same field.
      If viewField.Field.IsNullable Then
        result = New SearchCriteriaTypes.OrSearchCriteria(New SearchCriteriaTypes.IsNullSearchCriteria(viewField, parameterName), vfCrit)
      Else
        result = vfCrit
      End If
      Return result
    End Function

    Private Shared Function CloneField(ByVal [field] As Field, ByVal name As String) As Field
      ' Clone(True) makes the template nullable whatever the original field's nullability.
      Dim result As Field = [field].Clone(True)
      result.Name = name
      Return result
    End Function

#End Region ' Construction details

#Region "Late-Binding criteria"

    Private myViewField As ViewField
    Protected ReadOnly Property ViewField() As ViewField
      Get
        Return myViewField
      End Get
    End Property

    Private myComparison As ComparisonType
    Protected Property Comparison() As ComparisonType
      Get
        Return myComparison
      End Get
      Set(ByVal value As ComparisonType)
        myComparison = value
      End Set
    End Property

#End Region ' Late-Binding criteria

#Region "Providing SearchCriteria"

    Public Overrides Function CreateCriteria(ByVal enteredValue As Object, ByVal parameterName As String) As SearchCriteriaTypes.SupplementalSearchCriteria
      ' No entered value means no criterion, not an error.
      If enteredValue Is Nothing OrElse Convert.IsDBNull(enteredValue) Then Return Nothing
      If String.IsNullOrEmpty(parameterName) Then Throw New ArgumentNullException("parameterName")
      If Not parameterName.StartsWith("@") Then Throw New ArgumentException("parameterName must start with an @ sign.", "parameterName")

      Return New SearchCriteriaTypes.SupplementalSearchCriteria(Me, parameterName, CreateNestedCriteria(myViewField, myComparison, enteredValue, parameterName), enteredValue)
    End Function

#End Region ' Providing SearchCriteria

  End Class

  ''' <summary>
  ''' Creates a <see cref="FindViewSupplementBase"/> for searching wether a <see cref="RangeValidatingField"/> is NULL or within a FROM..TO range.
  ''' </summary>
  ''' <typeparam name="TField">The type of the field to be queried.</typeparam>
  ''' <typeparam name="TData">The underlying data type of the field to be queried.</typeparam>
  ''' <remarks>
  ''' <para>Use this type for date range queries.</para>
  ''' </remarks>
  Public Class InFromToRange(Of TField As RangeValidatingField, TData)
    Inherits EmptyOrMeetingCondition(Of TField, TData)

#Region "Construction"

    Private Sub NewInternal(ByVal fromField As TField, ByVal fromValueIsInRange As Boolean, ByVal toField As TField, ByVal toValueIsInRange As Boolean)
      If fromField Is Nothing Then Throw New ArgumentNullException("fromField")
      ' The base constructor has already checked toField's data type and FindView entry. These
      ' checks repeat them for fromField.
      If fromField.Parent IsNot toField.Parent Then Throw New ArgumentException("fromField and toField must belong to the same table.")
      If Not GetType(TData) Is fromField.DataType Then Throw New ArgumentException("The fromField data type must be TData.")
      myFromViewField = fromField.Parent.FindView.FindDisplayField(fromField)
      If myFromViewField Is Nothing Then
        Throw New ArgumentException("fromField must be a field in its parent table's FindView.", "fromField")
      Else
        ' An in-range bound makes that side inclusive. The from side uses SmallerOrEqual instead
        ' of SmallerThan. The to side uses GreaterOrEqual instead of the GreaterThan passed to the
        ' base.
        If fromValueIsInRange Then myFromComparison = ComparisonType.SmallerOrEqual Else myFromComparison = ComparisonType.SmallerThan
        If toValueIsInRange Then Me.Comparison = ComparisonType.GreaterOrEqual ' Vorgabewert: ComparisonType.GreaterThan
      End If
    End Sub

    ''' <summary>
    ''' Creates a new range query.
    ''' </summary>
    ''' <param name="fromField">The field containing the lower limit. It must be in the same table as the <paramref name="toField"/>. Normally,
    '''   a clone of this field is added to the <b>TableFindView</b> as a find field.</param>
    ''' <param name="fromValueIsInRange">If this parameter is <c>True</c>, an empty field as the <paramref name="fromField"/>
    '''   is accepted and equality for the value of the <paramref name="fromField"/> is accepted.</param>
    ''' <param name="toField">The field containing the upper limit. It must be in the same table as the <paramref name="fromField"/>. Normally,
    '''   a clone of this field is added to the <b>TableFindView</b> as a find field.</param>
    ''' <param name="toValueIsInRange">If this parameter is <c>True</c>, equality for the value of the <paramref name="toField"/> is accepted.</param>
    Public Sub New(ByVal fromField As TField, ByVal fromValueIsInRange As Boolean, ByVal toField As TField, ByVal toValueIsInRange As Boolean, ByVal parameterName As String)
      ' The base class handles the to side: its ViewField and Comparison belong to toField.
      MyBase.New(toField, ComparisonType.GreaterThan, parameterName)
      NewInternal(fromField, fromValueIsInRange, toField, toValueIsInRange)
    End Sub

    Public Sub New(ByVal fromField As TField, ByVal fromValueIsInRange As Boolean, ByVal toField As TField, ByVal toValueIsInRange As Boolean, ByVal parameterName As String, ByVal defaultValue As TData)
      MyBase.New(toField, ComparisonType.GreaterThan, parameterName)
      NewInternal(fromField, fromValueIsInRange, toField, toValueIsInRange)
      CType(Me.Template, TField).UntypedDefaultValue = defaultValue
    End Sub

#End Region ' Construction

#Region "Late-Binding criteria"

    Private myFromViewField As ViewField
    Private myFromComparison As ComparisonType

#End Region ' Late-Binding criteria

#Region "Providing SearchCriteria"

    ''' <summary>
    ''' Both bounds are compared with the same entered value and parameter, and the results are
    ''' ANDed. A nullable bound also matches when empty, so an empty from or to field leaves that
    ''' side open. With both flags True, an entered value equal to either bound is in range.
    ''' </summary>
    Public Overrides Function CreateCriteria(ByVal enteredValue As Object, ByVal parameterName As String) As SearchCriteriaTypes.SupplementalSearchCriteria
      If enteredValue Is Nothing OrElse Convert.IsDBNull(enteredValue) Then Return Nothing
      If String.IsNullOrEmpty(parameterName) Then Throw New ArgumentNullException("parameterName")
      If Not parameterName.StartsWith("@") Then Throw New ArgumentException("parameterName must start with an @ sign.", "parameterName")
      ' Jetzt aber...
      Return New SearchCriteriaTypes.SupplementalSearchCriteria(Me, parameterName, New SearchCriteriaTypes.AndSearchCriteria(CreateNestedCriteria(myFromViewField, myFromComparison, enteredValue, parameterName), CreateNestedCriteria(Me.ViewField, Me.Comparison, enteredValue, parameterName)), enteredValue)
    End Function

#End Region ' Providing SearchCriteria

  End Class

End Namespace
