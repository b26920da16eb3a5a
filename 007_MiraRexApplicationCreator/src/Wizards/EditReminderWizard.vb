Imports System.ComponentModel
Imports MiraRex.Utilities
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.TableTypes

Namespace Wizards
    Public Class EditReminderWizard
        Inherits WizardBase

        Private Class EditStep
            Inherits FieldValuePairWizardStep

            Private myReminderId As Guid
            Private myAccessor As DataAccessor

            Friend Sub New(ByVal reminderId As Guid)
                MyBase.New("Bearbeiten")
                myReminderId = reminderId
            End Sub

            Public Overrides Sub InitializeStep()
                MyBase.InitializeStep()

                ' Kept as a field because Save later writes through this accessor's first row.
                myAccessor = New DataAccessor(DefaultObjects.ApplicationDescription.Database.ReminderTable)
                Dim row As DataRow = myAccessor.FindRow(myReminderId)

                ' The reminder may have been deleted since the wizard was opened.
                If row Is Nothing Then Throw New ArgumentException("Diese Wiedervorlage existiert nicht mehr.")

                ' Only visible fields are shown. RowReference and IsResolved are excluded and keep
                ' their stored values.
                For Each field As Field In DefaultObjects.ApplicationDescription.Database.ReminderTable.Fields
                    If field.UserInterface = Field.UserInterfaceOption.Visible AndAlso _
                        field.Name <> "RowReference" AndAlso _
                        field.Name <> "IsResolved" Then
                        Data.Add(field, row(field.Name))
                    End If
                Next

                CanFinish = True
            End Sub

            Friend Sub Save()
                For Each pair As FieldValuePair In Data
                    myAccessor.FirstRow(pair.Field.Name) = pair.Value
                Next
                ' Every shown value is written back, whether or not it changed.
                myAccessor.SaveData(True)
            End Sub
        End Class

        Public Sub New(ByVal reminderId As Guid)
            MyBase.new(new EditStep(reminderId))
        End Sub

        protected overrides Sub DoWork()
            GetFirstStep(Of EditStep)().Save()
        End Sub

        Public Overrides ReadOnly Property Title() As String
            Get
                Return "Wiedervorlage bearbeiten"
            End Get
        End Property

    End Class

End Namespace
