' Defines a field that stores the Guid of a row in another table, the master table, and carries
' what the generator needs to describe that foreign key. The constructors fix the master table,
' the reference type and the delete action. Check later validates these against the owning table
' and database, creates the detail view with edit-view permissions, and adds a supporting index
' when none starts with this field. The same master table and delete action then drive display
' formatting, the SQL Server foreign-key DDL, the string subquery used in find views, generated
' data-access code and HTML documentation.
Imports System.Text
Imports System.Globalization
Imports MiraRex.ApplicationCreator.DocProduction

Namespace FieldTypes

  ''' <summary>
  ''' Represents a reference to a complete row in another table.
  ''' </summary>
  Partial Public Class ReferenceField
    Inherits TableGuidFieldBase

    ''' <summary>
    ''' The field is named after the master table and copies its FriendlyName. It starts as
    ''' OneToMany with no delete cascade.
    ''' </summary>
    Public Sub New(ByVal masterTable As Table, ByVal isNullable As Boolean)
      MyBase.New(masterTable.Name, isNullable)

      If (masterTable Is Nothing) Then Throw New ArgumentNullException("masterTable")
      myMasterTable = masterTable
      myType = ReferenceType.OneToMany
      myDeleteCascadeAction = ReferenceFieldDeleteCascadeAction.None

      FriendlyName = masterTable.FriendlyName
    End Sub

    ''' <summary>
    ''' The master table is resolved by name through DefaultObjects.ApplicationDescription.Database.
    ''' That table must already be registered there, or an ArgumentException is thrown.
    ''' </summary>
    Public Sub New(ByVal masterTableName As String, ByVal isNullable As Boolean)
      MyBase.New(masterTableName, isNullable)

      If String.IsNullOrEmpty(masterTableName) Then
        Throw New ArgumentNullException("masterTableName")
      End If
      myMasterTable = DefaultObjects.ApplicationDescription.Database.Tables(masterTableName)
      If myMasterTable Is Nothing Then
        Throw New ArgumentException("Table " & masterTableName & " does not exist.")
      End If
      myType = ReferenceType.OneToMany
      myDeleteCascadeAction = ReferenceFieldDeleteCascadeAction.None

      FriendlyName = MasterTable.FriendlyName
    End Sub

    ''' <summary>
    ''' The Boolean overloads can express only Delete (True) or None (False). SetNull needs one of
    ''' the overloads taking ReferenceFieldDeleteCascadeAction.
    ''' </summary>
    Public Sub New(ByVal masterTable As Table, ByVal isNullable As Boolean, ByVal refType As ReferenceType, ByVal cascadeDeletes As Boolean)
      MyBase.New(masterTable.Name, isNullable)

      If (masterTable Is Nothing) Then Throw New ArgumentNullException("masterTable")
      myMasterTable = masterTable
      myType = refType
      If cascadeDeletes Then
        myDeleteCascadeAction = ReferenceFieldDeleteCascadeAction.Delete
      Else
        myDeleteCascadeAction = ReferenceFieldDeleteCascadeAction.None
      End If

      FriendlyName = masterTable.FriendlyName
    End Sub

    Public Sub New(ByVal masterTableName As String, ByVal isNullable As Boolean, ByVal refType As ReferenceType, ByVal cascadeDeletes As Boolean)
      MyBase.New(masterTableName, isNullable)

      If String.IsNullOrEmpty(masterTableName) Then
        Throw New ArgumentNullException("masterTableName")
      End If
      myMasterTable = DefaultObjects.ApplicationDescription.Database.Tables(masterTableName)
      If (myMasterTable Is Nothing) Then
        Throw New ArgumentException("Table " & masterTableName & " does not exist.")
      End If
      myType = refType
      If cascadeDeletes Then
        myDeleteCascadeAction = ReferenceFieldDeleteCascadeAction.Delete
      Else
        myDeleteCascadeAction = ReferenceFieldDeleteCascadeAction.None
      End If

      FriendlyName = MasterTable.FriendlyName
    End Sub

    ''' <summary>
    ''' Overloads taking an explicit field name do not copy the master table's FriendlyName. This
    ''' allows several references to the same master table under different names.
    ''' </summary>
    Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal masterTable As Table, ByVal refType As ReferenceType, ByVal cascadeDeletes As Boolean)
      MyBase.New(name, isNullable)

      If (masterTable Is Nothing) Then Throw New ArgumentNullException("masterTable")
      myMasterTable = masterTable
      myType = refType
      If cascadeDeletes Then
        myDeleteCascadeAction = ReferenceFieldDeleteCascadeAction.Delete
      Else
        myDeleteCascadeAction = ReferenceFieldDeleteCascadeAction.None
      End If
    End Sub

    Public Sub New(ByVal masterTable As Table, ByVal isNullable As Boolean, ByVal refType As ReferenceType, ByVal cascadeDeletes As Boolean, _
                   ByVal explorationStyle As DataExplorationStyle)
      MyBase.New(masterTable.Name, isNullable)

      If (masterTable Is Nothing) Then Throw New ArgumentNullException("masterTable")
      myMasterTable = masterTable
      myType = refType
      If cascadeDeletes Then
        myDeleteCascadeAction = ReferenceFieldDeleteCascadeAction.Delete
      Else
        myDeleteCascadeAction = ReferenceFieldDeleteCascadeAction.None
      End If

      FriendlyName = masterTable.FriendlyName
      myExplorationStyle = explorationStyle
    End Sub

    Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal masterTable As Table, ByVal refType As ReferenceType, ByVal cascadeDeletes As Boolean, _
                   ByVal explorationStyle As DataExplorationStyle)
      MyBase.New(name, isNullable)

      If (masterTable Is Nothing) Then Throw New ArgumentNullException("masterTable")
      myMasterTable = masterTable
      myType = refType
      If cascadeDeletes Then
        myDeleteCascadeAction = ReferenceFieldDeleteCascadeAction.Delete
      Else
        myDeleteCascadeAction = ReferenceFieldDeleteCascadeAction.None
      End If
      myExplorationStyle = explorationStyle
    End Sub

    ''' <summary>
    ''' Overloads taking a ReferenceFieldDeleteCascadeAction reject SetNull on a non-nullable field
    ''' up front. The database could not null a column declared NOT NULL.
    ''' </summary>
    Public Sub New(ByVal masterTable As Table, ByVal isNullable As Boolean, ByVal refType As ReferenceType, ByVal deleteCascadeAction As ReferenceFieldDeleteCascadeAction)
      MyBase.New(masterTable.Name, isNullable)

      If (masterTable Is Nothing) Then Throw New ArgumentNullException("masterTable")
      If deleteCascadeAction = ReferenceFieldDeleteCascadeAction.SetNull And Not isNullable Then Throw New ArgumentException("ReferenceFields with DeleteCascadeAction.SetNull must be nullable.")
      myMasterTable = masterTable
      myType = refType
      myDeleteCascadeAction = deleteCascadeAction

      FriendlyName = masterTable.FriendlyName
    End Sub

    Public Sub New(ByVal masterTableName As String, ByVal isNullable As Boolean, ByVal refType As ReferenceType, ByVal deleteCascadeAction As ReferenceFieldDeleteCascadeAction)
      MyBase.New(masterTableName, isNullable)

      If String.IsNullOrEmpty(masterTableName) Then Throw New ArgumentNullException("masterTableName")
      If deleteCascadeAction = ReferenceFieldDeleteCascadeAction.SetNull And Not isNullable Then Throw New ArgumentException("ReferenceFields with DeleteCascadeAction.SetNull must be nullable.")
      myMasterTable = DefaultObjects.ApplicationDescription.Database.Tables(masterTableName)
      If myMasterTable Is Nothing Then Throw New ArgumentException("Table " + masterTableName + " does not exist.")
      myType = refType
      myDeleteCascadeAction = deleteCascadeAction

      FriendlyName = MasterTable.FriendlyName
    End Sub

    Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal masterTable As Table, ByVal refType As ReferenceType, ByVal deleteCascadeAction As ReferenceFieldDeleteCascadeAction)
      MyBase.New(name, isNullable)

      If (masterTable Is Nothing) Then Throw New ArgumentNullException("masterTable")
      If deleteCascadeAction = ReferenceFieldDeleteCascadeAction.SetNull And Not isNullable Then Throw New ArgumentException("ReferenceFields with DeleteCascadeAction.SetNull must be nullable.")
      myMasterTable = masterTable
      myType = refType
      myDeleteCascadeAction = deleteCascadeAction
    End Sub

    Public Sub New(ByVal masterTable As Table, ByVal isNullable As Boolean, ByVal refType As ReferenceType, ByVal deleteCascadeAction As ReferenceFieldDeleteCascadeAction, _
                   ByVal explorationStyle As DataExplorationStyle)
      MyBase.New(masterTable.Name, isNullable)

      If (masterTable Is Nothing) Then Throw New ArgumentNullException("masterTable")
      If deleteCascadeAction = ReferenceFieldDeleteCascadeAction.SetNull And Not isNullable Then Throw New ArgumentException("ReferenceFields with DeleteCascadeAction.SetNull must be nullable.")
      myMasterTable = masterTable
      myType = refType
      myDeleteCascadeAction = deleteCascadeAction

      FriendlyName = masterTable.FriendlyName
      myExplorationStyle = explorationStyle
    End Sub

    Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal masterTable As Table, ByVal refType As ReferenceType, ByVal deleteCascadeAction As ReferenceFieldDeleteCascadeAction, _
                   ByVal explorationStyle As DataExplorationStyle)
      MyBase.New(name, isNullable)

      If (masterTable Is Nothing) Then Throw New ArgumentNullException("masterTable")
      If deleteCascadeAction = ReferenceFieldDeleteCascadeAction.SetNull And Not isNullable Then Throw New ArgumentException("ReferenceFields with DeleteCascadeAction.SetNull must be nullable.")
      myMasterTable = masterTable
      myType = refType
      myDeleteCascadeAction = deleteCascadeAction
      myExplorationStyle = explorationStyle
    End Sub

    ''' <preliminary/>
    ''' <summary>
    ''' Gets or sets the row filter applied on the master table.
    ''' </summary>
    ''' <value>is <c>Nothing</c> if no filter is applied</value>
    Public Property RowFilter() As IReferenceFieldRowFilter
      Get
        ' A value of Nothing means no filter is applied to the master table.
        Return _RowFilter
      End Get
      Set(ByVal Value As IReferenceFieldRowFilter)
        _RowFilter = Value
      End Set
    End Property
    Private _RowFilter As IReferenceFieldRowFilter

#Region " DeleteCascadeAction "

    ''' <summary>
    ''' Gets or sets whether deleting the parent deletes this row too.
    ''' </summary>
    Public Property CascadeDeletes() As Boolean
      Get
        ' Only Delete counts as cascading here, so a field set to SetNull reports False.
        Return myDeleteCascadeAction = ReferenceFieldDeleteCascadeAction.Delete
      End Get
      Set(ByVal Value As Boolean)
        ' Setting False resets only Delete to None. For example, SetNull stays SetNull after
        ' CascadeDeletes = False, while Delete becomes None.
        If Value Then
          myDeleteCascadeAction = ReferenceFieldDeleteCascadeAction.Delete
        ElseIf myDeleteCascadeAction = ReferenceFieldDeleteCascadeAction.Delete Then
          myDeleteCascadeAction = ReferenceFieldDeleteCascadeAction.None
        End If
      End Set
    End Property

    ''' <summary>
    ''' Specifies the action taken when the parent is deleted.
    ''' </summary>
    Public Property DeleteCascadeAction() As ReferenceFieldDeleteCascadeAction
      Get
        Return myDeleteCascadeAction
      End Get
      Set(ByVal value As ReferenceFieldDeleteCascadeAction)
        ' No nullability check happens here; Check repeats the SetNull rule so a later assignment
        ' is still caught before DDL is produced.
        myDeleteCascadeAction = value
      End Set
    End Property
    Private myDeleteCascadeAction As ReferenceFieldDeleteCascadeAction = ReferenceFieldDeleteCascadeAction.None
#End Region

    Public Property MasterTable() As Table
      Get
        Return myMasterTable
      End Get
      Set(ByVal Value As Table)
        ' Reassignment needs the field to be attached to a table. The new master table must belong
        ' to the same database as that table, otherwise InvalidOperationException is thrown, also
        ' when Parent is Nothing.
        If Value Is Nothing Then
          Throw New ArgumentNullException("MasterTable")
        ElseIf Parent IsNot Nothing AndAlso Value.Parent Is Parent.Parent Then
          myMasterTable = Value
        Else
          Throw New InvalidOperationException("Die MasterTable muss in der selben Datenbank wie das ReferenceField liegen.")
        End If
      End Set
    End Property
    Private myMasterTable As Table

#Region " DetailView "

    ''' <summary>
    ''' Gets the name for the detail view used by the configured exploration style (see <see cref="ExplorationStyle"/>).
    ''' </summary>
    ''' <remarks>This method just returns a string, it doesn't add a view!</remarks>
    Public Function GetDetailViewName() As String
      ' The name joins table name, field name and "Detail". A field "Customer" on table "Order"
      ' gives "OrderCustomerDetail", so Parent must be set.
      Return Parent.Name & Name & "Detail"
    End Function

    ''' <summary>
    ''' Adds a view for detail view style data exploration for this field and returns it. 
    ''' </summary>
    ''' <returns>returns the now created detail view</returns>
    Public Function AddDetailView() As View
      ' The view is created once and cached, so repeated calls, as made from Check, return the
      ' same view instead of adding duplicates.
      If myDetailView Is Nothing Then
        myDetailView = Parent.AddView(GetDetailViewName(), True, True, _
                                      Me, New Field() {Me})
      End If
      Return myDetailView
    End Function

    ''' <summary>
    ''' Removes the detail view.
    ''' </summary>
    Friend Sub RemoveDetailView()
      If myDetailView Is Nothing = False Then
        ' Detail views live in the database-level view collection (Parent.Parent.Views). Clearing
        ' the cache afterwards lets AddDetailView create a fresh one.
        Parent.Parent.Views.Remove(myDetailView)
        myDetailView = Nothing
      End If
    End Sub

    Private myDetailView As View

    ''' <summary>
    ''' Gets a reference to the detail view used by the configured exploration style (see <see cref="ExplorationStyle"/>).
    ''' </summary>
    Public ReadOnly Property DetailView() As View
      Get
        Return myDetailView
      End Get
    End Property

#End Region

#Region " NullText "

    Public Property NullText() As String
      Get
        Return myNullText
      End Get
      Set(ByVal Value As String)
        ' Nothing is normalized to an empty string, so FormatValue never returns Nothing through
        ' NullText.
        If Value Is Nothing Then
          myNullText = String.Empty
        Else
          myNullText = Value
        End If
      End Set
    End Property
    Private myNullText As String = String.Empty
#End Region

#Region " FormatValue "

    Public Overrides Function FormatValue(ByVal transaction As System.Data.IDbTransaction, ByVal ignoreArbitraryRestrictions As Boolean, ByVal value As Object) As String
      ' Nothing, DBNull and Guid.Empty all count as no reference and show NullText.
      If value Is Nothing OrElse Convert.IsDBNull(value) OrElse Guid.Empty.Equals(value) Then
        Return myNullText
      Else
        ' A referenced key equal to the value of an arbitrary restriction on the master table is
        ' shown as NullText. This check is skipped when the caller asks to ignore those
        ' restrictions or the field has no parent table.
        If Parent IsNot Nothing AndAlso Not ignoreArbitraryRestrictions Then
          For Each restriction As ArbitraryRestriction In Parent.Parent.ArbitraryRestrictions
            If restriction.Table Is myMasterTable Then
              If restriction.Value.Equals(value) Then Return myNullText
            End If
          Next
        End If

        ' The value must be a boxed Guid here. A key whose row is not returned by the cache is
        ' displayed like a null reference.
        Dim referencedRow As DataRow = ReferenceDataCache.GetReferenceData(transaction, myMasterTable, DirectCast(value, Guid), ignoreArbitraryRestrictions)

        If referencedRow Is Nothing Then
          Return myNullText
        Else
          ' The visible text comes from the master table's own row description, so it follows that
          ' table's reference view and not this field.
          Return myMasterTable.RowDescriptionByReferenceView(transaction, ignoreArbitraryRestrictions, referencedRow, Nothing)
        End If
      End If
    End Function

#End Region

#Region " Find "

    Public Overrides Function GetSqlToStringExpression(ByVal tableAliasToUse As String, ByVal nestingLevel As Integer, _
                                                       ByVal potentialGroupByExpressions As Specialized.StringCollection) As String
      Dim result As New StringBuilder
      ' The alias includes the nesting level, so a reference nested inside another reference's
      ' subquery uses R1, R2 and so on, and never clashes with the outer R0.
      Dim referencedAlias As String = "R" + nestingLevel.ToString(CultureInfo.InvariantCulture)
      Dim aliasInFindView As String = tableAliasToUse & "." & GetAliasInFindView()

      ' For nullable fields the subquery is wrapped as COALESCE((SELECT ... FROM findview AS R0
      ' WHERE R0.pk = T.col), N''). A missing reference then yields an empty string instead of
      ' NULL.
      If IsNullable Then result.Append("COALESCE(")
      result.Append("(SELECT ")
      ' The master key's own string expression is built one level deeper, which lets chains of
      ' references resolve recursively to readable text.
      result.Append(MasterTable.PrimaryKeyField.GetSqlToStringExpression(referencedAlias, nestingLevel + 1, Nothing))
      result.Append(" FROM ")
      result.Append(SqlServer.SqlScriptCreator.GetFindViewName(MasterTable.FindView))
      result.Append(" AS ")
      result.Append(referencedAlias)
      result.Append(" WHERE ")
      result.Append(referencedAlias)
      result.Append("."c)
      result.Append(MasterTable.PrimaryKeyField.GetAliasInFindView())
      result.Append(" = ")
      result.Append(aliasInFindView)
      result.Append(")"c)
      If IsNullable Then result.Append(", N'')")
      ' The subquery reads the outer column, so that column is reported to callers that may need
      ' it in a GROUP BY.
      If potentialGroupByExpressions IsNot Nothing Then potentialGroupByExpressions.Add(aliasInFindView)

      Return result.ToString()
    End Function

    Public Overrides ReadOnly Property IsValueHumanReadable() As Boolean
      Get
        ' The stored value is a Guid; readable text needs FormatValue or the SQL string
        ' expression.
        Return False
      End Get
    End Property

#End Region

#Region " Type "

    Public ReadOnly Property Type() As ReferenceType
      Get
        Return myType
      End Get
    End Property
    Private myType As ReferenceType

    ''' <summary>
    ''' Friend-only, so code outside the assembly can read Type but cannot change it after
    ''' construction.
    ''' </summary>
    Friend Sub SetType(ByVal newType As ReferenceType)
      myType = newType
    End Sub

#End Region

#Region " SuppressDisplayForArbitraryRestrictions "

    Public Property SuppressDisplayForArbitraryRestrictions() As Boolean
      Get
        Return mySuppressDisplayForArbitraryRestrictions
      End Get
      Set(ByVal Value As Boolean)
        mySuppressDisplayForArbitraryRestrictions = Value
      End Set
    End Property
    ''' <summary>
    ''' Defaults to True.
    ''' </summary>
    Private mySuppressDisplayForArbitraryRestrictions As Boolean = True

#End Region

#Region " HasRowRestrictions "

    ''' <summary>
    ''' A table counts as restricted for an operation when its edit view has row restrictions for
    ''' it, or when any table it references does, followed recursively through reference fields.
    ''' </summary>
    Private Function HasRestrictions(ByVal tableToCheck As Table, ByVal operation As Operations) As Boolean
      If tableToCheck.EditView.Permissions.HasRowRestrictions(operation) Then
        Return True
      Else
        For Each currentField As Field In tableToCheck.Fields
          If TypeOf currentField Is ReferenceField Then
            Dim referencingField As ReferenceField = DirectCast(currentField, ReferenceField)
            ' Self-references are skipped, so a table referencing itself is not visited again
            ' through that field.
            If referencingField.MasterTable IsNot tableToCheck Then
              If HasRestrictions(referencingField.MasterTable, operation) Then Return True
            End If
          End If
        Next
        Return False
      End If
    End Function

    Public Function HasMasterTableRowBasedRestrictions(ByVal operation As Operations) As Boolean
      ' Starts the recursive restriction search at this field's master table.
      Return HasRestrictions(myMasterTable, operation)
    End Function

#End Region

#Region " DDL "

    Public Overrides Function GetSqlServerFieldScript(ByVal fieldNameFillLength As Integer) As String

      Dim result As New StringBuilder
      result.Append(MyBase.GetSqlServerFieldScript(fieldNameFillLength))

      ' With constraint name FK, table Customer and key Id this yields " CONSTRAINT FK FOREIGN KEY
      ' REFERENCES Customer(Id) ON DELETE CASCADE" for the Delete action.
      result.Append(String.Format(" CONSTRAINT {0} FOREIGN KEY REFERENCES {1}({2}) ON DELETE ", SqlServer.SqlScriptCreator.GetReferenceConstraintName(Me), _
                                  SqlServer.SqlScriptCreator.GetNativeTableName(MasterTable), SqlServer.SqlScriptCreator.GetFieldName(MasterTable.PrimaryKeyField, False, False)))
      ' None maps to NO ACTION, Delete to CASCADE and SetNull to SET NULL, matching the constraint
      ' checks done in the constructors and Check.
      Select Case myDeleteCascadeAction
        Case ReferenceFieldDeleteCascadeAction.None
          result.Append("NO ACTION")
        Case ReferenceFieldDeleteCascadeAction.Delete
          result.Append("CASCADE")
        Case ReferenceFieldDeleteCascadeAction.SetNull
          result.Append("SET NULL")
      End Select

      Return result.ToString()
    End Function

#End Region

#Region " ExplorationStyle "

    Public Property ExplorationStyle() As DataExplorationStyle
      Get
        Return myExplorationStyle
      End Get
      Set(ByVal Value As DataExplorationStyle)
        myExplorationStyle = Value
      End Set
    End Property
    ''' <summary>
    ''' Defaults to Auto.
    ''' </summary>
    Private myExplorationStyle As DataExplorationStyle = DataExplorationStyle.Auto

#End Region

#Region " Check "

    ''' <see cref="Field.Check"/>
    Public Overrides Sub Check()
      ' The order matters: the Parent and database checks must pass before the detail view and
      ' index steps, which rely on Parent and Parent.Parent.
      MyBase.Check()

      If Parent Is Nothing Then Throw New NotSupportedException("Parent must be set.")
      ' Master table and field must share the same database definition, since the foreign key and
      ' find-view subqueries refer to that table.
      If Parent.Parent IsNot myMasterTable.Parent Then Throw New NotSupportedException("Field and MasterTable must be members of the same database definition.")

      ' Repeated here because the DeleteCascadeAction and IsNullable setters can change either
      ' side after construction.
      If DeleteCascadeAction = ReferenceFieldDeleteCascadeAction.SetNull And Not IsNullable Then Throw New ArgumentException("ReferenceFields with DeleteCascadeAction.SetNull must be nullable.")

      ' A detail view is added when the style is Force or none exists yet, and it gets the edit
      ' view's permissions.
      If myExplorationStyle = DataExplorationStyle.Force OrElse DetailView Is Nothing Then
        Parent.AddEditView().Permissions.CopyPermissionsTo(AddDetailView().Permissions, False)
      End If
      ' Clearing and copying again makes the detail view mirror the current edit-view permissions
      ' on each Check, rather than keeping permissions copied earlier.
      If DetailView Is Nothing = False Then
        DetailView.Permissions.Clear()
        Parent.AddEditView().Permissions.CopyPermissionsTo(DetailView.Permissions, False)
      End If

      Dim isIndexTargetingThisSpecificReference As Boolean = False
      ' Only an index whose first field is this field counts, since only such an index serves
      ' lookups by this reference.
      For Each existingIndex As Index In Parent.Indexes
        If existingIndex.Fields(0).Field Is Me Then
          isIndexTargetingThisSpecificReference = True
          Exit For
        End If
      Next
      If Not isIndexTargetingThisSpecificReference Then
        ' Fields added by an AddField update action get no automatic index. Once the application
        ' description is ready a missing index is an error; before that the check passes silently.
        If AddedByAddFieldUpdateAction Then
          If Parent.Parent.Parent.IsReady Then
            Throw New CheckFailureException(String.Format("The reference field {0}.{1} was added by an AddField update action, but no index starting with that field was defined.", Parent.Name, Name))
          End If
        Else
          ' Otherwise a single-field index is created and checked at once.
          Dim newIndex As Index = Parent.Indexes.Add()
          With newIndex
            .Fields.Add(Me)
            ' A OneToOne reference makes the index unique, so each master row can be referenced by
            ' at most one row of this table.
            .Unique = (Type = ReferenceType.OneToOne)
            .Check()
          End With
        End If
      End If
    End Sub
#End Region

    Public Overrides ReadOnly Property DisplayInSearchResults() As Boolean
      Get
        ' Reference fields are left out of search result displays.
        Return False
      End Get
    End Property

    Public Overrides ReadOnly Property IsValidForInteractiveAdHocQuery() As Boolean
      Get
        ' Reference fields may be used in interactive ad hoc queries.
        Return True
      End Get
    End Property

#Region " Document "

    Public Overrides Sub DataGateWriteFieldCode(ByVal writer As IO.TextWriter, ByVal supplementView As SupplementFieldView, ByVal describerNamespace As String, ByVal fieldOrParameterNotion As String, ByVal fieldOrParameterName As String)
      MyBase.DataGateWriteFieldCode(writer, supplementView, describerNamespace, fieldOrParameterNotion, fieldOrParameterName)

      With writer
        .WriteLine()
        ApplicationDescription.DataGateWriteFxCopMemberAttributes(writer)
        ' For field "Customer" referencing table "Customers" this emits "Public Function
        ' [CustomerRow] As [CustomersRow]". The body loads the parent row via GetParent using the
        ' field's value.
        .WriteLine("    Public Function [{0}Row] As [{1}Row]", Name, MasterTable.Name)
        .WriteLine("        Return GetParent(Of [{1}Row], [{1}Accessor])(Tables.[{1}], [{0}])", Name, MasterTable.Name)
        .WriteLine("    End Function")
      End With
    End Sub

    Public Overrides Sub DocumentAsProperty(ByVal propertyName As String, ByVal doc As DocProduction.HtmlDocumenter)
      MyBase.DocumentAsProperty(propertyName, doc)

      ' Adds one list entry linking to the master table's page "<name>.html" at bookmark
      ' "Table_<name>".
      doc.ListBegin()

      doc.ListEntryBegin()
      doc.Text("MasterTable = ")
      doc.BookmarkExternalLink(MasterTable.Name & ".html", MasterTable.Name, "Table_" & MasterTable.Name)
      doc.ListEntryEnd()

      doc.ListEnd()
    End Sub

#End Region

    Public Property OmmitParentReferenceVisibilityCheck As Boolean

    Public Property SkipChildrenOnRowMerge As Boolean

    Public Overrides ReadOnly Property ReferencedTable() As Table
      Get
        ' Exposes the master table through the base type's general referenced-table member.
        Return MasterTable
      End Get
    End Property

  End Class

End Namespace
