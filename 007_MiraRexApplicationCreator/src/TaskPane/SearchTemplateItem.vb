Namespace TaskPane
    Public Class SearchTemplateItem
        Inherits OpenTableItem

        Public Const NamePrefix As String = "UseSearchTemplate"

        Private mySearchTemplate As FindViewSearchTemplate

        Public Sub New(ByVal searchTemplate As FindViewSearchTemplate)
            ' The base constructor labels the item for the template's table. The lines below then
            ' replace the name, friendly name and description with the template's own, so they
            ' must stay after this call.
            MyBase.New(searchTemplate.Parent.FirstViewTable.Table)
            mySearchTemplate = searchTemplate
            Name = NamePrefix & searchTemplate.Name
            FriendlyName = searchTemplate.FriendlyName
            Description = searchTemplate.Description
        End Sub

        Public ReadOnly Property SearchTemplate() As FindViewSearchTemplate
            Get
                Return mySearchTemplate
            End Get
        End Property
    End Class
End Namespace
