Imports System.IO
Imports MiraRex.ApplicationCreator
Imports MiraRex.ApplicationCreator.WinForms
Imports Xunit

' The controls share one display and one message loop, so the tests run one after another.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Opens a planning file as the offline client's MainForm does.</summary>
Friend Module Hosting

    ''' <summary>Runs test on a copy of the sample planning file, so that it may save into it.</summary>
    Sub OnCopyOfSample(ByVal test As Action(Of String))
        Dim fileName As String = Path.Combine(Path.GetTempPath(), "Ansatzerfassung" & Guid.NewGuid().ToString("N") & ".SFBPO")
        File.Copy(SampleFile.SamplePath, fileName)
        Try
            test(fileName)
        Finally
            File.Delete(fileName)
        End Try
    End Sub

    ''' <summary>The offline client's start (AppStart) builds a completer without a database; wizards find their step controls through it.</summary>
    Private Class OfflineApplicationDescriber
        Implements IApplicationDescriber
        Public ReadOnly Property ApplicationDescription As New ApplicationDescription("Ansatzerfassung") With {.Database = New DatabaseDefinition("Ansatzerfassung")} Implements IApplicationDescriber.ApplicationDescription
    End Class

    Function Open(ByVal fileName As String) As AnsatzerfassungControl
        If ApplicationCompleter.DefaultApplicationCompleter Is Nothing Then
            Dim completer As New ApplicationCompleter(New OfflineApplicationDescriber, New SqlServer.SqlFactory(New ConstantConnectionStringGetter("offline: no database")), New AlwaysTrueRoleMembershipChecker, New ApplicationMainForm, False)
        End If
        Dim form As New Form With {.Size = New Size(1200, 800), .Text = "Ansatzerfassung"}
        Dim erfassung As New AnsatzerfassungControl
        erfassung.ReconnectToDatabaseVisible = False
        erfassung.EditCommentsVisible = True
        erfassung.BrowseHaushaltsstelleVisible = False
        erfassung.Dock = DockStyle.Fill
        erfassung.Store = New Store(fileName)
        form.Controls.Add(erfassung)
        form.Show()
        Application.DoEvents()
        ' Disposing the control (a Using block) closes its window.
        AddHandler erfassung.Disposed, Sub() form.Dispose()
        Return erfassung
    End Function

    Function Find(Of T As Control)(ByVal parent As Control, ByVal name As String) As T
        Return DirectCast(parent.Controls.Find(name, True)(0), T)
    End Function

    ''' <summary>The rows the grid shows.</summary>
    Function Shown(ByVal erfassung As AnsatzerfassungControl) As List(Of AnsatzerfassungDataSet.AnsatzerfassungSelectRow)
        Return Find(Of DataGridView)(erfassung, "cMainGrid").Rows.Cast(Of DataGridViewRow)().
            Select(Function(r) DirectCast(DirectCast(r.DataBoundItem, DataRowView).Row, AnsatzerfassungDataSet.AnsatzerfassungSelectRow)).ToList()
    End Function

    Function Row(ByVal erfassung As AnsatzerfassungControl, ByVal nummer As String) As AnsatzerfassungDataSet.AnsatzerfassungSelectRow
        Return erfassung.Store.Data.AnsatzerfassungSelect.Single(Function(r) r.HaushaltsstelleNummer = nummer)
    End Function

    ''' <summary>Makes the grid row of a Haushaltsstelle current, as a click on it does.</summary>
    Sub MakeCurrent(ByVal erfassung As AnsatzerfassungControl, ByVal nummer As String, Optional ByVal column As String = "Ansatz2")
        Dim grid As DataGridView = Find(Of DataGridView)(erfassung, "cMainGrid")
        Dim index As Integer = Shown(erfassung).FindIndex(Function(r) r.HaushaltsstelleNummer = nummer)
        grid.CurrentCell = grid.Rows(index).Cells(column)
        Application.DoEvents()
    End Sub

    ''' <summary>A value of the totals grid: row 0 the current Haushaltsstelle, 1 income, 2 spending, 3 balance.</summary>
    Function Total(ByVal erfassung As AnsatzerfassungControl, ByVal rowIndex As Integer, ByVal column As String) As Decimal
        Dim grid As DataGridView = Find(Of DataGridView)(erfassung, "cTotalsGrid")
        Return CDec(DirectCast(grid.Rows(rowIndex).DataBoundItem, DataRowView)(column))
    End Function

    ''' <summary>
    ''' Answers the next modal window (a message box, the print preview, a wizard) once it shows,
    ''' a wizard once its first step is shown: answer gets the form and closes it.
    ''' </summary>
    Sub AnswerNextDialog(ByVal answer As Action(Of Form))
        Dim timer As New Timer With {.Interval = 50}
        Dim known As Form() = Application.OpenForms.Cast(Of Form)().ToArray()
        AddHandler timer.Tick, Sub()
                                   Dim dialog As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) Not known.Contains(f) AndAlso f.Visible AndAlso Not (TypeOf f Is WizardDialog AndAlso DirectCast(f, WizardDialog).Wizard.CurrentStep Is Nothing))
                                   If dialog IsNot Nothing Then
                                       timer.Stop()
                                       timer.Dispose()
                                       answer(dialog)
                                   End If
                               End Sub
        timer.Start()
    End Sub

    ''' <summary>Fills in a wizard's current step as its step control would, then presses Finish.</summary>
    Sub FinishWizard(ByVal dialog As Form, ByVal ParamArray values() As Object)
        Dim wizardStep = DirectCast(DirectCast(dialog, WizardDialog).Wizard.CurrentStep, Wizards.FieldValuePairWizardStep)
        For index As Integer = 0 To values.Length - 1 Step 2
            wizardStep(CStr(values(index))) = values(index + 1)
        Next
        DirectCast(AllControls(dialog).First(Function(c) c.Name = "CFinish"), Button).PerformClick()
    End Sub

    Function AllControls(ByVal parent As Control) As IEnumerable(Of Control)
        Return parent.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(AllControls(c)))
    End Function

End Module
