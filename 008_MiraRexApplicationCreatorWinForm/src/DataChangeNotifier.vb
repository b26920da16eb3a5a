''' <summary>
''' Tracks, for each table, the reference controls that show its data and makes them reload when
''' that table changes. Controls register through the public RegisterForChanges, which files them
''' under their own MasterTable. BroadcastTableChange first flushes ReferenceDataCache for the
''' table, then calls ReloadReferenceData on each control still alive for it. Controls are held
''' through weak references, so registering does not keep a control alive, and dead entries are
''' pruned on every registration and broadcast.
''' </summary>
Public Class DataChangeNotifier

	Private Class ReferenceControlCollection
		Inherits System.Collections.Generic.List(Of WeakReference)

		Public Sub New()
		End Sub

		Public Overloads Sub Add(ByVal ctrl As IReferenceControl)
			MyBase.Add(New WeakReference(ctrl))
		End Sub

		Default Public Shadows ReadOnly Property Item(ByVal index As Integer) As IReferenceControl
			Get
				Return CType(MyBase.Item(index).Target, IReferenceControl)
			End Get
		End Property

		''' <summary>
		''' Removes one dead entry per pass and then restarts the enumeration, because changing the
		''' list inside For Each breaks the enumerator; the loop ends after a full pass finds
		''' nothing dead.
		''' </summary>
		Public Sub Clean()
			Dim keepLooping As Boolean

			Do
				keepLooping = True
				For Each reference As WeakReference In Me
					If reference.IsAlive = False Then
						Remove(reference)
						keepLooping = False
						Exit For
					End If
				Next
			Loop Until keepLooping

		End Sub
	End Class

	Private tables As Generic.Dictionary(Of Table, ReferenceControlCollection)

	Public Sub New()
		tables = New Generic.Dictionary(Of Table, ReferenceControlCollection)
	End Sub

	Private Sub RegisterForChanges(ByVal referenceControl As IReferenceControl, ByVal table As Table)
		If referenceControl Is Nothing Then
			Throw New ArgumentNullException("referenceControl")
		End If
		If table Is Nothing Then
			Throw New ArgumentNullException("table")
		End If

		Dim collection As ReferenceControlCollection
		If tables.ContainsKey(table) Then
			collection = tables(table)
			collection.Clean()
		Else
			collection = New ReferenceControlCollection
			tables.Add(table, collection)
		End If
		collection.Add(referenceControl)

	End Sub

	Public Sub RegisterForChanges(ByVal referenceControl As IReferenceControl)
		RegisterForChanges(referenceControl, referenceControl.MasterTable)
	End Sub

	Public Sub BroadcastTableChange(ByVal table As Table)
		If table Is Nothing Then
			Throw New ArgumentNullException("table")
		End If

		ReferenceDataCache.Flush(table)
		If tables.ContainsKey(table) Then
			Dim collection As ReferenceControlCollection = tables(table)
			collection.Clean()

			For i As Integer = 0 To collection.Count - 1
				Dim rctrl As IReferenceControl = collection.Item(i)
				' A control can still be collected after Clean ran, so the indexer may return
				' Nothing and that entry is skipped.
				If rctrl IsNot Nothing Then
					rctrl.ReloadReferenceData()
				End If
			Next

		End If
	End Sub

End Class
