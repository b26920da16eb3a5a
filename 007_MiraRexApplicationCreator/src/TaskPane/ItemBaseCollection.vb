Imports MiraRex.Utilities


Namespace TaskPane


    ''' <summary>
    ''' Serves to contain a collection acutally contains instances of things like
    ''' LinkItem (Open this table, execute some procedure, ...) or TitleItem (these
    ''' LinkItems represent a subgroup).
    ''' </summary>
    ''' <remarks></remarks>
    Public Class ItemBaseCollection
        Inherits MiraRex.Utilities.Collections.UniqueReferenceItemsCollection(Of ItemBase)
        Implements ICheckable

        Public Sub New()
            MyBase.New()
        End Sub

        Private Function FillWithProcedures(ByVal description As ApplicationDescription, ByVal titleName As String, ByVal caption As String, includeToolsCommands As Boolean, includeReports As Boolean) As TitleItem
            Dim p As Procedure
            If description Is Nothing Then Throw New ArgumentNullException("description")
            If String.IsNullOrEmpty(caption) Then 'Don't create subtitles:
                Dim ProcedureSubtitles As New Generic.Dictionary(Of String, TitleItem)
                Dim pItem As ProcedureItem
                For Each p In description.Database.Procedures
                    If p.AutoOffer AndAlso ((p.Usage <> ProcedureUsage.Report) And includeToolsCommands OrElse (p.Usage = ProcedureUsage.Report) And includeReports) Then
                        Dim hint As HintTypes.TaskPaneProcedureItemHint = HintTypes.TaskPaneProcedureItemHint.Find(p.Hints)
                        If hint Is Nothing OrElse Not hint.SuppressAutoCreation Then
                            Dim addTo As ItemBaseCollection 'die Collection, in die der Eintrag aufgenommem werden soll.
                            If p.AutoOfferSubmenu.Length = 0 Then
                                addTo = Me
                            Else 'look for the appropriate tshTitle:
                                If ProcedureSubtitles.ContainsKey(p.AutoOfferSubmenu) Then
                                    addTo = ProcedureSubtitles.Item(p.AutoOfferSubmenu).ChildItems
                                Else
                                    Dim g As New TitleItem("Subtitle" & ProcedureSubtitles.Count.ToString, p.AutoOfferSubmenu)
                                    If Count > 0 Then
                                        If TryCast(Item(Count - 1), TitleItem) Is Nothing Then
                                            'letztes Element ist nicht auch ein Title, also brechen wir vorher um:
                                            g.FlowBreak = True
                                        End If
                                    End If
                                    ProcedureSubtitles.Add(p.AutoOfferSubmenu, g)
                                    Add(g)
                                    addTo = g.ChildItems
                                End If
                            End If
                            pItem = New ProcedureItem(p)
                            pItem.FlowBreak = True
                            If hint IsNot Nothing AndAlso hint.FriendlyName.Length > 0 Then
                                pItem.FriendlyName = hint.FriendlyName
                            End If
                            addTo.Add(pItem)
                        End If
                    End If
                Next
                Return Nothing
            Else 'Subtitles:
                Dim title As New TitleItem(titleName, caption)
                title.ChildItems.FillWithProcedures(description, Nothing, Nothing, includeToolsCommands, includeReports)
                If title.ChildItems.Count > 0 Then
                    Add(title)
                    Return title
                Else
                    Return Nothing
                End If
            End If
        End Function

        ''' <summary>
        ''' Checks all containing items
        ''' </summary>
        ''' <remarks></remarks>
        Public Overridable Sub Check() Implements ICheckable.Check
            Dim child As ItemBase
            For Each child In Me
                child.Check()
            Next
        End Sub

        ''' <summary>
        ''' Fills the collection with items for all "important" MasterForms
        ''' </summary>
        ''' <remarks></remarks>
        Public Function FillWithImportantMasterForms(ByVal description As ApplicationDescription, ByVal caption As String) As TitleItem
            If description Is Nothing Then Throw New ArgumentNullException("description")
            If String.IsNullOrEmpty(caption) Then 'Don't create subtitles
                Dim mf As MasterForm
                For Each mf In description.MasterForms
                    If mf.IsImportant Then
                        'Create linke depending on table permissions & operations:
                        Dim hint As HintTypes.TaskPaneTableItemHint = HintTypes.TaskPaneTableItemHint.Find(mf.MasterForm.Table.Hints)
                        If hint Is Nothing OrElse Not hint.SuppressAutoCreation Then
                            Dim b As Boolean = True
                            Dim tableItem As TableItemBase
                            If (mf.Table.MaxUIOperations And Operations.SelectFromAllTables) = Operations.SelectFromAllTables Then
                                tableItem = New OpenTableItem(mf.Table)
                                tableItem.FlowBreak = b 'vorher umbrechen?
                                If hint IsNot Nothing AndAlso hint.FriendlyName.Length > 0 Then
                                    tableItem.FriendlyName = hint.FriendlyName
                                End If
                                b = False
                                Add(tableItem)
                            End If
                            If (mf.Table.MaxUIOperations And Operations.InsertIntoFirstTable) = Operations.InsertIntoFirstTable Then
                                tableItem = New AddNewTableRowItem(mf.Table)
                                tableItem.FlowBreak = b 'vorher umbrechen?
                                If hint IsNot Nothing AndAlso hint.AddNewRowFriendlyName.Length > 0 Then
                                    tableItem.FriendlyName = hint.AddNewRowFriendlyName
                                End If
                                b = False
                                Add(tableItem)
                            End If
                        End If
                    End If
                Next
                Return Nothing
            Else
                Dim t As New TitleItem("Dateien", caption)
                t.ChildItems.FillWithImportantMasterForms(description, Nothing)
                If t.ChildItems.Count > 0 Then
                    Add(t)
                    Return t
                Else
                    Return Nothing
                End If
            End If
        End Function

        ''' <summary>
        ''' Fills the collection with items for all "important" MasterForms;
        ''' suitable for use directly within tasksteps
        ''' </summary>
        ''' <remarks></remarks>
        Public Function FillWithImportantMasterForms(ByVal description As ApplicationDescription) As TitleItem
            Return FillWithImportantMasterForms(description, "Dateien")
        End Function

        Public Function FillWithSearchTemplates(ByVal description As ApplicationDescription) As TitleItem
            Dim t As TitleItem = Nothing
            Dim tables() As Table = description.Database.TablesInFriendlyNameOrder
            Dim i As Integer
            For i = 0 To tables.Length - 1
                Dim tbl As Table = tables(i)
                If (tbl.FindView IsNot Nothing) AndAlso (tbl.FindView.SearchTemplates.Count > 0) AndAlso (tbl.MasterForm IsNot Nothing) Then
                    If t Is Nothing Then
                        t = AddTitle("VordefinierteSuche", "Vordefinierte Suche")
                    End If
                    If tbl.FindView.SearchTemplates.Count = 1 Then
                        'Nur einmal Suchvorlage vorhanden, also kein Zwischentitel
                        t.ChildItems.Add(New SearchTemplateItem(tbl.FindView.SearchTemplates(0)))
                    Else 'Zwischentitel:
                        Dim t2 As TitleItem = t.ChildItems.AddTitle(tbl.FriendlyName)
                        Dim st As FindViewSearchTemplate
                        For Each st In tbl.FindView.SearchTemplates
                            t2.ChildItems.Add(New SearchTemplateItem(st))
                        Next
                    End If
                End If
            Next
            Return t
        End Function

        ''' <summary>
        ''' Fills the collection with items for all procedures for Tools menu
        ''' </summary>
        ''' <remarks></remarks>
        Public Function FillWithToolsCommands(ByVal description As ApplicationDescription, ByVal caption As String) As TitleItem
            Return FillWithProcedures(description, "Tools", caption, True, False)
        End Function

        ''' <summary>
        ''' Fills the collection with items for all procedures for Tools menu;
        ''' suitable for use directly within tasksteps
        ''' </summary>
        ''' <remarks></remarks>
        Public Function FillWithToolsCommands(ByVal description As ApplicationDescription) As TitleItem
            Return FillWithProcedures(description, "Tools", "Extras", True, False)
        End Function

        ''' <summary>
        ''' Fills the collection with items for all procedures for Reports menu
        ''' </summary>
        ''' <remarks></remarks>
        Public Function FillWithReports(ByVal description As ApplicationDescription, ByVal caption As String) As TitleItem
            Return FillWithProcedures(description, "Reports", caption, False, True)
        End Function

        ''' <summary>
        ''' Fills the collection with items for all procedures for Reports menu;
        ''' suitable for use directly within tasksteps
        ''' </summary>
        ''' <remarks></remarks>
        Public Function FillWithReports(ByVal description As ApplicationDescription) As TitleItem
            Return FillWithProcedures(description, "Reports", "Berichte", False, True)
        End Function

        ''' <summary>
        ''' Fills everything
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub Fill(ByVal description As ApplicationDescription)
            FillWithImportantMasterForms(description)
            FillWithReports(description)
            FillWithToolsCommands(description)
        End Sub

        ''' <summary>
        ''' Adds an Item to this collection.
        ''' </summary>
        ''' <remarks>
        ''' This method introduces cross-typed addressing and therefore is neccessary. If
        ''' not used, Dim c As New ItemBaseCollection
        ''' c.Add(new TaskTaneTitle("Test")).Add(New TaskPaneProcedureItem("Test"))
        ''' would not compile because c.Add(new TaskTaneTitle("Test")) returns type
        ''' ItemBase.
        ''' </remarks>
        Public Overloads Function Add(ByVal item As ItemBase) As ItemBase
            MyBase.Add(item)
            Return item
        End Function

        Public Function AddTitle(ByVal name As String) As TitleItem
            Dim title As New TitleItem(name)
            Add(title)
            Return title
        End Function

        Public Function AddTitle(ByVal name As String, ByVal [friendlyName] As String) As TitleItem
            Dim title As New TitleItem(name, [friendlyName])
            Add(title)
            Return title
        End Function


    End Class

End Namespace
