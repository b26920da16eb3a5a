' Defines tables that each hold one attachment plus a required description, optionally as detail
' rows of a parent table. AttachmentTableBase.NewInternal builds the layout in order: an optional
' one-to-many reference to the parent, the description field, the non-nullable attachment field,
' an AttachmentSetsDescription rule, and a unique index marked default and row-describing. The
' generic layer defaults the description column to Description with at most 255 characters. The
' bitmap, JPEG and file tables supply a non-nullable attachment field named Attachment and give it
' a friendly name.
Imports MiraRex.ApplicationCreator.FieldBasedBusinessRuleTypes
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.FindViewSupplementTypes

Namespace TableTypes

    ''' <summary>
    ''' Base class of tables that store an attachment together with its description.
    ''' </summary>
    Public MustInherit Class AttachmentTableBase
        Inherits Table

#Region " Constructors "

        ''' <summary>
        ''' The index is built last because it lists the reference and description fields added
        ''' above.
        ''' </summary>
        Private Sub NewInternal(ByVal parentTable As Table, ByVal cascadeDeletes As Boolean, ByVal explorationStyle As ReferenceField.DataExplorationStyle,
                                ByVal descriptionFieldName As String, ByVal maxDescriptionLength As Integer, ByVal attachmentField As AttachmentFieldBase)

            Me.ManyRowsExpected = True

            ' Without a parent table, no reference is created and ParentReference stays Nothing,
            ' so the index below covers the description alone.
            If parentTable IsNot Nothing Then
                Me.myParentReferenceField = New ReferenceField(parentTable, False, ReferenceField.ReferenceType.OneToMany, cascadeDeletes, explorationStyle)

                Me.Fields.Add(Me.myParentReferenceField)
            End If

            ' Not nullable and at least 1 character long, so every row carries a description; the
            ' upper limit comes from maxDescriptionLength.
            Me.myDescriptionField = New StringField(descriptionFieldName, False, 1, maxDescriptionLength)
            Me.myDescriptionField.FriendlyName = "Beschreibung"
            Me.Fields.Add(Me.myDescriptionField)

            If attachmentField Is Nothing Then Throw New ArgumentNullException("attachmentField")
            ' The attachment is mandatory; every table type in this file creates its field with
            ' isNullable False to meet this.
            If attachmentField.IsNullable Then Throw New ArgumentException("attachmentField must not be nullable.", "attachmentField")
            Me.myAttachmentField = attachmentField
            Me.Fields.Add(Me.myAttachmentField)

            ' The rule is created for this very table; DescriptionGenerator later finds it again
            ' by its type.
            Me.FieldBasedBusinessRules.Add(
                New AttachmentSetsDescription(Me))

            With Me.Indexes.Add()
                If Me.myParentReferenceField IsNot Nothing Then
                    .Fields.Add(Me.myParentReferenceField)
                End If
                .Fields.Add(Me.myDescriptionField)
                ' Unique over parent reference plus description, so two attachments of one parent
                ' row cannot share a description, while different parents may reuse it. Without a
                ' parent, the description is unique across the whole table.
                .Unique = True
                .SetDefault()
                .SetRowDescribing()
            End With
        End Sub

        ''' <summary>
        ''' Creates a table named <paramref name="name"/> that represents an attachment.
        ''' </summary>
        Protected Sub New(ByVal name As String, ByVal parentTable As Table, ByVal cascadeDeletes As Boolean, ByVal explorationStyle As ReferenceField.DataExplorationStyle,
                          ByVal descriptionFieldName As String, ByVal maxDescriptionLength As Integer, ByVal attachmentField As AttachmentFieldBase)
            MyBase.New(name)
            NewInternal(parentTable, cascadeDeletes, explorationStyle, descriptionFieldName, maxDescriptionLength, attachmentField)
        End Sub

#End Region

        Private myParentReferenceField As ReferenceField
        Public ReadOnly Property ParentReference() As ReferenceField
            Get
                Return Me.myParentReferenceField
            End Get
        End Property

        Private myDescriptionField As StringField
        Public ReadOnly Property DescriptionField() As StringField
            Get
                Return Me.myDescriptionField
            End Get
        End Property

        Private myAttachmentField As AttachmentFieldBase
        Public ReadOnly Property AttachmentField() As AttachmentFieldBase
            Get
                Return Me.myAttachmentField
            End Get
        End Property

        ''' <summary>
        ''' Returns the first AttachmentSetsDescription found by a linear scan of the table's rules,
        ''' or Nothing when none remains.
        ''' </summary>
        Public ReadOnly Property DescriptionGenerator() As AttachmentSetsDescription
            Get
                For Each rule As FieldBasedBusinessRuleBase In Me.FieldBasedBusinessRules
                    If TypeOf rule Is AttachmentSetsDescription Then Return DirectCast(rule, AttachmentSetsDescription)
                Next
                Return Nothing
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Base class of attachment tables whose attachment field holds content of type <typeparamref name="TContent"/>.
    ''' </summary>
    Public MustInherit Class AttachmentTable(Of TContent)
        Inherits AttachmentTableBase

#Region " Constructors "

        ''' <summary>
        ''' Creates a table named <paramref name="name"/> that represents an attachment.
        ''' </summary>
        Protected Sub New(ByVal name As String, ByVal attachmentField As AttachmentField(Of TContent))
            ' No parent table, no cascading deletes, automatic exploration style, and a
            ' Description column limited to 255 characters.
            MyBase.New(name, Nothing, False, ReferenceField.DataExplorationStyle.Auto, "Description", 255, attachmentField)
        End Sub

        Protected Sub New(ByVal name As String, ByVal parentTable As Table, ByVal cascadeDeletes As Boolean,
                          ByVal attachmentField As AttachmentField(Of TContent))
            ' The same defaults, but with a parent reference whose deletes cascade as
            ' cascadeDeletes says.
            MyBase.New(name, parentTable, cascadeDeletes, ReferenceField.DataExplorationStyle.Auto, "Description", 255, attachmentField)
        End Sub

        Protected Sub New(ByVal name As String, ByVal parentTable As Table, ByVal cascadeDeletes As Boolean, ByVal explorationStyle As ReferenceField.DataExplorationStyle,
                          ByVal descriptionFieldName As String, ByVal maxDescriptionLength As Integer, ByVal attachmentField As AttachmentField(Of TContent))
            MyBase.New(name, parentTable, cascadeDeletes, explorationStyle, descriptionFieldName, maxDescriptionLength, attachmentField)
        End Sub

#End Region

    End Class

    ''' <summary>
    ''' A table that stores bitmap attachments.
    ''' </summary>
    Public Class BitmapAttachmentTable
        Inherits AttachmentTable(Of Drawing.Bitmap)

#Region " Constructors "

        ''' <summary>
        ''' Creates a table named <paramref name="name"/> that represents a bitmap attachment.
        ''' </summary>
        Public Sub New(ByVal name As String)
            ' The friendly name can only be set after the base constructor has stored the field,
            ' so it comes after MyBase.New.
            MyBase.New(name, New BitmapAttachmentField(name:="Attachment", isNullable:=False))

            Me.AttachmentField.FriendlyName = Me.DefaultAttachmentFieldFriendlyName
        End Sub

        Public Sub New(ByVal name As String, ByVal parentTable As Table, ByVal cascadeDeletes As Boolean)
            MyBase.New(name, parentTable, cascadeDeletes,
                       New BitmapAttachmentField(name:="Attachment", isNullable:=False))

            Me.AttachmentField.FriendlyName = Me.DefaultAttachmentFieldFriendlyName
        End Sub

        ''' <summary>
        ''' Lets subclasses supply their own BitmapAttachmentField, as the JPEG table does; the
        ''' friendly name is still set here, so subclasses need not repeat it.
        ''' </summary>
        Protected Sub New(ByVal name As String, ByVal parentTable As Table, ByVal cascadeDeletes As Boolean,
                          ByVal [field] As BitmapAttachmentField)
            MyBase.New(name, parentTable, cascadeDeletes, [field])

            Me.AttachmentField.FriendlyName = Me.DefaultAttachmentFieldFriendlyName
        End Sub

#End Region

    End Class

    Public Class JpegBitmapAttachmentTable
        Inherits BitmapAttachmentTable

        Public Sub New(ByVal name As String)
            ' Passing Nothing as the parent table gives the same parentless layout as the
            ' one-argument BitmapAttachmentTable constructor.
            MyBase.New(name, Nothing, False,
                       New JpegBitmapAttachmentField(name:="Attachment", isNullable:=False))
        End Sub

        Public Sub New(ByVal name As String, ByVal parentTable As Table, ByVal cascadeDeletes As Boolean)
            MyBase.New(name, parentTable, cascadeDeletes,
                       New JpegBitmapAttachmentField(name:="Attachment", isNullable:=False))
        End Sub

    End Class

    ''' <summary>
    ''' A table that stores file attachments.
    ''' </summary>
    Public Class FileAttachmentTable
        Inherits AttachmentTable(Of Byte())

#Region " Constructors "

        ''' <summary>
        ''' Creates a table named <paramref name="name"/> that represents a file attachment.
        ''' </summary>
        Public Sub New(ByVal name As String)
            MyBase.New(name, New FileAttachmentField(name:="Attachment", isNullable:=False))

            Me.AttachmentField.FriendlyName = Me.DefaultAttachmentFieldFriendlyName
        End Sub

        ''' <summary>
        ''' Each entry of validExtensions becomes an ActionableFileExtension with the same allowed
        ''' actions; an empty array adds none.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal validExtensions As String(), ByVal actions As ActionableFileExtension.ValidActionTypes)
            MyBase.New(name, New FileAttachmentField(name:="Attachment", isNullable:=False))

            Me.AttachmentField.FriendlyName = Me.DefaultAttachmentFieldFriendlyName
            For Each ext As String In validExtensions
                Me.AttachmentField.ValidExtensions.Add(
                    New ActionableFileExtension(ext, actions))
            Next ext
        End Sub

        Public Sub New(ByVal name As String, ByVal parentTable As Table, ByVal cascadeDeletes As Boolean)
            MyBase.New(name, parentTable, cascadeDeletes,
                       New FileAttachmentField(name:="Attachment", isNullable:=False))

            Me.AttachmentField.FriendlyName = Me.DefaultAttachmentFieldFriendlyName
        End Sub

        ''' <summary>
        ''' Creates a table named <paramref name="name"/> that represents a file attachment.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal parentTable As Table, ByVal cascadeDeletes As Boolean,
                       ByVal validExtensions As String(), ByVal actions As ActionableFileExtension.ValidActionTypes)
            ' Like the parentless overload with extensions, plus a parent reference; the
            ' extensions are added only after the base has stored the attachment field.
            MyBase.New(name, parentTable, cascadeDeletes,
                       New FileAttachmentField(name:="Attachment", isNullable:=False))

            Me.AttachmentField.FriendlyName = Me.DefaultAttachmentFieldFriendlyName
            For Each ext As String In validExtensions
                Me.AttachmentField.ValidExtensions.Add(
                    New ActionableFileExtension(ext, actions))
            Next ext
        End Sub

#End Region

    End Class

End Namespace
