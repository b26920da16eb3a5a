' Builds update actions that change an application's in-memory database model and produce the SQL
' Server script for the matching schema change. Each constructor checks its input and changes the
' model at once: it adds or removes views, tables, indexes or row validators, or sets ExcludeZero,
' and stores what the script will need. Script text then comes either from
' GetSqlServerVersioningUpdateStatements or from DirectSql sub-actions that recursive actions
' collect in SubActions. RemoveTable runs its reference checks before it queues RemoveTableViews,
' which in turn queues one RemoveView per view and style suffix. Model changes happen in the
' constructors, before any script text is produced.
Imports System.Text

Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.SqlServer
Imports MiraRex.Utilities.Collections

Namespace UpdateActions

    ''' <summary>
    ''' Recursive action whose only output is DirectSql sub-actions, each dropping a single view or
    ''' procedure if it exists on the server.
    ''' </summary>
    Public Class RemoveView

        Inherits RecursiveUpdateActionBase

        ''' <summary>
        ''' Adds one guarded drop. When isFindOnly is True it looks for type 'V' in sysobjects and
        ''' issues DROP VIEW; when it is False it looks for type 'P' and issues DROP PROCEDURE. A
        ''' null or empty name throws before any SQL is built.
        ''' </summary>
        Private Sub CreateAction(ByVal serverObjectName As String, ByVal isFindOnly As Boolean)

            If String.IsNullOrEmpty(serverObjectName) Then Throw New ArgumentNullException("serverObjectName")

            Dim statement As String

            If isFindOnly Then

                statement = "IF EXISTS(SELECT * FROM sysobjects WHERE name = N'{0}' AND type = 'V') DROP VIEW {1};"
            Else

                statement = "IF EXISTS(SELECT * FROM sysobjects WHERE name = N'{0}' AND type = 'P') DROP PROCEDURE {1};"
            End If

            ' Quotes are doubled only in the N'...' lookup literal, so O'Brien becomes O''Brien
            ' there; the DROP target comes from SqlScriptCreator.GetObjectName instead.
            SubActions.Add(New DirectSql(Application, String.Format(statement, serverObjectName.Replace("'", "''"), SqlScriptCreator.GetObjectName(serverObjectName))))
        End Sub

        ''' <summary>
        ''' Drops exactly the given name as a view, with no suffix added, and leaves the model
        ''' unchanged; RemoveTableViews uses it for the "V_" name.
        ''' </summary>
        Friend Sub New(ByVal application As ApplicationDescription, ByVal findViewObjectName As String)

            MyBase.New(application)

            CreateAction(findViewObjectName, True)
        End Sub

        ''' <summary>
        ''' With selectOnly True the SelectFromAllTables style suffix is appended first. The name
        ''' then passes through Identifier, and its Name is dropped as a view if isFindOnly is True,
        ''' otherwise as a procedure.
        ''' </summary>
        Friend Sub New(ByVal application As ApplicationDescription, ByVal viewName As String, ByVal isFindOnly As Boolean, ByVal selectOnly As Boolean)

            MyBase.New(application)

            If String.IsNullOrEmpty(viewName) Then Throw New ArgumentNullException("viewName")

            If selectOnly Then

                viewName &= SqlScriptCreator.GetStyleSuffix(Operations.SelectFromAllTables)
            End If

            Dim id As New Identifier(viewName)

            CreateAction(id.Name, isFindOnly)
        End Sub

        ''' <summary>
        ''' For a find-only view this queues one DROP VIEW on the plain name. For any other view it
        ''' queues a procedure drop for the SelectFromAllTables suffix, plus insert, update, delete
        ''' and import drops unless SelectOnly is set, for at most five sub-actions.
        ''' </summary>
        Public Sub New(ByVal view As View)

            MyBase.New(view.Parent.Parent)

            If view.FindOnly Then

                CreateAction(view.Name, True)
            Else

                CreateAction(view.Name & SqlScriptCreator.GetStyleSuffix(Operations.SelectFromAllTables), False)

                If Not view.SelectOnly Then

                    CreateAction(view.Name & SqlScriptCreator.GetStyleSuffix(Operations.InsertIntoFirstTable), False)

                    CreateAction(view.Name & SqlScriptCreator.GetStyleSuffix(Operations.UpdateFirstTable), False)

                    CreateAction(view.Name & SqlScriptCreator.GetStyleSuffix(Operations.DeleteFromFirstTable), False)

                    CreateAction(view.Name & SqlScriptCreator.GetStyleSuffix(Operations.ImportIntoFirstTable), False)
                End If
            End If

            ' The View is taken out of Application.Database.Views during construction, after its
            ' drop statements have been queued.
            Application.Database.Views.Remove(view)
        End Sub
    End Class

    ''' <summary>
    ''' Queues drops for every server object tied to one table's views: the edit, find, get and
    ''' reference views, each reference field's detail view, and a final view named "V_" plus the
    ''' table name.
    ''' </summary>
    Public Class RemoveTableViews

        Inherits RecursiveUpdateActionBase

        ''' <summary>
        ''' Find-only views are passed on unchanged with selectOnly False, which produces a DROP
        ''' VIEW on the plain name. Other views get the style suffix appended here. Every caller in
        ''' this class reaches this path with selectOnly False, so the nested constructor adds no
        ''' second suffix.
        ''' </summary>
        Private Sub RemoveView(ByVal viewName As String, ByVal style As Operations, ByVal isFindOnly As Boolean, ByVal selectOnly As Boolean)

            If isFindOnly Then

                SubActions.Add(New RemoveView(Application, viewName, isFindOnly, False))
            Else

                SubActions.Add(New RemoveView(Application, viewName & SqlScriptCreator.GetStyleSuffix(style), isFindOnly, selectOnly))
            End If
        End Sub

        ''' <summary>
        ''' The View object is removed from the model only if it is present. A Nothing view still
        ''' produces the SQL drops by name, so server objects are dropped even when the model lacks
        ''' the view.
        ''' </summary>
        Private Sub RemoveView(ByVal view As View, ByVal viewName As String, ByVal isFindOnly As Boolean, ByVal selectOnly As Boolean)

            If view IsNot Nothing Then

                If Application.Database.Views.Contains(view) Then

                    Application.Database.Views.Remove(view)
                End If
            End If

            ' Always queued. For a find-only view this is the DROP VIEW itself; otherwise it is
            ' the select procedure.
            RemoveView(viewName, Operations.SelectFromAllTables, isFindOnly, False)


            ' The four write procedures are dropped only when the view is neither find-only nor
            ' select-only, so the reference view yields just its select drop.
            If Not (isFindOnly Or selectOnly) Then

                RemoveView(viewName, Operations.InsertIntoFirstTable, False, selectOnly)

                RemoveView(viewName, Operations.UpdateFirstTable, False, selectOnly)

                RemoveView(viewName, Operations.DeleteFromFirstTable, False, selectOnly)

                RemoveView(viewName, Operations.ImportIntoFirstTable, False, selectOnly)
            End If
        End Sub

        '''<summary>Initializes a new instance of RemoveTableViews</summary>    
        Public Sub New(ByVal table As Table)

            MyBase.New(table.Parent.Parent)

            ' Names follow the table name; for a table Customer they are Customer, CustomerFind,
            ' CustomerGet and CustomerReference.
            RemoveView(table.EditView, table.Name, False, False)

            ' isFindOnly wins over selectOnly here, so CustomerFind is dropped as a single view.
            RemoveView(table.FindView, table.Name & "Find", True, True)

            RemoveView(table.GetByImportKeyView, table.Name & "Get", False, False)

            RemoveView(table.ReferenceView, table.Name & "Reference", False, True)

            ' Only reference fields that have a DetailView contribute, each as a select-only set
            ' named by GetDetailViewName.
            For Each fld As Field In table.Fields

                Dim refFld As ReferenceField = TryCast(fld, ReferenceField)
                If refFld IsNot Nothing AndAlso refFld.DetailView IsNot Nothing Then

                    RemoveView(refFld.DetailView, refFld.GetDetailViewName, False, True)
                End If
            Next

            ' The one-name constructor drops this exact name as a view.
            SubActions.Add(New RemoveView(Application, "V_" & table.Name))
        End Sub
    End Class

    ''' <summary>
    ''' Deletes a table only when no reference field, foreign view, procedure parameter or option
    ''' still points at it. A failing check throws InvalidOperationException with a German message
    ''' that names the table and the referencing item, before the model is touched.
    ''' </summary>
    Public Class RemoveTable

        Inherits RecursiveUpdateActionBase

#Region "Cannot remove tables if other catalog items reference them..."

        ''' <summary>
        ''' FindDetailReferences(False) returns the fields that point at this table. If there are
        ''' any, all of them go into one message as Table.Field, separated by commas, for example
        ''' "Order.CustomerID, Invoice.CustomerID".
        ''' </summary>
        Private Sub CheckTables(ByVal table As Table)

            Dim refs() As ReferenceField = table.FindDetailReferences(False) ' DetailReference is sufficient.

            If refs.Length > 0 Then

                Dim sb As New StringBuilder

                sb.Append("Tabelle ")
                sb.Append(table.Name)
                sb.Append(" kann nicht gelöscht werden, weil folgende Felder sich darauf beziehen: ")

                ' The flag keeps the separator off the first entry.
                Dim first As Boolean = True
                For Each fld As ReferenceField In refs

                    If first Then

                        first = False
                    Else

                        sb.Append(", ")
                    End If

                    sb.Append(fld.Parent.Name)
                    sb.Append("."c)
                    sb.Append(fld.Name)
                Next

                Throw New InvalidOperationException(sb.ToString)
            End If
        End Sub

        ''' <summary>
        ''' Scans every view in the database and throws on the first one that has a ViewTable using
        ''' this table. The edit, find, get, reference and this table's detail views are skipped,
        ''' since RemoveTableViews drops them anyway.
        ''' </summary>
        Private Sub CheckViews(ByVal table As Table)

            For Each v As View In table.Parent.Views

                If Not v Is table.EditView Then

                    If Not v Is table.FindView Then

                        If Not v Is table.GetByImportKeyView AndAlso Not v Is table.ReferenceView Then

                            Dim detailRef As Boolean = False
                            ' A view counts as a detail view when any reference field of this
                            ' table has it as DetailView; the loop stops at the first match.
                            For Each fld As Field In table.Fields

                                Dim refFld As ReferenceField = TryCast(fld, ReferenceField)
                                If refFld IsNot Nothing AndAlso refFld.DetailView Is v Then

                                    detailRef = True : Exit For
                                End If
                            Next

                            If Not detailRef Then ' DetailView beim Löschen ungültig machen!!!

                                For Each p As ViewPart In v.ViewParts

                                    For Each vt As ViewTable In p.ViewTables

                                        If vt.Table Is table Then

                                            Throw New InvalidOperationException(String.Format("Tabelle {0} kann nicht gelöscht werden, weil sich der View {1} noch darauf bezieht.", table.Name, v.Name))
                                        End If
                                    Next
                                Next
                            End If
                        End If
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Throws for the first parameter whose Template is a ReferenceField with this table as
        ''' MasterTable, naming the procedure and the parameter.
        ''' </summary>
        Private Sub CheckProcedures(ByVal table As Table)

            For Each proc As Procedure In table.Parent.Procedures

                For Each p As ProcedureParameter In proc.Parameters

                    Dim refField As ReferenceField = TryCast(p.Template, ReferenceField)
                    If refField IsNot Nothing AndAlso refField.MasterTable Is table Then

                        Throw New InvalidOperationException(String.Format("Tabelle {0} kann nicht gelöscht werden, weil der Prozedurparameter {1}.{2} sich noch darauf bezieht.", table.Name, proc.Name, p.Name))
                    End If
                Next
            Next
        End Sub

        ''' <summary>
        ''' Applies the same MasterTable test to one option collection; name fills in the group
        ''' label, such as GeneralOption, in the message.
        ''' </summary>
        Private Sub CheckOptions(ByVal table As Table, ByVal group As OptionCollection, ByVal name As String)

            For Each fld As Field In group

                Dim refField As ReferenceField = TryCast(fld, ReferenceField)
                If refField IsNot Nothing AndAlso refField.MasterTable Is table Then

                    Throw New InvalidOperationException(String.Format("Tabelle {0} kann nicht gelöscht werden, weil die {1} {2} sich noch darauf bezieht.", table.Name, name, fld.Name))
                End If
            Next
        End Sub

#End Region

        ''' <summary>
        ''' Holds the table so the DROP TABLE script can still name it after the table has left
        ''' Tables.
        ''' </summary>
        Private myTable As Table

        '''<summary>Initializes a new instance of RemoveTable</summary>
        Public Sub New(ByVal table As Table)

            MyBase.New(table.Parent.Parent)

            CheckTables(table)

            ' CheckViews skips the edit, find, get, reference and detail views itself.
            CheckViews(table)

            CheckProcedures(table)

            CheckOptions(table, table.Parent.Parent.GeneralOptions, "GeneralOption")

            CheckOptions(table, table.Parent.Parent.UserOptions, "UserOption")

            ' This is constructed after every check has passed, so a failed check leaves the
            ' table's views in the model.
            SubActions.Add(New RemoveTableViews(table))

            myTable = table

            ' The table leaves the model only after RemoveTableViews has been queued, and before
            ' DROP TABLE is added as the last sub-action.
            table.Parent.Tables.RemoveAt(table.Parent.Tables.IndexOf(table))

            SubActions.Add(New DirectSql(Application, String.Format("DROP TABLE {0};", SqlScriptCreator.GetNativeTableName(myTable))))
        End Sub
    End Class

    ''' <summary>
    ''' Base for changing the bounds of a range-validated field. The constructor checks the type
    ''' match, the bound order, the default value and the owning application; the script drops the
    ''' field's check constraint and creates it again.
    ''' </summary>
    Public MustInherit Class ChangeFieldRangeBase(Of TField As RangeValidatingField, TData As IComparable)

        Inherits CheckConstraintChangingActionBase

        Private myField As TField
        Protected ReadOnly Property Field As TField
            Get
                Return myField
            End Get
        End Property

        '''<summary>Initializes a new instance of ChangeFieldRangeBase.</summary>
        '''<exception cref="ArgumentException">field has a non-matching data type.</exception>
        '''<exception cref="ArgumentException">newMinValue must not be greater than newMaxValue.</exception>
        '''<exception cref="InvalidOperationException">The given value is not allowed to the field or the new range of the field does not contain its DefaultValue.</exception>     
        Protected Sub New(ByVal field As TField, ByVal newMinValue As TData, ByVal newMaxValue As TData)

            MyBase.New(field.Parent.Parent.Parent)

            ' The types must be identical, so an Integer TData against a Long field is rejected.
            If Not field.DataType Is GetType(TData) Then

                Throw New ArgumentException("field has a non-matching data type.", "field")
            End If

            ' Equal bounds are allowed; only a minimum greater than the maximum is rejected.
            If newMinValue.CompareTo(newMaxValue) > 0 Then

                Throw New ArgumentException("newMinValue must not be greater than newMaxValue.")
            End If

            myField = field

            ' The range is inclusive. With bounds 1 to 10, a default of 0 fails because
            ' 1.CompareTo(0) > 0, while a default of 10 passes.
            If myField.HasDefault AndAlso (newMinValue.CompareTo(myField.UntypedDefaultValue) > 0 Or newMaxValue.CompareTo(myField.UntypedDefaultValue) < 0) Then

                Throw New InvalidOperationException("The new range of the IntegerField must contain its DefaultValue.")
            End If

            If Not Application Is myField.Parent.Parent.Parent Then

                Throw New InvalidOperationException("The field to change must belong to the application.")
            End If
        End Sub

        Protected Overrides Function GetSqlServerVersioningUpdateStatements() As String

            ' Removing before creating lets the new constraint take the same field-based name.
            Return GetRemoveCheckScript(myField) & GetCreateCheckScript(myField)
        End Function
    End Class

    ''' <summary>
    ''' Sets ExcludeZero on a numeric field, then rebuilds its check constraint. A request that
    ''' would not change the value throws.
    ''' </summary>
    Public Class ChangeExcludeZero

        Inherits CheckConstraintChangingActionBase

        Private myField As NumericField

        '''<summary>Initializes a new instance of ChangeExcludeZero.</summary>
        Public Sub New(ByVal field As NumericField, ByVal newExcludeZero As Boolean)

            MyBase.New(field.Parent.Parent.Parent)

            If field.ExcludeZero = newExcludeZero Then

                Throw New InvalidOperationException(String.Format("Field {0}.{1} already has ExcludeZero set to {2}.", field.Parent.Name, field.Name, field.ExcludeZero))
            End If

            myField = field

            ' Set during construction so that GetCreateCheckScript, called later, builds the
            ' constraint from the new value.
            myField.ExcludeZero = newExcludeZero
        End Sub

        Protected Overrides Function GetSqlServerVersioningUpdateStatements() As String

            Return GetRemoveCheckScript(myField) & GetCreateCheckScript(myField)
        End Function
    End Class

    ''' <summary>
    ''' Adds an index to its table in the model and scripts a guarded CREATE INDEX. The overloads
    ''' differ in whether the table is passed or taken from index.Parent, and in the timeout, which
    ''' defaults to 3600 seconds.
    ''' </summary>
    Public Class AddIndex

        Inherits UpdateActionBase

        Private myIndex As Index
        Private myTable As Table

        Public Sub New(ByVal index As Index)

            MyBase.New(index.Parent.Parent.Parent)

            CommandTimeoutSeconds = 3600 ' 1 Hour

            ' This overload needs index.Parent to be set already, because both Application and the
            ' target collection come from it.
            index.Parent.Indexes.Add(index)

            myIndex = index
            myTable = myIndex.Parent
        End Sub

        Public Sub New(ByVal index As Index, ByVal commandTimeoutSeconds As Integer)

            MyBase.New(index.Parent.Parent.Parent)

            Me.CommandTimeoutSeconds = commandTimeoutSeconds

            index.Parent.Indexes.Add(index)

            myIndex = index
            myTable = myIndex.Parent
        End Sub

        Public Sub New(ByVal table As Table, ByVal index As Index)

            MyBase.New(table.Parent.Parent)

            CommandTimeoutSeconds = 3600 ' 1 Hour

            table.Indexes.Add(index)

            myIndex = index
            ' myTable is read back from index.Parent after the Add, not taken from the table
            ' argument.
            myTable = myIndex.Parent
        End Sub

        Public Sub New(ByVal table As Table, ByVal index As Index, ByVal commandTimeoutSeconds As Integer)

            MyBase.New(table.Parent.Parent)

            Me.CommandTimeoutSeconds = commandTimeoutSeconds

            table.Indexes.Add(index)

            myIndex = index
            myTable = myIndex.Parent
        End Sub

        Protected Overrides Function GetSqlServerVersioningUpdateStatements() As String

            ' GetIfIndexExistsScript is called with True here; RemoveIndex and ReplaceIndex call
            ' it with False before DROP INDEX.
            Return SqlScriptCreator.GetIfIndexExistsScript(myTable, myIndex, True) & SqlScriptCreator.GetCreateIndexScript(myIndex)
        End Function
    End Class

    ''' <summary>
    ''' Removes a non-essential index from the model during construction and scripts a guarded DROP
    ''' INDEX.
    ''' </summary>
    Public Class RemoveIndex

        Inherits UpdateActionBase

        Private myTable As Table
        Private myIndex As Index

        ''' <summary>
        ''' The roles are tested in this order and the first match throws, so an index that is both
        ''' default and primary key reports DefaultIndex.
        ''' </summary>
        Private Sub Check(ByVal idx As Index)

            If (idx Is idx.Parent.DefaultIndex) Then

                Throw New InvalidOperationException(String.Format("Cannot remove this index because it is the DefaultIndex of table {0}.", idx.Parent.Name))
            ElseIf (idx Is idx.Parent.ImportIndex) Then

                Throw New InvalidOperationException(String.Format("Cannot remove this index because it is the ImportIndex of table {0}.", idx.Parent.Name))
            ElseIf (idx Is idx.Parent.PrimaryKeyIndex) Then

                Throw New InvalidOperationException(String.Format("Cannot remove this index because it is the PrimaryKeyIndex of table {0}.", idx.Parent.Name))
            ElseIf (idx Is idx.Parent.RowDescribingIndex) Then

                Throw New InvalidOperationException(String.Format("Cannot remove this index because it is the RowDescribingIndex of table {0}.", idx.Parent.Name))
            End If
        End Sub

        Public Sub New(ByVal index As Index)

            MyBase.New(index.Parent.Parent.Parent)

            Check(index)

            myIndex = index
            myTable = myIndex.Parent

            index.Parent.Indexes.Remove(index) ' Removes automatically all references of the Primary Key…
        End Sub

        Public Sub New(ByVal index As Index, ByVal commandTimeoutSeconds As Integer)

            MyBase.New(index.Parent.Parent.Parent)

            Check(index)

            myIndex = index
            myTable = myIndex.Parent

            Me.CommandTimeoutSeconds = commandTimeoutSeconds

            index.Parent.Indexes.Remove(index) ' Removes automatically all references of the Primary Key…
        End Sub

        ''' <summary>
        ''' Friend overload whose callers can skip the role check.
        ''' </summary>
        Friend Sub New(ByVal index As Index, ByVal commandTimeoutSeconds As Integer, ByVal skipCheck As Boolean)

            MyBase.New(index.Parent.Parent.Parent)

            If Not skipCheck Then

                Check(index)
            End If

            myIndex = index
            myTable = index.Parent

            Me.CommandTimeoutSeconds = commandTimeoutSeconds

            index.Parent.Indexes.Remove(index) ' Removes automatically all references of the Primary Key…
        End Sub

        Protected Overrides Function GetSqlServerVersioningUpdateStatements() As String

            ' The output is the guard text directly followed by DROP INDEX table.index.
            Return String.Format("{0}DROP INDEX {1}.{2};", SqlScriptCreator.GetIfIndexExistsScript(myTable, myIndex, False), SqlScriptCreator.GetNativeTableName(myTable), SqlScriptCreator.GetIndexName(myIndex))
        End Function
    End Class

    ''' <summary>
    ''' Swaps one index for another in the model, moves the roles the old index held, and records
    ''' flags that GetSqlServerVersioningUpdateStatements turns into drops, creates and primary-key
    ''' and foreign-key rebuilds.
    ''' </summary>
    Public Class ReplaceIndex

        Inherits UpdateActionBase

        Private myOldIndex As Index
        Private myNewIndex As Index

        ''' <summary>
        ''' myRemoveOldIndex says whether the script drops the old index. myRemoveSameNameIndex says
        ''' another index held the new index's default name. myRecreatePrimaryKeyIndex says the old
        ''' index was the primary key index.
        ''' </summary>
        Private myRemoveOldIndex As Boolean
        Private myRemoveSameNameIndex As Boolean
        Private myRecreatePrimaryKeyIndex As Boolean

        ''' <summary>
        ''' True when the old index stops being DefaultIndex but is still the import or
        ''' row-describing index, so it stays in the model and the script drops it and creates it
        ''' again.
        ''' </summary>
        Private myRecreateOldIndexNonClustered As Boolean

        Private Sub Apply(ByVal oldIndex As Index, ByVal newIndex As Index, ByVal suppressResetViews As Boolean, _
                                ByVal replaceDefaultIndex As Boolean, ByVal replaceImportIndex As Boolean, ByVal replaceRowDescribingIndex As Boolean)

            If newIndex Is Nothing Then Throw New ArgumentNullException("newIndex")

            ' A primary key index can be replaced only if it also holds a role that is being
            ' replaced.
            If oldIndex Is oldIndex.Parent.PrimaryKeyIndex Then

                If Not (replaceDefaultIndex AndAlso oldIndex Is oldIndex.Parent.DefaultIndex OrElse _
                replaceImportIndex AndAlso oldIndex Is oldIndex.Parent.ImportIndex OrElse _
                replaceRowDescribingIndex AndAlso oldIndex Is oldIndex.Parent.RowDescribingIndex) Then

                    Throw New InvalidOperationException(String.Format("Cannot replace this index because it is the PrimaryKeyIndex of table {0}.", oldIndex.Parent.Name))
                End If
            End If

            If oldIndex.Parent Is Nothing Then Throw New ArgumentException("oldIndex has no parent.")

            If Not newIndex.Parent Is Nothing AndAlso Not oldIndex.Parent Is newIndex.Parent Then

                Throw New ArgumentException("newIndex must not have a parent or oldIndex and newIndex must belong to the same parent table.")
            End If

            ' And binds tighter than OrElse, so this reads as (import role being replaced) OrElse
            ' (row-describing role being replaced); either one requires newIndex to be unique.
            If (replaceImportIndex And oldIndex Is oldIndex.Parent.ImportIndex OrElse replaceRowDescribingIndex And oldIndex Is oldIndex.Parent.RowDescribingIndex) AndAlso Not newIndex.Unique Then

                Throw New ArgumentException("newIndex must be unique because it shall replace a necessarily unique index.")
            End If

            With oldIndex.Parent

                .FreezeImportIndex()

                myOldIndex = oldIndex
                myNewIndex = newIndex

                ' A temporary name lets newIndex sit beside the old index and any index already
                ' holding its default name until RevertToDefaultName.
                newIndex.GenerateUniqueTemporaryName(oldIndex.Parent)

                .Indexes.Add(newIndex)

                ' Starts True, and each role the old index keeps sets it False. The default-role
                ' step can set it True again. Example: an old index that is both default and
                ' import, with replaceImportIndex False, ends with myRemoveOldIndex True and
                ' myRecreateOldIndexNonClustered True.
                myRemoveOldIndex = True
                myRecreatePrimaryKeyIndex = oldIndex Is oldIndex.Parent.PrimaryKeyIndex

                ' Make sure nothing references the old Index anymore (otherwise, the old one cannot be removed!)
                If .ImportIndex Is oldIndex Then

                    If replaceImportIndex Then

                        .ImportIndex = newIndex
                    Else

                        myRemoveOldIndex = False
                    End If
                End If

                If .RowDescribingIndex Is oldIndex Then

                    If replaceRowDescribingIndex Then

                        .RowDescribingIndex = newIndex
                    Else

                        myRemoveOldIndex = False
                    End If
                End If

                If .DefaultIndex Is oldIndex Then

                    If replaceDefaultIndex Then

                        .DefaultIndex = newIndex
                        myRemoveOldIndex = True
                        myRecreateOldIndexNonClustered = oldIndex Is .RowDescribingIndex OrElse oldIndex Is .ImportIndex
                    Else

                        myRemoveOldIndex = False
                    End If
                End If

                ' The old index leaves the model only when it is not kept for non-clustered
                ' recreation.
                If myRemoveOldIndex AndAlso Not myRecreateOldIndexNonClustered Then

                    .Indexes.Remove(oldIndex)
                End If

                ' Any other index that already has newIndex's default name hands its roles to
                ' newIndex and is removed, freeing the name for RevertToDefaultName.
                Dim sameNameIndex As Index = .Indexes(newIndex.GetDefaultName)
                If Not sameNameIndex Is Nothing AndAlso Not sameNameIndex Is newIndex Then

                    If .DefaultIndex Is sameNameIndex Then

                        .DefaultIndex = newIndex
                    End If
                    If .RowDescribingIndex Is sameNameIndex Then

                        .RowDescribingIndex = newIndex
                    End If
                    If .ImportIndex Is sameNameIndex Then

                        .ImportIndex = newIndex
                    End If

                    .Indexes.Remove(sameNameIndex) ' Could not be done before because of missing ConstraintNames!

                    myRemoveSameNameIndex = True
                Else

                    myRemoveSameNameIndex = False
                End If

                If myRecreatePrimaryKeyIndex Then

                    ' Can only be done after deletion of all FKeys and the old index (if dropVsRename or updateVsReplace).
                    newIndex.Parent.CreatePrimaryKeyIndex()
                End If

                ' From here on newIndex carries its default name, which the script depends on.
                newIndex.RevertToDefaultName()

                If Not suppressResetViews Then

                    ' Only the Friend overload can suppress ResetViews.
                    .ResetViews()
                End If
            End With
        End Sub

        Public Sub New(ByVal oldIndex As Index, ByVal newIndex As Index)

            MyBase.New(oldIndex.Parent.Parent.Parent)

            ' The public two-argument and three-argument overloads replace every role the old
            ' index holds.
            Apply(oldIndex, newIndex, False, True, True, True)
        End Sub

        Public Sub New(ByVal oldIndex As Index, ByVal newIndex As Index, ByVal commandTimeoutSeconds As Integer)

            MyBase.New(oldIndex.Parent.Parent.Parent)

            Me.CommandTimeoutSeconds = commandTimeoutSeconds

            Apply(oldIndex, newIndex, False, True, True, True)
        End Sub

        Public Sub New(ByVal oldIndex As Index, ByVal newIndex As Index, ByVal commandTimeoutSeconds As Integer, _
                                ByVal replaceDefaultIndex As Boolean, ByVal replaceImportIndex As Boolean, ByVal replaceRowDescribingIndex As Boolean)

            MyBase.New(oldIndex.Parent.Parent.Parent)

            Me.CommandTimeoutSeconds = commandTimeoutSeconds

            Apply(oldIndex, newIndex, False, replaceDefaultIndex, replaceImportIndex, replaceRowDescribingIndex)
        End Sub

        Friend Sub New(ByVal oldIndex As Index, ByVal newIndex As Index, ByVal commandTimeoutSeconds As Integer, ByVal suppressResetViews As Boolean)

            MyBase.New(oldIndex.Parent.Parent.Parent)

            Me.CommandTimeoutSeconds = commandTimeoutSeconds

            Apply(oldIndex, newIndex, suppressResetViews, True, True, True)
        End Sub

        ''' <summary>
        ''' Emits, in order: drop the old index, drop the same-name index, and for a primary-key
        ''' swap drop each referencing foreign key and then PK_table. It then creates the new index,
        ''' recreates the old one, and finally adds the primary key back and re-adds the foreign
        ''' keys with WITH CHECK.
        ''' </summary>
        Protected Overrides Function GetSqlServerVersioningUpdateStatements() As String

            Dim stmt As New System.Text.StringBuilder

            If myRemoveOldIndex Then

                stmt.Append(String.Format("{0}DROP INDEX {1}.{2};", SqlScriptCreator.GetIfIndexExistsScript(Me.myNewIndex.Parent, Me.myOldIndex, False), SqlScriptCreator.GetNativeTableName(Me.myNewIndex.Parent), SqlScriptCreator.GetIndexName(Me.myOldIndex)))
                stmt.Append(Environment.NewLine)
            End If

            If myRemoveSameNameIndex Then

                ' The removed same-name index is addressed through myNewIndex, which by now holds
                ' that name in the model.
                stmt.Append(String.Format("{0}DROP INDEX {1}.{2};", SqlScriptCreator.GetIfIndexExistsScript(Me.myNewIndex.Parent, Me.myNewIndex, False), SqlScriptCreator.GetNativeTableName(Me.myNewIndex.Parent), SqlScriptCreator.GetIndexName(Me.myNewIndex)))
                stmt.Append(Environment.NewLine)
            End If

            If myRecreatePrimaryKeyIndex Then

                For Each rf As ReferenceField In myNewIndex.Parent.FindDetailReferences(True)

                    stmt.Append(String.Format("ALTER TABLE {0} DROP CONSTRAINT {1};", SqlScriptCreator.GetNativeTableName(rf.Parent), SqlScriptCreator.GetReferenceConstraintName(rf)))
                    stmt.Append(Environment.NewLine)
                Next

                stmt.Append(String.Format("ALTER TABLE {0} DROP CONSTRAINT PK_{1};", SqlScriptCreator.GetNativeTableName(myNewIndex.Parent), myNewIndex.Parent.Name))
                stmt.Append(Environment.NewLine)
            End If

            ' When newIndex is the table's primary key index, no CREATE INDEX is emitted for it
            ' here.
            If myNewIndex IsNot myNewIndex.Parent.PrimaryKeyIndex Then

                stmt.Append(SqlScriptCreator.GetCreateIndexScript(Me.myNewIndex))
            End If

            If myRecreateOldIndexNonClustered Then

                stmt.Append(SqlScriptCreator.GetCreateIndexScript(Me.myOldIndex))
            End If

            If myRecreatePrimaryKeyIndex Then

                stmt.Append(Environment.NewLine)

                Dim keyword As String

                ' The new primary key is clustered only when it is also the table's DefaultIndex,
                ' for example after replacing a default primary key index with replaceDefaultIndex
                ' True.
                If myNewIndex.Parent.PrimaryKeyIndex Is myNewIndex.Parent.DefaultIndex Then

                    keyword = " CLUSTERED"
                Else

                    keyword = " NONCLUSTERED"
                End If

                stmt.Append(String.Format("ALTER TABLE {0} ADD CONSTRAINT PK_{1} PRIMARY KEY{2}(ID);", SqlScriptCreator.GetNativeTableName(myNewIndex.Parent), myNewIndex.Parent.Name, keyword))

                For Each rf As ReferenceField In myNewIndex.Parent.FindDetailReferences(True)

                    stmt.Append(Environment.NewLine)
                    stmt.Append(String.Format("ALTER TABLE {0} WITH CHECK ADD CONSTRAINT {1} FOREIGN KEY({2}) REFERENCES {3} ({4});", _
                    SqlScriptCreator.GetNativeTableName(rf.Parent), _
                    SqlScriptCreator.GetReferenceConstraintName(rf), _
                    rf.Name, _
                    SqlScriptCreator.GetNativeTableName(rf.MasterTable), _
                    "ID"))
                Next
            End If

            Return stmt.ToString
        End Function
    End Class

    ''' <summary>
    ''' Adds a row validator to the model. Only Abort validators that yield a SQL condition get a
    ''' table check constraint; all others produce an empty script.
    ''' </summary>
    Public Class AddRowValidator

        Inherits UpdateActionBase

        Private mySqlStatement As String

        '''<exception cref="ArgumentNullException">validator is null.</exception>
        Public Sub New(ByVal table As Table, ByVal validator As RowValidatorBase)

            MyBase.New(table.Parent.Parent)

            If validator Is Nothing Then Throw New ArgumentNullException("validator")

            table.RowValidators.Add(validator)

            mySqlStatement = String.Empty

            If validator.Action = RowValidatorAction.Abort Then

                Dim where As New ConditionBuilder()
                validator.AddSqlServerCheckExpression(where)

                If where.HasCondition Then

                    ' The number is the highest server-side number after the add, so on a table
                    ' Order that reaches 3 the constraint is CK_Order_ROW_3.
                    mySqlStatement = String.Format("ALTER TABLE {0} WITH CHECK ADD CONSTRAINT CK_{1}_ROW_{2} CHECK({3});", SqlScriptCreator.GetNativeTableName(table), table.Name, table.RowValidators.GetHighestServerSideValidationNumber, where.ToString)
                End If
            End If
        End Sub

        Protected Overrides Function GetSqlServerVersioningUpdateStatements() As String

            Return mySqlStatement
        End Function
    End Class

    ''' <summary>
    ''' Removes only the last row validator and drops its constraint when it had a server-side
    ''' number above zero.
    ''' </summary>
    Public Class RemoveLastRowValidator

        Inherits UpdateActionBase

        Private myTable As Table
        Private myRowValidatorNumber As Integer

        Public Sub New(ByVal table As Table)

            MyBase.New(table.Parent.Parent)

            ' An empty collection throws instead of removing anything.
            If table.RowValidators.Count = 0 Then Throw New InvalidOperationException(String.Format("Table {0} has no RowValidators to remove.", table.Name))

            myTable = table

            ' The number is read before RemoveAt, while the validator is still in the collection.
            myRowValidatorNumber = table.RowValidators.GetServerSideValidationNumber(myTable.RowValidators(myTable.RowValidators.Count - 1))

            myTable.RowValidators.RemoveAt(myTable.RowValidators.Count - 1)
        End Sub

        Protected Overrides Function GetSqlServerVersioningUpdateStatements() As String

            ' A number of zero or less yields an empty script, since no constraint was created for
            ' that validator.
            If myRowValidatorNumber > 0 Then

                Return String.Format("ALTER TABLE {0} DROP CONSTRAINT CK_{1}_ROW_{2};", SqlScriptCreator.GetNativeTableName(myTable), myTable.Name, myRowValidatorNumber)
            Else

                Return String.Empty
            End If
        End Function
    End Class
End Namespace
