' A wizard step base class that keeps a collection of extra field/value pairs beside its typed
' data and checks those pairs when the step is committed. It also lets code ask the user interface
' to enable, focus or select text in those fields by raising events. Value changes in the
' collection are passed on as AdditionalFieldValueChanged through a handler that both constructors
' attach and Dispose removes. All lookups, by Field object or by name, go through the collection's
' indexers, so the typed, nullable, DBNull and Boolean helpers read the same pair. The UI methods
' only raise events, so a listener has to apply them to controls.
Namespace Wizards
		Public MustInherit Class DataWizardStepWithAdditionalFieldsBase(Of tdata)
			Inherits DataWizardStepBase(Of tdata)
			Implements IUserInterfaceEnableFieldsConnector, IDisposable

#Region "Events and event raiser"

			''' <summary>
			''' Raised with the collection's own event arguments each time a pair's value changes,
			''' relayed by AdditionalFieldValueChangedEventHandler.
			''' </summary>
			Public Event AdditionalFieldValueChanged As EventHandler(Of FieldValuePairCollection.PairValueChangedEventArgs)

			Protected Sub OnAdditionalFieldValueChanged(ByVal e As FieldValuePairCollection.PairValueChangedEventArgs)
				RaiseEvent AdditionalFieldValueChanged(Me, e)
			End Sub

			Public Event EnableFields As EventHandler(Of IUserInterfaceEnableFieldsConnector.EnableFieldsEventArgs) Implements IUserInterfaceEnableFieldsConnector.EnableFields

			Protected Sub OnEnableFields(e As IUserInterfaceEnableFieldsConnector.EnableFieldsEventArgs) Implements IUserInterfaceEnableFieldsConnector.OnEnableFields
				If e Is Nothing Then Throw New ArgumentNullException("e")
				RaiseEvent EnableFields(Me, e)
			End Sub

			Public Event SetFieldFocus As EventHandler(Of IUserInterfaceEnableFieldsConnector.SetFieldFocusEventArgs) Implements IUserInterfaceEnableFieldsConnector.SetFieldFocus

			Protected Sub OnSetFieldFocus(e As IUserInterfaceEnableFieldsConnector.SetFieldFocusEventArgs) Implements IUserInterfaceEnableFieldsConnector.OnSetFieldFocus
				If e Is Nothing Then Throw New ArgumentNullException("e")
				RaiseEvent SetFieldFocus(Me, e)
			End Sub

			Public Event SelectFieldText As EventHandler(Of IUserInterfaceEnableFieldsConnector.SelectFieldTextEventArgs) Implements IUserInterfaceEnableFieldsConnector.SelectFieldText

			Protected Sub OnSelectFieldText(e As IUserInterfaceEnableFieldsConnector.SelectFieldTextEventArgs) Implements IUserInterfaceEnableFieldsConnector.OnSelectFieldText
				If e Is Nothing Then Throw New ArgumentNullException("e")
				RaiseEvent SelectFieldText(Me, e)
			End Sub

#End Region

#Region "Constructor"

			''' <summary>
			''' Both constructors call this, so the subscription exists whichever one builds the
			''' step. Dispose removes the same handler.
			''' </summary>
			Private Sub AddEventHandler()
				AddHandler AdditionalFieldData.PairValueChanged, AddressOf AdditionalFieldValueChangedEventHandler
			End Sub

			''' <summary>
			''' Re-raises the event with the step as sender instead of the collection.
			''' </summary>
			Private Sub AdditionalFieldValueChangedEventHandler(ByVal sender As Object, ByVal e As FieldValuePairCollection.PairValueChangedEventArgs)
				OnAdditionalFieldValueChanged(e)
			End Sub

			Protected Sub New(ByVal name As String)
				MyBase.New(name)
				AddEventHandler()
			End Sub

			Protected Sub New(ByVal name As String, ByVal data As tdata)
				MyBase.New(name, data)
				AddEventHandler()
			End Sub

#End Region

#Region "Properties, indexers, and other public members"

			Public ReadOnly Property AdditionalFieldData() As FieldValuePairCollection
				Get
					Return mAdditionalFieldData
				End Get
			End Property

			''' <summary>
			''' The field initializer runs after MyBase.New and before the rest of the constructor
			''' body, so the collection already exists when AddEventHandler subscribes to it.
			''' </summary>
			Private mAdditionalFieldData As New FieldValuePairCollection

			''' <summary>
			''' Base validation runs first. If it returns False, that False is returned unchanged.
			''' Otherwise the pairs are checked in collection order, and the first field with an
			''' error message is shown and makes the commit return False. Any later errors surface
			''' only after that one is corrected.
			''' </summary>
			Public Overrides Function CommitStep() As Boolean
				Dim b = MyBase.CommitStep()
				If b Then
					For Each pair In AdditionalFieldData
						Dim msg = pair.Field.GetValueErrorMessage(pair.Value)
						' An empty message means the field accepts the value.
						If msg.Length > 0 Then
							DisplayErrorMessage(pair.Field, msg)
							Return False
						End If
					Next

					Return True
				End If

				Return b
			End Function

			''' <summary>
			''' Default property, so step(field) and step("name") read or write the pair's value
			''' directly. The DBNull and Boolean checks below read through these indexers.
			''' </summary>
			Default Public Property AdditionalFieldValue(ByVal [field] As Field) As Object
				Get
					Return AdditionalFieldData([field]).Value
				End Get
				Set(ByVal value As Object)
					AdditionalFieldData([field]).Value = value
				End Set
			End Property

			Default Public Property AdditionalFieldValue(ByVal fieldName As String) As Object
				Get
					Return AdditionalFieldData(fieldName).Value
				End Get
				Set(ByVal value As Object)
					AdditionalFieldData(fieldName).Value = value
				End Set
			End Property

			Public Function AdditionalFieldValueTyped(Of T)(ByVal [field] As Field, ByVal nullValue As T) As T
				Return AdditionalFieldData([field]).ValueTyped(nullValue)
			End Function

			Public Function AdditionalFieldValueTyped(Of T)(ByVal fieldName As String, ByVal nullValue As T) As T
				Return AdditionalFieldData(fieldName).ValueTyped(nullValue)
			End Function

			Public Function AdditionalFieldValueNullable(Of T As Structure)(ByVal [field] As Field) As Nullable(Of T)
				Return AdditionalFieldData([field]).ValueNullable(Of T)()
			End Function

			Public Function AdditionalFieldValueNullable(Of T As Structure)(ByVal fieldName As String) As Nullable(Of T)
				Return AdditionalFieldData(fieldName).ValueNullable(Of T)()
			End Function

			''' <summary>
			''' True only when the stored value is DBNull.Value. Nothing gives False, because
			''' Convert.IsDBNull matches only DBNull.
			''' </summary>
			Public ReadOnly Property IsAdditionalFieldDBNull(ByVal [field] As Field) As Boolean
				Get
					Return Convert.IsDBNull(Me([field]))
				End Get
			End Property

			Public ReadOnly Property IsAdditionalFieldDBNull(ByVal fieldName As String) As Boolean
				Get
					Return Convert.IsDBNull(Me(fieldName))
				End Get
			End Property

			Public ReadOnly Property IsAdditionalFieldTrue(ByVal [field] As FieldTypes.BooleanField) As Boolean
				Get
					' True.Equals avoids a cast, so a stored False, Nothing, DBNull or the string
					' "True" all give False instead of throwing.
					Return True.Equals(Me([field]))
				End Get
			End Property

			''' <summary>
			''' Unlike the Field overload, this overload checks the pair's field type at run time
			''' and throws for a field that is not a BooleanField.
			''' </summary>
			Public ReadOnly Property IsAdditionalFieldTrue(ByVal fieldName As String) As Boolean
				Get
					Dim v = AdditionalFieldData(fieldName)
					If TypeOf v.Field Is FieldTypes.BooleanField Then
						Return True.Equals(v.Value)
					Else
						Throw New ArgumentException("The field '" & fieldName & "' is no BooleanField.")
					End If
				End Get
			End Property

			Public ReadOnly Property AdditionalFieldExistsAndIsTrue(ByVal fieldName As String) As Boolean
				Get
					' Contains guards the lookup, so an unknown name gives False. A known
					' non-Boolean field still throws through IsAdditionalFieldTrue.
					Return AdditionalFieldData.Contains(fieldName) AndAlso IsAdditionalFieldTrue(fieldName)
				End Get
			End Property

			Public ReadOnly Property AdditionalFieldExistsAndIsTrue(ByVal [field] As FieldTypes.BooleanField) As Boolean
				Get
					' Only a null field is answered here. Otherwise the result comes from
					' IsAdditionalFieldTrue.
					Return [field] IsNot Nothing AndAlso IsAdditionalFieldTrue(field)
				End Get
			End Property

			Public Sub UIEnableAdditionalField(ByVal [field] As Field, ByVal enable As Boolean)
				If [field] Is Nothing Then Throw New ArgumentNullException("field")
				' Membership is tested by reference identity over the pairs, so a different Field
				' instance that describes the same field is rejected.
				If Not (From pair In AdditionalFieldData Where pair.Field Is [field]).Any() Then Throw New ArgumentException("field must denote a field in AdditionalFieldData.")

				OnEnableFields(New IUserInterfaceEnableFieldsConnector.EnableFieldsEventArgs([field], enable))
			End Sub

			Public Sub UIEnableAdditionalField(ByVal fieldName As String, ByVal enable As Boolean)
				If String.IsNullOrEmpty(fieldName) Then Throw New ArgumentNullException("fieldName")

				' The name is resolved to its Field through the collection indexer, and the Field
				' overload then repeats the membership check.
				UIEnableAdditionalField(AdditionalFieldData(fieldName).Field, enable)
			End Sub

			Public Sub UISetAdditionalFieldFocus(ByVal [field] As Field)
				If [field] Is Nothing Then Throw New ArgumentNullException("field")
				' Membership here uses the collection's Contains rather than the reference scan
				' used for enabling.
				If Not AdditionalFieldData.Contains([field]) Then Throw New ArgumentException("field must denote a field in AdditionalFieldData.")

				OnSetFieldFocus(New IUserInterfaceEnableFieldsConnector.SetFieldFocusEventArgs([field]))
			End Sub

			Public Sub UISetAdditionalFieldFocus(ByVal fieldName As String)
				If String.IsNullOrEmpty(fieldName) Then Throw New ArgumentNullException("Field")

				OnSetFieldFocus(New IUserInterfaceEnableFieldsConnector.SetFieldFocusEventArgs(AdditionalFieldData(fieldName).Field))
			End Sub

			Public Sub UISelectAdditionalFieldText(ByVal [field] As Field, ByVal start As Integer, ByVal length As Integer)
				If [field] Is Nothing Then Throw New ArgumentNullException("field")
				' Only negative values are rejected. Whether start and length fit the field's text
				' is left to the handler of SelectFieldText.
				If start < 0 Then Throw New ArgumentOutOfRangeException("start")
				If length < 0 Then Throw New ArgumentOutOfRangeException("length")

				OnSelectFieldText(New IUserInterfaceEnableFieldsConnector.SelectFieldTextEventArgs([field], start, length))
			End Sub

			Public Sub UISelectAdditionalFieldText(ByVal fieldName As String, ByVal start As Integer, ByVal length As Integer)
				If String.IsNullOrEmpty(fieldName) Then Throw New ArgumentNullException("fieldName")

				' The name is resolved to its Field first, then the argument checks of the Field
				' overload apply.
				UISelectAdditionalFieldText(AdditionalFieldData(fieldName).Field, start, length)
			End Sub

#End Region

#Region "IDisposable Implementation"

			Private disposedValue As Boolean ' To detect redundant calls

			' IDisposable
			Protected Overridable Sub Dispose(ByVal disposing As Boolean)
				' With disposing True, the handler is detached before the collection is disposed,
				' so no change event reaches this step afterwards. The flag is set even when
				' disposing is False, so a later Dispose(True) does nothing.
				If Not Me.disposedValue Then
					If disposing Then
						If AdditionalFieldData IsNot Nothing Then
							RemoveHandler AdditionalFieldData.PairValueChanged, AddressOf AdditionalFieldValueChangedEventHandler
							AdditionalFieldData.Dispose()
						End If
					End If
				End If
				Me.disposedValue = True
			End Sub

			Public Sub Dispose() Implements IDisposable.Dispose
				' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
				Dispose(True)
			End Sub

#End Region

		End Class
End Namespace
