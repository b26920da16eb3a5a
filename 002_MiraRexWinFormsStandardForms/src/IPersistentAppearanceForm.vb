Option Explicit On
Option Strict On

''' <summary>
''' A form that can keep its size and position per user. Controls such as a persist button
''' toggle PersistAppearance and follow PersistAppearanceChanged.
''' </summary>
Public Interface IPersistentAppearanceForm
	Event PersistAppearanceChanged As EventHandler
	Sub OnPersistAppearanceChanged(ByVal e As EventArgs)
	Property PersistAppearance() As Boolean
	ReadOnly Property IsPersistedAppearanceAvailable() As Boolean
End Interface
