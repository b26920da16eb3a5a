' Runs a two-step wizard that picks a value for an arbitrary reference field. IntroStep offers a
' list of tables and preselects the current value's table. ChooseRowStep then lets the user pick a
' row in the chosen table. DoWork combines the table name from the first step and the primary key
' from the second into the chosen value, which ChosenValue exposes.
Option Infer On 

Imports MiraRex.ApplicationCreator.FieldTypes

Namespace Wizards
    ' <summary>
    ' Provides a Wizard to generate a new reference value.
    ' </summary>
    Partial Public Class NewArbitraryReferenceValueWizard
        Inherits WizardBase

        Public Sub New(ByVal [field] As ArbitraryReferenceField, ByVal currentValue As ArbitraryReferenceValue)
            MyBase.New(New IntroStep([field], currentValue))
            If [field] Is Nothing Then
                Throw New ArgumentNullException("field")
            End If
            myField = [field]
        End Sub

        Protected Overrides Sub DoWork()
            ' Both steps must have been visited, since the value is built from the first IntroStep
            ' and the first ChooseRowStep of this wizard.
            myChoosenValue = New ArbitraryReferenceValue(Me.GetFirstStep(Of IntroStep)().TableName, Me.GetFirstStep(Of ChooseRowStep)().PrimaryKey)
        End Sub

        ReadOnly Property ChosenValue As ArbitraryReferenceValue
            Get
                Return myChoosenValue
            End Get
        End Property

        Public Overrides ReadOnly Property Title As String
            Get
                Return myField.FriendlyName
            End Get
        End Property

        Partial Private Class IntroStep
            Inherits FieldValuePairWizardStep

            Public Sub New(ByVal [field] As ArbitraryReferenceField, ByVal oldValue As ArbitraryReferenceValue)
                MyBase.New("Intro")
                If [field] Is Nothing Then
                    Throw New ArgumentNullException("field")
                End If
                myField = [field]
                myOldValue = oldValue
            End Sub

            Public Overrides Sub InitializeStep()
                MyBase.InitializeStep()

                Me.FriendlyName = "Neuer Verweis"
                Me.Description = String.Format("Bitte wählen Sie, für welche Datei Sie einen Verweis für das Feld '{0}' erfassen möchten:", myField.FriendlyName)
                myTableNameField = New TableNameEnumerationField("Datei", False)
                Me.Data.Add(myTableNameField)
                If myOldValue IsNot Nothing Then
                    ' The old table name is preselected only if it matches an entry, so a value
                    ' naming an unknown table leaves the list unset.
                    Dim tableNameEntry = myTableNameField.Entries(myOldValue.TableName)
                    If tableNameEntry IsNot Nothing Then
                        Me(myTableNameField) = tableNameEntry.Value
                    End If
                End If
                Me.CanGoForward = True
            End Sub

            ReadOnly Property TableName As String
                Get
                    ' The selected entry index is read with -1 as its fallback when no value is
                    ' set, and the name of the matching entry is returned.
                    Return myTableNameField.Entries(Me.FieldValueTyped(Of Integer)(myTableNameField, -1)).Name
                End Get
            End Property

            Public Overrides Function GetNextStep() As WizardStepBase
                ' The old primary key is carried over only while the user keeps the old table.
                ' After a switch, Nothing becomes Guid.Empty, so no row is preselected.
                If myOldValue IsNot Nothing AndAlso myOldValue.TableName = Me.TableName Then
                    Return New ChooseRowStep(myOldValue.TableName, myOldValue.PrimaryKey)
                Else
                    Return New ChooseRowStep(Me.TableName, Nothing)
                End If
            End Function

        End Class

        Partial Private Class ChooseRowStep
            Inherits FieldValuePairWizardStep

            Public Sub New(ByVal tableName As String, ByVal oldPrimaryKey As Guid)
                MyBase.New("ChooseRow")
                If String.IsNullOrEmpty(tableName) Then
                    Throw New ArgumentNullException("tableName")
                End If
                ' The name is resolved against the application's database description, so any
                ' table listed there can be chosen.
                myTable = DefaultObjects.ApplicationDescription.Database.Tables(tableName)
                If myTable Is Nothing Then
                    Throw New ArgumentException("tableName must denote an existing table.", "tableName")
                End If
                myOldPrimaryKey = oldPrimaryKey
            End Sub

            Public Overrides Sub InitializeStep()
                MyBase.InitializeStep()

                Me.FriendlyName = myTable.FriendlyName & " wählen"
                Me.Description = "Bitte wählen Sie den gewünschten Datensatz:"
                ' A temporary one-to-many ReferenceField on the chosen table is the control the
                ' user picks the row with. Its value becomes PrimaryKey.
                myReference = New ReferenceField(myTable, False, ReferenceField.ReferenceType.OneToMany, False)
                Me.Data.Add(myReference)
                If myOldPrimaryKey <> Guid.Empty Then
                    Me(myReference) = myOldPrimaryKey
                End If
                Me.CanFinish = True
            End Sub

            ReadOnly Property PrimaryKey As Guid
                Get
                    ' Guid.Empty is returned when no row has been picked.
                    Return Me.FieldValueTyped(Of Guid)(myReference, Guid.Empty)
                End Get
            End Property

        End Class

    End Class
End Namespace
