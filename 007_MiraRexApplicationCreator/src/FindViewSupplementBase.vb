Option Explicit On
Option Strict On

''' <summary>
''' Extra search parameter of a FindView that is not a table field. Its Template describes the
''' parameter's type, range and default.
''' </summary>
Public MustInherit Class FindViewSupplementBase
  Inherits ParentedNamedObject(Of FindView)
  Implements ICheckable, IPreferredOrder, IHintable

  Protected Sub New(ByVal name As String, ByVal template As Field)
    MyBase.New(name)

    If template Is Nothing Then Throw New ArgumentNullException("template")
    ' Keeps the result of Clone, not the passed field, because Check later renames Template. The
    ' clone keeps the template's nullability.
    myTemplate = template.Clone(template.IsNullable)
    MyBase.FriendlyName = template.FriendlyName
  End Sub

#Region "Template"

  Private myTemplate As Field

  Public ReadOnly Property Template() As Field
    Get
      Return myTemplate
    End Get
  End Property

  ''' <summary>
  ''' Gets the corresponding parameter name for querying the FindViewSupplement as a string.
  ''' </summary>
  ''' <value>The parameter name, e.g. <c>"@Customer_Company"</c>.</value>
  Public ReadOnly Property ParameterName() As String
    Get
      Return "@" & Name
    End Get
  End Property

  Public Function CreateCriteria(ByVal enteredValue As Object) As SearchCriteriaTypes.SupplementalSearchCriteria
    Return CreateCriteria(enteredValue, Me.ParameterName)
  End Function

#End Region ' Template

#Region "Providing SearchCriteria"

  Public MustOverride Function CreateCriteria(ByVal enteredValue As Object, ByVal parameterName As String) As SearchCriteriaTypes.SupplementalSearchCriteria

#End Region ' Providing SearchCriteria

#Region "ICheckable implementation"

  Public Overridable Sub Check() Implements ICheckable.Check
    Hints.Check()
    ' Validation comes before the renaming below, so a failing check leaves Template unchanged.
    ' A supplement must not share its name with a field of the first view table.
    If Template.Parent IsNot Nothing Then Throw New CheckFailureException("FindViewSupplement " & Name & " of table " & Parent.FirstViewTable.Table.Name & " has a table-bound Template")
    If Parent.FirstViewTable.Table.Fields(Name) IsNot Nothing Then Throw New CheckFailureException("FindViewSupplement " & Name & " of table " & Parent.FirstViewTable.Table.Name & " has the name of an existing field name")
    ' Keeps Template's names in step with the supplement, which may have been renamed after
    ' construction.
    Template.Name = Me.Name
    Template.FriendlyName = Me.FriendlyName
  End Sub

#End Region ' ICheckable implementation

#Region "IPreferredOrder implementation"

  ''' <summary>
  ''' Constant for the default value of <see cref="PreferredOrder"/>.
  ''' </summary>
  Public Const DefaultPreferredOrder As Integer = Integer.MaxValue >> 1

  ''' <summary>
  ''' Contains the actual value of the <see cref="PreferredOrder"/> property.
  ''' </summary>
  Private myPreferredOrder As Integer = DefaultPreferredOrder

  Public Property PreferredOrder() As Integer Implements IPreferredOrder.PreferredOrder
    Get
      Return myPreferredOrder
    End Get
    Set(ByVal value As Integer)
      myPreferredOrder = value
    End Set
  End Property

#End Region ' IPreferredOrder implementation

#Region "IHintable implementation"

  Public ReadOnly Property Hints() As HintBaseCollection Implements IHintable.Hints
    Get
      Return myHints
    End Get
  End Property

  ''' <summary>
  ''' Contains the actual value of the <see cref="Hints"/> property.
  ''' </summary>
  Private myHints As New HintBaseCollection(Me)

#End Region ' IHintable implementation

End Class
