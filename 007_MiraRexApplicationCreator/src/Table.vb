' Models one database table within a database definition. It owns its fields, with the ID primary
' key and TS timestamp created in the constructor, along with its indexes, business rules,
' validators and supplements. From these it derives edit, reference, find and get-by-import-key
' views, which it registers in the parent's view collection. Check validates the indexes, lazily
' builds those views, copies permissions from the edit view and computes arbitrary restriction
' expressions from shortest reference paths; ResetViews discards and rebuilds all of this and
' cascades to dependent tables. At runtime, row descriptions are built from reference view rows
' through the formatter, and all FindRows and FindPrimaryKeys overloads funnel into one method
' that queries the find view, so that view must exist before searching. The remaining members
' write HTML documentation with partial diagrams and permission tables, and emit code-analysis
' suppression attributes for generated accessor code.
Imports System.Text
Imports MiraRex.Utilities.Collections
Imports MiraRex.ApplicationCreator.SearchCriteriaTypes
Imports MiraRex.ApplicationCreator.FieldTypes
Imports System.IO
Imports MiraRex.ApplicationCreator.DatabaseDiagrams
Imports MiraRex.ApplicationCreator.RowRestrictionExpressions
Imports System.Collections.ObjectModel
Imports System.Globalization
Imports MiraRex.ApplicationCreator.SqlServer
Imports System.Diagnostics.CodeAnalysis
Imports System.Drawing

Partial Public Class Table
  Inherits ParentedNamedObject(Of DatabaseDefinition)
  Implements ICheckable, IVersionable, IHintable, IEquatable(Of Table), IDocumentAsProperty

  ''' <summary>
  ''' Name of the key field the constructor creates. PrimaryKeyIndex also looks the primary key
  ''' index up under this name, AddFindTable appends it to a join alias to name the master key
  ''' column, and the name-based FindPrimaryKeys overloads pass it as the only column to return.
  ''' </summary>
  Public Const PrimaryKeyFieldName As String = "ID"
  ''' <summary>
  ''' Name given to the timestamp field that the constructor adds as the second field and flags as a
  ''' system field; TimeStampedField reads that field by position, not by this name.
  ''' </summary>
  Public Const TimestampFieldName As String = "TS"

  ''' <summary>
  ''' Suffixes appended to the table name to name the derived views, so a table named Orders gets
  ''' the views OrdersFind, OrdersGet and OrdersReference in the parent's view collection, while the
  ''' edit view carries the bare table name.
  ''' </summary>
  Public Const FindViewNameSuffix As String = "Find"
  Public Const GetByImportKeyViewNameSuffix As String = "Get"
  Public Const ReferenceViewNameSuffix As String = "Reference"

  ''' <summary>
  ''' Prefixed to the names of Views that are used only to map the table to
  ''' User Interface elements so that it can be checked whether restricted
  ''' rows of the table are visible.
  ''' </summary>
  ''' <remarks></remarks>
  Public Const VisibilityViewNamePrefix As String = "V_"

  ''' <summary>
  ''' Starts as the primary key index, set by the constructor. The DefaultIndex setter only accepts
  ''' indexes whose parent is this table, and Check additionally requires the index to be in
  ''' Indexes.
  ''' </summary>
  Private myDefaultIndex As Index
  Private myRowDescribingIndex As Index
  ''' <summary>
  ''' Explicit import index. While it is Nothing the ImportIndex getter falls back to
  ''' myRowDescribingIndex, so the import key follows later changes of the row-describing index
  ''' until FreezeImportIndex or the setter pins it.
  ''' </summary>
  Private myImportIndex As Index
  Private myIsSystemTable As Boolean
  ''' <summary>
  ''' Set once CheckArbitraryRestrictions has filled ArbitraryRestrictionExpressions, so repeated
  ''' calls from AddFindView and Check do not add duplicate expressions; ResetViews clears both the
  ''' list and this flag to force a recomputation.
  ''' </summary>
  Private arbitraryRestrictionsChecked As Boolean

  ''' <summary>
  ''' Cached derived views. Each Add method creates its view only while the field is Nothing and
  ''' afterwards returns the cached instance unchanged; ResetView, ResetFindView and ResetViews
  ''' remove a view from the parent's collection and set the field back to Nothing.
  ''' </summary>
  Private myEditView As View
  Private myReferenceView As View
  Private myGetByImportKeyView As View
  Private myFindView As FindView
  Private myMasterForm As MasterForm

  ''' <summary>
  ''' Starts with the shared default concatenating formatter; the property setter rejects Nothing,
  ''' so the row description methods call it without a null check.
  ''' </summary>
  Private myRowDescriptionFormatter As IRowDescriptionFormatter = ConcatenatingRowDescriptionFormatter.DefaultFormatter

  ''' <summary>
  ''' Builds a unique single-field index on the ID field and inserts it at position 0, so it
  ''' precedes every other index in Indexes. The ID field must already be in Fields, which the
  ''' constructor guarantees by adding it before calling this.
  ''' </summary>
  Friend Sub CreatePrimaryKeyIndex()
    Dim id As New Index(Me)
    With id
      .Unique = True
      .Fields.Add(Fields.Item(Table.PrimaryKeyFieldName))
    End With
    Me.Indexes.Insert(0, id)
  End Sub

  ''' <summary>
  ''' Pins the import key to the current row-describing index, so later assignments to
  ''' RowDescribingIndex no longer move it. Nothing changes when an import index was set explicitly,
  ''' and while the row-describing index is still Nothing the field stays Nothing and the getter
  ''' keeps falling back.
  ''' </summary>
  Friend Sub FreezeImportIndex()
    If myImportIndex Is Nothing Then
      myImportIndex = myRowDescribingIndex
    End If
  End Sub

  ''' <summary>
  ''' The order of these steps is required: PrimaryKeyField and TimeStampedField read the fields at
  ''' positions 0 and 1, CreatePrimaryKeyIndex needs the ID field already present, and the default
  ''' index can only be assigned once the primary key index exists.
  ''' </summary>
  Public Sub New(ByVal name As String)
    MyBase.New(name)
    Fields.Add(New PrimaryKeyField())
    ' Fields.Add returns the added field, so the timestamp is flagged as a system field right
    ' away; loops that skip system fields, such as the find view search fields,
    ' SetFieldsShouldNotBeModified and GetFieldsOfUniqueIndexes, therefore ignore it.
    Fields.Add(New TimestampField(TimestampFieldName)).SetSystemField()
    CreatePrimaryKeyIndex()
    myDefaultIndex = Me.PrimaryKeyIndex
  End Sub

#Region "Suppressed Operations for User Interfaces"

  Public Property MaxUIOperations As Operations = Operations.Full

#End Region

#Region "Fields"

  Private Readonly _Fields As New FieldCollection(True, Me)

  Public ReadOnly Property Fields() As FieldCollection
    Get
      Return _Fields
    End Get
  End Property

  ''' <summary>
  ''' Own fields win over supplement result fields of the same name, because the supplement views
  ''' are only searched when the field collection yields Nothing. An empty name is rejected with
  ''' ArgumentNullException just like Nothing.
  ''' </summary>
  Public Function GetFieldOrSupplementalResultField(ByVal name As String) As Field
    If String.IsNullOrEmpty(name) Then
      Throw New ArgumentNullException("name")
    End If
    Dim field As Field = Fields(name)
    If field Is Nothing Then
      field = SupplementFieldViews.FindResultField(name)
    End If
    Return field
  End Function

  ''' <summary>
  ''' Findet das Reference Field (ggf. Multi Reference Field) auf die Zieltabelle.
  ''' Wenn das Field nicht gefunden wird, wird Nothing zurückgeliefert.
  ''' Wenn mehr als ein Reference Field auf die Zieltabelle verweisen, kommt es zu einem Fehler.
  ''' Das Ergebnis von FindReferenceField ist daher entweder Nothing oder ein Field.
  ''' </summary>
  ''' <param name="target"></param>
  ''' <returns></returns>
  <SuppressMessage("Microsoft.Design", "CA1011:ConsiderPassingBaseTypesAsParameters")> _
  Public Function FindReferenceField(ByVal target As Table) As ReferenceField
    ' Matches by reference identity on MasterTable, so a self reference counts when target is this
    ' table itself. The loop keeps scanning after the first hit only to detect a second one, so
    ' the whole field list is always walked.
    Dim result As ReferenceField = Nothing
    If target Is Nothing Then
      Throw New ArgumentNullException("target")
    End If
    For Each field As Field In Me.Fields
      Dim referenceField As ReferenceField = TryCast(field, ReferenceField)
      If referenceField IsNot Nothing AndAlso referenceField.MasterTable Is target Then
        ' Das Field zeigt auf das gesuchte Ziel:
        If result Is Nothing Then
          result = referenceField
        Else
          Throw New InvalidOperationException(String.Format("Die Tabelle {0} enthält mehr als ein ReferenceField zu {1}.", Me.Name, target.Name))
        End If
      End If
    Next
    Return result
  End Function

  Public Function FindReferenceField(ByVal targetTableName As String) As ReferenceField
    If String.IsNullOrEmpty(targetTableName) Then
      Throw New ArgumentNullException("tableName")
    End If
    ' Resolves the name through the parent database's table collection, so the table must already
    ' belong to a database definition.
    Return Me.FindReferenceField(Me.Parent.Tables(targetTableName))
  End Function

  ''' <summary>
  ''' A field of another type makes DirectCast throw InvalidCastException, while a Nothing returned
  ''' by the field collection passes through as Nothing, because DirectCast of Nothing succeeds for
  ''' reference types.
  ''' </summary>
  Public Function GetField(Of TField As Field)(ByVal fieldName As String) As TField
    If String.IsNullOrEmpty(fieldName) Then
      Throw New ArgumentNullException("fieldName")
    End If
    Return DirectCast(Me.Fields(fieldName), TField)
  End Function

  Public Function FindDetailReferences(ByVal includeSelf As Boolean, ByVal sorted As Boolean) As ReferenceField()
    ' Collects the reference fields of all tables in the database whose MasterTable is this table.
    ' The sorted flag only changes the order of the tables; within a table the fields keep their
    ' collection order, and a table with two references to this one contributes both.
    Dim result As New List(Of ReferenceField)
    Dim tables As IList(Of Table)
    If sorted Then
      tables = Me.Parent.TablesInFriendlyNameOrder
    Else
      tables = Me.Parent.Tables
    End If
    For Each table As Table In tables
      ' Self references of this table are only included when includeSelf is True.
      If includeSelf Or Not table Is Me Then
        For Each field As Field In table.Fields
          Dim referenceField As ReferenceField = TryCast(field, ReferenceField)
          If referenceField IsNot Nothing AndAlso referenceField.MasterTable Is Me Then
            result.Add(referenceField)
          End If
        Next
      End If
    Next
    Return result.ToArray()
  End Function

  Public Function FindDetailReferences(ByVal includeSelf As Boolean) As ReferenceField()
    Return Me.FindDetailReferences(includeSelf, False)
  End Function

  Public Function FindSystemUserNameField() As SystemUserNameField
    ' Same pattern as FindReferenceField: Nothing when the table has no SystemUserNameField, the
    ' field when it has one, and InvalidOperationException as soon as a second one is found.
    Dim result As SystemUserNameField = Nothing
    For Each field As Field In Me.Fields
      Dim systemUserNameField As SystemUserNameField = TryCast(field, SystemUserNameField)
      If systemUserNameField IsNot Nothing Then
        If result Is Nothing Then
          result = systemUserNameField
        Else
          Throw New InvalidOperationException(String.Format("Die Tabelle {0} enthält mehr als ein SystemUserNameField.", Me.Name))
        End If
      End If
    Next
    Return result
  End Function

#End Region

#Region "Indexes"

  Private Readonly _Indexes As New IndexCollection(True, Me)

  Public ReadOnly Property Indexes() As IndexCollection
    Get
      Return _Indexes
    End Get
  End Property

#End Region

  ''' <summary>
  ''' Set ManyRowsExpected to True if the table is likely to hold a large amount of entries.
  ''' If ManyRowsExpected is True, then the default EditView Is created without a restriction on
  ''' the ID field.
  ''' </summary>
  Public Property ManyRowsExpected() As Boolean

  Public Property ConfirmDelete As Boolean

  ''' <summary>
  ''' Relies on the constructor placing the primary key field at position 0; if another field sits
  ''' there, the DirectCast throws InvalidCastException.
  ''' </summary>
  Public ReadOnly Property PrimaryKeyField() As PrimaryKeyField
    Get
      Return DirectCast(Me.Fields(0), PrimaryKeyField)
    End Get
  End Property

  ''' <summary>
  ''' Looks the index up by name on every access instead of caching it, and throws when no index of
  ''' that name exists, so Check's CheckIsOwnIndex call through this getter also fails on a missing
  ''' primary key index.
  ''' </summary>
  Public ReadOnly Property PrimaryKeyIndex() As Index
    Get
      Dim id As Index = Me.Indexes.Item(PrimaryKeyFieldName)
      If id Is Nothing Then
        Throw New InvalidOperationException("Object model error: This table does not have a primary key index.")
      End If
      Return id
    End Get
  End Property

  ''' <summary>
  ''' Reads the timestamp at position 1, where the constructor put it, rather than looking it up by
  ''' TimestampFieldName.
  ''' </summary>
  Public ReadOnly Property TimeStampedField() As TimestampField
    Get
      Return DirectCast(Me.Fields(1), TimestampField)
    End Get
  End Property

  ''' <summary>
  ''' Only the parent is compared here; whether the index is also in Indexes is verified later by
  ''' Check through CheckIsOwnIndex.
  ''' </summary>
  Public Property DefaultIndex() As Index
    Get
      Return myDefaultIndex
    End Get
    Set(ByVal value As Index)
      If value.Parent Is Me Then
        myDefaultIndex = value
      Else
        Throw New InvalidOperationException("Der DefaultIndex muss zur selben Tabelle gehören.")
      End If
    End Set
  End Property

  ''' <summary>
  ''' Nothing is accepted and clears the index, but CheckRowDescribingIndex, called by Check and by
  ''' every builder that walks the row-describing index, then throws. A non-Nothing index must be
  ''' unique and owned by this table; self references inside it are only rejected by
  ''' CheckRowDescribingIndex.
  ''' </summary>
  Public Property RowDescribingIndex() As Index
    Get
      Return myRowDescribingIndex
    End Get
    Set(ByVal value As Index)
      If value Is Nothing Then
        myRowDescribingIndex = Nothing
      Else
        If Not value.Unique Then
          Throw New InvalidOperationException("Der RowDescribingIndex muss unique sein.")
        End If
        If Not value.Parent Is Me Then
          Throw New InvalidOperationException("Der RowDescribingIndex muss zur selben Tabelle gehören.")
        End If
        myRowDescribingIndex = value
      End If
    End Set
  End Property

  ''' <summary>
  ''' The getter falls back to the row-describing index while no explicit import index is set, so
  ''' assigning Nothing restores that fallback. Values must be unique and owned by this table, the
  ''' same rules as for RowDescribingIndex.
  ''' </summary>
  Public Property ImportIndex() As Index
    Get
      If myImportIndex Is Nothing Then
        Return myRowDescribingIndex
      Else
        Return myImportIndex
      End If
    End Get
    Set(ByVal value As Index)
      If value Is Nothing Then
        myImportIndex = Nothing
      Else
        If Not value.Unique Then
          Throw New InvalidOperationException("Der RowDescribingIndex muss unique sein.")
        End If
        If Not value.Parent Is Me Then
          Throw New InvalidOperationException("Der RowDescribingIndex muss zur selben Tabelle gehören.")
        End If
        myImportIndex = value
      End If
    End Set
  End Property

  Public Function AddView(ByVal name As String, ByVal selectOnly As Boolean, ByVal fullySorted As Boolean, ByVal referenceToSkipForSorting As ReferenceField, ByVal ParamArray filterFields() As Field) As View
    ' The view is registered in the parent's Views before it is filled. It gets one view part
    ' named after the table with one view table for this table, shows all fields, and adds the
    ' filter fields in the order given.
    Dim result As New View(name, selectOnly)
    Me.Parent.Views.Add(result)
    With result
      Dim vt As ViewTable = .ViewParts.Add(Me.Name).ViewTables.Add(Me)
      vt.DisplayFields.AddAllFields()
      For Each filterField As Field In filterFields
        vt.FilterFields.Add(filterField)
      Next
      ' With fullySorted, AddRowDescribingFields runs with addFields False: it adds only join
      ' tables along the references of the row-describing index, recursively, and no extra display
      ' fields; the reference passed as referenceToSkipForSorting is not joined.
      If fullySorted Then
        Me.AddRowDescribingFields(vt, False, False, referenceToSkipForSorting)
      End If
    End With
    Return result
  End Function

  Public Function AddEditView(ByVal friendlyNameSuffix As String) As View
    ' Builds the edit view only once; later calls return it unchanged and ignore the suffix. With
    ' ManyRowsExpected the primary key becomes a filter field and no join tables are added,
    ' otherwise the view gets the full row-describing joins.
    If myEditView Is Nothing Then
      If Me.ManyRowsExpected Then
        myEditView = AddView(Me.Name, False, False, Nothing, PrimaryKeyField)
      Else
        myEditView = AddView(Me.Name, False, True, Nothing)
      End If
      ' A Nothing suffix and an empty suffix give the same friendly name; for example FriendlyName
      ' Orders with suffix ' (all)' yields 'Orders (all)'.
      If friendlyNameSuffix Is Nothing Then
        myEditView.FriendlyName = Me.FriendlyName
      Else
        myEditView.FriendlyName = Me.FriendlyName & friendlyNameSuffix
      End If
    End If
    Return myEditView
  End Function

  Public Function AddEditView() As View
    Return Me.AddEditView(String.Empty)
  End Function

  Public Function AddGetByImportKeyView() As View
    ' Created once and cached. Every field of ImportIndex becomes a filter field forced to exact
    ' matching, added before all fields are displayed. ImportIndex must resolve to an index, which
    ' Check ensures by checking the row-describing index before calling this.
    If myGetByImportKeyView Is Nothing Then
      myGetByImportKeyView = Me.Parent.Views.Add(Me.Name & GetByImportKeyViewNameSuffix, False)
      With myGetByImportKeyView
        Dim vt As ViewTable = .ViewParts.Add(Me.Name).ViewTables.Add(Me)
        For Each key As IndexField In Me.ImportIndex.Fields
          vt.FilterFields.Add(key.Field).ForceExactFilter = True
        Next
        vt.DisplayFields.AddAllFields()
      End With
    End If
    Return myGetByImportKeyView
  End Function

  Private Function AddFindTable(ByVal referencingViewTable As ViewTable, ByVal refField As ReferenceField, ByVal forceLeftJoin As Boolean, ByVal forArbitraryRestrictionOnly As Boolean) As ViewTable
    ' Joins refField's master table onto referencingViewTable within the same view part and
    ' returns that join. Unless forArbitraryRestrictionOnly is set, the join also shows the
    ' master's primary key, its row-describing fields with nested references resolved recursively,
    ' and its remaining default index fields; otherwise only the bare join is made, as
    ' CompleteFindViewPath needs.
    Dim result As ViewTable = Nothing
    Dim joinType As JoinType
    If forceLeftJoin Or refField.IsNullable Then
      joinType = JoinType.LeftJoin
    Else
      joinType = JoinType.InnerJoin
    End If


    ' An existing join is reused when table, native use, reference, referencing view table and
    ' join type all match, so calling this repeatedly for the same reference, from AddFindView and
    ' from CompleteFindViewPath, does not duplicate joins.
    For Each vt As ViewTable In referencingViewTable.Parent.ViewTables
      If vt.Table Is refField.MasterTable AndAlso
         vt.UseNativeTable AndAlso
         vt.Reference Is refField AndAlso
         vt.ReferencedViewTable Is referencingViewTable AndAlso
         vt.JoinType = joinType Then
        result = vt
        Exit For
      End If
    Next
    If result Is Nothing Then
      ' The alias joins the reference field name and the master table name; a field named Customer
      ' pointing to table Persons gives the alias CustomerPersons.
      result = referencingViewTable.Parent.ViewTables.Add(refField.MasterTable, refField.Name & refField.MasterTable.Name)
      With result
        .UseNativeTable = True
        .Reference = refField
        .ReferencedViewTable = referencingViewTable
        If forceLeftJoin Or refField.IsNullable Then
          .JoinType = JoinType.LeftJoin
          ' Once a nullable reference has forced a left join, every deeper join made from this one
          ' in the recursion below is a left join too, so a null at the upper level cannot drop
          ' the row through an inner join further down.
          forceLeftJoin = True
        End If
        If Not forArbitraryRestrictionOnly Then
          ' The master key is shown under the alias-prefixed name, e.g. CustomerPersonsID, which
          ' keeps the key columns of several joined tables apart in one view.
          .DisplayFields.Add(result.Table.PrimaryKeyField, result.AliasName & PrimaryKeyFieldName, True)
          .Table.CheckRowDescribingIndex()
          For Each idxField As IndexField In .Table.RowDescribingIndex.Fields
            ' idxField.Parent.Parent is the master table here, so the master's system fields and
            ' its own row sequence field are left out of the displayed description fields.
            If Not (idxField.Field.IsSystemField Or idxField.Field Is idxField.Parent.Parent.RowSequenceField) Then
              Dim refField2 As ReferenceField = TryCast(idxField.Field, ReferenceField)
              If refField2 IsNot Nothing Then
                ' A master whose row-describing index references itself would make this recursion
                ' join the same table again and again, so that case is refused with
                ' NotSupportedException.
                If refField2.MasterTable Is .Table Then
                  Throw New NotSupportedException(String.Format("Der RowDescribingIndex der Tabelle {0} darf kein ReferenceField auf die selbe Tabelle enthalten.", .Table.Name))
                End If
                Dim addTable As Boolean = True
                ' Don't add the ViewTable if an arbitrary restriction already refers to the referenced table:
                For Each are As ArbitraryRestrictionExpression In Me.ArbitraryRestrictionExpressions
                  ' The check uses this table's arbitrary restriction expressions, not the
                  ' master's, even while resolving the master's index, so a reference to a
                  ' restricted table is left unjoined at every depth of the find view.
                  If are.Restriction.Table Is refField2.MasterTable Then
                    addTable = False
                    Exit For
                  End If
                Next
                If addTable Then
                  ' The recursion passes the current forceLeftJoin, so the join type chosen above
                  ' carries into the nested references.
                  Me.AddFindTable(result, refField2, forceLeftJoin, False)
                End If
              Else
                .DisplayFields.Add(idxField.Field, result.AliasName & idxField.Field.Name, True)
              End If
            End If
          Next
          ' Default index fields are added after the row-describing ones and only when not already
          ' shown, so the description fields come first; references in the default index are
          ' neither shown nor joined. The master must therefore have a DefaultIndex.
          For Each idxField2 As IndexField In .Table.DefaultIndex.Fields
            If .DisplayFields.Find(idxField2.Field) Is Nothing Then
              If Not TypeOf idxField2.Field Is ReferenceField Then
                .DisplayFields.Add(idxField2.Field, result.AliasName & idxField2.Field.Name, True)
              End If
            End If
          Next
        End If
      End With
    End If
    Return result
  End Function

  Private Function CompleteFindViewPath(ByVal vt As ViewTable, ByVal are As ArbitraryRestrictionExpression, ByVal index As Int32) As ViewField
    ' Walks the shortest path of the arbitrary restriction from this table one reference at a
    ' time, starting at index 0 with this table's view table, and returns the find view field that
    ' holds the key of the restricted table.
    Dim refField As ReferenceField = are.GetShortestPath()(index)
    ' Only the last path step can point at the restricted table, because FindShortestPath stops at
    ' the target; every earlier step joins its master, reusing a join if one exists, and moves vt
    ' onto it.
    If Not refField.MasterTable Is are.Restriction.Table Then
      Dim newTable As ViewTable = vt.Parent.ViewTables.FindByReference(refField, vt)
      If newTable Is Nothing Then
        newTable = Me.AddFindTable(vt, refField, False, True)
      End If
      vt = newTable
    End If
    ' Example: for a path Order.Customer to Customers, then Customers.Company to Companies, with
    ' Companies restricted, step 0 joins Customers as alias CustomerCustomers; step 1 makes no
    ' join and returns the Company field on that view table, named CustomerCustomersCompany.
    If index < are.GetShortestPath().Length - 1 Then
      Return CompleteFindViewPath(vt, are, index + 1)
    Else
      Dim result As ViewField = vt.DisplayFields.Find(refField)
      If result Is Nothing Then
        result = vt.DisplayFields.Add(refField, vt.AliasName & refField.Name, True)
      End If
      Return result
    End If
  End Function


  ''' <summary>
  ''' Legt eine FindView an. Es empfiehlt sich
  ''' einen Aufruf nur in der Describe Routine des Parent Views
  ''' zu tätigen.
  ''' </summary>
  ''' <param name="addAllFieldsAsSearchFields">
  ''' Es werden alle Felder als Suchfelder hinzugefügt.
  ''' </param>
  ''' <param name="addRowDescribingIndexResultFields">
  ''' Es werden die Felder als Ergebnisfelder hinzugefügt, die zum 
  ''' RowDescribingIndex der Tabelle gehören.
  ''' </param>
  Public Function AddFindView(ByVal addAllFieldsAsSearchFields As Boolean, ByVal addRowDescribingIndexResultFields As Boolean) As FindView
    ' Computes the arbitrary restriction expressions first, because both the join decisions below
    ' and the final path completion read them.
    Me.CheckArbitraryRestrictions()
    Dim vp As ViewPart
    Dim vt As ViewTable
    ' The first call creates the find view with a single view table showing the primary key; later
    ' calls reuse that view part and view table, so repeated calls only add what is missing and
    ' never remove fields.
    If myFindView Is Nothing Then
      myFindView = New FindView(Me.Name & FindViewNameSuffix)
      Me.Parent.Views.Add(myFindView)
      myFindView.FindOnly = True
      vp = myFindView.ViewParts.Add(Me.Name)
      vt = vp.ViewTables.Add(Me)
      vt.DisplayFields.Add(Me.PrimaryKeyField)
    Else
      vp = myFindView.ViewParts.Item(Me.Name)
      vt = vp.ViewTables.Item(Me)
    End If
    With vt
      ' With addAllFieldsAsSearchFields the row-describing branch below is skipped even if
      ' addRowDescribingIndexResultFields is True, as in the call from Check.
      If addAllFieldsAsSearchFields Then
        For Each field As Field In Me.Fields
          If Not field.IsSystemField Then
            ' The Contains test on the filter fields keeps a field that is already a filter from
            ' being added again; fields that are not searchable are displayed but never become
            ' filter fields.
            If Not .FilterFields.Contains(field) Then
              If field.IsSearchable Then
                .FilterFields.Add(field, True)
              End If
              .DisplayFields.Add(field, True)
              If field.VisibleInSearchResults Then
                ' Join tables are added only for fields that are visible in search results, so that
                ' hidden fields do not add joins that may filter rows of the find view.
                Dim refField As ReferenceField = TryCast(field, ReferenceField)
                If refField IsNot Nothing Then
                  ' Die Tabelle nur hinzufügen, wenn keine Arbitrary Restriction
                  ' bereits auf die referenzierte Tabelle weist:
                  Dim addTable As Boolean = True
                  For Each are As ArbitraryRestrictionExpression In Me.ArbitraryRestrictionExpressions
                    If are.Restriction.Table Is refField.MasterTable Then
                      addTable = False
                      Exit For
                    End If
                  Next
                  If addTable Then
                    Me.AddFindTable(vt, refField, False, False)
                  End If
                End If
              End If
            End If
          End If
        Next
      ElseIf addRowDescribingIndexResultFields Then
        ' In this mode only the row-describing fields are shown, with the ID and TS fields
        ' excluded by identity; references among them get join tables unless an arbitrary
        ' restriction already targets their master.
        With .DisplayFields
          Me.CheckRowDescribingIndex()
          For Each idxField As IndexField In Me.RowDescribingIndex.Fields
            If Not (idxField.Field Is Me.PrimaryKeyField Or idxField.Field Is Me.TimeStampedField) Then
              .Add(idxField.Field, True)
              Dim refField As ReferenceField = TryCast(idxField.Field, ReferenceField)
              If refField IsNot Nothing Then
                ' Die Tabelle des Reference Fields nur dann hinzufügen, wenn es sich nicht
                ' um eine Arbitrary Restriction handelt, die bereits vorhanden ist:
                Dim addRefTable As Boolean = True
                For Each are As ArbitraryRestrictionExpression In Me.ArbitraryRestrictionExpressions
                  If are.Restriction.Table Is refField.MasterTable Then
                    addRefTable = False
                    Exit For
                  End If
                Next
                If addRefTable Then
                  Me.AddFindTable(vt, refField, False, False)
                End If
              End If
            End If
          Next
        End With
      End If
    End With
    ' Each expression's FindViewField is reassigned on every call, so after RecreateFindView the
    ' expressions point into the new view.
    For Each are As ArbitraryRestrictionExpression In Me.ArbitraryRestrictionExpressions
      are.FindViewField = Me.CompleteFindViewPath(vt, are, 0)
    Next
    ' Once joined tables exist, every display and filter field in the part is renamed to its view
    ' table alias plus field name, keeping column names unique across joins; with a single view
    ' table the plain field names stay.
    If (vp.ViewTables.Count > 1) Then
      For Each vt2 As ViewTable In vp.ViewTables
        For Each vf As ViewField In vt2.DisplayFields
          vf.Name = vt2.AliasName & vf.Field.Name
        Next
        For Each vf As ViewField In vt2.FilterFields
          vf.Name = vt2.AliasName & vf.Field.Name
        Next
      Next
    End If
    Return myFindView
  End Function

  ''' <summary>
  ''' Die existierende FindView löschen und eine Neue erstellen.
  ''' Es empfiehlt sich, einen Aufruf nur in der Describe Methode
  ''' zu tätigen.
  ''' </summary>
  ''' <param name="addAllFieldsAsSearchFields">
  ''' Es werden alle Felder als Suchfelder hinzugefügt.
  ''' </param>
  ''' <param name="addRowDescribingIndexResultFields">
  ''' Es werden die Felder als Ergebnisfelder hinzugefügt, die zum 
  ''' RowDescribingIndex der Tabelle gehören.
  ''' </param>
  Public Function RecreateFindView(ByVal addAllFieldsAsSearchFields As Boolean, ByVal addRowDescribingIndexResultFields As Boolean) As View
    ' Removing the old view first matters, because AddFindView would otherwise reuse the existing
    ' view and only add fields. The arbitrary restriction expressions are kept and re-pointed to
    ' the new view.
    Me.ResetFindView()
    Return AddFindView(addAllFieldsAsSearchFields, addRowDescribingIndexResultFields)
  End Function

  ''' <summary>
  ''' Fügt die Felder des rowDescribingIndex dem ViewTable hinzu.
  ''' </summary>
  ''' <param name="viewTable"></param>
  ''' <param name="addFields"></param>
  ''' <param name="referenceToSkip">
  ''' Wenn ungleich Nothing, wird dieses Reference Field nicht aufgelöst,
  ''' so daß z.B. die Felder vor einem Fremdschlüssel angeordnet
  ''' werden können, selbst wenn der Fremdschlüssel Felder des
  ''' RowDescribingIndex der Zieltabelle enthält.
  ''' </param>
  ''' <remarks></remarks>
  Private Sub AddRowDescribingFields(ByVal viewTable As ViewTable, ByVal addFields As Boolean, ByVal forceLeftJoins As Boolean, ByVal referenceToSkip As ReferenceField)
    ' Recursively adds a join for each reference in the row-describing index of viewTable's table
    ' and, with addFields, shows the primary key of each joined table and the non-reference
    ' describing fields. Unlike AddFindTable it always adds new view tables without looking for
    ' existing ones. The table's own primary key is not added here; AddReferenceView handles it.
    If addFields And Not viewTable.Table Is Me Then
      viewTable.DisplayFields.Add(viewTable.Table.PrimaryKeyField)
    End If
    viewTable.Table.CheckRowDescribingIndex()
    For Each idxField As IndexField In viewTable.Table.RowDescribingIndex.Fields
      ' The skipped reference is not resolved but falls into the branch below, so with addFields
      ' its raw column is shown in place of the master's description. referenceToSkip applies only
      ' at the top level, because the recursive call passes Nothing.
      If TypeOf idxField.Field Is ReferenceField And Not idxField.Field Is referenceToSkip Then
        ' Example: Order with describing index (Number, Customer) and Customers with (Name) yields
        ' view tables for Order and Customers, showing Order.Number and, with addFields,
        ' Customers.ID and Customers.Name.
        Dim vt As ViewTable = viewTable.Parent.ViewTables.Add(DirectCast(idxField.Field, ReferenceField).MasterTable)
        vt.UseNativeTable = True
        vt.Reference = DirectCast(idxField.Field, ReferenceField)
        vt.ReferencedViewTable = viewTable
        ' forceLeftJoins is a local copy that becomes True at the first nullable reference, so
        ' that reference, every join nested under it and every later reference in this same loop
        ' get left joins; before that, non-nullable references get inner joins.
        If forceLeftJoins Then
          vt.JoinType = JoinType.LeftJoin
        ElseIf idxField.Field.IsNullable Then
          vt.JoinType = JoinType.LeftJoin
          forceLeftJoins = True
        Else
          vt.JoinType = JoinType.InnerJoin
        End If
        ' CheckRowDescribingIndex, called at the top of each level, forbids self references in the
        ' index, so this recursion never joins a table directly onto itself.
        AddRowDescribingFields(vt, addFields, forceLeftJoins, Nothing)
      ElseIf addFields And viewTable.DisplayFields.Find(idxField.Field) Is Nothing Then
        viewTable.DisplayFields.Add(idxField.Field)
      End If
    Next
  End Sub

  Public Function AddReferenceView(ByVal friendlyNameSuffix As String) As View
    ' Built once; the suffix is only used at creation. With ManyRowsExpected the primary key
    ' becomes a filter field instead of a display field. AddRowDescribingFields then joins and
    ' shows the row-describing fields that BuildRowDescribingData later reads back from rows of
    ' this view.
    If myReferenceView Is Nothing Then
      If friendlyNameSuffix Is Nothing Then
        friendlyNameSuffix = String.Empty
      End If

      myReferenceView = Me.Parent.Views.Add(Me.Name & ReferenceViewNameSuffix, True)
      With myReferenceView
        .FriendlyName = Me.FriendlyName & friendlyNameSuffix

        Dim vt As ViewTable = .ViewParts.Add(Me.Name).ViewTables.Add(Me)
        If Me.ManyRowsExpected Then
          vt.FilterFields.Add(PrimaryKeyField)
        Else
          vt.DisplayFields.Add(PrimaryKeyField)
        End If
        Me.AddRowDescribingFields(vt, True, False, Nothing)
      End With
    End If

    Return myReferenceView
  End Function

  Public Function AddReferenceView() As View
    Return Me.AddReferenceView(String.Empty)
  End Function

  ''' <summary>
  ''' These getters return the cached views, which stay Nothing until the matching Add method or
  ''' Check has run.
  ''' </summary>
  Public ReadOnly Property EditView() As View
    Get
      Return myEditView
    End Get
  End Property

  Public ReadOnly Property FindView() As FindView
    Get
      Return myFindView
    End Get
  End Property

  Public ReadOnly Property ReferenceView() As View
    Get
      Return myReferenceView
    End Get
  End Property

  Public ReadOnly Property GetByImportKeyView() As View
    Get
      Return myGetByImportKeyView
    End Get
  End Property

  ''' <summary>
  ''' Create a new MasterForm and a suitable View.
  ''' </summary>
  Public Function AddMasterForm(ByVal name As String, ByVal friendlyName As String, ByVal addAllFieldsAsSearchFields As Boolean, ByVal addRowDescribingIndexResultFields As Boolean) As MasterForm
    ' Created once through the application description two levels up and cached; later calls
    ' return the existing form and ignore all arguments, including the friendly name. The shorter
    ' overloads default the friendly name to the name, or use the table's Name and FriendlyName,
    ' and the parameterless one enables both field options.
    If myMasterForm Is Nothing Then
      myMasterForm = Me.Parent.Parent.MasterForms.Add(name, Me, addAllFieldsAsSearchFields, addRowDescribingIndexResultFields)
      myMasterForm.FriendlyName = friendlyName
    End If
    Return myMasterForm
  End Function

  Public Function AddMasterForm(ByVal name As String, ByVal addAllFieldsAsSearchFields As Boolean, ByVal addRowDescribingIndexResultFields As Boolean) As MasterForm
    Return AddMasterForm(name, name, addAllFieldsAsSearchFields, addRowDescribingIndexResultFields)
  End Function

  Public Function AddMasterForm(ByVal addAllFieldsAsSearchFields As Boolean, ByVal addRowDescribingIndexResultFields As Boolean) As MasterForm
    Return AddMasterForm(Me.Name, Me.FriendlyName, addAllFieldsAsSearchFields, addRowDescribingIndexResultFields)
  End Function

  Public Function AddMasterForm() As MasterForm
    Return AddMasterForm(True, True)
  End Function

  Public Property MasterForm() As MasterForm
    Get
      Return myMasterForm
    End Get
    Set(ByVal value As MasterForm)
      ' Nothing clears the form. Any other form must use a view with exactly one view part
      ' containing exactly one view table, and that view table must be for this table.
      If value IsNot Nothing AndAlso (value.View.ViewParts.Count <> 1 OrElse value.View.ViewParts.Item(0).ViewTables.Count <> 1 OrElse value.View.FirstViewTable.Table IsNot Me) Then
        Throw New ArgumentException("The MasterForm of a table must belong to a View with exaclty one ViewTable referring to the form's table.")
      End If
      myMasterForm = value
    End Set
  End Property

  ''' <summary>
  ''' Indicates whether one of the fields of A table indirectly references
  ''' a field of another table.
  ''' </summary>
  ''' <param name="referencedTable"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function ReferencesTable(ByVal referencedTable As Table) As Boolean
    ' Depth-first search over reference fields: True as soon as a reference points directly to
    ' referencedTable, otherwise the master table is searched recursively. Self references are
    ' compared but never followed, so a table that only references itself returns True just when
    ' referencedTable is that table.
    For Each field As Field In Me.Fields
      Dim referenceField As ReferenceField = TryCast(field, ReferenceField)
      If referenceField IsNot Nothing Then
        If referenceField.MasterTable Is referencedTable Then
          Return True
        ElseIf referenceField.MasterTable IsNot Me AndAlso referenceField.MasterTable.ReferencesTable(referencedTable) Then
          Return True
        End If
      End If
    Next
    Return False
  End Function


  Private Sub FindShortestPath(ByVal start As Table, ByVal target As Table, ByVal currentPath As Stack(Of ReferenceField), ByVal includeTablesWithSelectRestrictions As Boolean, ByRef shortestPath As ReferenceField(), ByVal includeNullableReferences As Boolean)
    ' Tries every path and keeps the shortest. When select-restricted tables are excluded, a table
    ' whose edit view has select row restrictions contributes no outgoing references at all, the
    ' start table included, and reading those permissions needs the edit view to exist; OrElse
    ' skips that read when restricted tables are included.
    If includeTablesWithSelectRestrictions OrElse
       Not start.EditView.Permissions.HasRowRestrictions(Operations.SelectFromAllTables) Then
      For Each field As Field In start.Fields
        Dim referenceField As ReferenceField = TryCast(field, ReferenceField)
        ' Nullable references are only followed when includeNullableReferences is True, and self
        ' references are never followed.
        If referenceField IsNot Nothing AndAlso (includeNullableReferences OrElse Not field.IsNullable) Then
          If Not referenceField.Parent Is referenceField.MasterTable Then
            currentPath.Push(referenceField)
            If referenceField.MasterTable Is target Then
              ' Only a strictly shorter path replaces the stored one, so among equally short paths
              ' the first one found in field order wins. The search does not continue past the
              ' target table.
              If shortestPath Is Nothing OrElse currentPath.Count < shortestPath.Length Then
                ReDim shortestPath(currentPath.Count - 1)
                ' Stack.CopyTo writes the elements in pop order, newest first, so the array is
                ' reversed to run from start to target: pushing A.b then B.c copies as B.c, A.b
                ' and becomes A.b, B.c.
                currentPath.CopyTo(shortestPath, 0)
                Array.Reverse(shortestPath)
              End If
            Else
              Me.FindShortestPath(referenceField.MasterTable, target, currentPath, includeTablesWithSelectRestrictions, shortestPath, includeNullableReferences)
            End If
            ' Popping after each branch keeps currentPath equal to the references from the start
            ' to the table being visited.
            currentPath.Pop()
          End If
        End If
      Next
    End If
  End Sub

  ''' <summary>
  ''' Gibt die Liste der Reference Fields zurück die den kürzesten Pfad von dieser
  ''' Tabelle (bzw. dem Primary Key dieser Tabelle) zum Primary Key der Zieltabelle
  ''' ausgehend von den Referenz Fields der Tabellen darstellt.
  ''' Der Pfad beinhaltet die Referenz Fields und ist sortiert in der Reihenfolge von dieser Tabelle
  ''' ausgehend zu der Zieltabelle. Also z.B. ReferenceField1, ReferenceField2
  ''' </summary>
  ''' <param name="target"></param>
  ''' <returns></returns>
  Public Function FindShortestPath(ByVal target As Table, ByVal includeTablesWithSelectRestrictions As Boolean) As ReferenceField()
    ' This overload never follows nullable references; the result is Nothing when the target
    ' cannot be reached.
    Dim currentPath As New Stack(Of ReferenceField)
    Dim result As ReferenceField() = Nothing
    Me.FindShortestPath(Me, target, currentPath, includeTablesWithSelectRestrictions, result, False)
    Return result
  End Function

  ''' <summary>
  ''' Gibt die Liste der Reference Fields zurück die den kürzesten Pfad von dieser
  ''' Tabelle (bzw. dem Primary Key dieser Tabelle) zum Primary Key der Zieltabelle
  ''' ausgehend von den Referenz Fields der Tabellen darstellt.
  ''' Der Pfad beinhaltet die Referenz Fields und ist sortiert in der Reihenfolge von dieser Tabelle
  ''' ausgehend zu der Zieltabelle. Also z.B. ReferenceField1, ReferenceField2
  ''' </summary>
  ''' <param name="target">Ziel-Tabelle</param>
  ''' <param name="includeTablesWithSelectRestrictions">Wenn True, werden Tabellen im Pfad berücksichtigt, die Select-Einschränkungen nach der
  ''' Editview haben. Wenn False, werden diese Pfade nicht berücksichtigt.</param>
  ''' <param name="includeNullableReferences"></param>
  ''' <returns>Der kürzeste Pfad oder Nothing, wenn kein Pfad gefunden wurde.</returns>
  Public Function FindShortestPath(ByVal target As Table, ByVal includeTablesWithSelectRestrictions As Boolean, ByVal includeNullableReferences As Boolean) As ReferenceField()
    ' Same search with the nullable-reference choice exposed; the two-argument overload equals
    ' passing False here.
    Dim currentPath As New Stack(Of ReferenceField)
    Dim result As ReferenceField() = Nothing
    Me.FindShortestPath(Me, target, currentPath, includeTablesWithSelectRestrictions, result, includeNullableReferences)
    Return result
  End Function


  Private Sub CheckArbitraryRestrictions()
    Dim currentPath As New Stack(Of ReferenceField)
    Dim path As ReferenceField()
    Dim result As IRowRestrictionExpression
    Dim firstJoin As FieldIsInSetRowRestriction
    Dim join As JoinableBase
    ' Runs once per table until ResetViews clears the flag. For every arbitrary restriction of the
    ' database it looks for the shortest non-nullable reference path from this table to the
    ' restricted table, passing through select-restricted tables; tables that cannot reach it this
    ' way get no expression.
    If Not Me.arbitraryRestrictionsChecked Then
      For Each are As ArbitraryRestriction In Me.Parent.ArbitraryRestrictions
        currentPath.Clear()
        path = Nothing
        Me.FindShortestPath(Me, are.Table, currentPath, True, path, False)
        If path IsNot Nothing Then
          ' The innermost condition compares the last reference on the path, whose master is the
          ' restricted table, with the restriction's current value.
          result = New ComparisonRowRestrictionExpression(New FieldTerm(path(path.Length - 1)), ComparisonType.Equals, _
                                                     New ArbitraryRestrictionTerm(are))
          ' Longer paths are wrapped: the first reference must lie in the set of its master's
          ' primary keys, reached through inner joins along the intermediate references, with the
          ' comparison as the final condition. Three references give one added join; two give
          ' none, and the condition sits on the first set restriction. The DirectCast requires the
          ' first reference to be a GuidField.
          If path.Length > 1 Then
            firstJoin = New FieldIsInSetRowRestriction(DirectCast(path(0), GuidField), path(0).MasterTable.PrimaryKeyField)
            join = firstJoin
            For i As Int32 = 1 To path.Length - 2
              join = join.AddJoin(path(i), path(i).MasterTable.PrimaryKeyField, JoinType.InnerJoin)
            Next
            join.Condition = result
            result = firstJoin
          End If
          ' The OR with IsNull means the restriction filters nothing while its value is Nothing;
          ' otherwise rows must lead along the path to the restriction value. The path is stored
          ' so CompleteFindViewPath can rebuild it in the find view.
          Me.ArbitraryRestrictionExpressions.Add(New ArbitraryRestrictionExpression(are, New OrExpression(New IsNullExpression(New ArbitraryRestrictionTerm(are)), result), path))
        End If
      Next
      ' The flag is set even when no restriction produced an expression, so the search is not
      ' repeated.
      Me.arbitraryRestrictionsChecked = True
    End If
  End Sub

  Public Sub CheckRowDescribingIndex()

    ' The view and description builders rely on these three rules: an index to walk, uniqueness so
    ' a description identifies one row, and no self reference so the recursive joins and
    ' descriptions end.
    If myRowDescribingIndex Is Nothing Then
      Throw New CheckFailureException(String.Format("Tabelle {0} has no RowDescribingIndex.", Me.Name))
    End If
    If Not myRowDescribingIndex.Unique Then
      Throw New CheckFailureException(String.Format("The RowDescribingIndex of table {0} is not unique.", Me.Name))
    End If
    ' The query projects every index field to a ReferenceField, or Nothing for other fields, and
    ' fails when any of them points back at this table.
    If (From idxField In myRowDescribingIndex.Fields
        Select refField = TryCast(idxField.Field, ReferenceField)
        Where refField IsNot Nothing AndAlso refField.MasterTable Is Me).FirstOrDefault() IsNot Nothing Then
      Throw New CheckFailureException(String.Format("The RowDescribingIndex of table {0} cannot contain a ReferenceField referencing itself.", Me.Name))
    End If

  End Sub

  ''' <summary>
  ''' prüft, ob ein DefaultIndex gesetzt ist.
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub CheckDefaultIndex()

    If myDefaultIndex Is Nothing Then
      Throw New CheckFailureException(String.Format("Tabelle {0} has no DefaultIndex.", Me.Name))
    End If

  End Sub

  ''' <summary>
  ''' ReferenceView zurücksetzen. Es wird hierdurch eine neue
  ''' ReferenceView angelegt, sofern die ReferenceView nicht
  ''' bereits Nothing war.
  ''' </summary>
  Public Function ResetReferenceView() As Boolean
    ' Only an existing view is rebuilt; the new one comes from the parameterless AddReferenceView,
    ' so its friendly name is the table's FriendlyName without a suffix.
    If Me.ResetView(myReferenceView) Then
      Me.AddReferenceView()
      Return True
    End If
    Return False
  End Function

  Private Function ResetView(ByRef view As View) As Boolean
    ' The parameter is ByRef, so passing a cached view field clears that field itself; the return
    ' value tells whether there was a view to remove.
    If view Is Nothing Then
      Return False
    End If

    Me.Parent.Views.Remove(view)
    view = Nothing
    Return True
  End Function

  Private Function ResetFindView() As Boolean
    ' Same as ResetView, but for the separately typed find view field.
    If myFindView Is Nothing Then
      Return False
    End If

    Me.Parent.Views.Remove(myFindView)
    myFindView = Nothing
    Return True
  End Function

  Private Function RowDescriptionByRowState(ByVal rowState As DataRowState) As String
    ' Fallback description used when the formatter produces an empty string: one label for new or
    ' detached rows, one for deleted and one for modified rows; unchanged rows and any other state
    ' get '(-)'.
    Select Case rowState
      Case DataRowState.Detached, DataRowState.Added
        Return "(neu)"
      Case DataRowState.Deleted
        Return "(gelöscht)"
      Case DataRowState.Modified
        Return "(verändert)"
    End Select
    Return "(-)"
  End Function

  ''' <summary>
  ''' Gets or sets the formatter used to create the description for a DataRow returned from the database
  ''' Die Formatter-Instanz kann nicht zurückgesetzt werden.
  ''' </summary>
  Public Property RowDescriptionFormatter() As IRowDescriptionFormatter
    Get
      Return myRowDescriptionFormatter
    End Get
    Set(ByVal value As IRowDescriptionFormatter)
      If value Is Nothing Then
        Throw New ArgumentNullException()
      End If
      myRowDescriptionFormatter = value
    End Set
  End Property

  Private Sub ResetReferencingViews(ByVal table As Table)
    ' Rebuilds the reference views of every table that reaches this one through a chain of
    ' references, depth first and skipping self references; a table reached through several chains
    ' is rebuilt once per chain.
    For Each field As ReferenceField In table.FindDetailReferences(False)
      field.Parent.ResetReferenceView()
      Me.ResetReferencingViews(field.Parent)
    Next field
  End Sub

  Public Sub ResetViews()
    Dim oldEditView As View

    ' Clearing the expressions and the flag makes the Check call below recompute them against the
    ' current database structure.
    Me.ArbitraryRestrictionExpressions.Clear()
    Me.arbitraryRestrictionsChecked = False

    ' The old edit view is kept after removal to find the forms still pointing at it and to copy
    ' its permissions to the new view.
    oldEditView = myEditView
    If Me.ResetView(myEditView) Then
      Me.AddEditView()
      For Each form As MasterForm In Me.Parent.Parent.MasterForms
        Me.ReplaceEditViewInForm(form, oldEditView)
      Next
      ' Permissions must be copied before Check runs, because Check gives the reference, find and
      ' import views their permissions from the edit view's.
      oldEditView.Permissions.CopyPermissionsTo(myEditView.Permissions, True)
      If Me.myMasterForm IsNot Nothing Then
        Me.myMasterForm.View = myEditView
      End If
    End If
    ' Dropping these views leaves their fields Nothing, so Check below builds fresh ones through
    ' the Add methods.
    Me.ResetView(myReferenceView)
    Me.ResetView(myGetByImportKeyView)
    Me.ResetFindView()
    Me.Check()
    ' Referencing tables' reference views are rebuilt only after Check has recreated this table's
    ' views.
    Me.ResetReferencingViews(Me)

    ' Recreate detail views:
    For Each field As Field In Me.Fields
      ' Each of this table's references that had a detail view gets a new one, with the old view's
      ' permissions copied over.
      Dim refField As ReferenceField = TryCast(field, ReferenceField)
      If refField IsNot Nothing AndAlso refField.DetailView IsNot Nothing Then
        Dim oldDetailView As View = refField.DetailView
        refField.RemoveDetailView()
        oldDetailView.Permissions.CopyPermissionsTo(refField.AddDetailView().Permissions, True)
      End If
    Next

    ' Reset the views of detail tables whose row description includes this table:
    For Each rf As ReferenceField In Me.FindDetailReferences(False)
      ' Detail tables whose row-describing index contains the reference to this table describe
      ' their rows through this table, so they are reset completely, recursively through
      ' ResetViews.
      If rf.Parent.RowDescribingIndex.Contains(rf) Then
        rf.Parent.ResetViews()
      End If
    Next

  End Sub

  Private Sub ReplaceEditViewInForm(ByVal form As DataFormBase, ByVal oldEditView As View)
    ' Walks the form and all its detail forms recursively, replacing only views that are the old
    ' edit view instance.
    If form.View Is oldEditView Then
      form.View = myEditView
    End If
    For Each detailForm As DetailForm In form.DetailForms
      Me.ReplaceEditViewInForm(detailForm, oldEditView)
    Next
  End Sub

  Private Sub CheckIsOwnIndex(ByVal index As Index)
    ' Requires both ownership by parent and membership in Indexes; an index created for this table
    ' but never added fails the second test.
    If Not index.Parent Is Me Then
      Throw New CheckFailureException("This index does not belong to the table.")
    End If
    If Not Me.Indexes.Contains(index) Then
      Throw New CheckFailureException("This index is not in the Indexes collection.")
    End If
  End Sub

  Public Overridable Sub Check() Implements ICheckable.Check
    ' Index checks run first because the view builders below walk these indexes. The
    ' RowDescribingIndex and DefaultIndex checks also ensure the CheckIsOwnIndex calls never
    ' receive Nothing, since ImportIndex falls back to the row-describing index.
    Me.CheckRowDescribingIndex()
    Me.CheckDefaultIndex()
    Me.CheckIsOwnIndex(Me.PrimaryKeyIndex)
    Me.CheckIsOwnIndex(Me.DefaultIndex)
    Me.CheckIsOwnIndex(Me.RowDescribingIndex)
    Me.CheckIsOwnIndex(ImportIndex)

    ' The Add methods return existing views unchanged, so Check can run repeatedly; after
    ' ResetViews they create the views anew.
    Me.AddEditView()
    Me.AddReferenceView()
    Me.AddFindView(True, True)
    Me.AddGetByImportKeyView()

    ' Every role allowed to select through the edit view may select through the reference and find
    ' views, and the find view also receives that role's select restriction from the edit view.
    ' The import-key view instead gets a copy of all edit view permissions.
    For Each role As Role In Me.EditView.Permissions.GrantedRoles(Operations.SelectFromAllTables)
      Me.ReferenceView.Permissions.Grant(role, Operations.SelectFromAllTables)
      ' The FindView gets the same select restriction as the EditView,
      ' but without inheriting the EditView's permissions.
      Me.FindView.Permissions.Grant(role, Operations.SelectFromAllTables).SelectRestriction = Me.EditView.Permissions.FindOrAdd(role).SelectRestriction
    Next
    Me.EditView.Permissions.CopyPermissionsTo(Me.GetByImportKeyView.Permissions, True)

    ' The structural checks of indexes, fields, business rules, validators and hints follow once
    ' the views exist.
    For Each index As Index In Me.Indexes
      index.Check()
    Next

    For Each field As Field In Me.Fields
      field.Check()
    Next

    For Each fieldBasedBusinessRule As FieldBasedBusinessRuleBase In Me.FieldBasedBusinessRules
      fieldBasedBusinessRule.CheckFromParentTable(Me)
    Next

    For Each rowValidator As RowValidatorBase In Me.RowValidators
      rowValidator.CheckFromParentTable(Me)
    Next

    For Each rowBusinessRule As RowBasedBusinessRuleBase In Me.RowBasedBusinessRules
      rowBusinessRule.CheckFromParentTable(Me)
    Next

    Me.Hints.Check()

    ' AddFindView above has already computed the expressions, so the flag usually makes this call
    ' return at once.
    Me.CheckArbitraryRestrictions()

  End Sub

#Region "RowSequenceField"
  ''' <summary>
  ''' Ob für die Tabelle ein <see cref="RowSequenceField"></see>
  ''' existiert.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public ReadOnly Property HasRowSequenceField() As Boolean
    Get
      ' True once SetRowSequenceField has stored a field; passing Nothing there clears it again.
      Return (Me.myRowSequenceField IsNot Nothing)
    End Get
  End Property

  ''' <summary>
  ''' Das <see cref="Field"></see>, das die Reihenfolge der Zeilen bestimmt.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Private myRowSequenceField As RowSequenceField
  Public ReadOnly Property RowSequenceField() As RowSequenceField
    Get
      Return Me.myRowSequenceField
    End Get
  End Property

  Friend Sub SetRowSequenceField(ByVal field As RowSequenceField)
    ' Allows setting the same field again and clearing with Nothing, but refuses a second,
    ' different field while one is set, and refuses a field owned by another table.
    If Me.myRowSequenceField IsNot Nothing AndAlso _
       field IsNot Nothing AndAlso Not field Is Me.myRowSequenceField Then
      Throw New InvalidOperationException("Eine Tabelle kann nur ein RowSequenceField haben.")
    End If
    If field Is Nothing Then
      Me.myRowSequenceField = Nothing
    Else
      If field.Parent Is Me Then
        Me.myRowSequenceField = field
      Else
        Throw New ArgumentException("field muss zur selben Tabelle gehören.")
      End If
    End If
  End Sub
#End Region

#Region "RowValidators"

  Private Readonly _RowValidators As New RowValidatorCollection

  Public ReadOnly Property RowValidators() As RowValidatorCollection
    Get
      Return _RowValidators
    End Get
  End Property

#End Region

#Region "Field Based Business Rules"
  Private Readonly _FieldBasedBusinessRules As New FieldBasedBusinessRuleCollection

  Public ReadOnly Property FieldBasedBusinessRules() As FieldBasedBusinessRuleCollection
    Get
      Return _FieldBasedBusinessRules
    End Get
  End Property
#End Region

#Region "Row based Business Rules"
  Private Readonly _RowBasedBusinessRules As New RowBasedBusinessRuleCollection

  Public ReadOnly Property RowBasedBusinessRules() As RowBasedBusinessRuleCollection
    Get
      Return _RowBasedBusinessRules
    End Get
  End Property
#End Region

#Region "System Table"
  Friend Sub SetSystemTable()
    ' One-way switch: IsSystemTable, and with it the default IsInfrastructureTable, stay True
    ' afterwards.
    Me.myIsSystemTable = True
  End Sub

  Public ReadOnly Property IsSystemTable() As Boolean
    Get
      Return Me.myIsSystemTable
    End Get
  End Property

  ''' <summary>True while the table belongs to no database description yet.</summary>
  Public ReadOnly Property IsNew() As Boolean
    Get
      Return Me.Parent Is Nothing
    End Get
  End Property
#End Region

#Region "RowDescriptionByEditView"

  ''' <summary>
  ''' Stellt einen Text zur Beschreibung einer Zeile dieser Tabelle (RowDescribingIndex)
  ''' bereit. Dieser Text basiert auf den Daten der Edit View.
  ''' </summary>
  ''' <param name="transaction"></param>
  ''' <param name="row"></param>
  ''' <param name="fieldToSkip"></param>
  ''' <returns></returns>
  Public Function RowDescriptionByEditView(ByVal transaction As IDbTransaction, ByVal row As DataRow, ByVal fieldToSkip As Field) As String
    Return Me.RowDescriptionByEditView(transaction, False, row, fieldToSkip)
  End Function

  Public Overridable Function RowDescriptionByEditView(ByVal transaction As IDbTransaction, ByVal ignoreArbitraryRestrictions As Boolean, ByVal row As DataRow, ByVal fieldToSkip As Field) As String
    Dim data As RowDescriptionData
    Dim result As String

    ' A missing row is described by a fixed 'unknown' text instead of throwing.
    If row Is Nothing Then
      Return "(unbekannt)"
    End If
    data = New RowDescriptionData(Me, transaction)

    ' Reads the row directly by field name, so the row must have a column named like each
    ' row-describing field; references are passed with their raw value and are not resolved
    ' through master tables, unlike the reference-view variant.
    Me.CheckRowDescribingIndex()
    For Each idxField As IndexField In Me.RowDescribingIndex.Fields
      ' System fields, fieldToSkip and the row sequence field get an entry without a value, which
      ' keeps their position in the field data while supplying no value.
      If idxField.Field.IsSystemField OrElse idxField.Field Is fieldToSkip OrElse idxField.Field Is Me.myRowSequenceField Then
        data.FieldData.Add(New RowDescriptionFieldData(transaction, idxField.Field))
      Else
        data.FieldData.Add(New RowDescriptionFieldData(transaction, ignoreArbitraryRestrictions, idxField.Field, row.Item(idxField.Field.Name)))
      End If
    Next
    result = Me.RowDescriptionFormatter.FormatDescription(data)
    ' An empty formatted description falls back to the row state label.
    If result.Length > 0 Then
      Return result
    Else
      Return Me.RowDescriptionByRowState(row.RowState)
    End If
  End Function

  Public Function RowDescriptionByEditView(ByVal row As DataRow, ByVal fieldToSkip As Field) As String
    Return Me.RowDescriptionByEditView(Nothing, row, fieldToSkip)
  End Function
#End Region

#Region "RowDescriptionByReferenceView"

  Private Function BuildRowDescribingData(ByVal transaction As IDbTransaction, ByVal ignoreArbitraryRestrictions As Boolean, ByVal row As DataRow, ByVal refView As View, ByVal t As Table, ByVal fieldToSkip As Field, ByVal referencedViewTable As ViewTable) As RowDescriptionData
    Dim result As RowDescriptionData
    Dim referenceView As View
    Dim listTable As ViewTable

    ' Recursively builds description data for table t from one row of the reference view. Values
    ' of t's own fields are read from the view table for t, each reference is resolved through the
    ' join made for it, and the master's description data is nested inside the reference entry.
    result = New RowDescriptionData(t, transaction)
    t.CheckRowDescribingIndex()
    For Each idxField As IndexField In t.RowDescribingIndex.Fields
      ' fieldToSkip is passed unchanged into the nested calls, so it is skipped at every level
      ' where it appears.
      If idxField.Field Is fieldToSkip Then
        result.FieldData.Add(New RowDescriptionFieldData(transaction, idxField.Field))
      Else
        Dim referencingField As ReferenceField = TryCast(idxField.Field, ReferenceField)
        If referencingField IsNot Nothing Then
          ' Das Reference Field wird nur beschrieben, wenn sein Wert nicht
          ' dem Wert einer Arbitrary Restriction entspricht:
          Dim addReference As Boolean = True
          ' At the top level no parent join is known, so the join is located by master table and
          ' reference; deeper levels locate it by reference and the view table it hangs from,
          ' which tells two joins of the same master table apart.
          referenceView = refView
          If referencedViewTable Is Nothing Then
            listTable = referenceView.ViewParts(0).ViewTables.FindByReference(referencingField.MasterTable, referencingField)
          Else
            listTable = referenceView.ViewParts(0).ViewTables.FindByReference(referencingField, referencedViewTable)
          End If
          ' The master's key is read from the primary key column of that join, whose column name
          ' is taken from the view field.
          Dim refValue As Object = row.Item(listTable.DisplayFields.Find(referencingField.MasterTable.PrimaryKeyField).Name)
          ' Unless ignoreArbitraryRestrictions is set, a reference whose value equals the value of
          ' an arbitrary restriction on its master table gets an entry without a value. The
          ' restrictions come from this table's parent database even while t is a master table.
          If Not ignoreArbitraryRestrictions Then
            For Each restriction As ArbitraryRestriction In Me.Parent.ArbitraryRestrictions
              If restriction.Table Is referencingField.MasterTable AndAlso restriction.Value.Equals(refValue) Then
                addReference = False
                Exit For
              End If
            Next
          End If
          If addReference Then
            ' A DBNull reference with a non-empty NullText is described by that text; a DBNull
            ' reference without NullText still goes into the recursive branch.
            If Convert.IsDBNull(refValue) AndAlso referencingField.NullText.Length > 0 Then
              ' A null reference is described by the NullText of the reference field:
              result.FieldData.Add(New RowDescriptionFieldData(transaction, ignoreArbitraryRestrictions, referencingField, DBNull.Value))
            Else
              ' The recursion passes listTable, so the master's own fields and references are read
              ' from its join.
              Dim masterData As RowDescriptionData = Me.BuildRowDescribingData(transaction, ignoreArbitraryRestrictions, row, refView, referencingField.MasterTable, fieldToSkip, listTable)
              result.FieldData.Add(New RowDescriptionFieldData(transaction, referencingField, refValue, masterData))
            End If
          Else
            result.FieldData.Add(New RowDescriptionFieldData(transaction, referencingField))
          End If
        Else
          ' Non-reference fields come from t's view table: the first part's view table for t at
          ' the top level, otherwise the join passed in.
          Dim top As ViewTable
          If referencedViewTable Is Nothing Then
            top = refView.ViewParts(0).ViewTables(t)
          Else
            top = referencedViewTable
          End If
          result.FieldData.Add(New RowDescriptionFieldData(transaction, ignoreArbitraryRestrictions, idxField.Field, row.Item(top.DisplayFields.Find(idxField.Field).Name)))
        End If
      End If
    Next
    Return result
  End Function

  Public Function RowDescriptionByReferenceView(ByVal transaction As IDbTransaction, ByVal row As DataRow, ByVal fieldToSkip As Field) As String
    Return Me.RowDescriptionByReferenceView(transaction, False, row, fieldToSkip)
  End Function

  ''' <summary>
  ''' Stellt einen Text zur Beschreibung einer Zeile dieser Tabelle (RowDescribingIndex)
  ''' bereit. Dieser Text basiert auf den Daten der ReferenceView.
  ''' </summary>
  ''' <param name="transaction"></param>
  ''' <param name="ignoreArbitraryRestrictions"></param>
  ''' <param name="row"></param>
  ''' <param name="fieldToSkip"></param>
  ''' <returns></returns>
  Public Overridable Function RowDescriptionByReferenceView(ByVal transaction As IDbTransaction, ByVal ignoreArbitraryRestrictions As Boolean, ByVal row As DataRow, ByVal fieldToSkip As Field) As String
    Dim result As String

    If row Is Nothing Then
      Return "(unbekannt)"
    End If
    ' Requires ReferenceView, which Check builds, because every column is located through its view
    ' tables; the top call starts with this table and no parent join.
    result = Me.RowDescriptionFormatter.FormatDescription(Me.BuildRowDescribingData(transaction, ignoreArbitraryRestrictions, row, Me.ReferenceView, Me, fieldToSkip, Nothing))
    If result.Length > 0 Then
      Return result
    Else
      Return Me.RowDescriptionByRowState(row.RowState)
    End If
  End Function

  Public Function RowDescriptionByReferenceView(ByVal row As DataRow, ByVal fieldToSkip As Field) As String
    Return Me.RowDescriptionByReferenceView(Nothing, row, fieldToSkip)
  End Function

  Public Function RowDescription(ByVal primaryKey As Guid) As String
    ' These overloads default the transaction and fieldToSkip to Nothing and
    ' ignoreArbitraryRestrictions to False before delegating to the four-argument form.
    Return Me.RowDescription(Nothing, primaryKey, Nothing, False)
  End Function

  Public Function RowDescription(ByVal transaction As IDbTransaction, ByVal primaryKey As Guid) As String
    Return Me.RowDescription(transaction, primaryKey, Nothing, False)
  End Function

  Public Function RowDescription(ByVal primaryKey As Guid, ByVal fieldToSkip As Field) As String
    Return Me.RowDescription(Nothing, primaryKey, fieldToSkip, False)
  End Function
  Public Function RowDescription(ByVal transaction As IDbTransaction, ByVal primaryKey As Guid, ByVal fieldToSkip As Field) As String
    Return Me.RowDescription(transaction, primaryKey, fieldToSkip, False)
  End Function

  Public Function RowDescription(ByVal primaryKey As Guid, ByVal ignoreArbitraryRestrictions As Boolean) As String
    Return Me.RowDescription(Nothing, primaryKey, Nothing, ignoreArbitraryRestrictions)
  End Function

  Public Function RowDescription(ByVal transaction As IDbTransaction, ByVal primaryKey As Guid, ByVal ignoreArbitraryRestrictions As Boolean) As String
    Return Me.RowDescription(transaction, primaryKey, Nothing, ignoreArbitraryRestrictions)
  End Function

  Public Function RowDescription(ByVal primaryKey As Guid, ByVal fieldToSkip As Field, ByVal ignoreArbitraryRestrictions As Boolean) As String
    Return Me.RowDescription(Nothing, primaryKey, fieldToSkip, ignoreArbitraryRestrictions)
  End Function

  Public Overridable Function RowDescription(ByVal transaction As IDbTransaction, ByVal primaryKey As Guid, ByVal fieldToSkip As Field, ByVal ignoreArbitraryRestrictions As Boolean) As String
    Dim referenceRow As DataRow
    ' The reference view row comes from ReferenceDataCache; if it returns Nothing, the description
    ' is the fixed unknown text.
    referenceRow = ReferenceDataCache.GetReferenceData(transaction, Me, primaryKey, ignoreArbitraryRestrictions)
    Return Me.RowDescriptionByReferenceView(transaction, ignoreArbitraryRestrictions, referenceRow, fieldToSkip)
  End Function
#End Region

  Private Readonly _ArbitraryRestrictionExpressions As New ArbitraryRestrictionExpressionCollection

  ''' <summary>
  ''' Filled by CheckArbitraryRestrictions with one expression per reachable arbitrary restriction;
  ''' AddFindView reads it to skip joins and to complete paths, and FindRows adds each entry as an
  ''' extra criterion.
  ''' </summary>
  Public ReadOnly Property ArbitraryRestrictionExpressions() As ArbitraryRestrictionExpressionCollection
    Get
      Return _ArbitraryRestrictionExpressions
    End Get
  End Property

  ''' <summary>
  ''' Gibt alle Tabellen zurück, die über ein Reference Field
  ''' direkt auf diese Tabelle verweisen.
  ''' </summary>
  ''' <param name="sorted">
  ''' Wenn True, werden die Tabellen nach ihrem FriendlyName sortiert.
  ''' </param>
  ''' <returns>
  ''' Die von diesem Table abhängenden Tables.
  ''' </returns>
  Public Function GetDetailTables(ByVal sorted As Boolean) As Table()
    ' Returns each referencing table once, even when it has several references to this table, and
    ' never this table itself.
    Dim tables As New TableCollection(False, Me.Parent)
    Dim result As Table()
    Dim names As String()

    ' A table is kept when it is not this table and at least one of its reference fields has this
    ' table as master.
    For Each table As Table In Me.Parent.Tables
      ' Die Tabelle selbst und Tabellen ohne Reference Field auf diese Tabelle
      ' werden nicht berücksichtigt.
      If Not (table Is Me OrElse Not table.Fields.OfType(Of ReferenceField)().Any(Function(rf) rf.MasterTable Is Me)) Then
        tables.Add(table)
      End If
    Next

    ' With no detail tables the arrays get upper bound -1, which in VB creates empty arrays, so
    ' the result is empty.
    ReDim result(tables.Count - 1)
    ReDim names(tables.Count - 1)

    For i As Int32 = 0 To tables.Count - 1
      result(i) = tables(i)
      names(i) = result(i).FriendlyName
    Next

    If sorted Then
      ' Array.Sort with a keys array reorders result in step with the friendly names; without
      ' sorting, the database's table order stays.
      Array.Sort(names, result)
    End If

    Return result
  End Function

  Public Function SetFieldsShouldNotBeModified(ByVal fieldName As String, ByVal fieldType As Type, ByVal exceptionTargetTables As Table(), ByVal exceptionFields As Field()) As Int32
    ' Marks matching fields as not to be modified and returns how many matched, counting fields
    ' that were already marked.
    Dim result As Int32

    If fieldName Is Nothing Then
      fieldName = String.Empty
    End If

    ' Filters combine: system fields are always skipped; an empty or Nothing name and a Nothing
    ' type match everything; the type must match exactly, so subclasses do not match; listed
    ' exception fields are skipped, as are references whose master is in exceptionTargetTables.
    ' With all filters Nothing, every non-system field is marked.
    For Each field As Field In Me.Fields
      If Not field.IsSystemField Then
        If fieldName.Length = 0 OrElse field.Name = fieldName Then
          If fieldType Is Nothing OrElse field.GetType Is fieldType Then
            If exceptionFields Is Nothing OrElse Array.IndexOf(exceptionFields, field) < 0 Then
              If Not (exceptionTargetTables IsNot Nothing AndAlso TypeOf field Is ReferenceField AndAlso Array.IndexOf(exceptionTargetTables, DirectCast(field, ReferenceField).MasterTable) >= 0) Then
                field.ShouldNotBeModified = True
                result += 1
              End If
            End If
          End If
        End If
      End If
    Next

    Return result
  End Function

  ''' <summary>
  ''' The base implementation registers no scopes; derived tables override it.
  ''' </summary>
  Public Overridable Sub RegisterVersioningScopes(ByVal application As ApplicationDescription) Implements IVersionable.RegisterVersioningScopes
  End Sub

  Private Readonly _Hints As New HintBaseCollection(Me)
  Public ReadOnly Property Hints() As HintBaseCollection Implements IHintable.Hints
    Get
      Return _Hints
    End Get
  End Property

  ''' <summary>
  ''' Returnes a <see cref="FieldCollection"></see> containing all fields
  ''' that belong to a UniqueIndex (except system fields and ServerDetermined fields).
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function GetFieldsOfUniqueIndexes() As FieldCollection
    ' The dictionary serves as a set of unique-index fields, leaving out system and
    ' server-determined fields; the second loop returns them once each, in the table's field order
    ' rather than index order.
    Dim fieldsOfUniqueIndexes As New Dictionary(Of Field, Boolean)
    Dim fields As FieldCollection
    For Each index As Index In Me.Indexes
      If index.Unique Then
        For Each IndexField As IndexField In index.Fields
          Dim field As Field = IndexField.Field
          If Not field.IsSystemField AndAlso Not field.IsServerDetermined AndAlso Not fieldsOfUniqueIndexes.ContainsKey(field) Then
            fieldsOfUniqueIndexes.Add(field, True)
          End If
        Next
      End If
    Next
    fields = New FieldCollection(False, Me)
    For Each field As Field In Me.Fields
      If fieldsOfUniqueIndexes.ContainsKey(field) Then
        fields.Add(field)
      End If
    Next
    Return fields
  End Function

  ''' <summary>
  ''' Sucht nach den ReferenceFields auf andere Tabellen, die bei der Prüfung
  ''' der Sichtbarkeit von restricted Rows der Tabelle übersprungen werden können.
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function FindReferenceFieldsSkippableForVisibilityCheck() As Collection(Of ReferenceField)
    ' For each arbitrary restriction, looks at every reference to another table from whose master
    ' the restricted table can be reached, without nullable references and without passing
    ' select-restricted tables, the master included.
    Dim result As New Collection(Of ReferenceField)
    For Each are As ArbitraryRestriction In Me.Parent.ArbitraryRestrictions
      Dim refCandidates As New List(Of ReferenceField)
      Dim cnt As Int32 = 0
      Dim shortest As ReferenceField = Nothing
      Dim shortestLen As Int32
      For Each field In Me.Fields
        Dim refField As ReferenceField = TryCast(field, ReferenceField)
        If refField IsNot Nothing AndAlso Not refField.MasterTable Is Me Then
          Dim sp As New Stack(Of ReferenceField)
          Dim path() As ReferenceField = Nothing
          ' The path is searched from the master, so its length is one less than the distance from
          ' this table; the comparison between candidates is unaffected.
          Me.FindShortestPath(refField.MasterTable, are.Table, sp, False, path, False)
          If path IsNot Nothing Then
            refCandidates.Add(refField)
            ' Nullable references become candidates but are not counted and can never be the
            ' shortest.
            If Not refField.IsNullable Then
              cnt += 1
              Dim l As Int32 = path.Length
              If shortest Is Nothing OrElse l < shortestLen Then
                shortestLen = l
                shortest = refField
              End If
            End If
          End If
        End If
      Next
      ' Only when at least two non-nullable references reach the restricted table are all
      ' candidates except the shortest returned. Example: non-nullable A with path length 1,
      ' non-nullable B with 2 and nullable C give count 2 and shortest A, so B and C are returned;
      ' with A as the only non-nullable one, nothing is returned.
      If cnt > 1 Then
        For Each rf As ReferenceField In refCandidates
          If rf IsNot shortest AndAlso Not result.Contains(rf) Then
            result.Add(rf)
          End If
        Next
      End If
    Next
    Return result
  End Function

#Region "DataGate"
  Public Function CreateEditAccessor() As DataAccessor
    Return New DataAccessor(Me)
  End Function

  Public Function CreateImportByImportKeyAccessor() As DataAccessor
    ' Uses the import-key view, so Check or AddGetByImportKeyView must have run first.
    Return New DataAccessor(DefaultObjects.DBFactory, Me.GetByImportKeyView, DataAccessorImportStyle.ImportByImportIndex)
  End Function
#End Region

#Region "FindRows"
  Public Function FindRows(ByVal transaction As IDbTransaction, ByVal maxRows As Int32, ByVal sortedResults As Boolean, ByVal ParamArray fieldsToReturn() As Field) As DataTable
    ' No criteria: the equality overload receives empty field and value arrays, so only the
    ' arbitrary restrictions filter the result.
    Return FindRows(transaction, New Field() {}, New Object() {}, maxRows, sortedResults, fieldsToReturn)
  End Function

  Public Function FindRows(ByVal maxRows As Int32, ByVal sortedResults As Boolean, ByVal ParamArray fieldsToReturn() As Field) As DataTable
    Return FindRows(Nothing, New Field() {}, New Object() {}, maxRows, sortedResults, fieldsToReturn)
  End Function

  Public Function FindRows(ByVal transaction As IDbTransaction, ByVal maxRows As Int32, ByVal sortedResults As Boolean) As DataTable
    Return FindRows(transaction, New Field() {}, New Object() {}, maxRows, sortedResults, Nothing)
  End Function

  Public Function FindRows(ByVal maxRows As Int32, ByVal sortedResults As Boolean) As DataTable
    Return FindRows(Nothing, New Field() {}, New Object() {}, maxRows, sortedResults, Nothing)
  End Function

  Public Function CreateCriteria() As SearchCriteriaCollection
    ' Bound to the current find view, which is Nothing until AddFindView or Check has run.
    Return New SearchCriteriaCollection(Me.FindView)
  End Function

  Public Function FindRows(ByVal transaction As IDbTransaction, ByVal fields() As Field, ByVal comparisons() As ComparisonType, _
                           ByVal fieldValues() As Object, ByVal maxRows As Int32, ByVal sortedResults As Boolean, _
                           ByVal ParamArray fieldsToReturn() As Field) As DataTable
    Return Me.FindRows(transaction, False, fields, comparisons, fieldValues, maxRows, sortedResults, fieldsToReturn)
  End Function

  Public Function FindRows(ByVal transaction As IDbTransaction, ByVal ignoreArbitraryRestrictions As Boolean, ByVal fields() As Field, ByVal comparisons() As ComparisonType, _
                           ByVal fieldValues() As Object, ByVal maxRows As Int32, ByVal sortedResults As Boolean, _
                           ByVal ParamArray fieldsToReturn() As Field) As DataTable
    ' All Field-based FindRows overloads end here. The arrays run in parallel: fields(i) is
    ' compared with fieldValues(i) using comparisons(i), so all three must have the same length.
    Dim criterias As SearchCriteriaCollection
    Dim fieldsToReturnInView() As ViewField
    Dim dataAccessorInstance As DataAccessor

    If fields Is Nothing Then
      Throw New ArgumentNullException("fields")
    End If
    If fieldValues Is Nothing Then
      Throw New ArgumentNullException("fieldValues")
    End If
    If fields.Length <> comparisons.Length Then
      Throw New InvalidOperationException("fields and comparisons must have the same number of members.")
    End If
    If fields.Length <> fieldValues.Length Then
      Throw New InvalidOperationException("fields and values must have the same number of members.")
    End If
    ' maxRows is only checked for being non-negative; how zero is interpreted is left to
    ' DataAccessor.
    If maxRows < 0 Then
      Throw New ArgumentOutOfRangeException("maxRows", "maxRows must not be negative.")
    End If

    criterias = New SearchCriteriaCollection(Me.FindView)
    For i As Int32 = 0 To fields.Length - 1
      ' A field becomes a criterion through its filter field when it has one, otherwise through
      ' its display field, so a field that is shown but not searchable can still be searched for
      ' here.
      Dim fv As ViewField = Me.FindView.FindFilterField(fields(i))
      If fv Is Nothing Then
        fv = Me.FindView.FindDisplayField(fields(i))
      End If
      criterias.Add(New NumberedViewFieldSearchCriteria(fv, comparisons(i), fieldValues(i)))
    Next
    ' Unless ignored, every arbitrary restriction expression becomes a further criterion, and the
    ' accessor is told the same choice below.
    If Not ignoreArbitraryRestrictions Then
      For Each are As ArbitraryRestrictionExpression In Me.ArbitraryRestrictionExpressions
        criterias.Add(New ArbitraryRestrictionSearchCriteria(are))
      Next
    End If
    criterias.MaxRows = maxRows
    criterias.SortedResults = sortedResults

    ' Nothing or an empty list of return fields passes Nothing to the accessor; otherwise each
    ' field is mapped to its find view display field.
    If fieldsToReturn Is Nothing OrElse fieldsToReturn.Length = 0 Then
      fieldsToReturnInView = Nothing
    Else
      ReDim fieldsToReturnInView(fieldsToReturn.Length - 1)
      For i As Int32 = 0 To fieldsToReturn.Length - 1
        fieldsToReturnInView(i) = Me.FindView.FindDisplayField(fieldsToReturn(i))
      Next
    End If

    dataAccessorInstance = New DataAccessor(DefaultObjects.DBFactory, criterias, fieldsToReturnInView)
    dataAccessorInstance.IgnoreArbitraryRestrictions = ignoreArbitraryRestrictions
    dataAccessorInstance.LoadData(transaction)
    ' The result is the first table of the data set the accessor loaded.
    Return dataAccessorInstance.Data.Tables(0)
  End Function

  Public Function FindRows(ByVal transaction As IDbTransaction, ByVal fields() As Field, _
                           ByVal fieldValues() As Object, ByVal maxRows As Int32, ByVal sortedResults As Boolean, _
                           ByVal ParamArray fieldsToReturn() As Field) As DataTable
    Return Me.FindRows(transaction, False, fields, fieldValues, maxRows, sortedResults, fieldsToReturn)
  End Function

  Public Function FindRows(ByVal transaction As IDbTransaction, ByVal ignoreArbitraryRestrictions As Boolean, ByVal fields() As Field, _
                          ByVal fieldValues() As Object, ByVal maxRows As Int32, ByVal sortedResults As Boolean, _
                          ByVal ParamArray fieldsToReturn() As Field) As DataTable
    ' Builds an Equals comparison for every field, so this overload is an exact-match search; with
    ' empty field arrays the loop does not run.
    Dim comparisons(fields.Length - 1) As ComparisonType
    For i As Int32 = 0 To fields.Length - 1

      comparisons(i) = ComparisonType.Equals
    Next
    Return Me.FindRows(transaction, ignoreArbitraryRestrictions, fields, comparisons, fieldValues, maxRows, sortedResults, fieldsToReturn)
  End Function

  Public Function FindRows(ByVal fields() As Field, ByVal comparisons() As ComparisonType, _
                           ByVal fieldValues() As Object, ByVal maxRows As Int32, ByVal sortedResults As Boolean, _
                           ByVal ParamArray fieldsToReturn() As Field) As DataTable
    Return Me.FindRows(Nothing, fields, comparisons, fieldValues, maxRows, sortedResults, fieldsToReturn)
  End Function

  Public Function FindRows(ByVal fields() As Field, _
                           ByVal fieldValues() As Object, ByVal maxRows As Int32, ByVal sortedResults As Boolean, _
                           ByVal ParamArray fieldsToReturn() As Field) As DataTable
    Return Me.FindRows(Nothing, fields, fieldValues, maxRows, sortedResults, fieldsToReturn)
  End Function

  Public Function FindRows(ByVal transaction As IDbTransaction, ByVal field As Field, ByVal comparison As ComparisonType, _
                           ByVal value As Object, ByVal maxRows As Int32, ByVal sortedResults As Boolean, _
                           ByVal ParamArray fieldsToReturn() As Field) As DataTable
    Return Me.FindRows(transaction, New Field() {field}, New ComparisonType() {comparison}, New Object() {value}, maxRows, sortedResults, fieldsToReturn)
  End Function

  Public Function FindRows(ByVal transaction As IDbTransaction, ByVal ignoreArbitraryRestrictions As Boolean, ByVal field As Field, ByVal comparison As ComparisonType, _
                           ByVal value As Object, ByVal maxRows As Int32, ByVal sortedResults As Boolean, _
                           ByVal ParamArray fieldsToReturn() As Field) As DataTable
    Return Me.FindRows(transaction, ignoreArbitraryRestrictions, New Field() {field}, New ComparisonType() {comparison}, New Object() {value}, maxRows, sortedResults, fieldsToReturn)
  End Function

  Public Function FindRows(ByVal transaction As IDbTransaction, ByVal field As Field, _
                           ByVal value As Object, ByVal maxRows As Int32, ByVal sortedResults As Boolean, _
                           ByVal ParamArray fieldsToReturn() As Field) As DataTable
    Return Me.FindRows(transaction, New Field() {field}, New Object() {value}, maxRows, sortedResults, fieldsToReturn)
  End Function

  Public Function FindRows(ByVal transaction As IDbTransaction, ByVal ignoreArbitraryRestrictions As Boolean, ByVal field As Field, _
                           ByVal value As Object, ByVal maxRows As Int32, ByVal sortedResults As Boolean, _
                           ByVal ParamArray fieldsToReturn() As Field) As DataTable
    Return Me.FindRows(transaction, ignoreArbitraryRestrictions, New Field() {field}, New Object() {value}, maxRows, sortedResults, fieldsToReturn)
  End Function

  Public Function FindRows(ByVal field As Field, ByVal value As Object, ByVal comparison As ComparisonType, ByVal maxRows As Int32, _
                           ByVal sortedResults As Boolean, ByVal ParamArray fieldsToReturn() As Field) As DataTable
    Return Me.FindRows(Nothing, field, comparison, value, maxRows, sortedResults, fieldsToReturn)
  End Function

  Public Function FindRows(ByVal field As Field, ByVal value As Object, ByVal maxRows As Int32, _
                           ByVal sortedResults As Boolean, ByVal ParamArray fieldsToReturn() As Field) As DataTable
    Return Me.FindRows(Nothing, field, value, maxRows, sortedResults, fieldsToReturn)
  End Function

  Public Function FindRows(ByVal transaction As IDbTransaction, ByVal fieldNames() As String, ByVal comparisons() As ComparisonType, _
                           ByVal fieldValues() As Object, ByVal maxRows As Int32, ByVal sortedResults As Boolean, _
                           ByVal ParamArray fieldNamesToReturn() As String) As DataTable
    Return Me.FindRows(transaction, False, fieldNames, comparisons, fieldValues, maxRows, sortedResults, fieldNamesToReturn)
  End Function

  Public Function FindRows(ByVal transaction As IDbTransaction, ByVal ignoreArbitraryRestrictions As Boolean, ByVal fieldNames() As String, ByVal comparisons() As ComparisonType, _
                           ByVal fieldValues() As Object, ByVal maxRows As Int32, ByVal sortedResults As Boolean, _
                           ByVal ParamArray fieldNamesToReturn() As String) As DataTable
    ' Names are resolved through the field collection. A ParamArray left out arrives as an empty
    ' array, which maps to an empty Field array that the central overload treats like Nothing.
    Dim fields(fieldNames.Length - 1) As Field
    Dim fieldsToReturn() As Field

    For i As Int32 = 0 To fieldNames.Length - 1
      fields(i) = Me.Fields(fieldNames(i))
    Next

    If fieldNamesToReturn Is Nothing Then
      fieldsToReturn = Nothing
    Else
      ReDim fieldsToReturn(fieldNamesToReturn.Length - 1)
      For i As Int32 = 0 To fieldNamesToReturn.Length - 1
        fieldsToReturn(i) = Me.Fields(fieldNamesToReturn(i))
      Next
    End If
    Return Me.FindRows(transaction, ignoreArbitraryRestrictions, fields, comparisons, fieldValues, maxRows, sortedResults, fieldsToReturn)
  End Function

  Public Function FindRows(ByVal transaction As IDbTransaction, ByVal fieldNames() As String, _
                           ByVal fieldValues() As Object, ByVal maxRows As Int32, ByVal sortedResults As Boolean, _
                           ByVal ParamArray fieldNamesToReturn() As String) As DataTable
    Return Me.FindRows(transaction, False, fieldNames, fieldValues, maxRows, sortedResults, fieldNamesToReturn)
  End Function

  Public Function FindRows(ByVal transaction As IDbTransaction, ByVal ignoreArbitraryRestrictions As Boolean, ByVal fieldNames() As String, _
                           ByVal fieldValues() As Object, ByVal maxRows As Int32, ByVal sortedResults As Boolean, _
                           ByVal ParamArray fieldNamesToReturn() As String) As DataTable
    Dim fields(fieldNames.Length - 1) As Field
    Dim fieldsToReturn() As Field

    For i As Int32 = 0 To fieldNames.Length - 1
      fields(i) = Me.Fields(fieldNames(i))
    Next

    If fieldNamesToReturn Is Nothing Then
      fieldsToReturn = Nothing
    Else
      ReDim fieldsToReturn(fieldNamesToReturn.Length - 1)
      For i As Int32 = 0 To fieldNamesToReturn.Length - 1
        fieldsToReturn(i) = Me.Fields(fieldNamesToReturn(i))
      Next
    End If
    Return Me.FindRows(transaction, ignoreArbitraryRestrictions, fields, fieldValues, maxRows, sortedResults, fieldsToReturn)
  End Function

  Public Function FindRows(ByVal fieldNames() As String, ByVal comparisons() As ComparisonType, _
                           ByVal fieldValues() As Object, ByVal maxRows As Int32, ByVal sortedResults As Boolean, _
                           ByVal ParamArray fieldNamesToReturn() As String) As DataTable
    Return Me.FindRows(Nothing, fieldNames, comparisons, fieldValues, maxRows, sortedResults, fieldNamesToReturn)
  End Function

  Public Function FindRows(ByVal fieldNames() As String, _
                           ByVal fieldValues() As Object, ByVal maxRows As Int32, ByVal sortedResults As Boolean, _
                           ByVal ParamArray fieldNamesToReturn() As String) As DataTable
    Return Me.FindRows(Nothing, fieldNames, fieldValues, maxRows, sortedResults, fieldNamesToReturn)
  End Function

  Public Function FindRows(ByVal transaction As IDbTransaction, ByVal fieldName As String, ByVal comparison As ComparisonType, _
                           ByVal fieldValue As Object, ByVal maxRows As Int32, ByVal sortedResults As Boolean, _
                           ByVal ParamArray fieldNamesToReturn() As String) As DataTable
    Return Me.FindRows(transaction, New String() {fieldName}, New ComparisonType() {comparison}, New Object() {fieldValue}, maxRows, sortedResults, fieldNamesToReturn)
  End Function

  Public Function FindRows(ByVal transaction As IDbTransaction, ByVal ignoreArbitraryRestrictions As Boolean, ByVal fieldName As String, ByVal comparison As ComparisonType, _
                           ByVal fieldValue As Object, ByVal maxRows As Int32, ByVal sortedResults As Boolean, _
                           ByVal ParamArray fieldNamesToReturn() As String) As DataTable
    Return Me.FindRows(transaction, ignoreArbitraryRestrictions, New String() {fieldName}, New ComparisonType() {comparison}, New Object() {fieldValue}, maxRows, sortedResults, fieldNamesToReturn)
  End Function

  Public Function FindRows(ByVal transaction As IDbTransaction, ByVal fieldName As String, _
                           ByVal fieldValue As Object, ByVal maxRows As Int32, ByVal sortedResults As Boolean, _
                           ByVal ParamArray fieldNamesToReturn() As String) As DataTable
    Return Me.FindRows(transaction, New String() {fieldName}, New Object() {fieldValue}, maxRows, sortedResults, fieldNamesToReturn)
  End Function

  Public Function FindRows(ByVal transaction As IDbTransaction, ByVal ignoreArbitraryRestrictions As Boolean, ByVal fieldName As String, _
                           ByVal fieldValue As Object, ByVal maxRows As Int32, ByVal sortedResults As Boolean, _
                           ByVal ParamArray fieldNamesToReturn() As String) As DataTable
    Return Me.FindRows(transaction, ignoreArbitraryRestrictions, New String() {fieldName}, New Object() {fieldValue}, maxRows, sortedResults, fieldNamesToReturn)
  End Function

  Public Function FindRows(ByVal fieldName As String, ByVal comparison As ComparisonType, _
                           ByVal fieldValue As Object, ByVal maxRows As Int32, ByVal sortedResults As Boolean, _
                           ByVal ParamArray fieldNamesToReturn() As String) As DataTable
    Return Me.FindRows(Nothing, fieldName, comparison, fieldValue, maxRows, sortedResults, fieldNamesToReturn)
  End Function

  Public Function FindRows(ByVal fieldName As String, ByVal fieldValue As Object, ByVal maxRows As Int32, ByVal sortedResults As Boolean, _
                           ByVal ParamArray fieldNamesToReturn() As String) As DataTable
    Return Me.FindRows(Nothing, fieldName, fieldValue, maxRows, sortedResults, fieldNamesToReturn)
  End Function
#End Region

#Region "FindRows without fieldsToReturn"
  ''' <summary>
  ''' These overloads pass Nothing for the return fields, so the accessor receives no field
  ''' selection.
  ''' </summary>
  Public Function FindRows(ByVal transaction As IDbTransaction, ByVal fields() As Field, ByVal comparisons() As ComparisonType, _
                           ByVal fieldValues() As Object, ByVal maxRows As Int32, ByVal sortedResults As Boolean) As DataTable
    Return Me.FindRows(transaction, fields, comparisons, fieldValues, maxRows, sortedResults, Nothing)
  End Function

  Public Function FindRows(ByVal transaction As IDbTransaction, ByVal fields() As Field, _
                           ByVal fieldValues() As Object, ByVal maxRows As Int32, ByVal sortedResults As Boolean) As DataTable
    Return Me.FindRows(transaction, fields, fieldValues, maxRows, sortedResults, Nothing)
  End Function

  Public Function FindRows(ByVal fields() As Field, ByVal comparisons() As ComparisonType, _
                           ByVal fieldValues() As Object, ByVal maxRows As Int32, ByVal sortedResults As Boolean) As DataTable
    Return Me.FindRows(fields, comparisons, fieldValues, maxRows, sortedResults, Nothing)
  End Function

  Public Function FindRows(ByVal fields() As Field, _
                           ByVal fieldValues() As Object, ByVal maxRows As Int32, ByVal sortedResults As Boolean) As DataTable
    Return Me.FindRows(fields, fieldValues, maxRows, sortedResults, Nothing)
  End Function

  Public Function FindRows(ByVal transaction As IDbTransaction, ByVal field As Field, ByVal comparison As ComparisonType, _
                           ByVal value As Object, ByVal maxRows As Int32, ByVal sortedResults As Boolean) As DataTable
    Return Me.FindRows(transaction, field, comparison, value, maxRows, sortedResults, Nothing)
  End Function

  Public Function FindRows(ByVal transaction As IDbTransaction, ByVal field As Field, _
                           ByVal value As Object, ByVal maxRows As Int32, ByVal sortedResults As Boolean) As DataTable
    Return Me.FindRows(transaction, field, value, maxRows, sortedResults, Nothing)
  End Function

  Public Function FindRows(ByVal field As Field, ByVal comparison As ComparisonType, _
                           ByVal value As Object, ByVal maxRows As Int32, ByVal sortedResults As Boolean) As DataTable
    Return Me.FindRows(Nothing, field, comparison, value, maxRows, sortedResults)
  End Function

  Public Function FindRows(ByVal field As Field, ByVal value As Object, ByVal maxRows As Int32, ByVal sortedResults As Boolean) As DataTable
    Return Me.FindRows(Nothing, field, value, maxRows, sortedResults)
  End Function

  Public Function FindRows(ByVal transaction As IDbTransaction, ByVal fieldNames() As String, ByVal comparisons() As ComparisonType, _
                           ByVal fieldValues() As Object, ByVal maxRows As Int32, ByVal sortedResults As Boolean) As DataTable
    Return Me.FindRows(transaction, fieldNames, comparisons, fieldValues, maxRows, sortedResults, Nothing)
  End Function

  Public Function FindRows(ByVal transaction As IDbTransaction, ByVal fieldNames() As String, _
                            ByVal fieldValues() As Object, ByVal maxRows As Int32, ByVal sortedResults As Boolean) As DataTable
    Return Me.FindRows(transaction, fieldNames, fieldValues, maxRows, sortedResults, Nothing)
  End Function

  Public Function FindRows(ByVal fieldNames() As String, ByVal comparisons() As ComparisonType, _
                           ByVal fieldValues() As Object, ByVal maxRows As Int32, ByVal sortedResults As Boolean) As DataTable
    Return Me.FindRows(Nothing, fieldNames, comparisons, fieldValues, maxRows, sortedResults, Nothing)
  End Function

  Public Function FindRows(ByVal fieldNames() As String, _
                           ByVal fieldValues() As Object, ByVal maxRows As Int32, ByVal sortedResults As Boolean) As DataTable
    Return Me.FindRows(Nothing, fieldNames, fieldValues, maxRows, sortedResults, Nothing)
  End Function

  Public Function FindRows(ByVal transaction As IDbTransaction, ByVal fieldName As String, ByVal comparison As ComparisonType, _
                           ByVal fieldValue As Object, ByVal maxRows As Int32, ByVal sortedResults As Boolean) As DataTable
    Return Me.FindRows(transaction, fieldName, comparison, fieldValue, maxRows, sortedResults, Nothing)
  End Function

  Public Function FindRows(ByVal transaction As IDbTransaction, ByVal fieldName As String, _
                           ByVal fieldValue As Object, ByVal maxRows As Int32, ByVal sortedResults As Boolean) As DataTable
    Return Me.FindRows(transaction, fieldName, fieldValue, maxRows, sortedResults, Nothing)
  End Function


  Public Function FindRows(ByVal fieldName As String, ByVal comparison As ComparisonType, _
                           ByVal fieldValue As Object, ByVal maxRows As Int32, ByVal sortedResults As Boolean) As DataTable
    Return Me.FindRows(Nothing, fieldName, comparison, fieldValue, maxRows, sortedResults, Nothing)
  End Function

  Public Function FindRows(ByVal fieldName As String, ByVal fieldValue As Object, ByVal maxRows As Int32, ByVal sortedResults As Boolean) As DataTable
    Return Me.FindRows(Nothing, fieldName, fieldValue, maxRows, sortedResults, Nothing)
  End Function

#End Region

#Region "Find PrimaryKeys"
  Private Function ExtractPrimaryKeys(ByVal table As DataTable) As Guid()
    ' Reads column 0 of every row as a Guid; the callers request the primary key as the only
    ' return field, so that column holds the key. No rows give an array with upper bound -1, an
    ' empty array.
    If table Is Nothing Then
      Throw New ArgumentNullException("table")
    End If
    Dim result(table.Rows.Count - 1) As Guid
    For i As Int32 = 0 To result.Length - 1
      result(i) = DirectCast(table.Rows(i)(0), Guid)
    Next
    Return result
  End Function

  Public Function FindPrimaryKeys(ByVal transaction As IDbTransaction, ByVal maxRows As Int32, ByVal sortedResults As Boolean) As Guid()
    ' Each FindPrimaryKeys overload runs the matching FindRows with only the primary key returned
    ' and extracts the keys; the name-based ones pass PrimaryKeyFieldName, which the field
    ' collection resolves to the same field.
    Return Me.ExtractPrimaryKeys(Me.FindRows(transaction, New Field() {}, New Object() {}, maxRows, sortedResults, Me.PrimaryKeyField))
  End Function

  Public Function FindPrimaryKeys(ByVal transaction As IDbTransaction, ByVal ignoreArbitraryRestrictions As Boolean, ByVal maxRows As Int32, ByVal sortedResults As Boolean) As Guid()
    Return Me.ExtractPrimaryKeys(Me.FindRows(transaction, ignoreArbitraryRestrictions, New Field() {}, New Object() {}, maxRows, sortedResults, Me.PrimaryKeyField))
  End Function

  Public Function FindPrimaryKeys(ByVal maxRows As Int32, ByVal sortedResults As Boolean) As Guid()
    Return Me.FindPrimaryKeys(Nothing, maxRows, sortedResults)
  End Function

  Public Function FindPrimaryKeys(ByVal transaction As IDbTransaction, ByVal fields() As Field, ByVal comparisons() As ComparisonType, _
                         ByVal fieldValues() As Object, ByVal maxRows As Int32, ByVal sortedResults As Boolean) As Guid()
    Return Me.ExtractPrimaryKeys(Me.FindRows(transaction, fields, comparisons, fieldValues, maxRows, sortedResults, Me.PrimaryKeyField))
  End Function

  Public Function FindPrimaryKeys(ByVal transaction As IDbTransaction, ByVal ignoreArbitraryRestrictions As Boolean, ByVal fields() As Field, ByVal comparisons() As ComparisonType, _
                         ByVal fieldValues() As Object, ByVal maxRows As Int32, ByVal sortedResults As Boolean) As Guid()
    Return Me.ExtractPrimaryKeys(Me.FindRows(transaction, ignoreArbitraryRestrictions, fields, comparisons, fieldValues, maxRows, sortedResults, Me.PrimaryKeyField))
  End Function

  Public Function FindPrimaryKeys(ByVal transaction As IDbTransaction, ByVal fields() As Field, ByVal fieldValues() As Object, ByVal maxRows As Int32, ByVal sortedResults As Boolean) As Guid()
    Return Me.ExtractPrimaryKeys(Me.FindRows(transaction, fields, fieldValues, maxRows, sortedResults, Me.PrimaryKeyField))
  End Function

  Public Function FindPrimaryKeys(ByVal transaction As IDbTransaction, ByVal ignoreArbitraryRestrictions As Boolean, ByVal fields() As Field, ByVal fieldValues() As Object, ByVal maxRows As Int32, ByVal sortedResults As Boolean) As Guid()
    Return Me.ExtractPrimaryKeys(Me.FindRows(transaction, ignoreArbitraryRestrictions, fields, fieldValues, maxRows, sortedResults, Me.PrimaryKeyField))
  End Function

  Public Function FindPrimaryKeys(ByVal fields() As Field, ByVal comparisons() As ComparisonType, _
                         ByVal fieldValues() As Object, ByVal maxRows As Int32, ByVal sortedResults As Boolean) As Guid()
    Return Me.ExtractPrimaryKeys(Me.FindRows(fields, comparisons, fieldValues, maxRows, sortedResults, Me.PrimaryKeyField))
  End Function

  Public Function FindPrimaryKeys(ByVal fields() As Field, ByVal fieldValues() As Object, ByVal maxRows As Int32, ByVal sortedResults As Boolean) As Guid()
    Return Me.ExtractPrimaryKeys(Me.FindRows(fields, fieldValues, maxRows, sortedResults, Me.PrimaryKeyField))
  End Function

  Public Function FindPrimaryKeys(ByVal transaction As IDbTransaction, ByVal field As Field, ByVal comparison As ComparisonType, _
                             ByVal value As Object, ByVal maxRows As Int32, ByVal sortedResults As Boolean) As Guid()
    Return Me.ExtractPrimaryKeys(Me.FindRows(transaction, field, comparison, value, maxRows, sortedResults, Me.PrimaryKeyField))
  End Function

  Public Function FindPrimaryKeys(ByVal transaction As IDbTransaction, ByVal ignoreArbitraryRestrictions As Boolean, ByVal field As Field, ByVal comparison As ComparisonType, _
                             ByVal value As Object, ByVal maxRows As Int32, ByVal sortedResults As Boolean) As Guid()
    Return Me.ExtractPrimaryKeys(Me.FindRows(transaction, ignoreArbitraryRestrictions, field, comparison, value, maxRows, sortedResults, Me.PrimaryKeyField))
  End Function

  Public Function FindPrimaryKeys(ByVal transaction As IDbTransaction, ByVal field As Field, _
                             ByVal value As Object, ByVal maxRows As Int32, ByVal sortedResults As Boolean) As Guid()
    Return Me.ExtractPrimaryKeys(Me.FindRows(transaction, field, value, maxRows, sortedResults, Me.PrimaryKeyField))
  End Function

  Public Function FindPrimaryKeys(ByVal transaction As IDbTransaction, ByVal ignoreArbitraryRestrictions As Boolean, ByVal field As Field, _
                             ByVal value As Object, ByVal maxRows As Int32, ByVal sortedResults As Boolean) As Guid()
    Return Me.ExtractPrimaryKeys(Me.FindRows(transaction, ignoreArbitraryRestrictions, field, value, maxRows, sortedResults, Me.PrimaryKeyField))
  End Function

  Public Function FindPrimaryKeys(ByVal field As Field, ByVal comparison As ComparisonType, _
                             ByVal value As Object, ByVal maxRows As Int32, ByVal sortedResults As Boolean) As Guid()
    Return Me.ExtractPrimaryKeys(Me.FindRows(Nothing, field, comparison, value, maxRows, sortedResults, Me.PrimaryKeyField))
  End Function

  Public Function FindPrimaryKeys(ByVal field As Field, ByVal value As Object, ByVal maxRows As Int32, ByVal sortedResults As Boolean) As Guid()
    Return Me.ExtractPrimaryKeys(Me.FindRows(Nothing, field, value, maxRows, sortedResults, Me.PrimaryKeyField))
  End Function

  Public Function FindPrimaryKeys(ByVal transaction As IDbTransaction, ByVal fieldNames() As String, ByVal comparisons() As ComparisonType, _
                         ByVal fieldValues() As Object, ByVal maxRows As Int32, ByVal sortedResults As Boolean) As Guid()
    Return Me.ExtractPrimaryKeys(Me.FindRows(transaction, fieldNames, comparisons, fieldValues, maxRows, sortedResults, PrimaryKeyFieldName))
  End Function

  Public Function FindPrimaryKeys(ByVal transaction As IDbTransaction, ByVal ignoreArbitraryRestrictions As Boolean, ByVal fieldNames() As String, ByVal comparisons() As ComparisonType, _
                         ByVal fieldValues() As Object, ByVal maxRows As Int32, ByVal sortedResults As Boolean) As Guid()
    Return Me.ExtractPrimaryKeys(Me.FindRows(transaction, ignoreArbitraryRestrictions, fieldNames, comparisons, fieldValues, maxRows, sortedResults, PrimaryKeyFieldName))
  End Function

  Public Function FindPrimaryKeys(ByVal transaction As IDbTransaction, ByVal fieldNames() As String, ByVal fieldValues() As Object, ByVal maxRows As Int32, ByVal sortedResults As Boolean) As Guid()
    Return Me.ExtractPrimaryKeys(Me.FindRows(transaction, fieldNames, fieldValues, maxRows, sortedResults, PrimaryKeyFieldName))
  End Function

  Public Function FindPrimaryKeys(ByVal transaction As IDbTransaction, ByVal ignoreArbitraryRestrictions As Boolean, ByVal fieldNames() As String, ByVal fieldValues() As Object, ByVal maxRows As Int32, ByVal sortedResults As Boolean) As Guid()
    Return Me.ExtractPrimaryKeys(Me.FindRows(transaction, ignoreArbitraryRestrictions, fieldNames, fieldValues, maxRows, sortedResults, PrimaryKeyFieldName))
  End Function

  Public Function FindPrimaryKeys(ByVal fieldNames() As String, ByVal comparisons() As ComparisonType, _
                         ByVal fieldValues() As Object, ByVal maxRows As Int32, ByVal sortedResults As Boolean) As Guid()
    Return Me.FindPrimaryKeys(Nothing, fieldNames, comparisons, fieldValues, maxRows, sortedResults)
  End Function

  Public Function FindPrimaryKeys(ByVal fieldNames() As String, ByVal fieldValues() As Object, ByVal maxRows As Int32, ByVal sortedResults As Boolean) As Guid()
    Return Me.FindPrimaryKeys(Nothing, fieldNames, fieldValues, maxRows, sortedResults)
  End Function

  Public Function FindPrimaryKeys(ByVal transaction As IDbTransaction, ByVal fieldName As String, ByVal comparison As ComparisonType, _
                           ByVal fieldValue As Object, _
                           ByVal maxRows As Int32, ByVal sortedResults As Boolean) As Guid()
    Return Me.ExtractPrimaryKeys(Me.FindRows(transaction, fieldName, comparison, fieldValue, maxRows, sortedResults, PrimaryKeyFieldName))
  End Function

  Public Function FindPrimaryKeys(ByVal transaction As IDbTransaction, ByVal ignoreArbitraryRestrictions As Boolean, ByVal fieldName As String, ByVal comparison As ComparisonType, _
                           ByVal fieldValue As Object, _
                           ByVal maxRows As Int32, ByVal sortedResults As Boolean) As Guid()
    Return Me.ExtractPrimaryKeys(Me.FindRows(transaction, ignoreArbitraryRestrictions, fieldName, comparison, fieldValue, maxRows, sortedResults, PrimaryKeyFieldName))
  End Function

  Public Function FindPrimaryKeys(ByVal transaction As IDbTransaction, ByVal fieldName As String, _
                           ByVal fieldValue As Object, _
                           ByVal maxRows As Int32, ByVal sortedResults As Boolean) As Guid()
    Return Me.ExtractPrimaryKeys(Me.FindRows(transaction, fieldName, fieldValue, maxRows, sortedResults, PrimaryKeyFieldName))
  End Function

  Public Function FindPrimaryKeys(ByVal transaction As IDbTransaction, ByVal ignoreArbitraryRestrictions As Boolean, ByVal fieldName As String, _
                           ByVal fieldValue As Object, _
                           ByVal maxRows As Int32, ByVal sortedResults As Boolean) As Guid()
    Return Me.ExtractPrimaryKeys(Me.FindRows(transaction, ignoreArbitraryRestrictions, fieldName, fieldValue, maxRows, sortedResults, PrimaryKeyFieldName))
  End Function

  Public Function FindPrimaryKeys(ByVal fieldName As String, ByVal comparison As ComparisonType, _
                           ByVal fieldValue As Object, _
                           ByVal maxRows As Int32, ByVal sortedResults As Boolean) As Guid()
    Return Me.FindPrimaryKeys(Nothing, fieldName, comparison, fieldValue, maxRows, sortedResults)
  End Function

  Public Function FindPrimaryKeys(ByVal fieldName As String, ByVal fieldValue As Object, _
                           ByVal maxRows As Int32, ByVal sortedResults As Boolean) As Guid()
    Return Me.FindPrimaryKeys(Nothing, fieldName, fieldValue, maxRows, sortedResults)
  End Function
#End Region

  ''' <summary>
  ''' Specifies whether all ImportRows referencing this table's row should be deleted when
  ''' MergeImports is called without ignoring conflict rows.
  ''' </summary>
  ''' <remarks></remarks>
  Public Overridable ReadOnly Property AlwaysDeleteOnMerge() As Boolean
    Get
      ' The base table returns False; derived tables override it.
      Return False
    End Get
  End Property

#Region "IEquatable(Of Table)"

  Public Overloads Function Equals(other As Table) As Boolean Implements System.IEquatable(Of Table).Equals
    ' Equality is object identity: two Table instances with the same name are different.
    Return (other Is Me)
  End Function

#End Region

#Region "SupplementFieldViews"

  Private Readonly _SupplementFieldViews As New SupplementFieldViewCollection(True)

  Public ReadOnly Property SupplementFieldViews As SupplementFieldViewCollection
    Get
      Return _SupplementFieldViews
    End Get
  End Property

#End Region

#Region "DynamicFieldSupplements"

  Private ReadOnly _DynamicFieldSupplements As New DynamicFieldSupplementCollection

  Public ReadOnly Property DynamicFieldSupplements As DynamicFieldSupplementCollection
    Get
      Return _DynamicFieldSupplements
    End Get
  End Property

#End Region

#Region "TableActions"

  Private Readonly _TableActions As New TableActionBaseCollection(True)

  Public ReadOnly Property TableActions As TableActionBaseCollection
    Get
      Return _TableActions
    End Get
  End Property

#End Region

#Region "Documentation"

  Private Function AddPartialDiagram(ByVal headingLevel As Int32, ByVal level As Int32, ByVal diagramFolderName As String, ByVal filter As Predicate(Of Table), ByVal diagramFileNameSuffix As String, ByVal headingPrefix As String) As String
    ' Renders one partial diagram of the given depth into its own documenter and returns its HTML,
    ' so the four parallel calls in DocumentStructure share no documenter; the GIF is saved into
    ' diagramFolderName.
    Dim partialDoc As New HtmlDocumenter(headingLevel, diagramFolderName, True)
    Dim diagram As New DatabaseDiagram(Me, level, filter)
    Dim txt As String = level.ToString(CultureInfo.InvariantCulture)
    ' File name example: database Sales, table Orders, level 2 and suffix WithInfrastructureTables
    ' give Sales_Orders_2_WithInfrastructureTables.gif.
    Dim diagramFileName As String = Me.Parent.Name & "_" & Me.Name & "_" & txt
    If Not String.IsNullOrEmpty(diagramFileNameSuffix) Then
      diagramFileName &= "_" & diagramFileNameSuffix
    End If
    diagramFileName &= ".gif"
    Using bmp As Bitmap = diagram.ToBitmap()
      bmp.Save(Path.Combine(diagramFolderName, diagramFileName), System.Drawing.Imaging.ImageFormat.Gif)
    End Using
    ' The bookmark name combines the level and suffix, e.g.
    ' Table_Orders_PartialDiagram1WithoutInfrastructureTables, matching the contents links in
    ' DocumentStructure; the heading reads '1 level' or, for 2, '2 levels'.
    diagram.Document(partialDoc, "Table_" & Me.Name & "_PartialDiagram" & txt & diagramFileNameSuffix, "Partial Diagram (" & headingPrefix & ", " & txt & IIf(level = 1, " level", " levels").ToString() & ")", "Table_" & Me.Name & "_DiagramMap_" & txt & diagramFileNameSuffix, diagramFileName, Nothing)
    Return partialDoc.GetHtml()
  End Function

  Public Sub DocumentStructure(ByVal doc As HtmlDocumenter, ByVal multithreaded As Boolean)
    ' Without a diagram folder, no partial diagrams are rendered or listed.
    Me.DocumentStructure(doc, multithreaded, Nothing)
  End Sub


  Protected Sub DocumentSettings(ByVal doc As HtmlDocumenter)
    ' Documents every public property through the documenter; ExcludePropertyFromDocumentation
    ' keeps RowDescriptionFormatter out because it has its own section.
    doc.DocumentPublicProperties(Me, False)
  End Sub

  Private Sub DocumentDetailReferences(ByVal doc As HtmlDocumenter)
    doc.IncreaseHeadingLevel()
    doc.Bookmark("Table_" & Me.Name & "_DetailTableReferences")
    ' Self references are included, and rows are ordered by referencing table name, then field
    ' name; links point to the referencing table's page.
    Dim references As ReferenceField() = Me.FindDetailReferences(True, False).OrderBy( _
                                        Function(ref) ref.Parent.Name).ThenBy( _
                                          Function(ref) ref.Name).ToArray()
    doc.Heading(String.Format(CultureInfo.InvariantCulture, "Detail Table References ({0})", references.Length))
    If references.Length = 0 Then
      doc.Paragraph("(None)")
    Else
      doc.TableBegin()
      doc.TableRowBegin()
      doc.TableCell("Table")
      doc.TableCell("Field")
      doc.TableCell("IsNullable")
      doc.TableCell("Type")
      doc.TableCell("CascadeDeletes")
      doc.TableRowEnd()
      For Each field As ReferenceField In references
        doc.TableRowBegin()
        doc.TableCellBegin()
        doc.BookmarkExternalLinkListEntry(field.Parent.Name & ".html", doc.GetNamedObjectText(field.Parent, False, False), "Table_" & field.Parent.Name)
        doc.TableCellEnd()
        doc.TableCellBegin()
        doc.BookmarkExternalLinkListEntry(field.Parent.Name & ".html", doc.GetNamedObjectText(field, False, False), "Table_" & field.Parent.Name & "_Field_" & field.Name)
        doc.TableCellEnd()
        doc.TableCell(field.IsNullable.ToString)
        doc.TableCell(field.Type.ToString)
        doc.TableCell(field.CascadeDeletes.ToString)
        doc.TableRowEnd()
      Next
      doc.ListEnd()
      doc.TableCellEnd()
      doc.TableRowEnd()
      doc.TableEnd()
    End If
    doc.DecreaseHeadingLevel()
  End Sub

  Private Sub DocumentProcedureParameterReferences(ByVal doc As HtmlDocumenter)
    doc.IncreaseHeadingLevel()
    doc.Bookmark("Table_" & Me.Name & "_ProcedureParameterReferences")
    ' Procedures without parameters are skipped; procedures are ordered by name, and a parameter
    ' is kept when its template is a reference to this table or a multi-reference whose template
    ' reference targets this table.
    Dim queryList = (From proc In Me.Parent.Procedures
                     Where proc.Parameters IsNot Nothing
                     Order By proc.Name
                     From param In proc.Parameters
                     Select Procedure = proc, Parameter = param, Reference = TryCast(param.Template, ReferenceField), MultiReference = TryCast(param.Template, MultiReferenceValueField)
                     Where (Reference IsNot Nothing AndAlso Reference.MasterTable Is Me) OrElse (MultiReference IsNot Nothing AndAlso MultiReference.TemplateReference.MasterTable Is Me)).
                     ToList()

    doc.Heading(String.Format("Procedure Parameter References ({0})", queryList.Count))
    If queryList.Count = 0 Then
      doc.Paragraph("(None)")
    Else
      doc.TableBegin()
      doc.TableRowBegin()
      doc.TableCell("Procedure")
      doc.TableCell("Parameter")
      doc.TableCell("Direction")
      doc.TableCell("IsNullable")
      doc.TableRowEnd()
      For Each tuple In queryList
        doc.TableRowBegin()
        doc.TableCellBegin()
        doc.BookmarkExternalLinkListEntry("../" & Me.Parent.Name & ".html", doc.GetNamedObjectText(tuple.Procedure, False, False), "Procedure_" & tuple.Procedure.Name)
        doc.TableCellEnd()
        doc.TableCellBegin()
        doc.BookmarkExternalLinkListEntry("../" & Me.Parent.Name & ".html", doc.GetNamedObjectText(tuple.Parameter, False, False), "Procedure_" & tuple.Procedure.Name & "_Parameter_" & tuple.Parameter.Name)
        doc.TableCellEnd()
        doc.TableCell(tuple.Parameter.Direction.ToString())
        doc.TableCell(tuple.Parameter.Template.IsNullable.ToString())
        doc.TableRowEnd()
      Next tuple
      doc.TableEnd()
    End If
    doc.DecreaseHeadingLevel()
  End Sub

  Friend Sub DocumentSupplementFieldOverview(ByVal doc As HtmlDocumenter, ByVal supplements As IEnumerable(Of SupplementFieldView))
    ' One row per result field of each supplement view, preceded by any field grouping text for
    ' that field.
    doc.TableBegin()
    doc.TableRowBegin()
    doc.TableCell("Field")
    doc.TableCell("IsNullable")
    doc.TableCell("FieldType")
    doc.TableCell("UserInterface")
    doc.TableCell("Supplement")
    doc.TableRowEnd()
    For Each sfv As SupplementFieldView In supplements
      For Each field As Field In sfv.ResultFields
        MiraRex.ApplicationCreator.HintTypes.FieldGroupingHint.DocumentTextInTableCell(doc, field)
        doc.TableRowBegin()
        doc.TableCellBegin()
        doc.BookmarkLink("Table_" & Me.Name & "_SupplementFieldView_" & sfv.SelectView.Name & "_Field_" & field.Name, doc.GetNamedObjectText(field, False, False))
        doc.TableCellEnd()
        doc.TableCell(field.IsNullable.ToString())
        doc.TableCell(field.GetType().Name)
        ' Supplement fields are not edited in this table, so Editable is shown as VisibleReadOnly:
        Dim uio As Field.UserInterfaceOption = field.UserInterface
        If uio = Field.UserInterfaceOption.Editable Then
          uio = Field.UserInterfaceOption.VisibleReadOnly
        End If
        doc.TableCell("(" & uio.ToString() & ")")
        doc.TableCellBegin()
        doc.BookmarkLink("Table_" & Me.Name & "_SupplementFieldView_" & sfv.SelectView.Name, doc.GetNamedObjectText(sfv.SelectView, False, False))
        doc.TableCellEnd()
        doc.TableRowEnd()
      Next field
    Next sfv
    doc.TableEnd()
  End Sub

  Public Sub DocumentStructure(ByVal doc As HtmlDocumenter, ByVal multithreaded As Boolean, ByVal diagramFolderName As String)
    ' Writes a contents list first and then the sections in the same order, each preceded by the
    ' bookmark its contents entry links to.
    doc.IncreaseHeadingLevel()
    doc.Bookmark("Table_" & Me.Name)
    doc.HeadingBegin()
    doc.NamedObject(Me, False, False)
    doc.HeadingEnd()
    doc.ParagraphIfNotEmpty(Me.Description)
    doc.ListBegin()
    doc.BookmarkExternalLinkListEntry("../" & Me.Parent.Name & ".html", "Go to application", Nothing)
    If Not String.IsNullOrEmpty(diagramFolderName) Then
      doc.ListEntry("Partial diagrams")
      doc.ListBegin()
      doc.BookmarkLinkListEntry("Table_" & Me.Name & "_PartialDiagram1WithoutInfrastructureTables", "Partial diagram (without infrastructure tables, 1 level)")
      doc.BookmarkLinkListEntry("Table_" & Me.Name & "_PartialDiagram2WithoutInfrastructureTables", "Partial diagram (without infrastructure tables, 2 levels)")
      doc.BookmarkLinkListEntry("Table_" & Me.Name & "_PartialDiagram1WithInfrastructureTables", "Partial diagram (full, 1 level)")
      doc.BookmarkLinkListEntry("Table_" & Me.Name & "_PartialDiagram2WithInfrastructureTables", "Partial diagram (full, 2 levels)")
      doc.ListEnd()
    End If
    doc.BookmarkLinkListEntry("Table_" & Me.Name & "_Settings", "Settings")
    doc.BookmarkLinkListEntry("Table_" & Me.Name & "_RowDescriptionFormatter", "RowDescriptionFormatter")
    doc.ListEntry("Fields")
    doc.ListBegin()
    doc.BookmarkLinkListEntry("Table_" & Me.Name & "_Fields", "Field Overview")
    doc.BookmarkLinkListEntry("Table_" & Me.Name & "_FieldDetails", "Field Details")
    doc.BookmarkLinkListEntry("Table_" & Me.Name & "_FieldsByName", "Fields by Name")
    doc.BookmarkLinkListEntry("Table_" & Me.Name & "_FieldsByFriendlyName", "Fields by Friendly Name")
    doc.BookmarkLinkListEntry("Table_" & Me.Name & "_FieldsByType", "Fields by Type")
    doc.BookmarkLinkListEntry("Table_" & Me.Name & "_FieldsBySqlType", "Fields by SQL Server Type")
    doc.ListEnd()
    doc.BookmarkLinkListEntry("Table_" & Me.Name & "_ParentTableReferences", "Parent Table References")
    doc.BookmarkLinkListEntry("Table_" & Me.Name & "_DetailTableReferences", "Detail Table References")
    doc.BookmarkLinkListEntry("Table_" & Me.Name & "_ProcedureParameterReferences", "Procedure Parameter References")
    doc.BookmarkLinkListEntry("Table_" & Me.Name & "_Indexes", "Indexes")
    doc.BookmarkLinkListEntry("Table_" & Me.Name & "_FieldBasedBusinessRules", "FieldBasedBusinessRules")
    doc.BookmarkLinkListEntry("Table_" & Me.Name & "_RowValidators", "RowValidators")
    doc.BookmarkLinkListEntry("Table_" & Me.Name & "_RowBasedBusinessRules", "RowBasedBusinessRules")
    doc.BookmarkLinkListEntry("Table_" & Me.Name & "_SupplementFieldViews", "SupplementFieldViews")
    doc.BookmarkLinkListEntry("Table_" & Me.Name & "_RuntimeCalculators", "RuntimeCalculators")
    doc.BookmarkLinkListEntry("Table_" & Me.Name & "_FindViewSupplements", "FindViewSupplements")
    doc.BookmarkLinkListEntry("Table_" & Me.Name & "_SearchTemplates", "SearchTemplates")
    doc.BookmarkLinkListEntry("Table_" & Me.Name & "_TableActions", "TableActions")
    doc.BookmarkLinkListEntry("Table_" & Me.Name & "_Permissions", "Permissions")
    doc.ListEnd()
    ' Parallelisieren der Diagrammerzeugung
    If Not String.IsNullOrEmpty(diagramFolderName) Then
      Dim html0b As String = Nothing
      Dim html1b As String = Nothing
      Dim html0i As String = Nothing
      Dim html1i As String = Nothing
      ' MaxDegreeOfParallelism -1 leaves the degree unlimited; 1 makes Parallel.Invoke run the
      ' four renderings one after another.
      Dim parallelOptions As New ParallelOptions
      If multithreaded Then
        parallelOptions.MaxDegreeOfParallelism = -1
      Else
        parallelOptions.MaxDegreeOfParallelism = 1
      End If
      ' Each lambda stores into its own variable, and after Invoke returns the results are written
      ' below in fixed order, whatever order the tasks finished in.
      Parallel.Invoke(parallelOptions, _
                      Sub()
                        html0b = Me.AddPartialDiagram(doc.HeadingLevel, 1, diagramFolderName, Function(t As Table) Not t.IsInfrastructureTable, "WithoutInfrastructureTables", "without infrastructure tables")
                      End Sub, _
                      Sub()
                        html1b = Me.AddPartialDiagram(doc.HeadingLevel, 2, diagramFolderName, Function(t As Table) Not t.IsInfrastructureTable, "WithoutInfrastructureTables", "without infrastructure tables")
                      End Sub,
                      Sub()
                        html0i = Me.AddPartialDiagram(doc.HeadingLevel, 1, diagramFolderName, Nothing, "WithInfrastructureTables", "full")
                      End Sub,
                      Sub()
                        html1i = Me.AddPartialDiagram(doc.HeadingLevel, 2, diagramFolderName, Nothing, "WithInfrastructureTables", "full")
                      End Sub)
      doc.WriteHtml(html0b)
      doc.WriteHtml(html1b)
      doc.WriteHtml(html0i)
      doc.WriteHtml(html1i)
    End If
    doc.IncreaseHeadingLevel()
    doc.Bookmark("Table_" & Me.Name & "_Settings")
    doc.Heading("Settings")
    doc.ListBegin()
    Me.DocumentSettings(doc)
    doc.ListEnd()
    doc.Bookmark("Table_" & Me.Name & "_RowDescriptionFormatter")
    doc.Heading("RowDescriptionFormatter")
    doc.ListBegin()
    doc.DocumentPublicProperties(Me.RowDescriptionFormatter, False)
    doc.ListEnd()
    doc.DecreaseHeadingLevel()
    Me.Fields.Document(doc)
    doc.IncreaseHeadingLevel()
    doc.Bookmark("Table_" & Me.Name & "_ParentTableReferences")
    ' This table's own reference fields, each linked to its master table's page.
    Dim parentTableReferences As ItemReturningCollection(Of ReferenceField) = Me.Fields.FindAll(Of ReferenceField)()
    doc.Heading(String.Format(CultureInfo.InvariantCulture, "Parent Table References ({0})", parentTableReferences.Count))
    If parentTableReferences.Count = 0 Then
      doc.Paragraph("(None)")
    Else
      doc.TableBegin()
      doc.TableRowBegin()
      doc.TableCell("Field")
      doc.TableCell("Table")
      doc.TableCell("IsNullable")
      doc.TableCell("Type")
      doc.TableCell("CascadeDeletes")
      doc.TableRowEnd()
      For Each field As ReferenceField In parentTableReferences
        doc.TableRowBegin()
        doc.TableCellBegin()
        doc.BookmarkExternalLinkListEntry(field.Parent.Name & ".html", doc.GetNamedObjectText(field, False, False), "Table_" & field.Parent.Name & "_Field_" & field.Name)
        doc.TableCellEnd()
        doc.TableCellBegin()
        doc.BookmarkExternalLinkListEntry(field.MasterTable.Name & ".html", doc.GetNamedObjectText(field.MasterTable, False, False), "Table_" & field.MasterTable.Name)
        doc.TableCellEnd()
        doc.TableCell(field.IsNullable.ToString)
        doc.TableCell(field.Type.ToString)
        doc.TableCell(field.CascadeDeletes.ToString)
        doc.TableRowEnd()
      Next
      doc.ListEnd()
      doc.TableCellEnd()
      doc.TableRowEnd()
      doc.TableEnd()
    End If
    doc.DecreaseHeadingLevel()
    Me.DocumentDetailReferences(doc)
    Me.DocumentProcedureParameterReferences(doc)
    doc.Bookmark("Table_" & Me.Name & "_Indexes")
    Me.Indexes.Document(doc)
    doc.Bookmark("Table_" & Me.Name & "_FieldBasedBusinessRules")
    Me.FieldBasedBusinessRules.Document(doc)
    doc.Bookmark("Table_" & Me.Name & "_RowValidators")
    Me.RowValidators.Document(doc, Me)
    doc.Bookmark("Table_" & Me.Name & "_RowBasedBusinessRules")
    Me.RowBasedBusinessRules.Document(doc)
    doc.Bookmark("Table_" & Me.Name & "_SupplementFieldViews")
    Me.SupplementFieldViews.Document(doc, Me)
    doc.Bookmark("Table_" & Me.Name & "_RuntimeCalculators")
    Me.RuntimeCalculators.Document(doc, Me)
    doc.IncreaseHeadingLevel()
    doc.Bookmark("Table_" & Me.Name & "_FindViewSupplements")
    ' Zero when the table has no find view yet.
    Dim cnt As Int32
    If Me.FindView IsNot Nothing Then
      cnt = Me.FindView.Supplements.Count
    End If
    doc.Heading(String.Format(CultureInfo.InvariantCulture, "FindViewSupplements ({0})", cnt))
    If Me.FindView Is Nothing OrElse Me.FindView.Supplements.Count = 0 Then
      doc.Paragraph("(None)")
    Else
      Me.FindView.Supplements.Document(doc)
    End If
    doc.Bookmark("Table_" & Me.Name & "_SearchTemplates")
    doc.Heading("SearchTemplates")
    If Me.FindView Is Nothing OrElse Me.FindView.SearchTemplates.Count = 0 Then
      doc.Paragraph("(None)")
    Else
      Me.FindView.SearchTemplates.Document(doc, Me)
    End If
    doc.DecreaseHeadingLevel()
    doc.Bookmark("Table_" & Me.Name & "_TableActions")
    Me.TableActions.Document(doc, Me)
    doc.Bookmark("Table_" & Me.Name & "_Permissions")
    Me.DocumentPermissions(doc)
    doc.DecreaseHeadingLevel()
    doc.Paragraph("(End of table " & doc.GetNamedObjectText(Me, False, False) & ")")
  End Sub

  Public Sub Document(ByVal doc As HtmlDocumenter, ByVal multithreaded As Boolean, ByVal diagramFolderName As String)
    ' Renders into a fresh documenter with the same heading level and folder, then writes the
    ' collected HTML into doc in one piece.
    Dim doc2 As New HtmlDocumenter(doc.HeadingLevel, doc.Folder, True)
    Me.DocumentStructure(doc2, multithreaded, diagramFolderName)
    doc.WriteHtml(doc2.GetHtml())
  End Sub

  Private Function CheckPermissionIsDifferent(ByVal expression As IRowRestrictionExpression, ByVal checkOperation As Operations, ByVal newOperation As Operations, ByRef expressionText As String) As Boolean
    ' Compares the restriction of an earlier operation with the text about to be shown for a later
    ' one; only operations with a lower enum value are compared. On a match the text becomes 'Same
    ' as' plus the first word of that operation's name, and False stops the caller's chain.
    If expression IsNot Nothing AndAlso checkOperation < newOperation AndAlso expression.GetSqlServerCondition(New GetSqlServerConditionArgs(ISqlServerCondition.FieldSource.NativeTable, Nothing, ISqlServerCondition.FieldSource.NativeTable)) = expressionText Then
      Dim t As String = checkOperation.ToString()
      Dim pos As Int32 = 1
      ' Finds the end of the first word: for SelectFromAllTables, pos moves from 1 over the
      ' lowercase letters to 6, giving 'Same as Select'.
      Do While pos < t.Length AndAlso Char.IsLower(t(pos))
        pos += 1
      Loop
      expressionText = "Same as " & t.Substring(0, pos)
      Return False
    End If
    Return True
  End Function

  Friend Sub DocumentPermission(ByVal doc As HtmlDocumenter, ByVal rp As RolePermission, ByVal op As Operations, ByVal restrictionExpression As IRowRestrictionExpression)
    ' Writes one table cell: '-' without the permission, 'X' for an unrestricted permission,
    ' otherwise the restriction's SQL Server condition.
    If rp IsNot Nothing AndAlso rp.PermissionSet(op) Then
      Dim s As String
      If restrictionExpression Is Nothing Then
        s = "X"
      Else
        s = restrictionExpression.GetSqlServerCondition(New GetSqlServerConditionArgs(ISqlServerCondition.FieldSource.NativeTable, Nothing, ISqlServerCondition.FieldSource.NativeTable))
        ' The AndAlso chain stops at the first earlier operation with the same condition, which
        ' has already rewritten s. For the select column no earlier operation exists, so its
        ' restriction is always documented in full.
        If CheckPermissionIsDifferent(rp.SelectRestriction, Operations.SelectFromAllTables, op, s) AndAlso
           CheckPermissionIsDifferent(rp.AdditionalInsertRestriction, Operations.InsertIntoFirstTable, op, s) AndAlso
           CheckPermissionIsDifferent(rp.AdditionalUpdateRestriction, Operations.UpdateFirstTable, op, s) AndAlso
           CheckPermissionIsDifferent(rp.AdditionalDeleteRestriction, Operations.DeleteFromFirstTable, op, s) Then
          ' Only a restriction that differs from all earlier ones gets its readable documentation
          ' placed before the SQL text; newlines later become <br> breaks.
          s = RowRestrictionDocumenter.GetDocumentation(restrictionExpression, doc.IsContentSubfolder) & "……………" & Environment.NewLine & s
        End If
      End If
      ' The insert column also notes when InsertVisibleRowsOnly is off.
      If op = Operations.InsertIntoFirstTable AndAlso Not rp.InsertVisibleRowsOnly Then
        s &= " (InsertVisibleRowsOnly is off)"
      End If
      doc.TableCellBegin()
      doc.WriteHtml(s.Replace(Environment.NewLine, "<br>"))
      doc.TableCellEnd()
    Else
      doc.TableCell("-")
    End If
  End Sub

  Public Sub DocumentPermissions(ByVal doc As HtmlDocumenter)
    ' One row per role, sorted by name, with five permission cells taken from the edit view's
    ' permissions; roles without a permission entry get five empty cells.
    doc.IncreaseHeadingLevel()
    doc.Heading("Permissions")
    If Me.EditView Is Nothing Then
      doc.Paragraph("This table does not have an EditView.")
    Else
      doc.TableBegin()
      doc.TableRowBegin()
      doc.TableCell("Role")
      doc.TableCell("Select")
      doc.TableCell("Insert")
      doc.TableCell("Update")
      doc.TableCell("Delete")
      doc.TableCell("Import")
      doc.TableRowEnd()
      For Each r As Role In Me.Parent.Parent.RolesByName
        doc.TableRowBegin()
        doc.TableCellBegin()
        doc.BookmarkExternalLinkListEntry("../" & Me.Parent.Name & ".html", doc.GetNamedObjectText(r, False, False), "RolePermission_" & r.Name)
        doc.TableCellEnd()
        Dim rp As RolePermission = Me.EditView.Permissions.Item(r)
        If rp Is Nothing Then
          For i As Int32 = 1 To 5
            doc.TableCell(String.Empty)
          Next
        Else
          DocumentPermission(doc, rp, Operations.SelectFromAllTables, rp.SelectRestriction)
          DocumentPermission(doc, rp, Operations.InsertIntoFirstTable, rp.AdditionalInsertRestriction)
          DocumentPermission(doc, rp, Operations.UpdateFirstTable, rp.AdditionalUpdateRestriction)
          DocumentPermission(doc, rp, Operations.DeleteFromFirstTable, rp.AdditionalDeleteRestriction)
          DocumentPermission(doc, rp, Operations.ImportIntoFirstTable, Nothing)
        End If
        doc.TableRowEnd()
      Next
      doc.TableEnd()
    End If
    doc.DecreaseHeadingLevel()
  End Sub

#End Region

#Region "Hierarchy"
  ''' <summary>
  ''' Versucht eine eventuell enthaltene Hierarchie auszumachen.
  ''' Eine Hierarchie liegt vor, wenn ein nullable Reference Field auf die
  ''' eigene Tabelle verweist und in einem Unique Index mit mehr als einem Field
  ''' enthalten ist.
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function FindHierarchyReference() As ReferenceField
    ' Returns the first field in field order that is a nullable, non-system, one-to-many reference
    ' to this table and belongs to a unique index of more than one field. Example: a Categories
    ' table with a nullable self reference Parent and a unique index on Parent and Name returns
    ' Parent.
    For Each Field As Field In Me.Fields
      If Not Field.IsSystemField Then
        Dim ReferenceField As ReferenceField = TryCast(Field, ReferenceField)
        If ReferenceField IsNot Nothing _
          AndAlso ReferenceField.IsNullable _
          AndAlso ReferenceField.Type = ReferenceField.ReferenceType.OneToMany _
          AndAlso ReferenceField.MasterTable Is Me _
          Then
          For Each Index As Index In Me.Indexes
            If Index.Unique AndAlso Index.Fields.Count > 1 AndAlso Index.Contains(ReferenceField) Then
              Return ReferenceField
            End If
          Next
        End If
      End If
    Next
    Return Nothing
  End Function

  Public Function IsHierarchy() As Boolean
    Return Me.FindHierarchyReference IsNot Nothing
  End Function
#End Region

#Region "IVersionable"
  Private Sub WriteUniqueIndexAttributes(ByVal writer As TextWriter, ByVal describerNamespace As String, ByVal indexIdentifier As String, ByVal index As Index)
    ' Builds the parameter list for the FindBy...Index target: the full property type name of each
    ' index field, comma-separated, with nullable fields of the matching style wrapped as
    ' System.Nullable`1<...>.
    Dim args As New StringBuilder
    For Each idxField As IndexField In index.Fields
      If args.Length > 0 Then
        args.Append(","c)
      End If
      If idxField.Field.IsNullable AndAlso idxField.Field.DataGateHasStyle(Field.DataGateFieldStyles.UseNullableTypeInSetterTypeParameter) Then
        args.Append("System.Nullable`1<")
        args.Append(idxField.Field.DataGatePropertyTypeFullName(describerNamespace))
        args.Append(">"c)
      Else
        args.Append(idxField.Field.DataGatePropertyTypeFullName(describerNamespace))
      End If
    Next
    ' Die Namensteile aller Felder des Index sammeln:
    Dim nameParts As New HashSet(Of String)
    ' The HashSet collects name parts across all index fields, so a part shared by two fields
    ' produces one attribute.
    For Each idxField As IndexField In index.Fields
      ' Ein Attribut für zusammengesetzte Wörter mit "Email" generieren:
      If idxField.Field.Name.ToUpperInvariant().Contains("EMAIL") Then
        ' The upper-cased comparison catches any casing of Email in the field name; one CA1702
        ' suppression is written per such field.
        writer.WriteLine("<Assembly: System.Diagnostics.CodeAnalysis.SuppressMessage(""Microsoft.Naming"", ""CA1702:CompoundWordsShouldBeCasedCorrectly"", MessageId:=""{0}"", Scope:=""member"", Target:=""{1}.DataGate.{2}Accessor.#FindBy{3}Index({4})"")>", idxField.Field.Name, describerNamespace, Me.Name, indexIdentifier, args)
      End If
      ' Die Namensteile des Feldes hinzufügen:
      For Each namePart As String In NamedObject.SplitNameParts(Char.ToLower(idxField.Field.Name(0)) & idxField.Field.Name.Substring(1))
        ' The first letter is lowercased before splitting, and each distinct part becomes a CA1704
        ' suppression aimed at the same FindBy method.
        nameParts.Add(namePart)
      Next namePart
    Next idxField
    For Each namePart As String In nameParts
      writer.WriteLine("<Assembly: System.Diagnostics.CodeAnalysis.SuppressMessage(""Microsoft.Naming"", ""CA1704:IdentifiersShouldBeSpelledCorrectly"", MessageId:=""{0}"", Scope:=""member"", Target:=""{1}.DataGate.{2}Accessor.#FindBy{3}Index({4})"")>", namePart, describerNamespace, Me.Name, indexIdentifier, args)
    Next
  End Sub

  Friend Overridable Sub DataGateWriteAssemblyAttributes(ByVal writer As TextWriter, ByVal describerNamespace As String)
    ' Writes suppression attributes for the accessor name, each non-system field, every supplement
    ' result field and finally the FindBy methods of the default, row-describing and import
    ' indexes; all three must resolve, which the import index does whenever the row-describing
    ' index is set.
    If String.IsNullOrEmpty(describerNamespace) Then
      Throw New ArgumentNullException("describerNamespace")
    End If

    ApplicationDescription.DataGateWriteFxCopNameAssemblyAttributes(writer, describerNamespace, Me.Name & "Accessor")

    ' Nur die Felder dieser Tabelle
    For Each field As Field In Me.Fields
      If Not field.IsSystemField Then
        field.DataGateWriteAssemblyAttributes(writer, describerNamespace, Me, Nothing)
      End If
    Next

    ' Die Ergebnisfelder der SupplementFieldViews
    For Each supplement As SupplementFieldView In Me.SupplementFieldViews
      For Each field As Field In supplement.ResultFields
        field.DataGateWriteAssemblyAttributes(writer, describerNamespace, Me, Nothing)
      Next field
    Next supplement

    ' Attribute für die FindBy...Index-Methoden der drei Indizes:
    Me.WriteUniqueIndexAttributes(writer, describerNamespace, "Default", Me.DefaultIndex)
    Me.WriteUniqueIndexAttributes(writer, describerNamespace, "RowDescribing", Me.RowDescribingIndex)
    Me.WriteUniqueIndexAttributes(writer, describerNamespace, "Import", Me.ImportIndex)
  End Sub
#End Region

#Region "RuntimeCalculators"
  Private ReadOnly _RuntimeCalculators As New RuntimeCalculatorCollection()

  Public ReadOnly Property RuntimeCalculators() As RuntimeCalculatorCollection
    Get
      Return _RuntimeCalculators
    End Get
  End Property
#End Region

  ''' <summary>
  ''' Indicates whether this table contains application parameters
  ''' or otherwise information that is used to standardize the 
  ''' application interface but is not considered part of the application
  ''' structure.
  ''' </summary>
  ''' <remarks></remarks>
  Public Overridable ReadOnly Property IsInfrastructureTable As Boolean
    Get
      ' By default only system tables count as infrastructure tables; the diagram filter in
      ' DocumentStructure uses this.
      Return Me.IsSystemTable
    End Get
  End Property

  ''' <summary>
  ''' Dokumentiert die <see cref="Table"></see> als Eigenschaft
  ''' </summary>
  ''' <param name="propertyName">
  ''' Name der Eigenschaft die dokumentiert werden soll.
  ''' </param>
  ''' <param name="doc">
  ''' Dokument, in dem die Dokumentation erfolgen soll.
  ''' </param>
  ''' <remarks></remarks>
  Public Sub DocumentAsProperty(ByVal propertyName As String, ByVal doc As HtmlDocumenter) Implements IDocumentAsProperty.DocumentAsProperty
    doc.ListEntryBegin()
    doc.Text(propertyName)
    doc.Text(" = ")
    ' Without a folder the link is prefixed with the content folder; inside a folder the table
    ' page is linked as a sibling file named after the table.
    If String.IsNullOrEmpty(doc.Folder) Then
      doc.BookmarkExternalLink(doc.ContentFolderPrefix & Me.Name & ".html", Me.Name, Nothing)
    Else
      doc.BookmarkExternalLink(Me.Name & ".html", Me.Name, Nothing)
    End If
    doc.ListEntryEnd()
  End Sub

  ''' <summary>
  ''' Versteckt die Eigenschaft <see cref="Table.RowDescriptionFormatter"></see>
  ''' in der Dokumentation der öffentlichen Eigenschaften.
  ''' </summary>
  ''' <param name="propertyName"></param>
  ''' <returns></returns>
  ''' <remarks>Wird indirekt über DocumentPublicProperties aufgerufen.</remarks>
  Public Overrides Function ExcludePropertyFromDocumentation(ByVal propertyName As String) As Boolean
    Return MyBase.ExcludePropertyFromDocumentation(propertyName) OrElse _
           propertyName = "RowDescriptionFormatter"
  End Function

  ''' <summary>
  ''' Der volle Typname der Tabelle wird in der Dokumentation angezeigt.
  ''' </summary>
  ''' <returns>Immer False.</returns>
  ''' <remarks></remarks>
  Public Overrides Function ExcludeFullTypeNameFromDocumentation() As Boolean
    Return False
  End Function

#Region "DynamicField"
  ''' <summary>
  ''' Verwirft die Caches der dynamischen Felder dieser Tabelle.
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub InvalidateDynamicFieldCaches()
    Me.DynamicFieldSupplements.InvalidateDynamicFieldCaches()
  End Sub

  ''' <summary>
  ''' Aktualisiert alle Wertecaches der DynamicFields
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub RefreshDynamicFields(transaction As IDbTransaction)
    Me.DynamicFieldSupplements.RefreshDynamicFields(transaction)
  End Sub
#End Region

  ''' <summary>
  ''' Defines the order that tables take into account when merging changes.
  ''' The order is in ascending order, meaning that all rows in the table with the lowest
  ''' RowMergeOrder are merged first.
  ''' The default value of 0 is trvially okay for most tables.
  ''' Tables with self references, however, have to set this value to 1 and tables
  ''' referenced by a table with self references should set this value to -1 in order to get
  ''' <see cref="DataAccessor.MergeImports">MergeImports</see> work properly.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  Public Property RowMergeOrder As Integer = 0

End Class
