Imports System.Drawing
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.FieldBasedBusinessRuleTypes
Imports MiraRex.Utilities.Exceptions

Namespace TableTypes

#Region "AttachmentTableBase"

    ''' <summary>
    ''' Base class of tables that store attachments.
    ''' </summary>
    ''' <remarks>
    ''' <para>Derive your classes directly from this class only if you want to store in the database
    ''' data that is not defined by the Framework yet.
    ''' Alternatively use the <see cref="TableTypes.AttachmentTable(Of TContent)" /> class
    ''' (for that you have to define a <see cref="FieldTypes.AttachmentField(Of TContent)" />.
    ''' Use the existing <see cref="FieldTypes.BitmapAttachmentField" /> or <see cref="FieldTypes.FileAttachmentField" /> classes
    ''' or create your own in order to define a new field type.</para>
    ''' </remarks>
    Public MustInherit Class AttachmentTableBase
        Inherits Table
        Public Const DefaultAttachmentFieldFriendlyName As String = "Anhang"

#Region "Constructors"

        ''' <summary>
        ''' Shared setup for the constructor. Fields are added in this order: parent reference (if
        ''' any), description, attachment. The index below needs the parent reference to be set
        ''' first, so keep that step ahead of the index.
        ''' </summary>
        Private Sub NewInternal(parentTable As Table, cascadeDeletes As Boolean, _
                                explorationStyle As ReferenceField.DataExplorationStyle, _
                                descriptionFieldName As String, maxDescriptionLength As Integer, _
                                attachmentField As AttachmentFieldBase)

            Me.ManyRowsExpected = True

            ' The reference field is created only when a parent table is given. Without a parent,
            ' cascadeDeletes and explorationStyle are ignored.
            If parentTable IsNot Nothing Then
                ' OneToMany: one parent row can own any number of attachment rows.
                myParentReferenceField = New ReferenceField(parentTable, False, ReferenceField.ReferenceType.OneToMany, cascadeDeletes, explorationStyle)
                Me.Fields.Add(myParentReferenceField)
            End If

            ' The display name is always "Beschreibung", whatever descriptionFieldName is passed.
            myDescriptionField = New StringField(descriptionFieldName, False, 1, maxDescriptionLength) With {.FriendlyName = "Beschreibung"}
            Me.Fields.Add(myDescriptionField)

            ' These checks run after the reference and description fields were already added. A
            ' throw here aborts the constructor.
            If attachmentField Is Nothing Then Throw New ArgumentNullException("attachmentField")
            ' A nullable attachment field is rejected, so every row must carry attachment data.
            If attachmentField.IsNullable Then Throw New ArgumentException("attachmentField must not be nullable.", "attachmentField")
            myAttachmentField = attachmentField
            Me.Fields.Add(myAttachmentField)

            ' Exactly one description rule is added here. DescriptionGenerator finds it again by
            ' its type.
            Me.FieldBasedBusinessRules.Add(New AttachmentSetsDescription(Me))

            ' Unique over parent reference plus description: two attachments of the same parent
            ' cannot share a description. Without a parent, the description must be unique across
            ' the whole table.
            With Me.Indexes.Add()
                If myParentReferenceField IsNot Nothing Then .Fields.Add(myParentReferenceField)
                .Fields.Add(myDescriptionField)
                .Unique = True
                .SetDefault()
                .SetRowDescribing()
            End With

        End Sub

        ''' <summary>
        ''' Initializes a new instance of a class derived from this one.
        ''' </summary>
        ''' <param name="name">The name of the Table</param>
        ''' <param name="parentTable">The optional parent Table. If Nothing, the table is separated from any other table.</param>
        ''' <param name="cascadeDeletes">Indicates whether an attachment must be deleted automatically when its parent is deleted. Has no effect if <paramref name="parentTable" /> is Nothing.</param>
        ''' <param name="explorationStyle">Determines if the attachments can be selected in a KeySelector on the parent form or on their own form. Has no effect if <paramref name="parentTable" /> is Nothing.</param>
        ''' <param name="descriptionFieldName">The Name of the <see cref="StringField" /> that makes each attachment of a parent describable.</param>
        ''' <param name="maxDescriptionLength">The Maximum length of the Description.</param>
        ''' <param name="attachmentField">The <see cref="AttachmentField(Of TContent)" /> that actually holds the attachment data.</param>
        Protected Sub New(name As String, parentTable As Table, cascadeDeletes As Boolean, _
                          explorationStyle As ReferenceField.DataExplorationStyle, _
                          descriptionFieldName As String, maxDescriptionLength As Integer, _
                          attachmentField As AttachmentFieldBase)

            MyBase.New(name)

            ' NewInternal runs after the base constructor, so Fields, Indexes and
            ' FieldBasedBusinessRules of the Table exist when it fills them.
            NewInternal(parentTable, cascadeDeletes, explorationStyle, descriptionFieldName, maxDescriptionLength, attachmentField)

        End Sub

#End Region

#Region "Properties"

#Region "Fields"

        Private myParentReferenceField As ReferenceField
        ''' <summary>
        ''' Gets the <see cref="ReferenceField" /> to this Table's parent Table
        ''' </summary>
        Public ReadOnly Property ParentReference As ReferenceField
            Get
                Return myParentReferenceField
            End Get
        End Property

        Private myDescriptionField As StringField
        ''' <summary>
        ''' Gets the <see cref="StringField" /> that is used as the description of the attached data.
        ''' </summary>
        Public ReadOnly Property DescriptionField As StringField
            Get
                Return myDescriptionField
            End Get
        End Property

        Private myAttachmentField As AttachmentFieldBase
        ''' <summary>
        ''' Gets the <see cref="AttachmentFieldBase" /> that stores and exhibits the attachments data.
        ''' </summary>
        Public ReadOnly Property AttachmentField As AttachmentFieldBase
            Get
                Return myAttachmentField
            End Get
        End Property

#End Region

#Region "Special Business Rules"

        ''' <summary>
        ''' Gets the One And only Business Rule object for the <see cref="DescriptionField" />
        ''' instead of throwing errors.
        ''' </summary>
        Public ReadOnly Property DescriptionGenerator As AttachmentSetsDescription
            Get
                ' Linear scan that returns the first AttachmentSetsDescription found. The TryCast
                ' cannot fail after the TypeOf test.
                For Each fbr As FieldBasedBusinessRuleBase In Me.FieldBasedBusinessRules
                    If TypeOf fbr Is AttachmentSetsDescription Then Return TryCast(fbr, AttachmentSetsDescription)
                Next
                ' Reached only if the rule was removed from FieldBasedBusinessRules; callers get
                ' Nothing instead of an exception.
                Return Nothing
            End Get
        End Property

#End Region

#End Region

    End Class

#End Region

#Region "AttachmentTable(Of TContent)"

    ''' <summary>
    ''' Base class of tables that store attachments.
    ''' </summary>
    Public MustInherit Class AttachmentTable(Of TContent)
        Inherits AttachmentTableBase

#Region "Constructors"

        ''' <summary>
        ''' Initializes a new instance of a class derived from this one, using default values for most of the parameters.
        ''' </summary>
        ''' <param name="name">The name of the Table</param>
        ''' <param name="attachmentField">The <see cref="AttachmentField(Of TContent)" /> that actually holds the attachment data.</param>
        ''' <seealso cref="AttachmentTable(Of TContent).New(String, TableTypes.Table, Boolean, FieldTypes.ReferenceField.DataExplorationStyle, String, Integer, FieldTypes.AttachmentField(Of TContent))" />
        Protected Sub New(name As String, attachmentField As AttachmentField(Of TContent))

            ' Defaults: no parent table, no cascading deletes, DataExplorationStyle.Auto, a
            ' description field named "Description" of at most 255 characters.
            MyBase.New(name, Nothing, False, ReferenceField.DataExplorationStyle.Auto, "Description", 255, attachmentField)

        End Sub

        ''' <summary>
        ''' Initializes a new instance of a class derived from this one.
        ''' </summary>
        ''' <param name="name">The name of the Table</param>
        ''' <param name="parentTable">The optional parent Table. If Nothing, the table is separated from any other table.</param>
        ''' <param name="cascadeDeletes">Indicates whether an attachment must be deleted automatically when its parent is deleted. Has no effect if <paramref name="parentTable" />is Nothing.</param>
        ''' <param name="attachmentField">The <see cref="AttachmentField(Of TContent)" /> that actually holds the attachment data.</param>
        ''' <seealso cref="AttachmentTable(Of TContent).New(String, TableTypes.Table, Boolean, FieldTypes.ReferenceField.DataExplorationStyle, String, Integer, FieldTypes.AttachmentField(Of TContent))" />
        Protected Sub New(name As String, parentTable As Table, cascadeDeletes As Boolean, _
                          attachmentField As AttachmentField(Of TContent))

            MyBase.New(name, parentTable, cascadeDeletes, ReferenceField.DataExplorationStyle.Auto, _
                       "Description", 255, attachmentField)

        End Sub

        ''' <summary>
        ''' Initializes a new instance of a class derived from this one.
        ''' </summary>
        ''' <param name="name">The name of the Table</param>
        ''' <param name="parentTable">The optional parent Table. If Nothing, the table is separated from any other table.</param>
        ''' <param name="cascadeDeletes">Indicates whether an attachment must be deleted automatically when its parent is deleted. Has no effect if <paramref name="parentTable" />is Nothing.</param>
        ''' <param name="explorationStyle">Determines if the attachments can be selected in a KeySelector on the parent form or on their own form. Has no effect if <paramref name="parentTable" />is Nothing.</param>
        ''' <param name="descriptionFieldName">The Name of the <see cref="StringField" /> that makes each attachment of a parent describable.</param>
        ''' <param name="maxDescriptionLength">The Maximum length of the Description.</param>
        ''' <param name="attachmentField">The <see cref="AttachmentField(Of TContent)" /> that actually holds the attachment data.</param>
        Protected Sub New(name As String, parentTable As Table, cascadeDeletes As Boolean, _
                          explorationStyle As ReferenceField.DataExplorationStyle, _
                          descriptionFieldName As String, maxDescriptionLength As Integer, _
                          attachmentField As AttachmentField(Of TContent))

            MyBase.New(name, parentTable, cascadeDeletes, explorationStyle, descriptionFieldName, maxDescriptionLength, attachmentField)

        End Sub

#End Region

    End Class

#End Region

#Region "BitmapAttachmentTable"

    ''' <summary>
    ''' Standard class for a Bitmap <see cref="AttachmentTable(Of TContent)" /> that handles only the PNG format.
    ''' </summary>
    ''' <remarks>
    ''' ATTENTION: This table type can handle only those bitmaps, that are created with the given format (PNG).
    ''' If you use the <see cref="BitmapAttachmentTable" /> or <see cref="BitmapAttachmentField" />
    ''' to archive bitmaps of bigger size or fidelity (e.g. screenshots), derive your own class and use
    ''' any of the pre-defined formats (e.g. <see cref="JpegBitmapAttachmentTable" /> and <see cref="JpegBitmapAttachmentField" />),
    ''' or create your own class with the desired format.
    ''' If you only need to archive comparably small, non-scaled bitmaps like icons (e.g. to save them indadvertently to the database
    ''' to access them by their primary key), you can use this Table as is.
    ''' </remarks>
    <Serializable()>
    Public Class BitmapAttachmentTable
        Inherits AttachmentTable(Of Bitmap)

        ''' <summary>
        ''' Initializes a new instance of this class.
        ''' </summary>
        ''' <param name="name">The name of the Table</param>
        Public Sub New(name As String)

            ' The field is created with False as its second argument; a nullable attachment field
            ' would be rejected by the base constructor.
            MyBase.New(name, New BitmapAttachmentField("Attachment", False))

            ' Set after the base constructor, because the field is only reachable through
            ' AttachmentField once the base has stored it.
            Me.AttachmentField.FriendlyName = DefaultAttachmentFieldFriendlyName

        End Sub

        ''' <summary>
        ''' Initializes a new instance of this class.
        ''' </summary>
        ''' <param name="name">The name of the Table</param>
        ''' <param name="parentTable">The optional parent Table. If Nothing, the table is separated from any other table.</param>
        ''' <param name="cascadeDeletes">Indicates whether an attachment must be deleted automatically when its parent is deleted. Has no effect if <paramref name="parentTable" />is Nothing.</param>
        Public Sub New(name As String, parentTable As Table, cascadeDeletes As Boolean)

            MyBase.New(name, parentTable, cascadeDeletes, New BitmapAttachmentField("Attachment", False))

            Me.AttachmentField.FriendlyName = DefaultAttachmentFieldFriendlyName

        End Sub

        ''' <summary>
        ''' Initializes a new instance of this class with modified Field names.
        ''' </summary>
        ''' <param name="name">The name of the Table</param>
        ''' <param name="parentTable">The optional parent Table. If Nothing, the table is separated from any other table.</param>
        ''' <param name="cascadeDeletes">Indicates whether an attachment must be deleted automatically when its parent is deleted. Has no effect if <paramref name="parentTable" />is Nothing.</param>
        ''' <param name="field">The <see cref="BitmapAttachmentField" /> to use to store and exhibit the attachment</param>
        Protected Sub New(name As String, parentTable As Table, cascadeDeletes As Boolean, field As BitmapAttachmentField)

            ' Lets derived tables pass their own field, for example JpegBitmapAttachmentTable.
            ' Description defaults are the same as in AttachmentTable.
            MyBase.New(name, parentTable, cascadeDeletes, ReferenceField.DataExplorationStyle.Auto, _
                       "Description", 255, field)

            ' Also runs for JpegBitmapAttachmentTable, which builds itself only through this
            ' constructor and sets no FriendlyName of its own.
            Me.AttachmentField.FriendlyName = DefaultAttachmentFieldFriendlyName

        End Sub

    End Class

#End Region

#Region "JpegBitmapAttachmentTable"

    ''' <summary>
    ''' Standard class for a Bitmap <see cref="AttachmentTable(Of TContent)" /> that uses a JPEG format with maximum fidelity.
    ''' </summary>
    ''' <remarks>
    ''' ATTENTION: This table type is optimized for photos. It may totally unsuitable for bitmaps of other types.
    ''' Derive your own class and exchange the appropriate <see cref="BitmapAttachmentTable" /> and <see cref="BitmapAttachmentField" />
    ''' for your intended bitmaps.
    ''' </remarks>
    <Serializable()>
    Public Class JpegBitmapAttachmentTable
        Inherits BitmapAttachmentTable

        ''' <summary>
        ''' Initializes a new instance of this class.
        ''' </summary>
        ''' <param name="name">The name of the Table</param>
        Public Sub New(name As String)

            ' Calls the protected constructor so the JPEG field replaces the field the public
            ' constructors would create. Nothing and False give a table without a parent.
            MyBase.New(name, Nothing, False, New JpegBitmapAttachmentField("Attachment", False))

        End Sub

        ''' <summary>
        ''' Initializes a new instance of this class.
        ''' </summary>
        ''' <param name="name">The name of the Table</param>
        ''' <param name="parentTable">The optional parent Table. If Nothing, the table is separated from any other table.</param>
        ''' <param name="cascadeDeletes">Indicates whether an attachment must be deleted automatically when its parent is deleted. Has no effect if <paramref name="parentTable" />is Nothing.</param>
        Public Sub New(name As String, parentTable As Table, cascadeDeletes As Boolean)

            MyBase.New(name, parentTable, cascadeDeletes, New JpegBitmapAttachmentField("Attachment", False))

        End Sub

    End Class

#End Region

#Region "FileAttachmentTable"

    ''' <summary>
    ''' Standard class for file <see cref="AttachmentTable(Of TContent)" /> for any file data of any kind.
    ''' </summary>
    <Serializable()>
    Public Class FileAttachmentTable
        Inherits AttachmentTable(Of Byte())

        ''' <summary>
        ''' Initializes a new instance of this class.
        ''' </summary>
        ''' <param name="name">The name of the Table</param>
        Public Sub New(name As String)

            MyBase.New(name, New FileAttachmentField("Attachment", False))

            Me.AttachmentField.FriendlyName = DefaultAttachmentFieldFriendlyName

        End Sub

        ''' <summary>
        ''' Initializes a new instance of this class with actionable <paramref name="validExtensions" />.
        ''' </summary>
        ''' <param name="name">The name of the Table</param>
        ''' <param name="validExtensions">The valid extensions to set.</param>
        ''' <param name="actions">The actions to add to the extensions given by <paramref name="validExtensions" />.</param>
        Public Sub New(name As String, validExtensions() As String, _
                       actions As ActionableFileExtension.ValidActionTypes)

            ' Same as the single-argument constructor; the extensions are added once the field
            ' exists.
            MyBase.New(name, New FileAttachmentField("Attachment", False))

            Me.AttachmentField.FriendlyName = DefaultAttachmentFieldFriendlyName

            ' Every extension gets the same actions. A Nothing array throws at the For Each, after
            ' the table is already built.
            For Each extension As String In validExtensions
                Me.AttachmentField.ValidExtensions.Add(New ActionableFileExtension(extension, actions))
            Next

        End Sub

        ''' <summary>
        ''' Initializes a new instance of this class.
        ''' </summary>
        ''' <param name="name">The name of the Table</param>
        ''' <param name="parentTable">The optional parent Table. If Nothing, the table is separated from any other table.</param>
        ''' <param name="cascadeDeletes">Indicates whether an attachment must be deleted automatically when its parent is deleted. Has no effect if <paramref name="parentTable" />is Nothing.</param>
        Public Sub New(name As String, parentTable As Table, cascadeDeletes As Boolean)

            MyBase.New(name, parentTable, cascadeDeletes, New FileAttachmentField("Attachment", False))

            Me.AttachmentField.FriendlyName = DefaultAttachmentFieldFriendlyName

        End Sub

        ''' <summary>
        ''' Initializes a new instance of this class with actionable <paramref name="validExtensions" />.
        ''' </summary>
        ''' <param name="name">The name of the Table</param>
        ''' <param name="parentTable">The optional parent Table. If Nothing, the table is separated from any other table.</param>
        ''' <param name="cascadeDeletes">Indicates whether an attachment must be deleted automatically when its parent is deleted. Has no effect if <paramref name="parentTable" />is Nothing.</param>
        ''' <param name="validExtensions">The valid extensions to set.</param>
        ''' <param name="actions">The actions to add to the extensions given by <paramref name="validExtensions" />.</param>
        Public Sub New(name As String, parentTable As Table, cascadeDeletes As Boolean, validExtensions() As String, _
                       actions As ActionableFileExtension.ValidActionTypes)

            ' Spells out the defaults (Auto, "Description", 255) instead of using the
            ' four-argument base constructor. The result is the same.
            MyBase.New(name, parentTable, cascadeDeletes, ReferenceField.DataExplorationStyle.Auto, _
                       "Description", 255, New FileAttachmentField("Attachment", False))

            Me.AttachmentField.FriendlyName = DefaultAttachmentFieldFriendlyName

            ' Every extension gets the same actions. A Nothing array throws at the For Each.
            For Each extension As String In validExtensions
                Me.AttachmentField.ValidExtensions.Add(New ActionableFileExtension(extension, actions))
            Next

        End Sub

    End Class

#End Region

End Namespace
