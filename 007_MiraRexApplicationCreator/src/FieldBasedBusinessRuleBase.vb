Imports System.Globalization
Imports MiraRex.Utilities.Collections


''' <summary>
''' A Fields-based business rules is a base for rules to be enforced on the server.
''' </summary>
Public MustInherit Class FieldBasedBusinessRuleBase
    Implements IExcludePropertyFromDocumentation, ICheckableFromParentTable


#Region " Extra EventArgs "

    ''' <summary>
    ''' Provides information to the participating action method.
    ''' </summary>
    Public Class ActionArgs

#Region " Constructor & Properties "

        ''' <summary>
        ''' Instantiates ActionArgs by providing current data.
        ''' </summary>
        Public Sub New(ByVal changedField As Field, ByVal newValue As Object, ByVal row As DataRow,
                       ByVal connector As IUserInterfaceConnector, ByVal rowCache As ReadOnlyRowCache)
            ' changedField is not checked and may be Nothing. A database null must be passed
            ' as DBNull.Value, never as Nothing.
            If newValue Is Nothing Then Throw New ArgumentNullException("newValue")
            If row Is Nothing Then Throw New ArgumentNullException("row")
            If connector Is Nothing Then Throw New ArgumentNullException("connector")
            If rowCache Is Nothing Then Throw New ArgumentNullException("rowCache")

            myChangedField = changedField
            myNewValue = newValue
            myRow = row
            myConnector = connector
            myRowCache = rowCache
        End Sub


        Private myChangedField As Field
        ''' <summary>
        ''' The field that was changed and caused the action method to be executed.
        ''' </summary>
        Public ReadOnly Property ChangedField() As Field
            Get
                Return myChangedField
            End Get
        End Property


        Private myNewValue As Object
        ''' <summary>
        ''' Access to the value with which the ChangedField was changed. May be changed
        ''' during the execution of the action method; changing NewValue to the same
        ''' value does not have effect. Must never be set to Nothing.
        ''' </summary>
        Public Property NewValue() As Object
            Get
                Return myNewValue
            End Get
            Set(value As Object)
                If value Is Nothing Then Throw New ArgumentNullException("NewValue")
                Dim isNewValueChanged As Boolean

                ' Two DBNulls are equal and one DBNull against a value is a change. Only then
                ' are the values compared.
                If Convert.IsDBNull(value) AndAlso Convert.IsDBNull(myNewValue) Then
                    isNewValueChanged = False
                ElseIf Convert.IsDBNull(value) <> Convert.IsDBNull(myNewValue) Then
                    isNewValueChanged = True
                ElseIf ReferenceEquals(value, myNewValue) Then
                    isNewValueChanged = False
                ElseIf TypeOf value Is IComparable Then
                    ' CompareTo on built-in types expects the same type. For example, an Int32
                    ' compared with an Int64 throws ArgumentException instead of reporting a
                    ' change.
                    isNewValueChanged = (CType(value, IComparable).CompareTo(myNewValue) <> 0)
                Else
                    ' Values that are not IComparable and not the same instance always count
                    ' as changed.
                    isNewValueChanged = True
                End If

                If isNewValueChanged Then
                    myNewValue = value
                    ' Once set, the flag stays True even if NewValue is later set back to its
                    ' original value.
                    myWasNewValueChanged = True
                End If
            End Set
        End Property


        Private myWasNewValueChanged As Boolean
        ''' <summary>
        ''' Indicates whether the NewValue was set to a changed value.
        ''' </summary>
        Public ReadOnly Property WasNewValueChanged() As Boolean
            Get
                Return myWasNewValueChanged
            End Get
        End Property


        Private myRow As DataRow
        ''' <summary>
        ''' The row that was changed and caused the action method to be executed.
        ''' </summary>
        Public ReadOnly Property Row() As DataRow
            Get
                Return myRow
            End Get
        End Property


        Private myConnector As IUserInterfaceConnector
        ''' <summary>
        ''' The user interface connector to work with.
        ''' </summary>
        Public ReadOnly Property Connector() As IUserInterfaceConnector
            Get
                Return myConnector
            End Get
        End Property


        ''' <summary>
        ''' DB operations can be executed on this DBFactory.
        ''' </summary>
        Public ReadOnly Property DBFactory() As IDBFactory
            Get
                Return myRowCache.DBFactory
            End Get
        End Property


        Private myRowCache As ReadOnlyRowCache
        ''' <summary>
        ''' The row cache retrieved rows are stored in and can be searched with.
        ''' </summary>
        Public ReadOnly Property RowCache() As ReadOnlyRowCache
            Get
                Return myRowCache
            End Get
        End Property


        ''' <summary>
        ''' Indicates the DB transaction if called as server rule, Nothing if called on client.
        ''' </summary>
        Public ReadOnly Property Transaction() As System.Data.IDbTransaction
            Get
                ' Delegates to the row cache, which is Nothing on the client.
                Return myRowCache.Transaction
            End Get
        End Property

#End Region

    End Class

#End Region


    ''' <summary>
    ''' Executes the rule, e.g. changing other values or enabling and disabling fields.
    ''' </summary>
    Public MustOverride Sub Action(ByVal args As ActionArgs)


#Region " Watched Field and Needed Fields "

    Private Sub CheckWatchedField(ByVal watchedField As Field)
        If watchedField Is Nothing Then Throw New ArgumentNullException("watchedField")
        If watchedField.Parent Is Nothing Then Throw New ArgumentException("watchedField must belong to a table.", "watchedField")
        ' Must run before CheckNeededFields, which takes the common table from this field.
        myWatchedField = watchedField
    End Sub


    Private myWatchedField As Field
    ''' <summary>
    ''' Gets the field to be watched for changes to execute the rule. Rule execution is
    ''' aborted if any other field changes.
    ''' </summary>
    Public ReadOnly Property WatchedField() As Field
        Get
            Return myWatchedField
        End Get
    End Property


    Private Sub CheckNeededFields(ByVal neededFields() As Field)
        ' The common table is the watched field's parent if there is one, otherwise the first
        ' needed field's. neededFields itself must not be Nothing. If element 0 is Nothing,
        ' the loop below reports it as an empty element.
        Dim commonParent As Table = Nothing
        Dim neededFieldSet As New HashSet(Of Field)()
        If myWatchedField IsNot Nothing Then
            commonParent = myWatchedField.Parent
        ElseIf neededFields.Length > 0 Then
            commonParent = neededFields(0).Parent
        End If

        For Each field In neededFields
            If field Is Nothing Then Throw New ArgumentException("neededFields must not contain empty elements.", "neededFields")
            If field.Parent Is Nothing Then Throw New ArgumentException("neededFields must belong to a table.", "neededFields")
            ' Reference comparison, so every needed field must belong to the same Table
            ' object.
            If field.Parent IsNot commonParent Then Throw New ArgumentException("neededFields and WatchedField must belong to the same table.")
            If neededFieldSet.Contains(field) Then Throw New ArgumentException("neededFields must not contain duplicates.", "neededFields")
            neededFieldSet.Add(field)
        Next

        ' An empty array is accepted and stored, so NeededFields is then empty but not
        ' Nothing.
        myNeededFields = neededFields
    End Sub


#Region " Constructors "

    ''' <summary>
    ''' Leaves both WatchedField and needed fields Nothing. Documentation then shows "(all
    ''' fields watched)".
    ''' </summary>
    Protected Sub New()
    End Sub

    Protected Sub New(ByVal neededFields() As Field)
        CheckNeededFields(neededFields)
    End Sub

    Protected Sub New(ByVal watchedField As Field)
        CheckWatchedField(watchedField)
    End Sub

    Protected Sub New(ByVal watchedField As Field, ByVal neededFields() As Field)
        CheckWatchedField(watchedField)
        CheckNeededFields(neededFields)
    End Sub

    Protected Sub New(ByVal watchedField As Field, ByVal neededField As Field)
        CheckWatchedField(watchedField)
        CheckNeededFields(New Field() {neededField})
    End Sub

#End Region


    Private myNeededFields() As Field
    ''' <summary>
    ''' Gets fields that are needed to execute the rule, and to be checked by the consistency
    ''' checks. Needed fields must not change to empty values.
    ''' </summary>
    Public ReadOnly Property NeededFields() As IEnumerable(Of Field)
        Get
            ' Callers always get a sequence, never Nothing.
            If myNeededFields Is Nothing Then
                Return New Field() {}
            Else
                Return myNeededFields
            End If
        End Get
    End Property


    ''' <summary>
    ''' Determines whether this rule is applicable within the given user interface. Used for
    ''' optimization to avoid unnecessary execution checks.
    ''' </summary>
    Public Function IsApplicable(ByVal viewTable As ViewTable) As Boolean
        If myWatchedField IsNot Nothing AndAlso Not viewTable.DisplayFields.Contains(myWatchedField) Then
            Return False
        ElseIf myNeededFields Is Nothing Then
            Return True
        Else
            For Each field In myNeededFields
                If Not viewTable.DisplayFields.Contains(field) Then Return False
            Next
            Return True
        End If
    End Function

#End Region


#Region " Routines for rule implementation "

    ''' <summary>
    ''' Gets or sets the value of the given field in a data row.
    ''' </summary>
    Default Protected Property FieldValue(ByVal row As DataRow, ByVal field As Field) As Object
        Get
            Return row(field.Name)
        End Get
        Set(value As Object)
            Dim fieldName As String = field.Name
            ' Assigning even an equal value raises the DataTable column-change events. Equal
            ' values therefore leave the row untouched.
            If Not Field.AreValuesEqual(value, row(fieldName)) Then row(fieldName) = value
        End Set
    End Property

    ''' <summary>
    ''' Gets a value that can be cast to T or nullValue if DBNull.
    ''' </summary>
    Public Function FieldValueTyped(Of T)(ByVal row As DataRow, ByVal field As Field, ByVal nullValue As T) As T
        ' DBNull returns nullValue. Any other value is converted with CType and throws if not
        ' convertible to T.
        If IsNull(row, field) Then
            Return nullValue
        Else
            Return CType(FieldValue(row, field), T)
        End If
    End Function

    ''' <summary>
    ''' Gets a Nullable value for a value type.
    ''' </summary>
    Public Function FieldValueNullable(Of T As Structure)(ByVal row As DataRow, ByVal field As Field) As Nullable(Of T)
        If IsNull(row, field) Then
            Return Nothing
        Else
            Return CType(FieldValue(row, field), T)
        End If
    End Function

    ''' <summary>
    ''' Returns whether the given field is DBNull.
    ''' </summary>
    Protected ReadOnly Property IsNull(ByVal row As DataRow, ByVal field As Field) As Boolean
        Get
            Return Convert.IsDBNull(row(field.Name))
        End Get
    End Property

    ''' <summary>
    ''' Sets all Needed Fields of the given row to DBNull values.
    ''' </summary>
    Protected Sub SetNeededFieldsNull(ByVal row As DataRow)
        If row Is Nothing Then Throw New ArgumentNullException("row")
        ' Requires needed fields. A rule built with only a watched field has myNeededFields
        ' Nothing, and this loop then throws. The same applies to the other needed-field
        ' helpers below.
        For Each field In myNeededFields
            If Not IsNull(row, field) Then Me.FieldValue(row, field) = DBNull.Value
        Next
    End Sub

    ''' <summary>
    ''' Sets all Needed Fields to the same specific value.
    ''' </summary>
    Protected Sub SetNeededFieldsToValue(ByVal row As DataRow, ByVal valueToSet As Object)
        If row Is Nothing Then Throw New ArgumentNullException("row")
        If valueToSet Is Nothing Then Throw New ArgumentNullException("valueToSet")
        For Each field In myNeededFields
            FieldValue(row, field) = valueToSet
        Next
    End Sub

    ''' <summary>
    ''' Sets all Needed Fields with a DBNull value to their default value if available.
    ''' </summary>
    Protected Sub SetNullNeededFieldsToDefaultValue(ByVal row As DataRow)
        For Each field In myNeededFields
            If TypeOf field Is DefaultableField AndAlso CType(field, DefaultableField).HasDefault _
                    AndAlso Convert.IsDBNull(FieldValue(row, field)) Then
                ' Only DBNull fields with a default are filled, and existing values are kept.
                FieldValue(row, field) = CType(field, DefaultableField).UntypedDefaultValue
            End If
        Next
    End Sub

#Region " Work With Needed Fields in UI "

    Protected Sub EnableNeededFieldControls(ByVal connector As IUserInterfaceConnector)
        For Each field In myNeededFields
            connector.EnableControl(field, True)
        Next
    End Sub


    Protected Sub DisableNeededFieldControls(ByVal connector As IUserInterfaceConnector)
        For Each field In myNeededFields
            connector.EnableControl(field, False)
        Next
    End Sub


    Protected Sub SetFocusToFirstNeededField(ByVal connector As IUserInterfaceConnector)
        ' Requires at least one needed field. An empty array throws IndexOutOfRangeException.
        connector.SetFocus(myNeededFields(0))
    End Sub

#End Region

#End Region


    Public Overrides Function ToString() As String
        Return MyBase.ToString()
    End Function

    Public Function ExcludeFullTypeNameFromDocumentation() As Boolean Implements IExcludePropertyFromDocumentation.ExcludeFullTypeNameFromDocumentation
        Return False
    End Function

    Public Function ExcludePropertyFromDocumentation(ByVal propertyName As String) As Boolean Implements IExcludePropertyFromDocumentation.ExcludePropertyFromDocumentation
        ' These two are written by FieldBasedBusinessRuleCollection.Document as links, not as
        ' plain properties.
        Return (propertyName = "WatchedField" OrElse propertyName = "NeededFields")
    End Function


    Public Overridable Sub CheckFromParentTable(ByVal parentTable As Table) Implements ICheckableFromParentTable.CheckFromParentTable
        If parentTable Is Nothing Then Throw New ArgumentNullException("parentTable")

        If WatchedField IsNot Nothing AndAlso WatchedField.Parent IsNot parentTable Then
            Throw New CheckFailureException("Table " & parentTable.Name & " FieldBasedBusinessRule " & ToString() _
                & " has a WatchedField " & WatchedField.ToString() & " with no or a wrong parent table.")
        End If

        If myNeededFields IsNot Nothing Then
            ' Rules without needed fields skip this check.
            Dim wrongField As Field = myNeededFields _
                .Where(Function(f) f.Parent IsNot parentTable) _
                .FirstOrDefault()
            If wrongField IsNot Nothing Then Throw New CheckFailureException("Table " & parentTable.Name _
                & " FieldBasedBusinessRule " & ToString() & " has a NeededField " & wrongField.ToString _
                & " with no or a wrong parent table.")
        End If
    End Sub


    Public Property Enabled As Boolean = True

End Class


''' <summary>
''' A collection of rules defined via FieldBasedBusinessRuleBase base class.
''' </summary>
Public Class FieldBasedBusinessRuleCollection
    Inherits UniqueReferenceItemsCollection(Of FieldBasedBusinessRuleBase)
    Implements IDocumentAsProperty

    Public Sub New()
        MyBase.New()
    End Sub


    Public Sub Document(ByVal doc As HtmlDocumenter)
        doc.IncreaseHeadingLevel()
        doc.Heading(String.Format(CultureInfo.InvariantCulture, "Field-based Business Rules ({0})", Count))

        If Count = 0 Then
            doc.Paragraph("(None)")
        Else
            doc.TableBegin()
            doc.TableRowBegin()
            doc.TableCell("Index")
            doc.TableCell("Type")
            doc.TableCell("Watched Field")
            doc.TableCell("Properties")
            doc.TableRowEnd()

            ' Rows are numbered from 0.
            Dim index As Integer
            For Each frule As FieldBasedBusinessRuleBase In Me
                doc.TableRowBegin()
                doc.TableCell(index.ToString())
                doc.TableCell(frule.GetType().Name)

                If frule.WatchedField Is Nothing Then
                    doc.TableCell("(all fields watched)")
                Else
                    doc.TableCellBegin()
                    ' For field Amount in table Order this links to page "Order.html",
                    ' bookmark "Table_Order_Field_Amount".
                    doc.BookmarkExternalLink(frule.WatchedField.Parent.Name & ".html",
                                             doc.GetNamedObjectText(frule.WatchedField, False, False),
                                             "Table_" & frule.WatchedField.Parent.Name & "_Field_" & frule.WatchedField.Name)
                    doc.TableCellEnd()
                End If

                doc.TableCellBegin()
                doc.ListBegin()
                doc.DocumentPublicProperties(frule)

                Dim firstField As Field = frule.NeededFields.FirstOrDefault()
                If firstField Is Nothing Then
                    doc.ListEntry("NeededFields: (empty)")
                Else
                    ' Count is the LINQ extension over the sequence.
                    doc.ListEntry(String.Format("NeededFields ({0:N0}):", frule.NeededFields.Count))
                    ' CheckNeededFields guarantees one common table, so the first field's page
                    ' and pattern serve all entries.
                    Dim bookmarkNamePattern As String = "Table_" & firstField.Parent.Name & "_Field_"

                    doc.ListBegin()
                    For Each field In frule.NeededFields
                        doc.BookmarkExternalLinkListEntry(firstField.Parent.Name & ".html",
                                                          doc.GetNamedObjectText(field, False, False),
                                                          bookmarkNamePattern & field.Name)
                    Next
                    doc.ListEnd()
                End If

                doc.ListEnd()
                doc.TableCellEnd()
                doc.TableRowEnd()
                index += 1
            Next

            doc.TableEnd()
        End If

        doc.DecreaseHeadingLevel()
    End Sub

    Public Sub DocumentAsProperty(ByVal propertyName As String, ByVal doc As HtmlDocumenter) Implements IDocumentAsProperty.DocumentAsProperty

    End Sub

End Class
