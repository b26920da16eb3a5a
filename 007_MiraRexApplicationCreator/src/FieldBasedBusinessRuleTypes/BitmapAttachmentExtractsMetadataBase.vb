' Base class for rules that read metadata from a bitmap attachment as it is being assigned, and
' hand it to a derived class through DimensionAction. Action works on args.NewValue, the incoming
' value, not on the value already stored in the row.
Imports MiraRex.ApplicationCreator.FieldTypes

Namespace FieldBasedBusinessRuleTypes
Partial Public MustInherit Class BitmapAttachmentExtractsMetadataBase
    Inherits FieldBasedBusinessRuleBase


    Public MustOverride Sub DimensionAction(ByVal args As ActionArgs, ByVal bitmapValue As BitmapAttachmentValue)

    Protected Sub New(ByVal source As BitmapAttachmentField, ByVal ParamArray neededFields() As Field)

        MyBase.New(source, neededFields)
        mySource = source

    End Sub

    Private mySource As BitmapAttachmentField
    Protected ReadOnly Property Source() As BitmapAttachmentField
        Get
            Return mySource
        End Get
    End Property

    Public Overrides Sub Action(ByVal args As FieldBasedBusinessRuleBase.ActionArgs)

        ' A fresh value is created through the source field on every call. When the new value is
        ' null it is passed on without deserializing, so derived classes must handle an empty
        ' bitmap value. The cast requires the source's CreateAttachmentValue to return a
        ' BitmapAttachmentValue.
        Dim value As BitmapAttachmentValue = CType(mySource.CreateAttachmentValue(), BitmapAttachmentValue)
        If Not Convert.IsDBNull(args.NewValue) Then value.Deserialize(CType(args.NewValue, Byte()))
        Me.DimensionAction(args, value)

    End Sub

End Class
End Namespace
