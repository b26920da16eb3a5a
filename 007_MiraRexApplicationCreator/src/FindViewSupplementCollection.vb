' Holds the search supplements of one FindView and drives their validation and HTML documentation.
' Check hands the work to each supplement in turn. The template indexer finds a supplement by the
' identity of its Template object. Document writes a linked list of all supplements and then one
' section per supplement, ending with a sample criteria expression built from a value chosen by
' the template's field type.
Option Explicit On
Option Strict On

Public Class FindViewSupplementCollection
  Inherits NamedObjectCollection(Of FindView, FindViewSupplementBase)
  Implements ICheckable, IDocumentAsProperty

  Public Sub New(ByVal checkChanges As Boolean, ByVal parent As FindView)
    MyBase.New(checkChanges, parent)
  End Sub

#Region "ICheckable implementation"

  Public Sub Check() Implements ICheckable.Check
    ' The first supplement whose Check throws a CheckFailureException stops the loop, so later
    ' supplements are not checked.
    For Each sup As FindViewSupplementBase In Me
      sup.Check()
    Next
  End Sub

  <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1043:UseIntegralOrStringArgumentForIndexers")> _
  Default Public Overloads ReadOnly Property Item(ByVal template As Field) As FindViewSupplementBase
    Get
      ' The match is by reference, not by name or settings, so only the exact object returned by a
      ' supplement's Template property is found; if nothing matches, Nothing is returned.
      Return Linq.Enumerable.FirstOrDefault(Linq.Enumerable.Where(Of FindViewSupplementBase)(Me, Function(supp As FindViewSupplementBase) supp.Template Is template))
    End Get
  End Property

#End Region ' ICheckable implementation

#Region "IDocumentAsProperty implementation"

  Public Sub Document(ByVal doc As HtmlDocumenter)
    doc.IncreaseHeadingLevel()

    doc.ListBegin()
    For Each supp As FindViewSupplementBase In Me
      ' The bookmark name built here must stay identical to the one written at 282, or the list
      ' links will not reach their sections.
      doc.BookmarkExternalLinkListEntry(Me.Parent.FirstViewTable.Table.Name & ".html", doc.GetNamedObjectText(supp, False, False), "Table_" & Me.Parent.FirstViewTable.Table.Name & "_FindViewSupplement_" & supp.Name)
    Next
    doc.ListEnd()
    For Each supp As FindViewSupplementBase In Me
      doc.Bookmark("Table_" & Me.Parent.FirstViewTable.Table.Name & "_FindViewSupplement_" & supp.Name)
      doc.Heading(doc.GetNamedObjectText(supp, False, False))
      doc.ListBegin()
      doc.SettingListEntry("Supplement Type", supp.GetType.FullName)
      doc.SettingListEntry("Description", supp.Description)
      doc.SettingListEntry("ParameterName", supp.ParameterName)
      doc.SettingListEntry("Template", doc.GetNamedObjectText(supp.Template, False, False))
      With supp.Template
        doc.SettingListEntry("Type", .GetType.Name)
        doc.SettingListEntry("IsNullable", .IsNullable)
        .DocumentSettings(doc)
        Dim conditionBuilder As New ConditionBuilder()
        ' The supplement name is wrapped in square brackets, so the expression reads as if it were
        ' a SQL Server column of that name.
        .AddSqlServerCheckExpression(conditionBuilder, "[" & supp.Name & "]")
        doc.SettingListEntry("Persistable CHECK expression", conditionBuilder.ToString())
        ' DBNull stays the sample only when no branch below applies. The supplements'
        ' CreateCriteria methods return Nothing for DBNull, so such a supplement gets no sample
        ' entry.
        Dim sampleValue As Object = DBNull.Value
        Dim strField As FieldTypes.StringField = TryCast(supp.Template, FieldTypes.StringField)
        Dim rvf As RangeValidatingField = TryCast(supp.Template, RangeValidatingField)
        Dim defField As DefaultableField = TryCast(supp.Template, DefaultableField)
        Dim gField As FieldTypes.GuidField = TryCast(supp.Template, FieldTypes.GuidField)
        ' The order of these tests matters. RangeValidatingField inherits DefaultableField, so a
        ' range field shows its maximum, not its default. A default value is used only for other
        ' defaultable fields.
        If strField IsNot Nothing Then
          sampleValue = strField.TrimToMaxLength("@EnteredValue")
        ElseIf TypeOf supp.Template Is FieldTypes.BooleanField Then
          sampleValue = True
        ElseIf rvf IsNot Nothing Then
          sampleValue = rvf.UntypedMaxValue
        ElseIf defField IsNot Nothing AndAlso defField.HasDefault Then
          sampleValue = defField.UntypedDefaultValue
        ElseIf gField IsNot Nothing Then
          sampleValue = Guid.Empty
        End If
        Dim crit As MiraRex.ApplicationCreator.SearchCriteriaTypes.SupplementalSearchCriteria = supp.CreateCriteria(sampleValue)
        ' CreateCriteria may return Nothing, for example when a RowIsInQueryBase subclass produces
        ' no SELECT statement.
        If crit IsNot Nothing Then
          doc.SettingListEntry("Criteria Expression Sample", crit.GetSqlServerExpression(New SqlServer.SqlServerCriteriaStatementStyle(String.Empty, False)))
        End If
      End With
      doc.ListEnd()
    Next

    doc.DecreaseHeadingLevel()
  End Sub

  Public Sub DocumentAsProperty(ByVal propertyName As String, ByVal doc As HtmlDocumenter) Implements IDocumentAsProperty.DocumentAsProperty

  End Sub

#End Region ' IDocumentAsProperty implementation

End Class
