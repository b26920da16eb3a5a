' A two-step wizard that picks a value for an arbitrary reference field: first a table, then a row
' in it. IntroStep offers a table-name enumeration and, given an old value, preselects its table.
' ChooseRowStep then loads that table by name and offers its rows through a reference field.
' DoWork combines the chosen table name and primary key into ChosenValue, which stays Nothing
' until DoWork runs.
Imports MiraRex.ApplicationCreator.FieldTypes

Namespace Wizards
	Public Class NewArbitraryReferenceValueWizard
		Inherits WizardBase

#Region "IntroStep"
		Private Class IntroStep
			Inherits FieldValuePairWizardStep

#Region "Fields"
			Private myField As ArbitraryReferenceField
			Private myOldValue As ArbitraryReferenceValue
			Private myTableNameField As TableNameEnumerationField
#End Region
#Region "Constructors"
			Public Sub New(ByVal field As ArbitraryReferenceField, ByVal oldValue As ArbitraryReferenceValue)
				MyBase.New("Intro")

				If field Is Nothing Then Throw New ArgumentNullException("field")
				myField = field
				myOldValue = oldValue
			End Sub
#End Region
#Region "Overrides"
			Public Overrides Sub InitializeStep()
				MyBase.InitializeStep()

				FriendlyName = "Neuer Verweis"
				Description = "Bitte wählen Sie, für welche Datei Sie einen Verweis für das Feld '" & myField.FriendlyName & "' erfassen möchten:"
				myTableNameField = New TableNameEnumerationField("Datei", False)
				Data.Add(myTableNameField)

				If Not myOldValue Is Nothing Then
					Dim entry As EnumerationField.Entry = myTableNameField.Entries(myOldValue.TableName)
					' An old table name no longer among the entries leaves the field unset.
					If Not entry Is Nothing Then Me(myTableNameField) = entry.Value
				End If

				CanGoForward = True
			End Sub
			Public ReadOnly Property TableName As String
				Get
					' This is valid only after InitializeStep has created the field. The stored
					' integer is mapped back to the entry's name, with -1 used when no value is
					' set.
					Return myTableNameField.Entries(FieldValueTyped(Of Integer)(myTableNameField, -1)).Name
				End Get
			End Property
			Public Overrides Function GetNextStep() As WizardStepBase
				' The old row is preselected only when the user kept the old value's table; a
				' changed table starts without a row.
				If Not myOldValue Is Nothing AndAlso myOldValue.TableName = TableName Then
					Return New ChooseRowStep(myOldValue.TableName, myOldValue.PrimaryKey)
				Else
					Return New ChooseRowStep(TableName, Guid.Empty)
				End If
			End Function
#End Region
		End Class
#End Region
#Region "ChooseRowStep"
		Private Class ChooseRowStep
			Inherits FieldValuePairWizardStep

#Region "Fields"
			Private myTable As Table
			Private myOldPrimaryKey As Guid
			Private myReference As ReferenceField
#End Region
#Region "Constructors"
			Public Sub New(ByVal tableName As String, ByVal oldPrimaryKey As Guid)
				MyBase.New("ChooseRow")

				If String.IsNullOrEmpty(tableName) Then Throw New ArgumentNullException("tableName")
				' The table is resolved by name in the application's database description, so
				' unknown names fail here.
				myTable = DefaultObjects.ApplicationDescription.Database.Tables(tableName)
				If myTable Is Nothing Then Throw New ArgumentException("tableName must denote an existing table.", "tableName")

				myOldPrimaryKey = oldPrimaryKey
			End Sub
#End Region
#Region "Overrides"
			Public Overrides Sub InitializeStep()
				MyBase.InitializeStep()

				FriendlyName = myTable.FriendlyName & " wählen"
				Description = "Bitte wählen Sie den gewünschten Datensatz:"
				myReference = New ReferenceField(myTable, False, ReferenceField.ReferenceType.OneToMany, False)
				Data.Add(myReference)

				If Not myOldPrimaryKey = Guid.Empty Then Me(myReference) = myOldPrimaryKey

				CanFinish = True
			End Sub
#End Region
#Region "Public Properties"
			Public ReadOnly Property PrimaryKey As Guid
				Get
					' This is Guid.Empty when no row has been chosen.
					Return FieldValueTyped(Of Guid)(myReference, Guid.Empty)
				End Get
			End Property
#End Region
		End Class
#End Region

#Region "Fields"
		Private myField As ArbitraryReferenceField
		Private myChoosenValue As ArbitraryReferenceValue
#End Region
#Region "Constructors"
		Public Sub New(ByVal field As ArbitraryReferenceField, ByVal currentValue As ArbitraryReferenceValue)
			' IntroStep is created before the check below, so a Nothing field is already rejected
			' by IntroStep's own check.
			MyBase.New(New IntroStep(field, currentValue))

			If field Is Nothing Then Throw New ArgumentNullException("field")
			myField = field
		End Sub
#End Region
#Region "Overrides"
		Protected Overrides Sub DoWork()
			' Reads the first instance of each step type; the key is Guid.Empty if no row was
			' chosen.
			myChoosenValue = New ArbitraryReferenceValue(GetFirstStep(Of IntroStep)().TableName, GetFirstStep(Of ChooseRowStep)().PrimaryKey)
		End Sub
		Public Overrides ReadOnly Property Title As String
			Get
				Return myField.FriendlyName
			End Get
		End Property
#End Region
#Region "Public Properties"
		Public ReadOnly Property ChosenValue As ArbitraryReferenceValue
			Get
				Return myChoosenValue
			End Get
		End Property
#End Region
	End Class
End Namespace
