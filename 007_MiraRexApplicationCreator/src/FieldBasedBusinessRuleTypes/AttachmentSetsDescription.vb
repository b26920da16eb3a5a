' Fills a description field from an attachment the first time one is stored. When the description
' is still DBNull and a non-null attachment value arrives, the bytes are deserialized and a text
' is built from the source file name without its extension. The Style setting can prefix that name
' with the content date, or with the date and time to the minute. An existing description is never
' overwritten.
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.TableTypes

Namespace FieldBasedBusinessRuleTypes

  Public Class AttachmentSetsDescription
    Inherits FieldBasedBusinessRuleBase

    Public Sub New(attachmentTable As AttachmentTableBase)
      MyBase.New(attachmentTable.AttachmentField, attachmentTable.DescriptionField)
      _AttachmentField = attachmentTable.AttachmentField
    End Sub

    Public Sub New(attachmentField As AttachmentFieldBase, descriptionField As StringField)
      MyBase.New(attachmentField, descriptionField)
      _AttachmentField = attachmentField
    End Sub

    Public Enum DescriptionStyle

      ' Timestamp - zum Minuten-Level
      ' Filename - ohne Extension
      'YYYY-MM-DD HH:MM - Filename
      TimestampAndFileName = 0

      ' Filename - ohne Extension
      FileName = 1

      ' YYYY-MM-DD - Filename
      DateAndFileName = 2

    End Enum

    Public ReadOnly Property AttachmentField As AttachmentFieldBase

    Public Property Style As DescriptionStyle = DescriptionStyle.TimestampAndFileName


    Public Overrides Sub Action(args As ActionArgs)
      ' NeededFields(0) is the description field given to the base constructor; both conditions
      ' must hold, so clearing the attachment or a filled description skips the rule.
      If Convert.IsDBNull(Me(args.Row, Me.NeededFields(0))) AndAlso Not Convert.IsDBNull(args.NewValue) Then
        Dim att As AttachmentValueBase = AttachmentField.CreateAttachmentValue()
        ' args.NewValue must hold the serialized attachment bytes, because DirectCast throws for
        ' any other type.
        att.Deserialize(DirectCast(args.NewValue, Byte()))
        Dim tmp As String = String.Empty
        Select Case Style
          Case DescriptionStyle.TimestampAndFileName
            tmp = String.Format("{0:yyyy-MM-dd HH:mm} - {1}", att.ContentDate, System.IO.Path.GetFileNameWithoutExtension(att.SourceFileName))
          Case DescriptionStyle.FileName
            ' For a source file "invoice.pdf" this style yields "invoice", while the date styles
            ' prepend the formatted ContentDate and " - ".
            tmp = System.IO.Path.GetFileNameWithoutExtension(att.SourceFileName)
          Case DescriptionStyle.DateAndFileName
            tmp = String.Format("{0:yyyy-MM-dd} - {1}", att.ContentDate, System.IO.Path.GetFileNameWithoutExtension(att.SourceFileName))
        End Select
        Me(args.Row, Me.NeededFields(0)) = tmp
      End If
    End Sub

  End Class

End Namespace
