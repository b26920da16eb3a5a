' Defines a GUID field that points to the primary key of a master table in the same database
' definition. It emits a SQL Server foreign key whose ON DELETE clause comes from
' DeleteCascadeAction. It also builds a correlated subquery that turns the reference into the
' master row's text, and it generates DataGate code that navigates to the parent row. At run time,
' FormatValue resolves a value through ReferenceDataCache and honours the database's arbitrary
' restrictions. Check must run once the field is inside a table: it validates the settings, gives
' the field a detail view with permissions copied from the table's edit view, and makes sure an
' index starts with this field.
Imports System.Text
Imports MiraRex.ApplicationCreator.SqlServer
Imports System.IO
Imports System.Globalization

Namespace FieldTypes

  Public Class ReferenceField
    Inherits TableGuidFieldBase

    ''' <summary>
    ''' In this class, only Force is tested, in Check; Auto is the default set at the field
    ''' declaration.
    ''' </summary>
    Public Enum DataExplorationStyle

      ''' <summary>
      ''' Dataexplorationsviews werden immer erzeugt.
      ''' </summary>
      Force

      ''' <summary>
      ''' Dataexplorationsviews werden nur erzeugt, wenn es Restriktionen gibt.
      ''' </summary>
      Auto

      ''' <summary>
      ''' Dataexplorationsviews werden nie erzeugt.
      ''' </summary>
      Suppress

    End Enum

    ''' <summary>
    ''' Constructors without a refType use OneToMany. OneToOne makes the index that Check creates
    ''' automatically unique.
    ''' </summary>
    Public Enum ReferenceType

      OneToMany

      MeterOutOfOne

      OneToOne

    End Enum

    ''' <summary>
    ''' The field takes the master table's name as its own name and copies the master table's
    ''' FriendlyName.
    ''' </summary>
    Public Sub New(masterTable As Table, isNullable As Boolean)
      MyBase.New(masterTable.Name, isNullable)
      If masterTable Is Nothing Then Throw New ArgumentNullException("masterTable")
      Me.myMasterTable = masterTable
      Me.myType = ReferenceType.OneToMany
      Me.myDeleteCascadeAction = ReferenceFieldDeleteCascadeAction.None
      MyBase.FriendlyName = masterTable.FriendlyName
    End Sub

    ''' <summary>
    ''' The master table is looked up by name in DefaultObjects.ApplicationDescription.Database, so
    ''' it must already be defined there; an unknown name throws ArgumentException.
    ''' </summary>
    Public Sub New(masterTableName As String, isNullable As Boolean)
      MyBase.New(masterTableName, isNullable)
      If String.IsNullOrEmpty(masterTableName) Then Throw New ArgumentNullException("masterTableName")
      Me.myMasterTable = DefaultObjects.ApplicationDescription.Database.Tables(masterTableName)
      If Me.myMasterTable Is Nothing Then Throw New ArgumentException("Table " & masterTableName & " does not exist.")
      Me.myType = ReferenceType.OneToMany
      Me.myDeleteCascadeAction = ReferenceFieldDeleteCascadeAction.None
      MyBase.FriendlyName = Me.MasterTable.FriendlyName
    End Sub

    ''' <summary>
    ''' cascadeDeletes maps True to Delete and False to None, so this overload can never produce
    ''' SetNull.
    ''' </summary>
    Public Sub New(masterTable As Table, isNullable As Boolean, refType As ReferenceType, cascadeDeletes As Boolean)
      MyBase.New(masterTable.Name, isNullable)
      If masterTable Is Nothing Then Throw New ArgumentNullException("masterTable")
      Me.myMasterTable = masterTable
      Me.myType = refType
      If cascadeDeletes Then Me.myDeleteCascadeAction = ReferenceFieldDeleteCascadeAction.Delete _
      Else Me.myDeleteCascadeAction = ReferenceFieldDeleteCascadeAction.None
      MyBase.FriendlyName = masterTable.FriendlyName
    End Sub

    Public Sub New(masterTableName As String, isNullable As Boolean, refType As ReferenceType, cascadeDeletes As Boolean)
      MyBase.New(masterTableName, isNullable)
      If String.IsNullOrEmpty(masterTableName) Then Throw New ArgumentNullException("masterTableName")
      Me.myMasterTable = DefaultObjects.ApplicationDescription.Database.Tables(masterTableName)
      If Me.myMasterTable Is Nothing Then Throw New ArgumentException("Table " & masterTableName & " does not exist.")
      Me.myType = refType
      If cascadeDeletes Then Me.myDeleteCascadeAction = ReferenceFieldDeleteCascadeAction.Delete _
      Else Me.myDeleteCascadeAction = ReferenceFieldDeleteCascadeAction.None
      MyBase.FriendlyName = Me.MasterTable.FriendlyName
    End Sub

    ''' <summary>
    ''' The field name is given explicitly; unlike the overloads that name the field after the
    ''' master table, FriendlyName is not copied here.
    ''' </summary>
    Public Sub New(name As String, isNullable As Boolean, masterTable As Table, refType As ReferenceType, cascadeDeletes As Boolean)
      MyBase.New(name, isNullable)
      If masterTable Is Nothing Then Throw New ArgumentNullException("masterTable")
      Me.myMasterTable = masterTable
      Me.myType = refType
      If cascadeDeletes Then Me.myDeleteCascadeAction = ReferenceFieldDeleteCascadeAction.Delete _
      Else Me.myDeleteCascadeAction = ReferenceFieldDeleteCascadeAction.None
    End Sub

    Public Sub New(masterTable As Table, isNullable As Boolean, refType As ReferenceType, cascadeDeletes As Boolean, explorationStyle As DataExplorationStyle)
      MyBase.New(masterTable.Name, isNullable)
      If masterTable Is Nothing Then Throw New ArgumentNullException("masterTable")
      Me.myMasterTable = masterTable
      Me.myType = refType
      If cascadeDeletes Then Me.myDeleteCascadeAction = ReferenceFieldDeleteCascadeAction.Delete _
      Else Me.myDeleteCascadeAction = ReferenceFieldDeleteCascadeAction.None
      MyBase.FriendlyName = masterTable.FriendlyName
      Me.myExplorationStyle = explorationStyle
    End Sub

    Public Sub New(name As String, isNullable As Boolean, masterTable As Table, refType As ReferenceType, cascadeDeletes As Boolean, explorationStyle As DataExplorationStyle)
      MyBase.New(name, isNullable)
      If masterTable Is Nothing Then Throw New ArgumentNullException("masterTable")
      Me.myMasterTable = masterTable
      Me.myType = refType
      If cascadeDeletes Then Me.myDeleteCascadeAction = ReferenceFieldDeleteCascadeAction.Delete _
      Else Me.myDeleteCascadeAction = ReferenceFieldDeleteCascadeAction.None
      Me.myExplorationStyle = explorationStyle
    End Sub


    ''' <summary>
    ''' Rejects SetNull on a non-nullable field, because the database could not store NULL in that
    ''' column when the master row is deleted.
    ''' </summary>
    Public Sub New(masterTable As Table, isNullable As Boolean, refType As ReferenceType, deleteCascadeAction As ReferenceFieldDeleteCascadeAction)
      MyBase.New(masterTable.Name, isNullable)
      If masterTable Is Nothing Then Throw New ArgumentNullException("masterTable")
      If (deleteCascadeAction = ReferenceFieldDeleteCascadeAction.SetNull AndAlso Not isNullable) _
       Then Throw New ArgumentException("ReferenceFields with DeleteCascadeAction.SetNull must be nullable.")
      Me.myMasterTable = masterTable
      Me.myType = refType
      Me.myDeleteCascadeAction = deleteCascadeAction
      MyBase.FriendlyName = masterTable.FriendlyName
    End Sub

    ''' <summary>
    ''' The SetNull rule is checked before the master table lookup, so a bad combination fails even
    ''' when the table name is unknown.
    ''' </summary>
    Public Sub New(masterTableName As String, isNullable As Boolean, refType As ReferenceType, deleteCascadeAction As ReferenceFieldDeleteCascadeAction)
      MyBase.New(masterTableName, isNullable)
      If String.IsNullOrEmpty(masterTableName) Then Throw New ArgumentNullException("masterTableName")
      If (deleteCascadeAction = ReferenceFieldDeleteCascadeAction.SetNull AndAlso Not isNullable) _
       Then Throw New ArgumentException("ReferenceFields with DeleteCascadeAction.SetNull must be nullable.")
      Me.myMasterTable = DefaultObjects.ApplicationDescription.Database.Tables(masterTableName)
      If Me.myMasterTable Is Nothing Then Throw New ArgumentException("Table " & masterTableName & " does not exist.")
      Me.myType = refType
      Me.myDeleteCascadeAction = deleteCascadeAction
      MyBase.FriendlyName = Me.MasterTable.FriendlyName
    End Sub

    ''' <summary>
    ''' Same as the previous overload, but with an explicit field name; FriendlyName and
    ''' ExplorationStyle keep their defaults.
    ''' </summary>
    Public Sub New(name As String, isNullable As Boolean, masterTable As Table, refType As ReferenceType, deleteCascadeAction As ReferenceFieldDeleteCascadeAction)
      MyBase.New(name, isNullable)
      If masterTable Is Nothing Then Throw New ArgumentNullException("masterTable")
      If (deleteCascadeAction = ReferenceFieldDeleteCascadeAction.SetNull AndAlso Not isNullable) _
       Then Throw New ArgumentException("ReferenceFields with DeleteCascadeAction.SetNull must be nullable.")
      Me.myMasterTable = masterTable
      Me.myType = refType
      Me.myDeleteCascadeAction = deleteCascadeAction
    End Sub

    ''' <summary>
    ''' Same as the explicit-action overload, but also sets the exploration style.
    ''' </summary>
    Public Sub New(masterTable As Table, isNullable As Boolean, refType As ReferenceType, deleteCascadeAction As ReferenceFieldDeleteCascadeAction, explorationStyle As DataExplorationStyle)
      MyBase.New(masterTable.Name, isNullable)
      If masterTable Is Nothing Then Throw New ArgumentNullException("masterTable")
      If (deleteCascadeAction = ReferenceFieldDeleteCascadeAction.SetNull AndAlso Not isNullable) _
       Then Throw New ArgumentException("ReferenceFields with DeleteCascadeAction.SetNull must be nullable.")
      Me.myMasterTable = masterTable
      Me.myType = refType
      Me.myDeleteCascadeAction = deleteCascadeAction
      MyBase.FriendlyName = masterTable.FriendlyName
      Me.myExplorationStyle = explorationStyle
    End Sub

    ''' <summary>
    ''' Explicit name, action and exploration style; FriendlyName is not copied from the master
    ''' table.
    ''' </summary>
    Public Sub New(name As String, isNullable As Boolean, masterTable As Table, refType As ReferenceType, deleteCascadeAction As ReferenceFieldDeleteCascadeAction, explorationStyle As DataExplorationStyle)
      MyBase.New(name, isNullable)
      If masterTable Is Nothing Then Throw New ArgumentNullException("masterTable")
      If (deleteCascadeAction = ReferenceFieldDeleteCascadeAction.SetNull AndAlso Not isNullable) _
       Then Throw New ArgumentException("ReferenceFields with DeleteCascadeAction.SetNull must be nullable.")
      Me.myMasterTable = masterTable
      Me.myType = refType
      Me.myDeleteCascadeAction = deleteCascadeAction
      Me.myExplorationStyle = explorationStyle
    End Sub

    Private myMasterTable As Table

    ''' <summary>
    ''' Defaults to None, which produces ON DELETE NO ACTION in GetSqlServerFieldScript.
    ''' </summary>
    Private myDeleteCascadeAction As ReferenceFieldDeleteCascadeAction = ReferenceFieldDeleteCascadeAction.None

    ''' <summary>
    ''' Maps a Boolean onto the three-state action. Setting True forces Delete, and setting False
    ''' resets only Delete to None. For example, with SetNull, assigning False leaves SetNull in
    ''' place and the getter still returns False.
    ''' </summary>
    Public Property CascadeDeletes() As Boolean
      Get
        Return (myDeleteCascadeAction = ReferenceFieldDeleteCascadeAction.Delete)
      End Get
      Set(value As Boolean)
        If value Then
          myDeleteCascadeAction = ReferenceFieldDeleteCascadeAction.Delete
        Else
          If myDeleteCascadeAction = ReferenceFieldDeleteCascadeAction.Delete _
           Then myDeleteCascadeAction = ReferenceFieldDeleteCascadeAction.None
        End If
      End Set
    End Property

    ''' <summary>
    ''' The setter does not enforce the SetNull nullability rule; Check enforces it later.
    ''' </summary>
    Public Property DeleteCascadeAction() As ReferenceFieldDeleteCascadeAction
      Get
        Return myDeleteCascadeAction
      End Get
      Set(value As ReferenceFieldDeleteCascadeAction)
        myDeleteCascadeAction = value
      End Set
    End Property

    Public Property MasterTable() As Table
      Get
        Return myMasterTable
      End Get
      Set(value As Table)
        ' The new master table must belong to the same database as the field's table. A field not
        ' yet attached to a table therefore always gets InvalidOperationException.
        If value Is Nothing Then Throw New ArgumentNullException("MasterTable")
        If Me.Parent IsNot Nothing AndAlso value.Parent Is Me.Parent.Parent Then
          myMasterTable = value
        Else
          Throw New InvalidOperationException("Die MasterTable muss in der selben Datenbank wie das ReferenceField liegen.")
        End If
      End Set
    End Property

    ''' <summary>
    ''' Liefert den Namen der Detailsview zurück.
    ''' </summary>
    Public Function GetDetailViewName() As String
      ' Concatenates the table name, field name and "Detail"; for table "Order" and field
      ' "Customer" this gives "OrderCustomerDetail".
      Return Me.Parent.Name & Me.Name & "Detail"
    End Function

    Private myDetailView As View

    ''' <summary>
    ''' Fügt der Tabelle die Detailsview hinzu. Diese wird automatisch inkl. Permissions erzeugt.
    ''' </summary>
    Public Function AddDetailView() As View
      ' The view is created only once and cached, so repeated calls return the same View instance.
      If myDetailView Is Nothing Then
        myDetailView = Me.Parent.AddView(GetDetailViewName, True, True, Me, {Me})
      End If
      Return myDetailView
    End Function

    ''' <summary>
    ''' Entfernt die Detailsview.
    ''' </summary>
    Friend Sub RemoveDetailView()
      If myDetailView IsNot Nothing Then
        ' The view is removed from the database's Views collection and the cache is cleared, so a
        ' later AddDetailView creates a new view.
        Me.Parent.Parent.Views.Remove(myDetailView)
        myDetailView = Nothing
      End If
    End Sub

    ''' <summary>
    ''' Liefert die Detail-View (hierzu muss ggf. AddDetailView aufgerufen worden sein).
    ''' </summary>
    Public ReadOnly Property DetailView() As View
      Get
        Return myDetailView
      End Get
    End Property

    ''' <summary>
    ''' Never Nothing: the setter maps Nothing to an empty string, so FormatValue can return it
    ''' directly.
    ''' </summary>
    Private myNullText As String = String.Empty

    ''' <summary>
    ''' Liefert oder setzt den Wert, der zurückgegeben werden soll, wenn das Feld leer ist.
    ''' </summary>
    Public Property NullText() As String
      Get
        Return myNullText
      End Get
      Set(value As String)
        If value Is Nothing Then
          Me.myNullText = String.Empty
        Else
          Me.myNullText = value
        End If
      End Set
    End Property

    ''' <summary>
    ''' Format a value directly using the given data
    ''' </summary>
    ''' <param name="transaction">The transaction to select output data from the database.</param>
    ''' <param name="ignoreArbitraryRestrictions">Ignore arbitrary restrictions (for finding
    ''' a records reference name)</param>
    ''' <param name="value">The value to format.</param>
    ''' <returns>The formatted value.</returns>
    Public Overrides Function FormatValue(transaction As IDbTransaction, ignoreArbitraryRestrictions As Boolean, value As Object) As String
      ' Nothing, DBNull and Guid.Empty all count as "no reference" and return NullText.
      If value Is Nothing OrElse Convert.IsDBNull(value) OrElse Guid.Empty.Equals(value) Then Return Me.myNullText
      If Me.Parent IsNot Nothing AndAlso Not ignoreArbitraryRestrictions Then
        ' Unless restrictions are ignored, a value that equals an arbitrary restriction on the
        ' master table is shown as NullText instead of the row description.
        For Each restriction In Me.Parent.Parent.ArbitraryRestrictions
          If restriction.Table Is Me.myMasterTable AndAlso restriction.Value.Equals(value) Then Return Me.myNullText
        Next
      End If
      ' A GUID that the cache cannot resolve to a row also yields NullText; otherwise the master
      ' table's own reference-view description becomes the text.
      Dim row = ReferenceDataCache.GetReferenceData(transaction, Me.myMasterTable, CType(value, Guid), ignoreArbitraryRestrictions)
      If row Is Nothing Then Return Me.myNullText Else Return Me.myMasterTable.RowDescriptionByReferenceView(transaction, ignoreArbitraryRestrictions, row, Nothing)
    End Function

    Public Overrides Function GetSqlToStringExpression(tableAliasToUse As String, nestingLevel As Integer, potentialGroupByExpressions As Specialized.StringCollection) As String
      Dim sb As New StringBuilder
      Dim rAlias = "R" & nestingLevel.ToString(CultureInfo.InvariantCulture)
      Dim valueExpression = tableAliasToUse & "." & Me.GetAliasInFindView
      ' Nullable fields wrap the subquery in COALESCE so a missing reference yields an empty
      ' string instead of NULL.
      If Me.IsNullable Then sb.Append("COALESCE(")
      sb.Append("(SELECT ")
      sb.Append(Me.MasterTable.PrimaryKeyField.GetSqlToStringExpression(rAlias, nestingLevel + 1, Nothing))
      sb.Append(" FROM ")
      sb.Append(SqlScriptCreator.GetFindViewName(Me.MasterTable.FindView))
      sb.Append(" AS ")
      sb.Append(rAlias)
      sb.Append(" WHERE ")
      sb.Append(rAlias)
      sb.Append("."c)
      sb.Append(Me.MasterTable.PrimaryKeyField.GetAliasInFindView)
      sb.Append(" = ")
      sb.Append(valueExpression)
      sb.Append(")"c)
      If Me.IsNullable Then
        sb.Append(", N'')")
      End If
      ' The raw column expression, not the subquery, is offered for GROUP BY.
      If potentialGroupByExpressions IsNot Nothing Then potentialGroupByExpressions.Add(valueExpression)
      Return sb.ToString
    End Function

    Public Overrides ReadOnly Property IsValueHumanReadable As Boolean
      Get
        Return False
      End Get
    End Property

    Private myType As ReferenceType

    Public ReadOnly Property Type() As ReferenceType
      Get
        Return myType
      End Get
    End Property

    ''' <summary>
    ''' Friend-only, so code outside the assembly can read the reference type but not change it
    ''' after construction.
    ''' </summary>
    Friend Sub SetType(newType As ReferenceType)
      Me.myType = newType
    End Sub

    Private mySuppressDisplayForArbitraryRestrictions As Boolean = True

    Public Property SuppressDisplayForArbitraryRestrictions() As Boolean
      Get
        Return Me.mySuppressDisplayForArbitraryRestrictions
      End Get
      Set(value As Boolean)
        mySuppressDisplayForArbitraryRestrictions = value
      End Set
    End Property

    ''' <summary>
    ''' Returns True if the table's edit view has row restrictions for the operation, or if any
    ''' table reached through its reference fields has them, checked recursively. A field that
    ''' references its own table is skipped.
    ''' </summary>
    Private Function HasRestrictions(table As Table, operation As Operations) As Boolean
      If table.EditView.Permissions.HasRowRestrictions(operation) Then Return True
      For Each field In table.Fields
        Dim visitedField As ReferenceField = TryCast(field, ReferenceField)
        If visitedField IsNot Nothing Then
          If visitedField.MasterTable IsNot table Then
            If HasRestrictions(visitedField.MasterTable, operation) Then Return True
          End If
        End If
      Next
      Return False
    End Function

    Public Function HasMasterTableRowBasedRestrictions(operation As Operations) As Boolean
      Return HasRestrictions(Me.myMasterTable, operation)
    End Function

    ''' <summary>
    ''' Appends, for example, " CONSTRAINT &lt;name&gt; FOREIGN KEY REFERENCES
    ''' &lt;table&gt;(&lt;pk&gt;) ON DELETE CASCADE" to the base column script. The three delete
    ''' actions map to NO ACTION, CASCADE and SET NULL.
    ''' </summary>
    Public Overrides Function GetSqlServerFieldScript(fieldNameFillLength As Integer) As String
      Dim sb As New StringBuilder
      sb.Append(MyBase.GetSqlServerFieldScript(fieldNameFillLength))
      sb.Append(String.Format(" CONSTRAINT {0} FOREIGN KEY REFERENCES {1}({2}) ON DELETE ", SqlScriptCreator.GetReferenceConstraintName(Me), SqlScriptCreator.GetNativeTableName(Me.MasterTable), SqlScriptCreator.GetFieldName(Me.MasterTable.PrimaryKeyField, False, False)))
      Select Case Me.myDeleteCascadeAction
        Case ReferenceFieldDeleteCascadeAction.None
          sb.Append("NO ACTION")
        Case ReferenceFieldDeleteCascadeAction.Delete
          sb.Append("CASCADE")
        Case ReferenceFieldDeleteCascadeAction.SetNull
          sb.Append("SET NULL")
      End Select
      Return sb.ToString
    End Function

    Private myExplorationStyle As DataExplorationStyle = DataExplorationStyle.Auto
    Public Property ExplorationStyle() As DataExplorationStyle
      Get
        Return Me.myExplorationStyle
      End Get
      Set(value As DataExplorationStyle)
        myExplorationStyle = value
      End Set
    End Property

    Public Overrides Sub Check()
      MyBase.Check()
      ' The checks below need the owning table and its database, so a field outside a table cannot
      ' be checked.
      If Me.Parent Is Nothing Then Throw New NotSupportedException("Parent must be set.")
      If Me.Parent.Parent IsNot Me.myMasterTable.Parent Then Throw New NotSupportedException("Field and MasterTable must be members of the same database definition.")
      ' Repeats the constructor rule, because the DeleteCascadeAction setter and CascadeDeletes
      ' can change the action afterwards.
      If Me.DeleteCascadeAction = ReferenceFieldDeleteCascadeAction.SetNull AndAlso Not Me.IsNullable Then Throw New ArgumentException("ReferenceFields with DeleteCascadeAction.SetNull must be nullable.")
      ' When this condition holds, AddDetailView creates the view if it is missing, so a detail
      ' view always exists after this step.
      If Me.myExplorationStyle = DataExplorationStyle.Force OrElse Me.DetailView Is Nothing Then
        Me.Parent.AddEditView.Permissions.CopyPermissionsTo(Me.AddDetailView.Permissions, False)
      End If

      ' The permissions are cleared and copied again, so the detail view always mirrors the
      ' current add/edit view permissions, even when the view already existed.
      If Me.DetailView IsNot Nothing Then
        Me.DetailView.Permissions.Clear()
        Me.Parent.AddEditView.Permissions.CopyPermissionsTo(Me.DetailView.Permissions, False)
      End If
      Dim hasIndex = False
      ' Only an index whose first field is this field counts; an index that contains the field in
      ' a later position does not.
      For Each index In Me.Parent.Indexes
        If index.Fields(0).Field Is Me Then
          hasIndex = True
          Exit For
        End If
      Next
      If Not hasIndex Then
        ' For a field added by an AddField update action, no index is created. The missing index
        ' fails the check only when the application description reports IsReady.
        If Me.AddedByAddFieldUpdateAction Then
          ' If the field was added by an add field node, we assume the developer
          ' intentionally created this database without index, because during 
          ' the update that might lead to less pain than the index could cause
          If Me.Parent.Parent.Parent.IsReady Then Throw New CheckFailureException(
            String.Format("The reference field {0}.{1} was added by an AddField update action, but no index starting with that field was defined.", Me.Parent.Name, Me.Name))
        Else
          ' Otherwise a single-field index is added and checked; it is unique for OneToOne
          ' references, so each master row can be referenced at most once.
          Dim in1 = Me.Parent.Indexes.Add
          in1.Fields.Add(Me)
          in1.Unique = (Me.Type = ReferenceType.OneToOne)
          in1.Check()
        End If
      End If
    End Sub

    Public Overrides ReadOnly Property DisplayInSearchResults() As Boolean
      Get
        Return False
      End Get
    End Property

    Public Overrides ReadOnly Property IsValidForInteractiveAdHocQuery As Boolean
      Get
        Return True
      End Get
    End Property

    Public Overrides Sub DataGateWriteFieldCode(writer As TextWriter, supplementView As SupplementFieldView, describerNamespace As String, fieldOrParameterNotion As String, fieldOrParameterName As String)
      MyBase.DataGateWriteFieldCode(writer, supplementView, describerNamespace, fieldOrParameterNotion, fieldOrParameterName)
      With writer
        .WriteLine()

        ApplicationDescription.DataGateWriteFxCopMemberAttributes(writer)

        ' For a field "CustomerRef" with master table "Customer", this writes a function
        ' [CustomerRefRow] As [CustomerRow] that returns GetParent(Of [CustomerRow],
        ' [CustomerAccessor])(Tables.[Customer], [CustomerRef]).
        .WriteLine("    Public Function [{0}Row] As [{1}Row]", Me.Name, Me.MasterTable.Name)
        .WriteLine("        Return GetParent(Of [{1}Row], [{1}Accessor])(Tables.[{1}], [{0}])", Me.Name, Me.MasterTable.Name)
        .WriteLine("    End Function")
      End With
    End Sub

    Public Overrides Sub DocumentAsProperty(propertyName As String, doc As HtmlDocumenter)
      MyBase.DocumentAsProperty(propertyName, doc)
      With doc
        .ListBegin()
        .ListEntryBegin()
        .Text("MasterTable = ")
        ' The link points to "<MasterTable>.html" with the bookmark "Table_<MasterTable>".
        .BookmarkExternalLink(Me.MasterTable.Name & ".html", Me.MasterTable.Name, "Table_" & Me.MasterTable.Name)
        .ListEntryEnd()
        .ListEnd()
      End With
    End Sub

    Private _OmmitParentReferenceVisibilityCheck As Boolean

    Public Property OmmitParentReferenceVisibilityCheck As Boolean
      Get
        Return Me._OmmitParentReferenceVisibilityCheck
      End Get
      Set(value As Boolean)
        Me._OmmitParentReferenceVisibilityCheck = value
      End Set
    End Property

    Private _SkipChildrenOnRowMerge As Boolean

    Public Property SkipChildrenOnRowMerge As Boolean
      Get
        Return Me._SkipChildrenOnRowMerge
      End Get
      Set(value As Boolean)
        Me._SkipChildrenOnRowMerge = value
      End Set
    End Property

    ''' <summary>
    ''' Exposes the master table through the base class member, so code that works on fields in
    ''' general can follow the reference.
    ''' </summary>
    Public Overrides ReadOnly Property ReferencedTable As Table
      Get
        Return Me.MasterTable
      End Get
    End Property

    Private _RowFilter As IReferenceFieldRowFilter
    Public Property RowFilter As IReferenceFieldRowFilter
      Get
        Return Me._RowFilter
      End Get
      Set(ByVal value As IReferenceFieldRowFilter)
        Me._RowFilter = value
      End Set
    End Property


  End Class
End Namespace
