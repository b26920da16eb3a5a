''' <summary>
''' A view that is always created select-only, because it passes True to the base constructor. It
''' owns its supplements and search templates, and both collections are created with change checking
''' and this view as parent. Check runs the base view checks first, then checks the supplements.
''' </summary>
Public Class FindView
    Inherits View

    Private mySupplements As FindViewSupplementCollection
    Private mySearchTemplates As FindViewSearchTemplateCollection

    Public Sub New(ByVal name As String)
        MyBase.New(name, True)
        mySupplements = New FindViewSupplementCollection(True, Me)
        mySearchTemplates = New FindViewSearchTemplateCollection(True, Me)
    End Sub

    Public ReadOnly Property Supplements() As FindViewSupplementCollection
        Get
            Return mySupplements
        End Get
    End Property

    Public ReadOnly Property SearchTemplates() As FindViewSearchTemplateCollection
        Get
            Return mySearchTemplates
        End Get
    End Property

    Public Overrides Sub Check()
        MyBase.Check()
        mySupplements.Check()
    End Sub
End Class
