' Saves a form's window position, size and maximized state into user-scoped configuration when the
' form closes, and reapplies them when it loads. Restored bounds are clamped to the working area
' of the target screen, or to the MDI client area for child forms. The Load handler calls
' RestoreAppearance, which runs at most once per instance unless the force overload clears its
' guard flag. The Closed handler calls StoreAppearance. Both use the same PersistedAppearanceKey,
' and the serializable PersistedFormAppearance record is what the configuration store holds.
Option Explicit On
Option Strict On

Imports MiraRex.Configuration
Imports MiraRex.Utilities

Partial Public Class PersistentAppearanceForm : Inherits VisualStyleForm : Implements IPersistentAppearanceForm

	Public Sub New()
		InitializeComponent()
	End Sub

	Public Event PersistAppearanceChanged As EventHandler Implements IPersistentAppearanceForm.PersistAppearanceChanged

	Protected Sub OnPersistAppearanceChanged(ByVal e As EventArgs) Implements IPersistentAppearanceForm.OnPersistAppearanceChanged
		RaiseEvent PersistAppearanceChanged(Me, e)
	End Sub

	Protected Overridable ReadOnly Property PersistedAppearanceKey() As String
		Get
			' A Form's ToString includes its type name and current Text, so a caption that differs
			' between runs looks up a different entry unless a subclass overrides this key.
			Return Me.ToString() & " Appearance"
		End Get
	End Property

	Private myPersistAppearance As Boolean = True

	Public Property PersistAppearance() As Boolean Implements IPersistentAppearanceForm.PersistAppearance
		Get
			Return myPersistAppearance
		End Get
		Set(ByVal value As Boolean)
			' The event is raised only on an actual change; assigning the current value is silent.
			If Not value = myPersistAppearance Then
				myPersistAppearance = value
				OnPersistAppearanceChanged(EventArgs.Empty)
			End If
		End Set
	End Property

	Public ReadOnly Property IsPersistedAppearanceAvailable() As Boolean Implements IPersistentAppearanceForm.IsPersistedAppearanceAvailable
		Get
			Dim storedAppearance As PersistedFormAppearance = CType(ConfigurationManager.Item(PersistedAppearanceKey, OptionScope.User), PersistedFormAppearance)
			Return Not storedAppearance Is Nothing AndAlso storedAppearance.PersistAppearance
		End Get
	End Property

	Private isAlreadyRestored As Boolean
	Public Overridable Function RestoreAppearance() As Boolean
		' The flag is set before the attempt, so a skipped or failed restore is not retried by
		' later calls.
		If Not isAlreadyRestored Then
			isAlreadyRestored = True

			If PersistAppearance Then

				Try

					Dim storedAppearance As PersistedFormAppearance = CType(ConfigurationManager.Item(PersistedAppearanceKey, OptionScope.User), PersistedFormAppearance)
					If Not storedAppearance Is Nothing AndAlso storedAppearance.PersistAppearance Then
						Me.SuspendLayout()
						' Manual start position stops the form's default placement from replacing
						' the restored location.
						Me.StartPosition = Windows.Forms.FormStartPosition.Manual
						' A maximized record sets only WindowState, leaving the normal bounds as
						' designed.
						If storedAppearance.Maximized Then
							Me.WindowState = FormWindowState.Maximized
						Else
							Me.WindowState = FormWindowState.Normal
							TrimWindowToAvailableSpace(Me, storedAppearance.WindowLocation, storedAppearance.WindowSize)
						End If
						Me.ResumeLayout()
					End If
					' True means the lookup completed, even if no record existed or its flag was
					' off.
					Return True

				Catch ex As Exception
					Logging.Log(ex)
				End Try
			End If
		End If
		Return False
	End Function

	Public Shared Sub TrimWindowToAvailableSpace(ByVal form As Form)
		TrimWindowToAvailableSpace(form, form.Location, form.Size)
	End Sub

	Public Shared Sub TrimWindowToAvailableSpace(ByVal form As Form, ByVal desiredLocation As Point, ByVal desiredSize As Size)

		' Only normal-state windows are trimmed; maximized or minimized forms keep their bounds.
		If form.WindowState = FormWindowState.Normal Then
			Dim totalWidth, totalHeight As Integer
			If form.MdiParent Is Nothing Then
				' frame form?
				Dim targetScreen As Screen = Screen.FromPoint(desiredLocation)
				' With no screen found, the smallest right and bottom edges across all screens are
				' used, so the result fits on every screen.
				If targetScreen Is Nothing Then
					totalWidth = (From scr In Screen.AllScreens Select scr.WorkingArea.Right).Min()
					totalHeight = (From scr In Screen.AllScreens Select scr.WorkingArea.Bottom).Min()
				Else
					totalWidth = targetScreen.WorkingArea.Right
					totalHeight = targetScreen.WorkingArea.Bottom
				End If
			Else
				' MDI child form
				Dim client As MdiClient = (From contr In form.MdiParent.Controls.OfType(Of MdiClient)() Select contr).FirstOrDefault

				If client Is Nothing Then
					totalWidth = form.MdiParent.ClientSize.Width
					totalHeight = form.MdiParent.ClientSize.Height
				Else
					totalWidth = client.ClientSize.Width
					totalHeight = client.ClientSize.Height
				End If
			End If

			Dim x, y As Integer
			Dim width, height As Integer

			Limit(desiredLocation.X, desiredSize.Width, totalWidth, x, width)
			Limit(desiredLocation.Y, desiredSize.Height, totalHeight, y, height)

			form.Location = New Point(x, y)
			form.Size = New Size(width, height)
		End If
	End Sub

	''' <summary>
	''' For offset 900, length 400 and max 1024, the length fits, but 900 + 400 = 1300 exceeds 1024,
	''' so the offset becomes 624. A negative offset becomes 0, and a length over max is cut to max,
	''' giving offset 0.
	''' </summary>
	Private Shared Sub Limit(ByVal offset As Integer, ByVal length As Integer, ByVal max As Integer, ByRef trimmedOffset As Integer, ByRef trimmedLength As Integer)
		If offset < 0 Then
			trimmedOffset = 0
		Else
			trimmedOffset = offset
		End If

		If length > max Then
			trimmedLength = max
		Else
			trimmedLength = length
		End If

		If trimmedOffset + trimmedLength > max Then
			trimmedOffset = max - trimmedLength
		End If
	End Sub

	Public Overridable Function RestoreAppearance(ByVal force As Boolean) As Boolean
		If force Then
			isAlreadyRestored = False
		End If
		Return RestoreAppearance()
	End Function

	Public Overridable Sub StoreAppearance()
		' Minimized windows are not stored, so the previous record survives.
		If Not Me.WindowState = FormWindowState.Minimized Then
			Dim newAppearance As PersistedFormAppearance = New PersistedFormAppearance()

			newAppearance.PersistAppearance = Me.PersistAppearance

			' With persistence off, a record carrying only the false flag is still written. This
			' makes IsPersistedAppearanceAvailable false, and later restores skip it.
			If Me.PersistAppearance Then

				newAppearance.WindowLocation = Me.Location
				newAppearance.WindowSize = Me.Size
				newAppearance.Maximized = (Me.WindowState = FormWindowState.Maximized)
			End If

			Try
				ConfigurationManager.Item(PersistedAppearanceKey, OptionScope.User) = newAppearance
			Catch ex As Exception
				Logging.Log(ex)
			End Try
		End If
	End Sub

	Private Sub PersistentAppearanceForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
		RestoreAppearance()
	End Sub

	Private Sub PersistentAppearanceForm_Closed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Closed
		StoreAppearance()
	End Sub
End Class

''' <summary>
''' The record's fields default to False and to an empty point and size when not assigned.
''' </summary>
<Serializable()> _
Public Class PersistedFormAppearance
	<System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1051:DoNotDeclareVisibleInstanceFields")> _
	Public PersistAppearance As Boolean
	<System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1051:DoNotDeclareVisibleInstanceFields")> _
	Public WindowLocation As Point
	<System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1051:DoNotDeclareVisibleInstanceFields")> _
	Public WindowSize As Size
	<System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1051:DoNotDeclareVisibleInstanceFields")> _
	Public Maximized As Boolean
End Class
