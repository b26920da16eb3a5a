Option Strict On
Option Explicit On
Option Infer Off

Imports MiraRex.Utilities.Collections
Imports System.Diagnostics.CodeAnalysis

Public Class IndexField
    Implements IUniqueProperty(Of Field),
               IParented(Of Index),
               ICheckable

    Private myParent As Index
    Private myField As Field
    Private myOrdering As IndexFieldOrdering = IndexFieldOrdering.Ascending

    Public Sub New(field As Field,
                   ordering As IndexFieldOrdering)
        If field Is Nothing Then Throw New ArgumentNullException("field")
        Me.myField = field
        Me.myOrdering = ordering
        Check()
    End Sub

    Public Enum IndexFieldOrdering
        Ascending = 0
        Descending = 1
    End Enum

    Public Property Field() As Field
        Get
            Return Me.myField
        End Get
        Set(ByVal value As Field)
            ' UniquePropertyChanging is raised before the field is replaced, so listeners
            ' still see the old value on this item while receiving the new one. Setting
            ' Nothing fails in Check.
            If value IsNot Me.Field Then
                Dim oldField As Field = Me.myField
                Me.myField = value
                Try
                    Check()
                Finally
                    Me.myField = oldField
                End Try
                OnUniquePropertyChanging(New UniquePropertyChangingEventArgs(Of Field)(value))
                Me.myField = value
                OnUniquePropertyChanged(EventArgs.Empty)
            End If
        End Set
    End Property

    Public Property Ordering As IndexFieldOrdering
        Get
            Return Me.myOrdering
        End Get
        Set(value As IndexFieldOrdering)
            ' Changing the ordering raises no event and does not affect the generated index
            ' name.
            Me.myOrdering = value
        End Set
    End Property

    Protected Sub OnUniquePropertyChanged(e As EventArgs) Implements IUniqueProperty(Of Field).OnUniquePropertyChanged
        If e Is Nothing Then Throw New ArgumentNullException("e")
        RaiseEvent UniquePropertyChanged(Me, e)
    End Sub
    Public Event UniquePropertyChanged As EventHandler Implements IUniqueProperty(Of Field).UniquePropertyChanged

    Public ReadOnly Property UniquePropertyValue As Field Implements IUniqueProperty(Of Field).UniquePropertyValue
        Get
            Return Me.myField
        End Get
    End Property

    Protected Sub OnParentChanged(e As EventArgs) Implements IParented(Of Index).OnParentChanged
        If e Is Nothing Then Throw New ArgumentNullException("e")
        RaiseEvent ParentChanged(Me, e)
    End Sub
    Public Event ParentChanged As EventHandler Implements IParented(Of Index).ParentChanged

    Public Property Parent As Index Implements IParented(Of Index).Parent
        Get
            Return Me.myParent
        End Get
        Set(ByVal value As Index)
            If value IsNot Me.myParent Then
                Me.myParent = value
                OnParentChanged(EventArgs.Empty)
            End If
        End Set
    End Property

    ''' <summary>
    ''' The table check runs only once the index field has a parent. The constructor calls Check
    ''' before any parent is set, so at that point only the null and indexable rules apply.
    ''' </summary>
    Public Sub Check() Implements ICheckable.Check
        If Me.myField Is Nothing Then Throw New ArgumentNullException("field")
        If Not Me.myField.IsIndexable Then Throw New ArgumentException("Field " & Me.myField.Name & " is not indexable.")
        If Me.myParent IsNot Nothing Then
            If Me.myParent.Parent IsNot Me.myField.Parent Then Throw New ArgumentException("Indexfield " & Me.myField.Name & " does not belong to table " & Me.myParent.Parent.Name & ".")
        End If
    End Sub

    Protected Sub OnUniquePropertyChanging(e As UniquePropertyChangingEventArgs(Of Field)) Implements IUniqueProperty(Of Field).OnUniquePropertyChanging
        If e Is Nothing Then Throw New ArgumentNullException("e")
        RaiseEvent UniquePropertyChanging(Me, e)
    End Sub
    Public Event UniquePropertyChanging As EventHandler(Of UniquePropertyChangingEventArgs(Of Field)) Implements IUniqueProperty(Of Field).UniquePropertyChanging

End Class

Public Class IndexFieldCollection
    Inherits ParentedItemsCollection(Of Index,
                                        Field,
                                        IndexField)
    Public Sub New(checkChanges As Boolean,
                   parent As Index)
        MyBase.New(checkChanges, parent)
    End Sub

    Public Overloads Function Add(field As Field,
                                  ordering As IndexField.IndexFieldOrdering) As IndexField
        Return MyBase.Add(New IndexField(field, ordering))
    End Function

    Public Overloads Function Add(field As Field) As IndexField
        Return Add(field, IndexField.IndexFieldOrdering.Ascending)
    End Function

    ''' <summary>
    ''' The field is looked up on the table that owns this collection's index, so the index must
    ''' already have a parent table.
    ''' </summary>
    Public Overloads Function Add(fieldName As String,
                                  ordering As IndexField.IndexFieldOrdering) As IndexField
        Return Add(Me.Parent.Parent.Fields(fieldName), ordering)
    End Function

    Public Overloads Function Add(fieldName As String) As IndexField
        Return Add(Me.Parent.Parent.Fields(fieldName), IndexField.IndexFieldOrdering.Ascending)
    End Function

    Public Overloads Function Add(referencedTable As Table) As IndexField
        Return Add(referencedTable, IndexField.IndexFieldOrdering.Ascending)
    End Function

    ''' <summary>
    ''' The field that references referencedTable is resolved on the index's own table.
    ''' </summary>
    Public Overloads Function Add(referencedTable As Table, ordering As IndexField.IndexFieldOrdering) As IndexField
        Return Add(Me.Parent.Parent.FindReferenceField(referencedTable), ordering)
    End Function

    ''' <summary>
    ''' Fields are compared by reference, not by name.
    ''' </summary>
    Public Overloads Function Find(field As Field) As IndexField
        For Each idxField As IndexField In Me
            If idxField.Field Is field Then Return idxField
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The base validation runs first. A field from another table throws instead of returning
    ''' False, so such an item is never silently skipped.
    ''' </summary>
    Protected Overrides Function Validate(targetIndex As Integer,
                                          item As IndexField) As Boolean
        If MyBase.Validate(targetIndex, item) Then
            If item.Field.Parent Is Me.Parent.Parent Then
                Return True
            Else
                Throw New InvalidOperationException("Index fields must belong to the table to which the index belongs.")
            End If
        Else
            Return False
        End If
    End Function

End Class

Public Class Index
    Inherits ParentedNamedObject(Of Table)
    Implements ICheckable
    Implements IDocumentAsProperty

    Public Const EmptyIndexNamePrefix As String = "EmptyIndexForTable"

    Public Sub New(parent As Table)
        ' parent must not be Nothing, because its name is read to build the initial name
        ' before Parent is assigned.
        MyBase.New(EmptyIndexNamePrefix & parent.Name)
        Me.Parent = parent
    End Sub

    Public ReadOnly Property Fields As IndexFieldCollection
        Get
            Return Me.myFields
        End Get
    End Property
    ''' <summary>
    ''' The collection is created with this index as its parent, and its CollectionChanged event
    ''' marks the name for rebuilding.
    ''' </summary>
    Private WithEvents myFields As New IndexFieldCollection(True, Me)

    Public Property Unique As Boolean

    ''' <summary>
    ''' These setters need Parent to be set. They assign this index to one of the table's index
    ''' roles, which Document lists in the Usage column.
    ''' </summary>
    Public Sub SetDefault()
        Me.Parent.DefaultIndex = Me
    End Sub
    Public Sub SetRowDescribing()
        Me.Parent.RowDescribingIndex = Me
    End Sub
    Public Sub SetImportIndex()
        Me.Parent.ImportIndex = Me
    End Sub

    ''' <summary>
    ''' An index must contain at least one field, and all of its fields must belong to its
    ''' table. A passing check also refreshes the generated name.
    ''' </summary>
    Public Overloads Sub Check() Implements ICheckable.Check
        If Me.Fields.Count = 0 Then Throw New InvalidOperationException("Index for table " & Me.Parent.Name & " does not contain any fields.")
        If Me.Fields.Where(Function(idxField) idxField.Field.Parent IsNot Me.Parent).FirstOrDefault IsNot Nothing Then Throw New CheckFailureException("All fields of the index must belong to the index' parent table.")
        UpdateIndexName()
    End Sub
    Public Function Contains(field As Field) As Boolean
        For Each idxField As IndexField In Me.myFields
            If idxField.Field Is field Then Return True
        Next
        Return False
    End Function

    <SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
    Friend Property IsRealized As Boolean
        Get
            Return myIsRealized
        End Get
        Set(value As Boolean)
            ' IsRealized can only go from False to True. Setting it to True again is allowed.
            If Me.myIsRealized AndAlso Not value Then Throw New InvalidOperationException("IsRealized must not be changed from True to False.")
            myIsRealized = value
        End Set
    End Property
    Private myIsRealized As Boolean

    ''' <summary>
    ''' The name is rebuilt from the fields only after the field collection has changed. Until
    ''' then, a name set through the Name property stays in place, but the next field change
    ''' replaces it.
    ''' </summary>
    Private Sub UpdateIndexName()
        If Me.myNameNeedsUpdate Then
            ' The flag is cleared before the assignment, so a read of Name during the
            ' assignment does not run this update again.
            Me.myNameNeedsUpdate = False
            MyBase.Name = GetDefaultName()
        End If
    End Sub
    Private Sub myFields_CollectionChanged(sender As Object, e As EventArgs) Handles myFields.CollectionChanged
        Me.myNameNeedsUpdate = True
    End Sub
    ''' <summary>
    ''' Returns the default name of this index.
    ''' </summary>
    ''' <returns>A string containing the default name of this index.</returns>
    ''' <remarks>
    ''' The default name of an index is constructed by concatenating all the
    ''' names of the fields contained in the index. If no fields are contained
    ''' in the index, the default name is EmptyIndexForTable & [Parent.Name]
    ''' </remarks>
    Public Function GetDefaultName() As String
        Dim sb As New System.Text.StringBuilder
        For Each ff As IndexField In Me.myFields
            sb.Append(ff.Field.Name)
        Next
        If sb.Length = 0 Then
            ' This is the same text as EmptyIndexNamePrefix followed by the table name, which
            ' is what the constructor assigns.
            Return "EmptyIndexForTable" & Me.Parent.Name
        Else
            Return sb.ToString
        End If
    End Function
    ''' <summary>
    ''' Gets and sets the name of this index.
    ''' </summary>
    ''' <value>A string containing the name of this index.</value>
    ''' <remarks>
    ''' When the fields of the index change, the name is reset to the
    ''' default name the next time it is read.
    ''' </remarks>
    Public Overrides Property Name As String
        Get
            ' Reading the name applies any pending rename first, so callers never see a name
            ' based on an outdated set of fields.
            UpdateIndexName()
            Return MyBase.Name
        End Get
        Set(value As String)
            MyBase.Name = value
        End Set
    End Property
    Private myNameNeedsUpdate As Boolean
    ''' <summary>
    ''' Changes the name of this index to a temporary value that is not
    ''' used by any other index of the passed table.
    ''' </summary>
    ''' <param name="table">Table to which this index belongs. Must not be null.</param>
    ''' <remarks>
    ''' The temporary name is built from the current name, followed by
    ''' IndexTemporarilyRenamed and a counter.
    ''' </remarks>
    ''' <exception cref="ArgumentNullException">table is null.</exception>
    ''' <exception cref="InvalidOperationException">This index is already member of table.Indexes, or Me.Parent is Not null and differs from table.</exception>
    Public Sub GenerateUniqueTemporaryName(table As Table)
        If table Is Nothing Then Throw New ArgumentNullException("table")
        If table.Indexes.Contains(Me) Then Throw New InvalidOperationException("This table contains this index already.")
        If Me.Parent IsNot Nothing AndAlso Me.Parent IsNot table Then Throw New InvalidOperationException("This index must have no parent or the given table as parent.")
        Dim oldName As String = Name
        Dim counter As Integer
        Do While table.Indexes.Item(Name) IsNot Nothing
            counter += 1
            Name = oldName & "IndexTemporarilyRenamed" & counter.ToString
        Loop
    End Sub

    ''' <summary>
    ''' Reverts the name of this index to its default value.
    ''' </summary>
    ''' <remarks>
    ''' The default value of an index's name is the name of the fields contained,
    ''' concatenated.
    ''' <seealso cref="GetDefaultName"/>
    ''' </remarks>
    Public Sub RevertToDefaultName()
        Me.myNameNeedsUpdate = True
        UpdateIndexName()
    End Sub

    ''' <summary>
    ''' Displays the properties of this index in the form of a HTML based
    ''' document within a passed HtmlDocumenter.
    ''' </summary>
    ''' <param name="doc">HtmlDocumenter to which the properties of this index are output.</param>
    Public Sub DocumentAsProperty(propertyName As String, doc As HtmlDocumenter) Implements IDocumentAsProperty.DocumentAsProperty

        doc.ListEntryBegin()
        doc.Text(propertyName)
        doc.Text(" = ")
        ' The bookmark text "Table_<table>_Index_<index>" must match the bookmark written by
        ' IndexCollection.Document, or the link goes nowhere.
        doc.BookmarkLink("Table_" & Parent.Name & "_Index_" & Name, Name)
        doc.ListEntryEnd()
    End Sub

End Class

Public Class IndexCollection
    Inherits NamedObjectCollection(Of Table, Index)
    Implements IDocumentAsProperty

    Public Sub New(checkChanges As Boolean, parent As Table)
        MyBase.New(checkChanges, parent)
    End Sub

    Public Overloads Function Add() As Index
        Return MyBase.Add(New Index(Parent))
    End Function

    Public Overloads Function Find(field As Field) As Index
        Return Find(field, False)
    End Function
    ''' <summary>
    ''' The Unique filter is applied only after the search. If the single matching index has the
    ''' other Unique value, the result is Nothing and no other index is tried. If two indexes
    ''' match, one unique and one not, the result is also Nothing.
    ''' </summary>
    Public Overloads Function Find(unique As Boolean, field As Field) As Index
        Dim idx As Index = Find(field)
        If idx IsNot Nothing AndAlso idx.Unique = unique Then Return idx Else Return Nothing
    End Function
    Public Overloads Function Find(field As Field, beginOnly As Boolean) As Index
        Return Find(New Field() {field}, beginOnly)
    End Function
    Public Overloads Function Find(unique As Boolean, field As Field, beginOnly As Boolean) As Index
        Dim idx As Index = Find(New Field() {field}, beginOnly)
        If idx IsNot Nothing AndAlso idx.Unique = unique Then Return idx Else Return Nothing
    End Function

    Public Overloads Function Find(fields As Field()) As Index
        Return Find(fields, False)
    End Function
    Public Overloads Function Find(unique As Boolean, fields As Field()) As Index
        Dim idx As Index = Find(fields, False)
        If idx IsNot Nothing AndAlso idx.Unique = unique Then Return idx Else Return Nothing
    End Function
    ''' <summary>
    ''' Matches an index whose leading fields are the passed fields, in the same order, compared
    ''' by reference. With beginOnly False the index must also have exactly that many fields. If
    ''' two or more indexes match, the result is Nothing, so only an unambiguous match is
    ''' returned. For example, with fields {A} and beginOnly True, the indexes (A,B) and (A,C)
    ''' both match and Nothing comes back. An empty array matches every index when beginOnly is
    ''' True.
    ''' </summary>
    Public Overloads Function Find(fields As Field(), beginOnly As Boolean) As Index
        Dim res As Index = Nothing
        For Each idx As Index In Me
            If idx.Fields.Count >= fields.Length Then
                Dim matches As Boolean = True
                For i As Integer = 0 To fields.Length - 1
                    If idx.Fields(i).Field IsNot fields(i) Then
                        matches = False
                        Exit For
                    End If
                Next
                If matches AndAlso (beginOnly Or (idx.Fields.Count = fields.Length)) Then
                    If res Is Nothing Then
                        res = idx
                    Else
                        ' A second match makes the lookup ambiguous, so the search stops with
                        ' Nothing instead of picking one.
                        Return Nothing
                    End If
                End If
            End If
        Next
        Return res
    End Function
    Public Overloads Function Find(unique As Boolean, fields As Field(), beginOnly As Boolean) As Index
        Dim idx As Index = Find(fields, beginOnly)
        If idx IsNot Nothing AndAlso idx.Unique = unique Then Return idx Else Return Nothing
    End Function
    Public Overloads Sub Document(doc As HtmlDocumenter)
        ' The heading level is raised here and lowered again at the end, so the surrounding
        ' document keeps its level.
        doc.IncreaseHeadingLevel()
        doc.Heading(String.Format(System.Globalization.CultureInfo.InvariantCulture, "Indexes ({0})", Count))
        doc.TableBegin()
        doc.TableRowBegin()
        doc.TableCell("Index")
        doc.TableCell("Name")
        doc.TableCell("Unique")
        doc.TableCell("Fields")
        doc.TableCell("Usage")
        doc.TableRowEnd()
        Dim i As Integer = 0
        For Each idx As Index In Me
            doc.TableRowBegin()
            ' The bookmark is placed before the cells, using the same format that
            ' Index.DocumentAsProperty links to.
            doc.Bookmark("Table_" & Parent.Name & "_Index_" & idx.Name)
            ' This is the zero-based position of the index in the collection, not a stored
            ' number.
            doc.TableCell(i.ToString)
            doc.TableCell(idx.Name)
            doc.TableCell(idx.Unique.ToString)
            doc.TableCellBegin()
            doc.ListBegin()
            For Each idxField As IndexField In idx.Fields
                doc.ListEntryBegin()
                ' Each field links to the table's own page, "<table>.html", at the bookmark
                ' "Table_<table>_Field_<field>".
                doc.BookmarkExternalLink(Parent.Name & ".html", doc.GetNamedObjectText(idxField.Field, False, False), "Table_" & Parent.Name & "_Field_" & idxField.Field.Name)
                doc.Text(" (" & idxField.Ordering.ToString() & ")")
                doc.ListEntryEnd()
            Next
            doc.ListEnd()
            doc.TableCellEnd()
            doc.TableCellBegin()
            doc.ListBegin()
            ' An index can fill several roles at once, so each role is tested separately.
            If idx Is idx.Parent.DefaultIndex Then
                doc.ListEntry("DefaultIndex")
            End If
            If idx Is idx.Parent.RowDescribingIndex Then
                doc.ListEntry("RowDescribingIndex")
            End If
            If idx Is idx.Parent.ImportIndex Then
                doc.ListEntry("ImportIndex")
            End If
            doc.ListEnd()
            doc.TableCellEnd()
            doc.TableRowEnd()
            i += 1
        Next
        doc.TableEnd()
        doc.DecreaseHeadingLevel()
    End Sub
    Public Sub DocumentAsProperty(propertyName As String, doc As HtmlDocumenter) Implements IDocumentAsProperty.DocumentAsProperty
    End Sub

End Class

''' <summary>
''' Represents the value that an Option can hold.
''' </summary>
<Serializable>
Public Class OptionValue
    ''' <summary>
    ''' Raised when the <see cref="Value"/> changes.
    ''' </summary>
    ''' <remarks>
    ''' This event is raised when the <see cref="Value"/> changes. Since
    ''' equality of the old Value and the new Value is determined by the
    ''' Equals method, the event is not raised if the old and the new
    ''' instances compare equal.
    ''' </remarks>
    Public Event ValueChanged As EventHandler
    ''' <summary>
    ''' Raises the <see cref="ValueChanged"/> event.
    ''' </summary>
    ''' <param name="e">Arguments of the event being raised.</param>
    Protected Sub OnValueChanged(e As EventArgs)
        RaiseEvent ValueChanged(Me, e)
    End Sub

    Private myValue As Object
    ''' <summary>
    ''' The value that is represented by this OptionValue.
    ''' </summary>
    ''' <value>
    ''' An instance of Object that holds the value.
    ''' </value>
    ''' <remarks>
    ''' <para>
    ''' This property holds the value of this <see cref="OptionValue"/>.
    ''' Since the <see cref="Option"/> class has a type parameter, the
    ''' value of the OptionValue is guaranteed to be of a certain type.
    ''' However, for internal or configuration reasons (XmlSerializer), the
    ''' Value property is of type Object.
    ''' </para>
    ''' </remarks>
    Public Property Value As Object
        Get
            Return Me.myValue
        End Get
        Set(ByVal value As Object)
            ' The event fires when exactly one of the old and new values is Nothing, or when
            ' both are set and the old value's Equals returns False. Replacing Nothing with
            ' Nothing raises nothing.
            If (value Is Nothing) <> (Me.myValue Is Nothing) Then
                Me.myValue = value
                OnValueChanged(EventArgs.Empty)
            ElseIf (Me.myValue IsNot Nothing) AndAlso (Not Me.myValue.Equals(value)) Then
                Me.myValue = value
                OnValueChanged(EventArgs.Empty)
            End If
        End Set
    End Property

End Class

''' <summary>
''' The Exception that is thrown to indicate that a value is not yet set.
''' </summary>
<Global.System.SerializableAttribute()> _
Public Class OptionNotSetException
    Inherits Exception

    ''' <summary>
    ''' Creates a new <see cref="OptionNotSetException"/>.
    ''' </summary>
    Public Sub New()
        MyBase.New
    End Sub
    ''' <summary>
    ''' Creates a new <see cref="OptionNotSetException"/>, using the
    ''' passed message.
    ''' </summary>
    ''' <param name="message">The message that is passed
    ''' to the exception.</param>
    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub
    ''' <summary>
    ''' Creates a new <see cref="OptionNotSetException"/>, using the
    ''' passed message and inner exception.
    ''' </summary>
    ''' <param name="message">The message that is passed
    ''' to the exception.</param>
    ''' <param name="inner">A reference to the inner
    ''' exception.</param>
    Public Sub New(ByVal message As String, ByVal inner As Exception)
        MyBase.New(message, inner)
    End Sub
    ''' <summary>
    ''' Creates a new <see cref="OptionNotSetException"/>, using the passed
    ''' serialization information and Context.
    ''' </summary>
    ''' <param name="info">The serialization information to be passed.</param>
    ''' <param name="context">The streaming context for the serialization.</param>
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub
End Class

Public Class WritingRoleCollection
    Inherits UniquePropertyItemsCollection(Of String,
                                               Role)
    Public Sub New(checkChanges As Boolean)
        MyBase.New(checkChanges)
    End Sub

End Class
