Imports System.ComponentModel
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.Configuration
Imports MiraRex.Utilities

Namespace Wizards

''' <summary>
''' Represents a wizard step in the ApplicationCreator application (the application
''' to design other applications).
''' </summary>
Public Class FieldValuePairWizardStep
    Inherits DataWizardStepBase(Of FieldValuePairCollection)
    Implements ITextDocumenter
    Implements IUserInterfaceEnableFieldsConnector
    Implements IDisposable

    ' The following field is a Collection that stores information on whether 
    ' the value of a certain field should be persisted in the application 
    ' configuration file after CompleteCommit, and if yes, where it should be
    ' stored.
    Private myFieldPersistence As Generic.Dictionary(Of Field, OptionScope?) = New Generic.Dictionary(Of Field, OptionScope?)
    Private myFieldPersistenceKeySuffix As Generic.Dictionary(Of Field, String) = New Generic.Dictionary(Of Field, String)
    ''' <summary>
    ''' Shared by all instances so that settings are read and written by one step at a time.
    ''' </summary>
    Private Shared myPersistFieldValuesLockObject As Object = New Object

    ''' <summary>
    ''' Raised when the value of some FieldValuePair was changed.
    ''' </summary>
    ''' <param name="e">Information about whic pair was changed.</param>
    ''' <remarks></remarks>
    Protected Sub OnPairValueChanged(ByVal e As FieldValuePairCollection.PairValueChangedEventArgs)
        RaiseEvent PairValueChanged(Me, e)
    End Sub

    ''' <summary>
    ''' The backing store for the PairValueChanged Event.
    ''' </summary>
    ''' <remarks></remarks>
    Public Event PairValueChanged As EventHandler(Of FieldValuePairCollection.PairValueChangedEventArgs)


    ''' <summary>
    ''' Raised if user interface controls assigned to the fields of this step
    ''' should be enabled or disable.
    ''' </summary>
    ''' <param name="e">Information about which field should be enabled 
    ''' or disabled.</param>
    ''' <remarks></remarks>
    Protected Sub OnEnableFields(ByVal e As IUserInterfaceEnableFieldsConnector.EnableFieldsEventArgs) Implements IUserInterfaceEnableFieldsConnector.OnEnableFields
        If e Is Nothing Then Throw New ArgumentNullException("e")
        RaiseEvent EnableFields(Me, e)
    End Sub

    ''' <summary>
    ''' The backing store for the EnableFields Event.
    ''' </summary>
    ''' <remarks></remarks>
    Public Event EnableFields As EventHandler(Of IUserInterfaceEnableFieldsConnector.EnableFieldsEventArgs) Implements IUserInterfaceEnableFieldsConnector.EnableFields

    ''' <summary>
    ''' Raised if user interface controls assigned to the fields of this step
    ''' should get the keyboard focus.
    ''' </summary>
    ''' <param name="e">Information about which field should get the keyboard 
    ''' focus.</param>
    ''' <remarks></remarks>
    Protected Sub OnSetFieldFocus(ByVal e As IUserInterfaceEnableFieldsConnector.SetFieldFocusEventArgs) Implements IUserInterfaceEnableFieldsConnector.OnSetFieldFocus
        If e Is Nothing Then Throw New ArgumentNullException("e")
        RaiseEvent SetFieldFocus(Me, e)
    End Sub

    ''' <summary>
    ''' The backing store for the SetFieldFocus Event.
    ''' </summary>
    ''' <remarks></remarks>
    Public Event SetFieldFocus As EventHandler(Of IUserInterfaceEnableFieldsConnector.SetFieldFocusEventArgs) Implements IUserInterfaceEnableFieldsConnector.SetFieldFocus

    ''' <summary>
    ''' Raised if a substring in a field in a user interface should be
    ''' selected.
    ''' </summary>
    ''' <param name="e">Information about which field and which part of it
    ''' should be selected.</param>
    ''' <remarks></remarks>
    Protected Sub OnSelectFieldText(ByVal e As IUserInterfaceEnableFieldsConnector.SelectFieldTextEventArgs) Implements IUserInterfaceEnableFieldsConnector.OnSelectFieldText
        If e Is Nothing Then Throw New ArgumentNullException("e")
        RaiseEvent SelectFieldText(Me, e)
    End Sub

    ''' <summary>
    ''' The backing store for the SelectFieldText Event.
    ''' </summary>
    ''' <remarks></remarks>
    Public Event SelectFieldText As EventHandler(Of IUserInterfaceEnableFieldsConnector.SelectFieldTextEventArgs) Implements IUserInterfaceEnableFieldsConnector.SelectFieldText

    ''' <summary>
    ''' Adds an event handler to the Data field (which is at this moment 
    ''' unconditionally a FieldValuePairCollection).
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub AddEventHandler()
        AddHandler MyBase.Data.PairValueChanged, AddressOf PairValueChangedEventHandler
    End Sub
    ''' <summary>
    ''' EventHandler for the PairValueChanged event.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub PairValueChangedEventHandler(ByVal sender As Object, ByVal e As FieldValuePairCollection.PairValueChangedEventArgs)
        ' Subscribers see the step, not the collection, as sender.
        OnPairValueChanged(e)
    End Sub

    ''' <summary>
    ''' Creates a new instance (with Data set to a fresh FieldValuePairCollection).
    ''' </summary>
    ''' <param name="name"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal name As String)
        MyBase.New(name)
        ' The base setter is used because the overriding Data setter always throws. The handler is
        ' attached only after Data is assigned.
        MyBase.Data = New FieldValuePairCollection
        Me.AddEventHandler()
    End Sub

    ''' <summary>
    ''' Creates a new instance. Data will be set to a new fresh 
    ''' FieldValuePairCollection that contains a pair for every
    ''' field. The values of the pairs will be set to the default
    ''' values of the fields.
    ''' </summary>
    ''' <param name="name"></param>
    ''' <param name="fields"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal name As String, ByVal ParamArray fields() As Field)
        MyBase.New(name)
        MyBase.Data = New FieldValuePairCollection
        Me.AddEventHandler()
        For Each fieldItem As Field In fields
            ' A Nothing element throws after the earlier fields have already been added. Calling
            ' with no fields gives a step with an empty Data.
            If fieldItem Is Nothing Then Throw New ArgumentException("fields must not contain nulls.")
            ' Each pair starts with the field's NullOrDefaultValue. LoadPersistedFieldValues may
            ' later replace it.
            MyBase.Data.Add(New FieldValuePair(fieldItem, fieldItem.NullOrDefaultValue))
        Next

    End Sub

    ''' <summary>
    ''' Creates a new instance.
    ''' </summary>
    ''' <param name="name"></param>
    ''' <param name="value"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal name As String, ByVal value As FieldValuePairCollection)
        ' The given collection is used as is. The handler is attached to it, and Dispose disposes
        ' it, so the step owns the collection afterwards.
        MyBase.New(name, value)
        Me.AddEventHandler()
    End Sub

	''' <summary>
	''' Gets or sets the FieldValuePairCollection that contains the data
    ''' shown in this step.
	''' </summary>
	''' <value></value>
	''' <remarks></remarks>
    <CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA2227:CollectionPropertiesShouldBeReadOnly")> _
    Public Overrides Property Data() As FieldValuePairCollection
         Get
			Return MyBase.Data
		End Get
        Set(ByVal value As FieldValuePairCollection)
            ' Data must stay the collection the constructor attached PairValueChangedEventHandler
            ' to. Replacing it would leave the handler on the old collection, so the setter always
            ' throws.
            Throw New InvalidOperationException("Setting the Data property is not allowed.")
        End Set
    End Property

    ''' <summary>
    ''' Returns a value that uniquely identifies the persistence setting (or
    ''' the lack persistence setting) for the given field. The key is limited
    ''' to 255 characters.
    ''' </summary>
    ''' <param name="field"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overridable Function GetPersistenceKey(ByVal field As Field) As String
        If field Is Nothing Then Throw New ArgumentNullException("field")
        With New StringBuilder
            .Append("FieldValuePairPersistence ")
            ' The current arbitrary restrictions become part of the key, so values saved under one
            ' set of restrictions are not loaded under another. They are appended in collection
            ' order, so a different order gives a different key.
            For Each restriction As ArbitraryRestriction In DefaultObjects.ApplicationDescription.Database.ArbitraryRestrictions
                .Append(" "c)
                .Append(restriction.Name)
                .Append(" "c)
                .Append(restriction.Value.ToString)
            Next restriction
            .Append(Me.Parent.Title) ' Wizard definitions referring to a given table should have different titles.
            .Append(" Step ")
            .Append(Me.Name)
            .Append(" Field ")
            .Append(field.Name)
            .Append(" Type ")
            .Append(field.VbTypeName)
            ' A suffix lets the same field of the same step keep several independent saved values.
            ' An empty suffix adds nothing, so the key is then the same as with no suffix at all.
            If Me.myFieldPersistenceKeySuffix.ContainsKey(field) Then
                Dim suffix As String = Me.myFieldPersistenceKeySuffix(field)
                If suffix.Length > 0 Then
                    .Append(" "c)
                    .Append(suffix)
                End If
            End If
            Dim result As String = .ToString
            ' Keep the last 255 characters rather than the first, so the field name, type and
            ' suffix at the end of the key survive. The prefix and restrictions at the start are
            ' dropped first. A 300-character key loses its first 45 characters.
            If result.Length > 255 Then
                result = result.Substring(result.Length - 255)
            End If
            Return result
        End With
    End Function

    Public Sub LoadPersistedFieldValues()
        ' The lock is Shared, so loading and saving from all instances of this class are
        ' serialized against each other on the configuration store.
        SyncLock FieldValuePairWizardStep.myPersistFieldValuesLockObject
            For Each pair As FieldValuePair In Me.Data
                Try
                    Dim scope As OptionScope? = Me.FieldPersistence(pair.Field)
                    If scope.HasValue Then
                        ' A missing setting yields DBNull.Value. Every loaded value is checked
                        ' with GetValueErrorMessage, and a rejected value leaves the pair's
                        ' current value unchanged.
                        Dim o As Object = ConfigurationManager.Item(Me.GetPersistenceKey(pair.Field), scope.Value, DBNull.Value)
                        If pair.Field.GetValueErrorMessage(o).Length = 0 Then
                            pair.Value = o
                        End If
                    End If
                Catch ex As Exception
                    Logging.Log(ex)
                End Try
            Next pair
        End SyncLock
    End Sub

    Public Sub PersistFieldValues()
        SyncLock FieldValuePairWizardStep.myPersistFieldValuesLockObject
            For Each pair As FieldValuePair In Me.Data
                Dim Scope As OptionScope? = Me.FieldPersistence(pair.Field)
                If Scope.HasValue Then
                    ' There is no Try here. A failure writing one setting propagates and leaves
                    ' the remaining pairs unsaved. The value is stored as it is, DBNull.Value
                    ' included.
                    ConfigurationManager.Item(Me.GetPersistenceKey(pair.Field), Scope.Value) = pair.Value
                End If
            Next pair
        End SyncLock
    End Sub


    ''' <summary>
    ''' Loading runs after base initialization and replaces the constructor defaults with saved
    ''' values. FieldPersistence is read during loading, so it must be set before this call, or
    ''' nothing is loaded.
    ''' </summary>
    Public Overrides Sub CompleteInitialization()
        MyBase.CompleteInitialization()
        Me.LoadPersistedFieldValues()
    End Sub


    ''' <summary>
    ''' The default implementation checks all fields if they contain proper
    ''' values (it calls Field:GeValueErrorMessage for every field). An 
    ''' inheriting class shoube call <c>MyBase.CommitStep()</c> and not
    ''' overwrite any error messages shown to the user by this base method
    ''' call.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function CommitStep() As Boolean

        ' Fields are checked only after the base check succeeds. Checking stops at the first
        ' invalid value in Data order, so only one message is shown at a time.
        If MyBase.CommitStep Then
            For Each pair As FieldValuePair In Me.Data
                Dim ErrorMessage As String = pair.Field.GetValueErrorMessage(pair.Value)
                If ErrorMessage.Length > 0 Then
                    Me.DisplayErrorMessage(pair.Field, ErrorMessage)
                    Return False
                End If
            Next pair
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Settings are written here, not in CommitStep, so the checks in CommitStep never write
    ''' anything themselves.
    ''' </summary>
    Public Overrides Sub CompleteCommit()
        MyBase.CompleteCommit()
        Me.PersistFieldValues()
    End Sub

    ''' <summary>
    ''' Gets or sets the value of a field stored in the Data Collection for
    ''' the given field.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Default Public Property FieldValue(ByVal field As Field) As Object
        Get
            Return Me.Data(field).Value
        End Get
        Set(ByVal value As Object)
            Me.Data(field).Value = value
        End Set
    End Property

    ''' <summary>
    ''' Gets ot sets the value of a field stored in the Data Collection for
    ''' the given field name.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Default Public Property FieldValue(ByVal fieldName As String) As Object
        Get
            Return Me.Data(fieldName).Value
        End Get
        Set(ByVal value As Object)
            Me.Data(fieldName).Value = value
        End Set
    End Property

    ''' <summary>
    ''' Returns either the value of a field stored in the Data Collection as
    ''' the given type if that value is not DBNull.Value, or if that value is
    ''' DBNull.Value, returns the value passed with nullValue.
    ''' This method never returns DBNull.Value.
    ''' </summary>
    ''' <remarks></remarks>
    Public Function FieldValueTyped(Of T)(ByVal field As Field, ByVal nullValue As T) As T
        Return Me.Data(field).ValueTyped(nullValue)
    End Function
    ''' <summary>
    ''' Returns either the value of a field stored in the Data Collection as
    ''' the given type if that value is not DBNull.Value, or if that value is
    ''' DBNull.Value, returns the value passed with nullValue.
    ''' This method never returns DBNull.Value.
    ''' </summary>
    ''' <remarks></remarks>
    Public Function FieldValueTyped(Of T)(ByVal fieldName As String, ByVal nullValue As T) As T
        Return Me.Data(fieldName).ValueTyped(nullValue)
    End Function
    ''' <summary>
    ''' Returns either the value of a field stored in the Data Collection as
    ''' a Nullable(Of T) where T is a structure type.
    ''' </summary>
    ''' <remarks></remarks>
    Public Function FieldValueNullable(Of T As Structure)(ByVal field As Field) As T?
        Return Me.Data(field).ValueNullable(Of T)()
    End Function
    ''' <summary>
    ''' Returns either the value of a field stored in the Data Collection as
    ''' a Nullable(Of T) where T is a structure type.
    ''' </summary>
    ''' <remarks></remarks>
    Public Function FieldValueNullable(Of T As Structure)(ByVal fieldName As String) As T?
        Return Me.Data(fieldName).ValueNullable(Of T)()
    End Function
    ''' <summary>
    ''' Returns True iff the value of the indicated field is DBNull.Value.
    ''' </summary>
    ''' <param name="field"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Public Property IsDBNull(ByVal field As Field) As Boolean
        Get
            ' Me(field) goes through the default FieldValue property.
            Return Convert.IsDBNull(Me(field))
        End Get
    End Property

    ReadOnly Public Property IsDBNull(ByVal fieldName As String) As Boolean
        Get
            Return Convert.IsDBNull(Me(fieldName))
        End Get
    End Property

    ReadOnly Public Property IsTrue(ByVal field As BooleanField) As Boolean
        Get
            ' Only a boxed Boolean True matches. DBNull.Value, Nothing and other types give False.
            Return True.Equals(Me(field))
        End Get
    End Property

    ReadOnly Public Property IsTrue(ByVal fieldName As String) As Boolean
        Get
            Dim pair As FieldValuePair = Me.Data(fieldName)
            If TypeOf pair.Field Is BooleanField Then
                Return True.Equals(pair.Value)
            Else
                Throw New ArgumentException("The field '" & fieldName & "' is no BooleanField.")
            End If
        End Get
    End Property

    ReadOnly Public Property ExistsAndIsTrue(ByVal fieldName As String) As Boolean
        Get
            ' AndAlso skips IsTrue for a missing name, which would otherwise throw.
            Return Me.Data.Contains(fieldName) AndAlso Me.IsTrue(fieldName)
        End Get
    End Property

    ReadOnly Public Property ExistsAndIsTrue(ByVal field As BooleanField) As Boolean
        Get
            ' Only Nothing is tested here. Whether the field is in Data is left to the indexer.
            Return field IsNot Nothing AndAlso Me.IsTrue(field)
        End Get
    End Property

    Public Sub Document(ByVal transaction As System.Data.IDbTransaction, ByVal writer As System.IO.TextWriter) _
        Implements ApplicationCreator.ITextDocumenter.Document

        ' The header is written only before the first pair that differs from its default. A step
        ' where every value equals its default writes nothing.
        Dim firstpair As Boolean = True
        For Each pair As FieldValuePair In Me.Data
            Dim defaultvalue As Object
            Dim dfield As DefaultableField = TryCast(pair.Field, DefaultableField)
            ' A field with no default is compared against DBNull.Value, so such a field is listed
            ' whenever it holds any value.
            If dfield Is Nothing OrElse Not dfield.HasDefault Then
                defaultvalue = DBNull.Value
            Else
                defaultvalue = dfield.UntypedDefaultValue
            End If
            If Not ApplicationCreator.Field.AreValuesEqual(pair.Value, defaultvalue) Then
                If firstpair Then
                    writer.WriteLine()
                    ' The invariant culture keeps the header independent of the current culture's
                    ' casing rules.
                    writer.WriteLine(Me.FriendlyName.ToUpper(CultureInfo.InvariantCulture))
                    firstpair = False
                End If
                writer.Write(pair.Field.FriendlyName)
                writer.Write(": ")
                writer.WriteLine(pair.Field.FormatValue(transaction, pair.Value))
            End If
        Next pair

    End Sub

    ''' <summary>
    ''' Returns the OptionScope for the given field or Nothing
    ''' if no persistence for the field is set. 
    ''' Raises ArgumentException if the field is not contained in Data.
    ''' (But Dictionary(Of Field, OptionScope?) does not raise an error, but
    ''' returns Nothing.)
    ''' </summary>
    ''' <param name="field"></param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property FieldPersistence(ByVal field As Field) As OptionScope?
        Get
            If field Is Nothing Then Throw New ArgumentNullException("field")
            ' Fields are matched by reference with Is, so an equal but distinct Field instance is
            ' rejected.
            If Me.Data.Where(Function(pair As FieldValuePair) pair.Field Is field).FirstOrDefault Is Nothing Then
                Throw New ArgumentException("This field is not contained in Data.", "field")
            End If
            ' A field that was never set reads as Nothing, the same as one explicitly set to
            ' Nothing.
            If Me.myFieldPersistence.ContainsKey(field) Then
                Return Me.myFieldPersistence(field)
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As OptionScope?)
            If field Is Nothing Then Throw New ArgumentNullException("field")
            If Me.Data.Where(Function(pair As FieldValuePair) pair.Field Is field).FirstOrDefault Is Nothing Then
                Throw New ArgumentException("This field is not contained in Data.", "field")
            End If
            Me.myFieldPersistence(field) = value
        End Set
    End Property

    Public Property FieldPersistence(ByVal fieldName As String) As OptionScope?
        Get
            ' An empty name is also reported as ArgumentNullException.
            If String.IsNullOrEmpty(fieldName) Then Throw New ArgumentNullException("fieldName")
            If Me.Data.Contains(fieldName) Then
                Return Me.FieldPersistence(Me.Data(fieldName).Field)
            Else
                Throw New ArgumentException("This fieldName is not contained in Data.", "fieldName")
            End If
        End Get
        Set(ByVal value As OptionScope?)
            If String.IsNullOrEmpty(fieldName) Then Throw New ArgumentNullException("fieldName")
            If Me.Data.Contains(fieldName) Then
                Me.FieldPersistence(Me.Data(fieldName).Field) = value
            Else
                Throw New ArgumentException("This fieldName is not contained in Data.", "fieldName")
            End If
        End Set
    End Property

    Public Property FieldPersistenceKeySuffix(ByVal field As Field) As String
        Get
            If field Is Nothing Then Throw New ArgumentNullException("field")
            If Me.Data.Where(Function(pair As FieldValuePair) pair.Field Is field).FirstOrDefault Is Nothing Then
                Throw New ArgumentException("This field is not contained in Data.", "field")
            End If
            If Me.myFieldPersistenceKeySuffix.ContainsKey(field) Then
                Return Me.myFieldPersistenceKeySuffix(field)
            Else
                Return String.Empty
            End If
        End Get
        Set(ByVal value As String)
            If Me.Data.Where(Function(pair As FieldValuePair) pair.Field Is field).FirstOrDefault Is Nothing Then
                Throw New ArgumentException("This field is not contained in Data.", "field")
            End If
            ' Nothing becomes empty and the value is trimmed. So " x " and "x" give the same key,
            ' and a blank suffix adds nothing.
            If value Is Nothing Then
                value = String.Empty
            Else
                value = value.Trim
            End If
            Me.myFieldPersistenceKeySuffix(field) = value
        End Set
    End Property

    Public Property FieldPersistenceKeySuffix(ByVal fieldName As String) As String
        Get
            If String.IsNullOrEmpty(fieldName) Then Throw New ArgumentNullException("fieldName")
            If Me.Data.Contains(fieldName) Then
                Return Me.FieldPersistenceKeySuffix(Me.Data(fieldName).Field)
            Else
                Throw New ArgumentException("This fieldName is not contained in Data.", "fieldName")
            End If
        End Get
        Set(ByVal value As String)
            If String.IsNullOrEmpty(fieldName) Then Throw New ArgumentNullException("fieldName")
            If Me.Data.Contains(fieldName) Then
                Me.FieldPersistenceKeySuffix(Me.Data(fieldName).Field) = value
            Else
                Throw New ArgumentException("This fieldName is not contained in Data.", "fieldName")
            End If
        End Set
    End Property


    ''' <summary>
    ''' Passing Nothing switches persistence off for every field.
    ''' </summary>
    Public Sub SetFieldPersistenceForAllFields(ByVal scope As OptionScope?)
        For Each pair As FieldValuePair In Me.Data
            Me.FieldPersistence(pair.Field) = scope
        Next pair
    End Sub

    ''' <summary>
    ''' Every field must be in Data. If one fails, the fields before it keep their new scope.
    ''' </summary>
    Public Sub SetFieldPersistence(ByVal scope As OptionScope?, ByVal ParamArray fields() As Field)
        For Each fieldItem As Field In fields
            Me.FieldPersistence(fieldItem) = scope
        Next fieldItem
    End Sub


    Public Sub UIEnableField(ByVal field As Field, ByVal enable As Boolean)
        If field Is Nothing Then Throw New ArgumentNullException("field")
        If Me.Data.Where(Function(pair As FieldValuePair) pair.Field Is field) Is Nothing Then
            Throw New ArgumentException("field must denote a field in Data.")
        End If
        Me.OnEnableFields(New IUserInterfaceEnableFieldsConnector.EnableFieldsEventArgs(field, enable))
    End Sub
    Public Sub UIEnableField(ByVal fieldName As String, ByVal enable As Boolean)
        If String.IsNullOrEmpty(fieldName) Then Throw New ArgumentNullException("fieldName")
        Me.UIEnableField(Me.Data(fieldName).Field, enable)
    End Sub
    Public Sub UISetFieldFocus(ByVal field As Field)
        If field Is Nothing Then Throw New ArgumentNullException("field")
        If Me.Data.Contains(field) Then
            Me.OnSetFieldFocus(New IUserInterfaceEnableFieldsConnector.SetFieldFocusEventArgs(field))
        Else
            Throw New ArgumentException("field must denote a field in Data.")
        End If
    End Sub
    Public Sub UISetFieldFocus(ByVal fieldName As String)
        If String.IsNullOrEmpty(fieldName) Then Throw New ArgumentNullException("Field")
        Me.OnSetFieldFocus(New IUserInterfaceEnableFieldsConnector.SetFieldFocusEventArgs(Me.Data(fieldName).Field))
    End Sub
    Public Sub UISelectFieldText(ByVal field As Field, ByVal start As Integer, ByVal length As Integer)
        If field Is Nothing Then Throw New ArgumentNullException("field")
        ' Only non-negative values are checked. Bounds against the text length are left to the
        ' event handlers.
        If start < 0 Then Throw New ArgumentOutOfRangeException("start")
        If length < 0 Then Throw New ArgumentOutOfRangeException("length")
        ' Unlike UISetFieldFocus, this does not check that the field is in Data.
        Me.OnSelectFieldText(New IUserInterfaceEnableFieldsConnector.SelectFieldTextEventArgs(field, start, length))
    End Sub
    Public Sub UISelectFieldText(ByVal fieldName As String, ByVal start As Integer, ByVal length As Integer)
        If String.IsNullOrEmpty(fieldName) Then Throw New ArgumentNullException("fieldName")
        Me.UISelectFieldText(Me.Data(fieldName).Field, start, length)
    End Sub

    ''' <summary>
    ''' True if the fields should appear available to the user.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property AllFieldsEditable() As Boolean

    ''' <summary>
    ''' Dispose all resources hold by this wizard step.
    ''' </summary>
    ''' <param name="disposing">True when the object should be disposed
    ''' of, false when it is being collected.</param>
    ''' <remarks></remarks>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' Dispose here all hold and disposable objects.
                If Me.Data IsNot Nothing Then
                    ' The handler is removed before the collection is disposed, so the step no
                    ' longer forwards changes from it.
                    RemoveHandler Me.Data.PairValueChanged, AddressOf PairValueChangedEventHandler
                    Me.Data.Dispose()
                End If
            End If
        End If
        ' The flag is set even when disposing is False, so any later call does nothing.
        Me.disposedValue = True
    End Sub

    ''' <summary>
    ''' True when this object has been disposed of. 
    ''' </summary>
    ''' <remarks></remarks>
    Private disposedValue As Boolean = False

    ''' <summary>
    ''' Calls <c>Dispose(True)</c>.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overloads Sub Dispose() Implements System.IDisposable.Dispose
        Dispose(True)
    End Sub

End Class

End Namespace
