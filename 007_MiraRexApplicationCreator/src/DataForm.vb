' Models the data-entry forms of a generated application: master forms owned by an
' ApplicationDescription, and detail forms nested under another form through a reference field
' from the detail table to the parent form's table. Each form is bound to one table and one view.
' Construction calls AddReferenceView, AddFindView and AddDetailView on the related tables and
' fields. Check and DemandArbitraryRestrictionValues recurse from a form into its detail forms,
' and the MasterForm property walks Parent links back up. The collections build forms and check
' the reference relationship before adding them, so forms are normally created through their Add
' overloads.
Option Explicit On 
Option Strict On

Imports System.Diagnostics.CodeAnalysis
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.Utilities.Collections

Public MustInherit Class DataFormBase
  Inherits NamedObject
  Implements ICheckable
  Implements IHintable

  Private myTable As Table
  Public ReadOnly Property Table() As Table
    Get
      Return myTable
    End Get
  End Property
  ''' <summary>
  ''' Calls AddReferenceView on the master table of every reference field of this form's table. It
  ''' reads myTable, so both constructors must assign the table before calling it.
  ''' </summary>
  Private Sub EnsureNeededReferenceViews()
    For Each field As Field In myTable.Fields
      If TypeOf field Is ReferenceField Then
        CType(field, ReferenceField).MasterTable.AddReferenceView()
      End If
    Next
  End Sub

  ''' <summary>
  ''' Passes this form as the collection's parent, so the detail-form Add overloads can read
  ''' Parent.Table and Parent.View to validate and build new detail forms.
  ''' </summary>
  Private myDetailForms As New DetailFormCollection(True, Me)
  Public ReadOnly Property DetailForms() As DetailFormCollection
    Get
      Return myDetailForms
    End Get
  End Property

  Private myView As View
  Public Property View() As View
    Get
      Return myView
    End Get
    Friend Set(ByVal value As View)
      ' Nothing is rejected, so a constructed form always keeps a view. The setter is Friend, so
      ' only this assembly can swap the view.
      If value Is Nothing Then Throw New ArgumentNullException("value")
      myView = value
    End Set
  End Property

  ''' <summary>
  ''' Binds the form to the table's AddEditView, and FriendlyName defaults to the table's.
  ''' </summary>
  Protected Sub New(ByVal name As String, ByVal table As Table)
    MyBase.New(name)
    If table Is Nothing Then Throw New ArgumentNullException("table")
    FriendlyName = table.FriendlyName
    myTable = table
    myView = table.AddEditView
    EnsureNeededReferenceViews()
  End Sub
  Protected Sub New(ByVal name As String, ByVal view As View)
    MyBase.New(name)
    If view Is Nothing Then Throw New ArgumentNullException("view")
    ' Only single-table views are accepted, because the form's table is taken from that one view
    ' table. For example, a view with one part holding two view tables throws.
    If (view.ViewParts.Count <> 1) OrElse (view.ViewParts(0).ViewTables.Count <> 1) Then
      Throw New ArgumentException("The view must contain of exactly one ViewPart with exactly one ViewTable.", "view")
    End If
    myTable = view.FirstViewTable.Table
    myView = view
    FriendlyName = myTable.FriendlyName
    EnsureNeededReferenceViews()
  End Sub

  ''' <summary>
  ''' Checks hints first, then every detail form. DetailForm.Check calls back into this method, so
  ''' deeper levels are checked as well, and the first failure propagates as an exception.
  ''' </summary>
  Public Overridable Sub Check() Implements ICheckable.Check
    For Each hint As HintBase In Hints
      hint.Check()
    Next
    For Each detailForm As DetailForm In myDetailForms
      detailForm.Check()
    Next
  End Sub

  Public ReadOnly Property MasterForm() As MasterForm
    Get
      ' Climbs DetailForm.Parent links until it reaches a form that is not a DetailForm. A detail
      ' form without a parent ends the walk at Nothing, so a detached form returns Nothing.
      Dim result As DataFormBase = Me
      Do While TypeOf result Is DetailForm
        result = CType(result, DetailForm).Parent
      Loop
      Return CType(result, MasterForm)
    End Get
  End Property

  Private myHints As New HintBaseCollection(Me)
  Public ReadOnly Property Hints() As HintBaseCollection Implements IHintable.Hints
    Get
      Return myHints
    End Get
  End Property

  ''' <summary>
  ''' Returns False as soon as this form's view or any detail form, recursively, reports False;
  ''' later detail forms are not asked. The tolerant flag is passed through unchanged.
  ''' </summary>
  Public Function DemandArbitraryRestrictionValues(ByVal tolerant As Boolean) As Boolean
    If Not View.DemandArbitraryRestrictionValues(tolerant) Then Return False
    For Each detailForm As DetailForm In myDetailForms
      If Not detailForm.DemandArbitraryRestrictionValues(tolerant) Then Return False
    Next
    Return True
  End Function
End Class

Public Class MasterForm
  Inherits DataFormBase
  Implements IParented(Of ApplicationDescription)

  Private myIsImportant As Boolean = True
  Public Property IsImportant() As Boolean
    Get
      Return myIsImportant
    End Get
    Set(ByVal value As Boolean)
      myIsImportant = value
    End Set
  End Property

  Private myParent As ApplicationDescription
  Public Property Parent() As ApplicationDescription Implements IParented(Of ApplicationDescription).Parent
    Get
      Return myParent
    End Get
    Set(ByVal value As ApplicationDescription)
      ' Shared Equals handles Nothing on either side. Assigning the current value raises no
      ' ParentChanged event.
      If Equals(value, myParent) Then Return
      myParent = value
      OnParentChanged(EventArgs.Empty)
    End Set
  End Property
  Public Event ParentChanged(ByVal sender As Object, ByVal e As System.EventArgs) Implements IParented(Of ApplicationDescription).ParentChanged
  Protected Sub OnParentChanged(ByVal e As System.EventArgs) Implements IParented(Of ApplicationDescription).OnParentChanged
    If e Is Nothing Then Throw New ArgumentNullException("e")
    RaiseEvent ParentChanged(Me, e)
  End Sub

  ''' <summary>
  ''' After the base constructor binds the table, adds a find view to it with the two flags passed
  ''' through.
  ''' </summary>
  Public Sub New(ByVal name As String, ByVal table As Table, ByVal addAllFieldsAsSearchFields As Boolean, ByVal addRowDescribingIndexResultFields As Boolean)
    MyBase.New(name, table)
    table.AddFindView(addAllFieldsAsSearchFields, addRowDescribingIndexResultFields)
  End Sub
  ''' <summary>
  ''' Works like the table overload, but the table comes from the view's single view table, so it is
  ''' read through the Table property.
  ''' </summary>
  Public Sub New(ByVal name As String, ByVal view As View, ByVal addAllFieldsAsSearchFields As Boolean, ByVal addRowDescribingIndexResultFields As Boolean)
    MyBase.New(name, view)
    Table.AddFindView(addAllFieldsAsSearchFields, addRowDescribingIndexResultFields)
  End Sub
End Class

Public Class DetailForm
  Inherits DataFormBase
  Implements IParented(Of DataFormBase)

  ''' <summary>
  ''' Stays Nothing for forms built from a bare table, including report detail forms, which skips
  ''' the parent comparison in Check.
  ''' </summary>
  Private myReferenceField As ReferenceField
  Public ReadOnly Property ReferenceField() As ReferenceField
    Get
      Return myReferenceField
    End Get
  End Property

  Private myParent As DataFormBase
  Public Property Parent() As DataFormBase Implements IParented(Of DataFormBase).Parent
    Get
      Return myParent
    End Get
    Set(ByVal value As DataFormBase)
      If Equals(value, myParent) Then Return
      myParent = value
      OnParentChanged(EventArgs.Empty)
    End Set
  End Property
  Public Event ParentChanged(ByVal sender As Object, ByVal e As System.EventArgs) Implements IParented(Of DataFormBase).ParentChanged
  Protected Sub OnParentChanged(ByVal e As System.EventArgs) Implements IParented(Of DataFormBase).OnParentChanged
    If e Is Nothing Then Throw New ArgumentNullException("e")
    RaiseEvent ParentChanged(Me, e)
  End Sub

  Public Sub New(ByVal name As String, ByVal table As Table)
    MyBase.New(name, table)
  End Sub
  ''' <summary>
  ''' The form is bound to the table that owns the reference field, and its View is that table's
  ''' edit view, set by the base constructor. A detail view is added through the reference field,
  ''' and with copyMainPermissions the edit view's permissions are copied onto it.
  ''' </summary>
  Public Sub New(ByVal name As String, ByVal referenceField As ReferenceField, ByVal copyMainPermissions As Boolean)
    MyBase.New(name, referenceField.Parent)
    myReferenceField = referenceField
    Dim detailView As View = myReferenceField.AddDetailView
    If copyMainPermissions Then View.Permissions.CopyPermissionsTo(detailView.Permissions, False)
  End Sub

  Public Overrides Sub Check()
    MyBase.Check()
    ' Runs only when both a parent and a reference field exist. The field's MasterTable must be
    ' the parent's table object; for example, an order-line form under an order form needs a field
    ' pointing at the order table.
    If (Parent IsNot Nothing) AndAlso (ReferenceField IsNot Nothing) AndAlso (Parent.Table IsNot ReferenceField.MasterTable) Then
      Throw New InvalidOperationException("The field must reference the table of the parent form.")
    End If
  End Sub
End Class

Public Class ReportDetailForm
  Inherits DetailForm

  Private myReportProcedure As Procedure
  ''' <summary>
  ''' Rejects procedures whose Usage is neither Report nor ActionReturningData, then appends the
  ''' procedure name to the form name. For example, table Order with procedure ReportOrder gives
  ''' OrderReportDetailFormReportOrder.
  ''' </summary>
  Private Sub SetReportProcedureInternal(ByVal reportProcedure As Procedure)
    If reportProcedure Is Nothing Then Throw New ArgumentNullException("reportProcedure")
    If (reportProcedure.Usage <> ProcedureUsage.Report) And (reportProcedure.Usage <> ProcedureUsage.ActionReturningData) Then Throw New ArgumentException("reportProcedure must have ProcedureUsage Report or ActionReturningData")
    myReportProcedure = reportProcedure
    Name &= reportProcedure.Name
  End Sub

  ''' <summary>
  ''' Looks up the procedure named Report plus the table name in the table's parent's Procedures.
  ''' </summary>
  Public Sub New(ByVal table As Table)
    MyBase.New(table.Name & "ReportDetailForm", table)
    FriendlyName = table.FriendlyName
    SetReportProcedureInternal(table.Parent.Procedures("Report" & table.Name))
  End Sub
  Public Sub New(ByVal table As Table, ByVal reportProcedure As Procedure)
    MyBase.New(table.Name & "ReportDetailForm", table)
    FriendlyName = table.FriendlyName
    SetReportProcedureInternal(reportProcedure)
  End Sub
  Public Sub New(ByVal table As Table, ByVal reportProcedureName As String)
    MyBase.New(table.Name & "ReportDetailForm", table)
    FriendlyName = table.FriendlyName
    SetReportProcedureInternal(table.Parent.Procedures(reportProcedureName))
  End Sub

  Public ReadOnly Property ReportProcedure() As Procedure
    Get
      Return myReportProcedure
    End Get
  End Property
End Class

Public Class MasterFormCollection
  Inherits NamedObjectCollection(Of ApplicationDescription, MasterForm)
  Implements ICheckable

  Public Sub New(ByVal checkChanges As Boolean, ByVal parent As ApplicationDescription)
    MyBase.New(checkChanges, parent)
  End Sub

  Public Overloads Function Add(ByVal name As String, ByVal table As Table, ByVal addAllFieldsAsSearchFields As Boolean, ByVal addRowDescribingIndexResultFields As Boolean) As MasterForm
    ' Checked here so that a missing table fails before the MasterForm constructor starts.
    If table Is Nothing Then Throw New ArgumentNullException("table")
    Dim result As New MasterForm(name, table, addAllFieldsAsSearchFields, addRowDescribingIndexResultFields)
    MyBase.Add(result)
    Return result
  End Function

  ''' <summary>
  ''' Friend, so only this assembly runs the check. It visits each master form and, through it,
  ''' every detail level.
  ''' </summary>
  Friend Sub Check() Implements ICheckable.Check
    For Each masterForm As MasterForm In Me
      masterForm.Check()
    Next
  End Sub
End Class

Public Class DetailFormCollection
  Inherits NamedObjectCollection(Of DataFormBase, DetailForm)

  ''' <summary>
  ''' Creates a collection without a parent. The Add and AddDetailReport overloads read Parent, so
  ''' they need the parent constructor.
  ''' </summary>
  Public Sub New(ByVal checkChanges As Boolean)
    MyBase.New(checkChanges, Nothing)
  End Sub
  Public Sub New(ByVal checkChanges As Boolean, ByVal parent As DataFormBase)
    MyBase.New(checkChanges, parent)
  End Sub

  ''' <summary>
  ''' Defaults the name to the detail table's name and copies permissions.
  ''' </summary>
  Public Overloads Function Add(ByVal referenceField As ReferenceField) As DetailForm
    Return Add(referenceField.Parent.Name, referenceField, True)
  End Function

  Public Overloads Function Add(ByVal referenceField As ReferenceField, ByVal copyMainPermissions As Boolean) As DetailForm
    Return Add(referenceField.Parent.Name, referenceField, copyMainPermissions)
  End Function

  Public Overloads Function Add(ByVal name As String, ByVal referenceField As ReferenceField, ByVal copyMainPermissions As Boolean) As DetailForm
    If referenceField Is Nothing Then Throw New ArgumentNullException("referenceField")
    ' The reference field must point at the table of the first view table in the parent form's
    ' view, compared by reference; otherwise nothing is added.
    If referenceField.MasterTable IsNot Parent.View.ViewParts(0).ViewTables(0).Table Then
      Throw New InvalidOperationException("A detail form can only be added for a reference field whose master table gets displayed in the parent form.")
    End If
    Dim result As New DetailForm(name, referenceField, copyMainPermissions)
    result.FriendlyName = referenceField.Parent.FriendlyName
    MyBase.Add(result)
    Return result
  End Function

  Public Overloads Function Add(ByVal detailTable As Table) As DetailForm
    Return Add(detailTable, True)
  End Function

  Public Overloads Function Add(ByVal detailTable As Table, ByVal copyMainPermissions As Boolean) As DetailForm
    Return Add(detailTable.Name, detailTable, copyMainPermissions)
  End Function

  Public Overloads Function Add(ByVal name As String, ByVal detailTable As Table, ByVal copyMainPermissions As Boolean) As DetailForm
    If detailTable Is Nothing Then Throw New ArgumentNullException("detailTable")
    ' Finds the field in the detail table that references the parent form's table, then delegates
    ' to the reference-field overload, which validates it.
    Return Add(name, detailTable.FindReferenceField(Parent.Table), copyMainPermissions)
  End Function

  ''' <summary>
  ''' Report detail forms are built on the parent form's own table with no reference field, so they
  ''' skip the reference checks that the other overloads make.
  ''' </summary>
  Public Overloads Function AddDetailReport() As DetailForm
    Return MyBase.Add(New ReportDetailForm(Parent.Table))
  End Function

  Public Overloads Function AddDetailReport(ByVal reportProcedure As Procedure) As DetailForm
    Return MyBase.Add(New ReportDetailForm(Parent.Table, reportProcedure))
  End Function

  Public Overloads Function AddDetailReport(ByVal reportProcedureName As String) As DetailForm
    Return MyBase.Add(New ReportDetailForm(Parent.Table, reportProcedureName))
  End Function

  ''' <summary>
  ''' Linear scan that returns the first detail form whose table name matches, or Nothing. The two
  ''' indexers below follow the same pattern but compare by reference.
  ''' </summary>
  Default Public Overloads ReadOnly Property Item(ByVal tableName As String) As DetailForm
    Get
      For Each detailForm As DetailForm In Me
        If detailForm.Table.Name = tableName Then Return detailForm
      Next
      Return Nothing
    End Get
  End Property

  <SuppressMessage("Microsoft.Design", "CA1043:UseIntegralOrStringArgumentForIndexers")> _
  Default Public Overloads ReadOnly Property Item(ByVal referenceField As ReferenceField) As DetailForm
    Get
      For Each detailForm As DetailForm In Me
        If detailForm.ReferenceField Is referenceField Then Return detailForm
      Next
      Return Nothing
    End Get
  End Property

  <SuppressMessage("Microsoft.Design", "CA1043:UseIntegralOrStringArgumentForIndexers")> _
  Default Public Overloads ReadOnly Property Item(ByVal detailTable As Table) As DetailForm
    Get
      For Each detailForm As DetailForm In Me
        If detailForm.Table Is detailTable Then Return detailForm
      Next
      Return Nothing
    End Get
  End Property
End Class
