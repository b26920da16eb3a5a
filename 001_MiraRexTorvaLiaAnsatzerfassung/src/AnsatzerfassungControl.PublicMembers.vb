' Public surface of the Ansatzerfassung control: it attaches a Store, answers the host's Reload
' and Save commands, and exposes change state and visibility switches. Assigning Store is the main
' entry point. It rebuilds the font-size and Bewirtschafter filter lists, binds the dataset, loads
' data if needed, and names the year columns from Startjahr before refreshing the grid. While this
' runs, filteringActivated is held False. Two small EventArgs classes carry a Haushaltsstelle key
' and a reconnect result.
Imports System.Globalization
Imports MiraRex.ApplicationCreator.WinForms
Imports MiraRex.WinForms.Controls

Partial Public Class AnsatzerfassungControl
	Inherits System.Windows.Forms.UserControl
	Implements MiraRex.ApplicationCreator.WinForms.IDataDocument

	Public Property Store() As Store
		Get
			Return myStore
		End Get
		Set(ByVal value As Store)
			' Assigning Nothing is ignored, so the previous store and its bindings stay in place.
			If value IsNot Nothing Then
				myStore = value
				' Stays False until the end of the setter, so code that checks it sees that setup
				' is still in progress while the combo boxes are cleared and refilled.
				filteringActivated = False
				CFontSize.Items.Clear()
				cFilterBewirtschafter.Items.Clear()
				cNegativeFilterBewirtschafter.Items.Clear()

				' One entry per size, such as "8 pt". RestoreFontSize runs only after the list is
				' complete, so it can select an existing entry.
				For fontSize As Integer = MinFontSize To MaxFontSize
					CFontSize.Items.Add(fontSize.ToString(CultureInfo.InvariantCulture) & " pt")
				Next
				RestoreFontSize()

				myStore.Data = BaseData
				' The handler is removed before it is added, so assigning a store again never
				' attaches it twice.
				RemoveHandler myStore.Data.AnsatzerfassungSelect.ColumnChanged, AddressOf ColumnChangedEventHandler
				AddHandler myStore.Data.AnsatzerfassungSelect.ColumnChanged, AddressOf ColumnChangedEventHandler
				' Loads only on first use, so assigning an already loaded store keeps its current
				' data.
				If Not myStore.WasDataLoaded Then
					myStore.Load()
				End If

				With cMainGrid.Columns
					' The headers are relative to Startjahr. A Startjahr of N gives Ansatz N to
					' N+3 and Ergebnis N and N+1.
					.Item("Ansatz0").HeaderText = "Ansatz " & myStore.Startjahr.ToString(CultureInfo.CurrentCulture)
					.Item("Ansatz1").HeaderText = "Ansatz " & (myStore.Startjahr + 1).ToString(CultureInfo.CurrentCulture)
					.Item("Ansatz2").HeaderText = "Ansatz " & (myStore.Startjahr + 2).ToString(CultureInfo.CurrentCulture)
					.Item("Ansatz3").HeaderText = "Ansatz " & (myStore.Startjahr + 3).ToString(CultureInfo.CurrentCulture)
					.Item("Ergebnis0").HeaderText = "Ergebnis " & myStore.Startjahr.ToString(CultureInfo.CurrentCulture)
					.Item("Ergebnis1").HeaderText = "Ergebnis " & (myStore.Startjahr + 1).ToString(CultureInfo.CurrentCulture)
				End With

				RefreshData()

				cRechtstraegerBezeichnung.Text = "Rechsträger " & myStore.RechtstraegerBezeichnung
				cAvailableSachbuchteil.Text = myStore.MusterSachbuchteil
				cAvailableGliederung.Text = myStore.MusterGliederung
				cAvailableObjekt.Text = myStore.MusterObjekt
				cAvailableGruppierung.Text = myStore.MusterGruppierung
				cAvailableUnterkonto.Text = myStore.MusterUnterkonto
				' A null or empty number is shown as "(alle)".
				If String.IsNullOrEmpty(myStore.OrganisatorischeEinheitEchtNummer) Then
					cAvailableOrganisatorischeEinheit.Text = "(alle)"
				Else
					cAvailableOrganisatorischeEinheit.Text = myStore.OrganisatorischeEinheitEchtNummer
				End If
				cAvailableKostenstelle.Text = myStore.MusterKostenstelle
				' Group and Kostentraeger are joined with no separator.
				cAvailableKostentraeger.Text = myStore.MusterKostentraegerGruppe & myStore.MusterKostentraeger

				Select Case myStore.ErgebnisAnzeige
					Case ErgebnisAnzeige.Ist
						cPlanvariantenBezeichnungen.Text = "Ist-Ergebnisse, "
					Case ErgebnisAnzeige.Soll
						cPlanvariantenBezeichnungen.Text = "Soll-Ergebnisse, "
				End Select

				' If both designations are equal, the name is shown once in the singular form.
				' Otherwise both are shown, separated by "/".
				If myStore.Planvariante01Bezeichnung = myStore.Planvariante23Bezeichnung Then
					cPlanvariantenBezeichnungen.Text &= "Planvariante " & myStore.Planvariante01Bezeichnung
				Else
					cPlanvariantenBezeichnungen.Text &= "Planvarianten " & myStore.Planvariante01Bezeichnung & "/" & myStore.Planvariante23Bezeichnung
				End If

				' The filters stay open when there is no specific Bewirtschafter or when other
				' Haushaltsstellen are shown read-only. The fixed entries come first, followed by
				' the distinct non-zero numbers in ascending order. For example, rows with 7, 3,
				' 7, 0 and null add 3 and 7.
				If myStore.Bewirtschafter.Equals(Guid.Empty) OrElse myStore.AndereHaushaltsstellenSchreibgeschuetztAnzeigen Then
					cFilterBewirtschafter.Items.Add("alle")
					cFilterBewirtschafter.Items.Add("leere")
					cNegativeFilterBewirtschafter.Items.Add("keinen")
					cNegativeFilterBewirtschafter.Items.Add("leere")

					' Used as a set: each number is both key and value, and the Contains check
					' prevents duplicate keys.
					Dim bewirtschafterNummern As New Hashtable()
					For Each row As AnsatzerfassungDataSet.AnsatzerfassungSelectRow In myStore.Data.AnsatzerfassungSelect.Rows
						If Not row.IsBewirtschafterNummerNull() AndAlso row.BewirtschafterNummer <> 0 AndAlso Not bewirtschafterNummern.Contains(row.BewirtschafterNummer) Then
							bewirtschafterNummern.Add(row.BewirtschafterNummer, row.BewirtschafterNummer)
						End If
					Next

					' With no numbers the upper bound is -1, which gives an empty array, so the
					' loop adds nothing.
					Dim sortedNummern(bewirtschafterNummern.Count - 1) As Integer
					bewirtschafterNummern.Keys.CopyTo(sortedNummern, 0)
					Array.Sort(sortedNummern)
					For Each nummer As Integer In sortedNummern
						cFilterBewirtschafter.Items.Add(nummer.ToString(CultureInfo.CurrentCulture))
						cNegativeFilterBewirtschafter.Items.Add(nummer.ToString(CultureInfo.CurrentCulture))
					Next

					' Index 0 selects "alle" and "keinen", so nothing is filtered out at first.
					cFilterBewirtschafter.SelectedIndex = 0
					cFilterBewirtschafter.Enabled = True
					cNegativeFilterBewirtschafter.SelectedIndex = 0
					cNegativeFilterBewirtschafter.Enabled = True
				ElseIf myStore.Data.AnsatzerfassungSelect.Rows.Count = 0 Then
					cFilterBewirtschafter.Enabled = False
					cNegativeFilterBewirtschafter.Enabled = False
				Else
					' In this case the filter is locked to the first row's Bewirtschafter number.
					cFilterBewirtschafter.Items.Add(DirectCast(myStore.Data.AnsatzerfassungSelect.Rows(0), AnsatzerfassungDataSet.AnsatzerfassungSelectRow).BewirtschafterNummer.ToString(CultureInfo.CurrentCulture))
					cFilterBewirtschafter.SelectedIndex = 0
					cFilterBewirtschafter.Enabled = False
					cNegativeFilterBewirtschafter.Items.Add("keinen")
					cNegativeFilterBewirtschafter.SelectedIndex = 0
					cNegativeFilterBewirtschafter.Enabled = False
				End If

				' Freshly bound data counts as saved, which makes CommandAvailable report Save as
				' unavailable.
				cRowMarker.State = RowMarker.RowMarkerState.Saved
				myStore.SubtotalView = MainView

				ErlaeuterungYear0Label.Text = "Erläuterungen " & myStore.Startjahr.ToString() & ":"
				ErlaeuterungYear1Label.Text = (myStore.Startjahr + 1).ToString() & ":"
				ErlaeuterungYear2Label.Text = (myStore.Startjahr + 2).ToString() & ":"
				ErlaeuterungYear3Label.Text = (myStore.Startjahr + 3).ToString() & ":"

				filteringActivated = True
			End If
		End Set
	End Property

	''' <summary>
	''' Reload is always offered and Save only when the row marker shows edits. Every other command
	''' is unavailable.
	''' </summary>
	Public ReadOnly Property CommandAvailable(ByVal command As IDataDocument.DataDocumentCommand) As Boolean Implements IDataDocument.CommandAvailable
		Get
			Select Case command
				Case IDataDocument.DataDocumentCommand.Reload
					Return True
				Case IDataDocument.DataDocumentCommand.Save
					Return CheckHasChangesNotSaved()
				Case Else
					Return False
			End Select
		End Get
	End Property

	Private Sub CShowErlaeuterungen_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CShowErlaeuterungen.CheckedChanged
		CErlaeuterungenPanel.Visible = CShowErlaeuterungen.Checked
	End Sub

	Private Sub CCopyErlaeuterungenCurrent_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CCopyErlaeuterungenCurrent.Click
		CopyLatestErlaeuterungenToFirstPlanYearForCurrentHaushaltsstelle()
	End Sub

	Private Sub CCopyErlaeuterungenAllVisible_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CCopyErlaeuterungenAllVisible.Click
		CopyLatestErlaeuterungenToFirstPlanYearForVisibleHaushaltsstellen()
	End Sub

	Public Function PerformCommand(ByVal command As IDataDocument.DataDocumentCommand, ByVal askUserFirst As Boolean) As Boolean Implements IDataDocument.PerformCommand
		Select Case command
			Case IDataDocument.DataDocumentCommand.Reload
				' The user is asked only when askUserFirst is set and there are unsaved edits. Any
				' answer other than Yes cancels the reload and returns False. Without a prompt,
				' the edits are discarded.
				If askUserFirst AndAlso CheckHasChangesNotSaved() AndAlso System.Windows.Forms.MessageBox.Show(Me, "Nicht gespeicherte Änderungen verwerfen und neu laden?", "Neu laden", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question) <> System.Windows.Forms.DialogResult.Yes Then
					Return False
				End If
				' The subtotal option is turned off before the data is reloaded and refreshed.
				cIncludeSubtotalRows.Checked = False
				myStore.Load()
				RefreshData()
				Return True
			Case IDataDocument.DataDocumentCommand.Save
				SaveData()
				Return True
			Case Else
				Return False
		End Select
	End Function

	''' <summary>
	''' Asks the dataset itself, whereas CheckHasChangesNotSaved relies on the row marker. Both call
	''' EndEdit first so that a cell still being edited is counted.
	''' </summary>
	Public ReadOnly Property HasChangesNotSavedInDatabase() As Boolean
		Get
			EndEdit()
			Return myStore.Data.HasChanges()
		End Get
	End Property

	Public Function CheckHasChangesNotSaved() As Boolean
		EndEdit()
		Return cRowMarker.State = RowMarker.RowMarkerState.Edited
	End Function

	Public ReadOnly Property CurrentHaushaltsstelleId() As Guid
		Get
			' Returns Guid.Empty when there is no store, no data, no rows, or no row visible
			' through the binding, for example when a filter hides every row.
			If myStore Is Nothing OrElse myStore.Data Is Nothing OrElse myStore.Data.AnsatzerfassungSelect.Rows.Count = 0 OrElse Me.BindingContext(MainView).Count = 0 Then
				Return Guid.Empty
			Else
				' Reads the key from the row at the binding's current position, which follows the
				' grid selection.
				Return DirectCast(DirectCast(Me.BindingContext(MainView).Current, DataRowView).Row("HaushaltsstelleID"), Guid)
			End If
		End Get
	End Property

	Public Property ReconnectToDatabaseVisible() As Boolean
		Get
			Return cReconnectToDatabase.Visible
		End Get
		Set(ByVal value As Boolean)
			' Showing the button restores the group box's default height. Hiding it shrinks the
			' box to the height of the filter group box.
			If value Then
				cTotalsStyle.Height = defaultGroupBoxHeight
				cReconnectToDatabase.Visible = True
			Else
				cReconnectToDatabase.Visible = False
				cTotalsStyle.Height = cFilterSelection.Height
			End If
		End Set
	End Property

	Public Property EditCommentsVisible() As Boolean
		Get
			Return cComments.Visible
		End Get
		Set(ByVal value As Boolean)
			cComments.Visible = value
		End Set
	End Property

	Public Property BrowseHaushaltsstelleVisible() As Boolean
		Get
			Return cBrowseHaushaltsstelle.Visible
		End Get
		Set(ByVal value As Boolean)
			cBrowseHaushaltsstelle.Visible = value
		End Set
	End Property

	Public Sub CheckComments(ByVal checkOutgoingComment As Boolean, ByVal checkIncomingComment As Boolean)
		' The comment editor opens only if a requested direction already has non-empty text.
		If (checkOutgoingComment AndAlso myStore.OutgoingComment.Length > 0) OrElse (checkIncomingComment AndAlso myStore.IncomingComment.Length > 0) Then
			EditComments()
		End If
	End Sub

	''' <summary>
	''' Has no body, so the host's reference-data reload does nothing in this control.
	''' </summary>
	Public Sub ReloadReferenceData() Implements IDataDocument.ReloadReferenceData
	End Sub

End Class

''' <summary>
''' Carries the primary key of the Haushaltsstelle to browse. The key is fixed at construction.
''' </summary>
Public Class BrowseHaushaltsstelleEventArgs
	Inherits EventArgs

	Private myPrimaryKey As Guid

	Public Sub New(ByVal primaryKey As Guid)
		myPrimaryKey = primaryKey
	End Sub

	Public ReadOnly Property PrimaryKey() As Guid
		Get
			Return myPrimaryKey
		End Get
	End Property
End Class

''' <summary>
''' Successful starts False and can be set, so an event handler can set it and the raiser can read
''' it afterwards.
''' </summary>
Public Class ReconnectToDatabaseEventArgs
	Inherits EventArgs

	Private mySuccessful As Boolean

	Public Sub New()
	End Sub

	Public Property Successful As Boolean
		Get
			Return mySuccessful
		End Get
		Set(value As Boolean)
			mySuccessful = value
		End Set
	End Property

End Class
