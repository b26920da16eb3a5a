' Builds an OLE DB source connection for an Access database from the form's file and logon fields.
' GetSourceConnection checks its inputs in a fixed order. The first check that fails shows a
' message, focuses the control at fault and returns False without assigning sourceConnection.
Imports MiraRex.WinForms.Controls
Imports MiraRex.ApplicationCreator.WinForms.DataControls

Namespace Jet
Public Class JetDataMigrationDialog
    Inherits DataMigrationDialog

    Public Sub New()

        MyBase.New

        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

	End Sub

	Public Sub New(ByVal applicationCompleter As ApplicationCompleter)

		MyBase.New(applicationCompleter)

		InitializeComponent()

	End Sub

	Protected Overrides Function GetSourceConnection(ByRef sourceConnection As System.Data.IDbConnection) As Boolean

		Dim providerString As String

		If (Not IO.File.Exists(cSourceDatabaseName.FileName)) Then
			MessageBox.Show("Bitte wählen Sie eine existierende Quelldatenbank.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
			cSourceDatabaseName.Focus()
			Return False
		End If

		If (Not IO.File.Exists(cSystemDatabaseName.FileName)) Then
			MessageBox.Show("Bitte wählen Sie eine existierende Systemdatenbank.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
			cSystemDatabaseName.Focus()
			Return False
		End If

		' Only the logon name is required here; both password fields may be left empty.
		If (cLogOnName.Text.Length = 0) Then
			MessageBox.Show("Bitte geben Sie einen Anmeldenamen ein.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
			cLogOnName.Focus()
			Return False
		End If

		providerString = String.Empty
		' The extension is lower-cased before comparing, so "Data.MDB" selects Jet 4.0; only .mdb
		' and .accdb are accepted.
		Select Case IO.Path.GetExtension(cSourceDatabaseName.FileName).ToLowerInvariant()
			Case ".mdb" : providerString = "Microsoft.Jet.OLEDB.4.0"
			Case ".accdb" : providerString = "Microsoft.ACE.OLEDB.12.0"
			Case Else
				MessageBox.Show("Bitte wählen Sie eine Quelldatenbank mit der Endung .mdb oder .accdb.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
				cSourceDatabaseName.Focus()
				Return False
		End Select

		' Every value except the provider name goes through QuoteValue.
		sourceConnection = New System.Data.OleDb.OleDbConnection(
					String.Format(
						"Provider={5};Data Source={0};Jet OLEDB:System database={1};User ID={2};Password={3};Jet OLEDB:Database Password={4}",
						QuoteValue(cSourceDatabaseName.FileName), QuoteValue(cSystemDatabaseName.FileName), QuoteValue(cLogOnName.Text), QuoteValue(cLogOnPassword.Text), QuoteValue(cDatabasePassword.Text), providerString
					)
				)

		Return True

	End Function

	Private Shared Function QuoteValue(ByVal value As String) As String
		' Doubles embedded quotes and wraps the value in quotes; for example, pa"ss;x becomes
		' "pa""ss;x", so quotes and semicolons stay part of the value.
		Return """" & value.Replace("""", """""") & """"
	End Function

End Class
End Namespace
