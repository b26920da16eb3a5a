' Copies the aspect ratio of a bitmap attachment being assigned into a float field of the same
' row, and writes a null when no ratio is available.
Imports MiraRex.ApplicationCreator.FieldTypes

Namespace FieldBasedBusinessRuleTypes
Partial Public Class BitmapAttachmentSetsAspectRatio
    Inherits BitmapAttachmentExtractsMetadataBase

    Public Sub New(ByVal source As BitmapAttachmentField, ByVal target As FloatField)
        MyBase.New(source, target)
        If target Is Nothing Then Throw New ArgumentNullException("target")
        Me._Target = target
    End Sub

    Private _Target As FloatField
    Public ReadOnly Property Target() As FloatField
        Get
            Return _Target
        End Get
    End Property

    Public Overrides Sub DimensionAction(ByVal args As FieldBasedBusinessRuleBase.ActionArgs, ByVal bitmapValue As BitmapAttachmentValue)
        Dim ratio As Double = bitmapValue.AspectRatio
        ' A negative AspectRatio is treated as "no ratio" and clears the target instead of storing
        ' the number.
        If ratio < 0 Then
            Me(args.Row, Me.Target) = DBNull.Value
        Else
            Me(args.Row, Me.Target) = ratio
        End If
    End Sub
End Class
End Namespace
