' Dialog that asks for a row limit from 1 to MaxMaxRows and exposes it as MaxRows. The CMaxRows
' Validating handler parses typed text into myMaxRows, and the MaxRows setter writes a checked
' value back into the box. OK closes the dialog only after validation passes.
Option Explicit On 
Option Strict On

Imports System.ComponentModel

Public Class FindMaxRowsDialog
	Inherits MiraRex.WinForms.StandardForms.VisualStyleForm

#Region "Initialization and Cleanup"
	Public Sub New()
		InitializeComponent()
		ScaleFormToScaleFactor()
	End Sub
#End Region

#Region "Max Rows Control"
	Private Sub CMaxRows_Validating(ByVal sender As Object, ByVal e As CancelEventArgs) _
		Handles CMaxRows.Validating
		' Surrounding spaces are dropped, so " 250 " stores 250. Blank, non-numeric, overflowing
		' or out-of-range text such as "0" cancels, which keeps focus on the box and shows the
		' error.
		Dim InputText As String = CMaxRows.Text.Trim()
		If InputText.Length = 0 Then
			e.Cancel = True
		Else
			Try
				Dim NewMaxRows As Integer = Integer.Parse(InputText)
				If NewMaxRows < 1 Or NewMaxRows > MaxMaxRows Then
					e.Cancel = True
				Else
					myMaxRows = NewMaxRows
				End If
			Catch Exc As FormatException
				e.Cancel = True
			Catch Exc As OverflowException
				e.Cancel = True
			End Try
		End If
		If e.Cancel Then
			System.Windows.Forms.MessageBox.Show(Me, _
				String.Format("Bitte geben Sie eine ganze Zahl zwischen 1 und {0} ein oder wählen Sie eine.", _
				MaxMaxRows), Text, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
		End If
	End Sub

	Private Const MaxMaxRows As Integer = 10000

	Private myMaxRows As Integer = 100

	Public Property MaxRows() As Integer
		Get
			Return myMaxRows
		End Get
		Set(ByVal Value As Integer)
			If Value < 1 Or Value > MaxMaxRows Then _
				Throw New ArgumentOutOfRangeException("MaxRows", _
					String.Format("MaxRows muss zwischen 1 und {0} liegen.", MaxMaxRows))
			myMaxRows = Value
			CMaxRows.Text = myMaxRows.ToString()
		End Set
	End Property
#End Region

	Private Sub COk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles COk.Click
		' Validate runs the Validating handler of the active control, so a bad entry still in the
		' box blocks DialogResult OK.
		If Validate() = True Then
			DialogResult = DialogResult.OK
		End If
	End Sub

End Class
