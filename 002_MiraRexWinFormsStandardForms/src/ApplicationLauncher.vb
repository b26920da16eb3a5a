Option Explicit On
Option Strict On

Imports MiraRex.Utilities

''' <summary>
''' The standard set-up of a Windows Forms application, called at the start of Main before the
''' first form is created.
''' </summary>
Public NotInheritable Class ApplicationLauncher

	Private Sub New()
	End Sub

	''' <summary>
	''' Turns on visual styles and GDI+ independent text rendering, and logs and reports every
	''' exception that no code catches.
	''' </summary>
	Public Shared Sub SetupStandardApplication()
		Application.EnableVisualStyles()
		Application.SetCompatibleTextRenderingDefault(False)
		Application.SetUnhandledExceptionMode(UnhandledExceptionMode.CatchException)
		AddHandler Application.ThreadException, AddressOf Application_ThreadException
		AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf CurrentDomain_UnhandledException
	End Sub

	Private Shared Sub Application_ThreadException(ByVal sender As Object, ByVal e As Threading.ThreadExceptionEventArgs)
		ReportException(e.Exception)
	End Sub

	Private Shared Sub CurrentDomain_UnhandledException(ByVal sender As Object, ByVal e As UnhandledExceptionEventArgs)
		ReportException(TryCast(e.ExceptionObject, Exception))
	End Sub

	Private Shared Sub ReportException(ByVal ex As Exception)
		If ex Is Nothing Then Return
		Logging.Log(ex)
		MessageBox.Show("Es ist ein unerwarteter Fehler aufgetreten (" & ex.Message & ").", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
	End Sub
End Class
