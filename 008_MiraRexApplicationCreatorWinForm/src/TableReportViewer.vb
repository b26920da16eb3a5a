' Shows a server-side Reporting Services report for the selected master row as a read-only table
' editor inside a detail form. LoadDetailData only records the row key and sets a flag. An
' Application.Idle handler, registered on Load and removed when the parent form closes, does the
' rendering once the control handle exists. The ReportViewer child is created lazily by
' EnsureCReportViewer and may be disposed by ClearData. Zoom mode and percent are restored once
' per viewer instance and saved per report in user-scoped settings when the parent form closes.
' Most ITableEditor editing and saving members are empty because this editor holds no editable
' rows.
Option Strict On
Option Explicit On

Imports MiraRex.Configuration
Imports MiraRex.Utilities
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.WinForms.StandardForms
Imports MiraRex.ApplicationCreator.DatabaseAbstraction
Imports System.Security.Permissions
Imports MiraRex.WinForms.Controls
Imports MiraRex.ApplicationCreator.WinForms.Hints
Imports MiraRex.Configuration.ConfigurationManager

Public Class TableReportViewer
	Implements ITableEditor

#Region "Fields"
	''' <summary>
	''' Settings keys are prefix plus report name plus postfix, so each report keeps its own zoom
	''' mode and zoom percent entries.
	''' </summary>
	Private Const ZoomKeyPrefix As String = "TableReportViewerZoom"
	Private Const ZoomModePostfix As String = "ZoomMode"
	Private Const ZoomPercentPostfix As String = "ZoomPercent"
	Private myApplicationCompleter As ApplicationCompleter
	Private myForm As ReportDetailForm
	''' <summary>
	''' Key of the pending render; a later ScheduleRendering overwrites it, so several calls before
	''' the next idle render only the last key.
	''' </summary>
	Private myRenderBackgroundKey As Guid
	Private myRenderBackground As Boolean
	''' <summary>
	''' Prevents the Idle and FormClosed handlers from being added twice when Load fires again.
	''' </summary>
	Private myApplicationIdleHandled As Boolean
	''' <summary>
	''' True once zoom settings have been applied to the current viewer instance; StoreZoom writes
	''' nothing until then, and RemoveCReportViewer resets it so the next viewer gets them again.
	''' </summary>
	Private myZoomRestored As Boolean
#End Region

#Region "ITableEditor - Implementation"
	Public Event CheckAllData(ByVal sender As Object, ByVal e As ITableEditor.CheckAllDataEventArgs) Implements ITableEditor.CheckAllData

	Protected Sub OnCheckAllData(ByVal e As ITableEditor.CheckAllDataEventArgs) Implements ITableEditor.OnCheckAllData
		RaiseEvent CheckAllData(Me, e)
	End Sub


	Public Event CheckSavedState(ByVal sender As Object, ByVal e As EventArgs) Implements ITableEditor.CheckSavedState

	Protected Sub OnCheckSavedState(ByVal e As EventArgs) Implements ITableEditor.OnCheckSavedState
		RaiseEvent CheckSavedState(Me, e)
	End Sub


	Public Event DataChanged(ByVal sender As Object, ByVal e As EventArgs) Implements ITableEditor.DataChanged

	Protected Sub OnDataChanged(ByVal e As EventArgs) Implements ITableEditor.OnDataChanged
		RaiseEvent DataChanged(Me, e)
	End Sub


	Public Event RowDeleting(ByVal sender As Object, ByVal e As ITableEditor.RowDeletingEventArgs) Implements ITableEditor.RowDeleting

	''' <summary>
	''' The default mode comes from a ReportProcedureHint on the report procedure, or Percent if
	''' there is none; a stored user value overrides it. The percent, defaulting to 100, is read
	''' only when the resulting mode is Percent.
	''' </summary>
	Private Sub RestoreZoom()
		If Not myZoomRestored Then
			' Set before EnsureCReportViewer, which calls RestoreZoom itself; the nested call then
			' returns at once instead of recursing.
			myZoomRestored = True
			Dim defaultZoomMode As Microsoft.Reporting.WinForms.ZoomMode = Microsoft.Reporting.WinForms.ZoomMode.Percent
			Dim zoomModeHint As ReportProcedureHint = ReportProcedureHint.Find(myForm.ReportProcedure.Hints)
			If zoomModeHint Is Nothing Then
				defaultZoomMode = Microsoft.Reporting.WinForms.ZoomMode.Percent
			Else
				defaultZoomMode = zoomModeHint.ZoomMode
			End If
			Dim savedZoomMode As Microsoft.Reporting.WinForms.ZoomMode = CType(ConfigurationManager.Item(ZoomKeyPrefix & myForm.ReportProcedure.ReportName & ZoomModePostfix, OptionScope.User, defaultZoomMode), Microsoft.Reporting.WinForms.ZoomMode)
			Me.EnsureCReportViewer()
			Me.CReportViewer.ZoomMode = savedZoomMode
			If savedZoomMode = Microsoft.Reporting.WinForms.ZoomMode.Percent Then
				Dim zoomPercent As Integer = CType(ConfigurationManager.Item(ZoomKeyPrefix & myForm.ReportProcedure.ReportName & ZoomPercentPostfix, OptionScope.User, 100), Integer)
				Me.CReportViewer.ZoomPercent = zoomPercent
			End If
		End If
	End Sub

	''' <summary>
	''' Saves the current viewer's zoom; the percent is written only in Percent mode, so a
	''' previously stored percent survives while another mode is in use.
	''' </summary>
	Private Sub StoreZoom()
		If myZoomRestored Then
			Me.EnsureCReportViewer()
			ConfigurationManager.Item(ZoomKeyPrefix & myForm.ReportProcedure.ReportName & ZoomModePostfix, OptionScope.User) = Me.CReportViewer.ZoomMode
			If Me.CReportViewer.ZoomMode = Microsoft.Reporting.WinForms.ZoomMode.Percent Then
				ConfigurationManager.Item(ZoomKeyPrefix & myForm.ReportProcedure.ReportName & ZoomPercentPostfix, OptionScope.User) = Me.CReportViewer.ZoomPercent
			End If
		End If
	End Sub

	<System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")> _
	Private Sub RenderReport(ByVal foreignKey As Guid)
		Me.EnsureCReportViewer()
		If myApplicationCompleter.ApplicationDescription.AreReportingServicesOptionsSet Then
			Try
				Me.CReportViewer.ServerReport.ReportServerUrl = myApplicationCompleter.ApplicationDescription.GetReportingServicesWebServiceUri
				Me.CReportViewer.ServerReport.ReportPath = myApplicationCompleter.ApplicationDescription.ReportingServicesFolder & myForm.ReportProcedure.ReportName

				Dim uiReportParameters As New List(Of Microsoft.Reporting.WinForms.ReportParameter)

				' rowValues is indexed in step with Parameters, so position i in both refers to
				' the same parameter.
				Dim rowValues As Object() = myForm.ReportProcedure.GetParameterArray
				' Append the referencing key parameter, because it is not set on the database form
				Dim i, count As Integer
				Dim parameter As ProcedureParameter
				count = myForm.ReportProcedure.Parameters.Count - 1
				For i = 0 To count
					parameter = myForm.ReportProcedure.Parameters(i)
					' Only input parameters whose template is a ReferenceField pointing at this
					' form's table get the master row key.
					If (parameter.Direction = ParameterDirection.Input OrElse parameter.Direction = ParameterDirection.InputOutput) AndAlso TypeOf parameter.Template Is ReferenceField AndAlso CType(parameter.Template, ReferenceField).MasterTable Is myForm.Table Then
						rowValues(i) = foreignKey
					End If
				Next
				myForm.ReportProcedure.FillReportParameterDescription(rowValues)

				count = myForm.ReportProcedure.Parameters.Count - 1
				Dim value As Object
				For i = 0 To count
					parameter = myForm.ReportProcedure.Parameters(i)
					value = rowValues(i)
					' Output-only parameters and those whose value is Nothing or DBNull are left
					' out of SetParameters entirely.
					If (parameter.Direction = ParameterDirection.Input OrElse parameter.Direction = ParameterDirection.InputOutput) AndAlso value IsNot Nothing AndAlso Not Convert.IsDBNull(value) Then
						uiReportParameters.Add(New Microsoft.Reporting.WinForms.ReportParameter(parameter.Name, parameter.Template.FormatValueForSqlServerReportingServicesUrlParameter(value)))
					End If
				Next
				Me.CReportViewer.ServerReport.SetParameters(uiReportParameters)
				Me.RestoreZoom()
				Me.CReportViewer.RefreshReport()

				' The label and viewer swap visibility only after the refresh call returns without
				' throwing.
				Me.CRenderingImpossibleLabel.Visible = False
				Me.CReportViewer.Visible = True
			Catch ex As Exception
				Logging.Log(ex)
				Me.CReportViewer.Visible = False
				Me.CRenderingImpossibleLabel.Visible = True
			End Try
		Else
			Me.CReportViewer.Visible = False
			Me.CRenderingImpossibleLabel.Visible = True
		End If
	End Sub

	''' <summary>
	''' Rendering happens later in ApplicationIdleHandler, not here.
	''' </summary>
	Private Sub ScheduleRendering(ByVal foreignKey As Guid)
		myRenderBackgroundKey = foreignKey
		myRenderBackground = True
	End Sub

	''' <summary>
	''' Removes and disposes the viewer without calling StoreZoom, so zoom changes made on this
	''' instance are not saved.
	''' </summary>
	Private Sub RemoveCReportViewer()
		If Me.CReportViewer IsNot Nothing Then
			Me.Controls.Remove(Me.CReportViewer)
			Me.CReportViewer.Dispose()
			Me.CReportViewer = Nothing
			myZoomRestored = False
		End If
	End Sub

	''' <summary>
	''' The new viewer runs in remote mode with credential and parameter prompts off, since
	''' parameters are set in code. It stays hidden until RenderReport succeeds.
	''' </summary>
	Private Sub EnsureCReportViewer()
		If Me.CReportViewer Is Nothing Then
			Me.CReportViewer = New Microsoft.Reporting.WinForms.ReportViewer
			Me.CReportViewer.BorderStyle = System.Windows.Forms.BorderStyle.None
			Me.CReportViewer.Dock = System.Windows.Forms.DockStyle.Fill
			Me.CReportViewer.DocumentMapWidth = 300
			Me.CReportViewer.Location = New System.Drawing.Point(0, 0)
			Me.CReportViewer.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
			Me.CReportViewer.Name = "CReportViewer"
			Me.CReportViewer.ProcessingMode = Microsoft.Reporting.WinForms.ProcessingMode.Remote
			Me.CReportViewer.ShowCredentialPrompts = False
			Me.CReportViewer.ShowParameterPrompts = False
			Me.CReportViewer.Size = New System.Drawing.Size(354, 360)
			Me.CReportViewer.TabIndex = 0
			Me.CReportViewer.Visible = False
			Me.Controls.Add(Me.CReportViewer)
			Me.RestoreZoom()
		End If
	End Sub

	''' <summary>
	''' Waits for the handle to exist; the flag is cleared before rendering, so a failing render is
	''' not retried on every idle pass.
	''' </summary>
	Private Sub ApplicationIdleHandler(ByVal sender As Object, ByVal e As EventArgs)
		If myRenderBackground Then
			If Me.IsHandleCreated Then
				myRenderBackground = False
				Me.RenderReport(myRenderBackgroundKey)
			End If
		End If
	End Sub

	''' <summary>
	''' Registers only when hosted in a parent form, tying the handlers' lifetime to that form.
	''' </summary>
	Private Sub TableReportViewer_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
		If Me.ParentForm IsNot Nothing AndAlso Not myApplicationIdleHandled Then
			AddHandler Application.Idle, AddressOf Me.ApplicationIdleHandler
			AddHandler Me.ParentForm.FormClosed, AddressOf Me.RemoveHandlers
			myApplicationIdleHandled = True
		End If
	End Sub

	''' <summary>
	''' Unregisters both handlers when the parent form closes, then saves the zoom.
	''' </summary>
	Private Sub RemoveHandlers(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)
		If myApplicationIdleHandled Then
			RemoveHandler Application.Idle, AddressOf Me.ApplicationIdleHandler
			RemoveHandler Me.ParentForm.FormClosed, AddressOf Me.RemoveHandlers
			myApplicationIdleHandled = False
			Me.StoreZoom()
		End If
	End Sub

	''' <summary>
	''' InitializeComponent runs before the argument checks, so a null argument still throws after
	''' the designer controls are built.
	''' </summary>
	Public Sub New(ByVal applicationCompleter As ApplicationCompleter, ByVal form As ReportDetailForm)
		MyBase.New()
		Me.InitializeComponent()

		If applicationCompleter Is Nothing Then
			Throw New ArgumentNullException("applicationCompleter")
		End If
		If form Is Nothing Then
			Throw New ArgumentNullException("form")
		End If

		myApplicationCompleter = applicationCompleter
		myForm = form
	End Sub

	''' <summary>
	''' Returns 320 whatever realize is.
	''' </summary>
	Public ReadOnly Property PreferredHeight(ByVal realize As Boolean) As Integer Implements IPreferredSize.PreferredHeight
		Get
			Return 320
		End Get
	End Property


	Public ReadOnly Property PreferredWidth(ByVal realize As Boolean) As Integer Implements IPreferredSize.PreferredWidth
		Get
			Return 320
		End Get
	End Property

	Public ReadOnly Property ContainsDetailRows() As Boolean Implements ITableEditor.ContainsDetailRows
		Get
			Return False
		End Get
	End Property
	Public ReadOnly Property ContainsPrimaryKey(ByVal primaryKey As System.Guid) As Boolean
		Get
			Return False
		End Get
	End Property
	''' <summary>
	''' ANDs the edit view's permissions for the current user with SelectFromAllTables, so at most
	''' select operations are granted.
	''' </summary>
	Public ReadOnly Property CurrentUserPermissions() As PermissionSet
		Get
			Dim permissions As New PermissionSet()
			permissions.Grant(myForm.Table.EditView.GetCurrentUserPermissions(myApplicationCompleter.RoleMembershipChecker).Operations And Operations.SelectFromAllTables)
			Return permissions
		End Get
	End Property

	Public ReadOnly Property DataForm() As DataFormBase Implements ITableEditor.DataForm
		Get
			Return myForm
		End Get
	End Property


	Public ReadOnly Property HasChanges() As Boolean Implements ITableEditor.HasChanges
		Get
			Return False
		End Get
	End Property

	Public Sub CancelCurrentEdit() Implements ITableEditor.CancelCurrentEdit
		' Do nothing
	End Sub

	''' <summary>
	''' For a form being cached, the viewer is disposed entirely. Otherwise it is hidden and reset
	''' but kept for reuse.
	''' </summary>
	Public Sub ClearData(ByVal prepareForCachingForm As Boolean) Implements ITableEditor.ClearData
		If prepareForCachingForm Then
			Me.RemoveCReportViewer()
		Else
			If Me.CReportViewer IsNot Nothing Then
				Me.CReportViewer.Visible = False
				Me.CReportViewer.Reset()
			End If
		End If
	End Sub

	Public Sub DeleteAllDetailRows() Implements ITableEditor.DeleteAllDetailRows
		' Do nothing
	End Sub


	Public Sub EndCurrentEdit() Implements ITableEditor.EndCurrentEdit
		' Do nothing
	End Sub

	Public Sub ForgetChangesForRollback() Implements ITableEditor.ForgetChangesForRollback
		' Do nothing
	End Sub

	Public Sub LoadData() Implements ITableEditor.LoadData
	End Sub


	Public Sub LoadDetailData(ByVal foreignKey As System.Guid) Implements ITableEditor.LoadDetailData
		' Do not render synchronously, because a crash in RDLC causes the whole application to go down.
		Me.ScheduleRendering(foreignKey)
	End Sub

	Public Sub AnnounceSavingBeforeTransaction(ByVal tablesModifiedByBusinessRules As ObjectSet(Of Table)) Implements ITableEditor.AnnounceSavingBeforeTransaction
		' Do nothing
	End Sub

	Public Sub AnnounceSaving(ByVal transaction As System.Data.IDbTransaction, ByVal tablesModifiedByBusinessRules As ObjectSet(Of Table)) Implements ITableEditor.AnnounceSaving
		' Do nothing
	End Sub

	Public Sub FinishSaving(ByVal transaction As System.Data.IDbTransaction, ByVal tablesModifiedByBusinessRules As ObjectSet(Of Table)) Implements ITableEditor.FinishSaving
		' Do nothing
	End Sub

	Public Sub FinishSavingAfterTransaction(ByVal tablesModifiedByBusinessRules As ObjectSet(Of Table), ByVal exception As Exception) Implements ITableEditor.FinishSavingAfterTransaction
		' Do nothing
	End Sub

	Public Sub SaveData(ByVal transaction As IDbTransaction, ByVal rowState As DataRowState, ByVal tablesModifiedByBusinessRules As ObjectSet(Of Table)) Implements ITableEditor.SaveData
		' Do nothing
	End Sub

	''' <summary>
	''' Re-sets the render flag so the next idle pass re-renders with the last scheduled key, after
	''' the commit rather than here.
	''' </summary>
	Public Function MergeAndAcceptChangesForCommit() As Boolean Implements ITableEditor.MergeAndAcceptChangesForCommit
		myRenderBackground = True
		' Do not remove CReportViewer, because GetLoadedPrimaryKeys is called between MergeAndAcceptChangesForCommit and ReloadReferenceData
		Return False
	End Function

	Public Function GetLoadedPrimaryKeys() As System.Guid() Implements ITableEditor.GetLoadedPrimaryKeys
		' An empty array, not Nothing.
		Dim result(-1) As Guid
		Return result
	End Function

	Public Sub ReloadReferenceData() Implements ITableEditor.ReloadReferenceData
		' Do not rerender here, because we are not sure whether the database has already been updated. 
		' We would cause exceptions otherwise.
	End Sub

	Public ReadOnly Property Accessor() As DataAccessor Implements ITableEditor.Accessor
		Get
			Return Nothing
		End Get
	End Property

#End Region

End Class
