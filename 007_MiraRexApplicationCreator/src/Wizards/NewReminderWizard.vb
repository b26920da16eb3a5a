' Runs a wizard that collects the data for a new reminder and saves it as one row of the
' database's reminder table. The intro step gathers date, caption and remarks. When no record was
' passed in, it also lets the user pick a table to reference; choosing one inserts a step for
' selecting a record in that table, otherwise the wizard goes straight to the finish step. DoWork
' reads the values back from the steps by type and writes the row inside a single transaction.
Imports MiraRex.ApplicationCreator.TableTypes
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.Utilities

Namespace Wizards
    Public Class NewReminderWizard
        Inherits WizardBase

        Public Sub New()
            ' The parameterless form starts without a bound record, so the intro step offers the
            ' reference table choice and its ReferenceValue stays Guid.Empty.
            MyBase.New(firstStep:=New IntroStep(table:=Nothing, primaryKey:=Guid.Empty))
        End Sub
        Public Sub New(ByVal table As Table, ByVal primaryKey As Guid)
            MyBase.New(firstStep:=New IntroStep(table:=table, primaryKey:=primaryKey))
        End Sub
        'constructor

        Protected Overrides Sub DoWork()
            Using ioConn As IDbConnection = DefaultObjects.DBFactory.CreateConnection()
                ioConn.Open()
                ' The row is saved and committed inside this transaction; if anything before
                ' Commit throws, the Using blocks dispose the transaction and connection without
                ' committing.
                Using ioTrans As IDbTransaction = ioConn.BeginTransaction()
                    Dim ioReminderTable As ReminderTable = DefaultObjects.ApplicationDescription.Database.Tables.FindFirst(Of ReminderTable)()
                    Dim ioAccessor As New DataAccessor(ioReminderTable)
                    Dim ioRow As DataRow = ioAccessor.NewRow()
                    Dim ioIntroStep As IntroStep = MyBase.GetFirstStep(Of IntroStep)()
                    ioRow(ioReminderTable.ReminderDateField.Name) = ioIntroStep.ReminderDate
                    ioRow(ioReminderTable.CaptionField.Name) = ioIntroStep.Caption
                    ' Remarks are written only when non-empty; otherwise the column keeps whatever
                    ' NewRow gave it.
                    If Not String.IsNullOrEmpty(ioIntroStep.Remarks) Then
                        ioRow(ioReminderTable.RemarksField.Name) = ioIntroStep.Remarks
                    End If
                    ' A non-empty key means the wizard was opened for a given record, so that
                    ' table and key are referenced directly. Otherwise the reference comes from
                    ' the record-selection step, and if that step is not found the reference
                    ' column is left unset.
                    If ioIntroStep.ReferenceValue <> Guid.Empty Then
                        ioRow(ioReminderTable.ArbitraryReferenceField.Name) = ioReminderTable.ArbitraryReferenceField.Serialize(New ArbitraryReferenceValue(ioIntroStep.ReferenceTableName, ioIntroStep.ReferenceValue))
                    Else
                        Dim ioReferenceStep As ReferenceStep = MyBase.GetFirstStep(Of ReferenceStep)()
                        If ioReferenceStep IsNot Nothing Then
                            ioRow(ioReminderTable.ArbitraryReferenceField.Name) = ioReminderTable.ArbitraryReferenceField.Serialize(New ArbitraryReferenceValue(ioIntroStep.ReferenceTableName, ioReferenceStep.ReferenceValue))
                        End If
                    End If
                    ioAccessor.AddRow(ioRow)
                    ' SaveData receives the open transaction, so the insert only takes effect with
                    ' the Commit that follows.
                    ioAccessor.SaveData(ioTrans, True)
                    ioTrans.Commit()
                End Using
            End Using
        End Sub

        Private Class IntroStep
            Inherits FieldValuePairWizardStep

            Public Sub New(ByVal table As Table, ByVal primaryKey As Guid)
                MyBase.New(Name:="Intro")
                MyBase.FriendlyName = "Neue Wiedervorlage"
                myTable = table
                myPrimaryKey = primaryKey
            End Sub
            'New

            Public Overrides Sub InitializeStep()
                MyBase.InitializeStep()
                Dim ioReminderTable As ReminderTable = DefaultObjects.ApplicationDescription.Database.Tables.FindFirst(Of ReminderTable)()

                ' The date field is given today as its minimum value before being added to the
                ' step's data.
                myReminderDateField = DirectCast(ioReminderTable.ReminderDateField.Clone(False), DateTimeField)
                myReminderDateField.MinValue = Date.Today
                MyBase.Data.Add(myReminderDateField)
                myCaptionField = ioReminderTable.CaptionField.Clone(False)
                MyBase.Data.Add(myCaptionField)
                myRemarksField = ioReminderTable.RemarksField.Clone(True)
                MyBase.Data.Add(myRemarksField)

                ' Without a bound record the user may choose a table to reference; with one, the
                ' description names the table and the record instead, and no choice is offered.
                If myTable Is Nothing Then
                    Description = "Bitte geben Sie hier die Daten für die neue Wiedervorlage an:"

                    myReferenceTableField = New TableNameEnumerationField("Reference", True)
                    myReferenceTableField.FriendlyName = "Optional: Verweis auf"
                    MyBase.Data.Add(myReferenceTableField)
                Else
                    ' {0} supplies the line breaks, so the record's RowDescription appears after a
                    ' blank line below the sentence naming the table.
                    Description = String.Format(System.Globalization.CultureInfo.CurrentCulture, "Bitte geben Sie hier die Daten der neuen Wiedervorlage für folgenden Datensatz der Datei {1} an:{0}{0}{2}", Environment.NewLine, myTable.FriendlyName, myTable.RowDescription(myPrimaryKey))
                End If

                CanGoForward = True
            End Sub
            'InitializeStep

            Public ReadOnly Property ReminderDate() As Date
                Get
                    ' Today is passed as the default for FieldValueTyped, the same value that is
                    ' set as the field's minimum.
                    Return MyBase.FieldValueTyped(Of Date)(myReminderDateField, Date.Today)
                End Get
            End Property
            Private myReminderDateField As DateTimeField

            Public ReadOnly Property Caption() As String
                Get
                    Return MyBase.FieldValueTyped(Of String)(myCaptionField, String.Empty)
                End Get
            End Property
            Private myCaptionField As Field

            Public ReadOnly Property Remarks() As String
                Get
                    Return MyBase.FieldValueTyped(Of String)(myRemarksField, String.Empty)
                End Get
            End Property
            Private myRemarksField As Field

            Public ReadOnly Property ReferenceTableName() As String
                Get
                    ' A bound record wins over the selection field. Otherwise a DBNull selection
                    ' means no reference, and any other value is used as an index into the
                    ' enumeration's Entries to look up the table name.
                    If myTable IsNot Nothing Then
                        Return myTable.Name
                    ElseIf MyBase.IsDBNull(myReferenceTableField) Then
                        Return String.Empty
                    Else
                        Return myReferenceTableField.Entries(CInt(Me(myReferenceTableField))).Name
                    End If
                End Get
            End Property

            ''' <summary>
            ''' Returns only the key passed to the constructor, never a value entered in this step;
            ''' a key the user selects is held by ReferenceStep.
            ''' </summary>
            Public ReadOnly Property ReferenceValue() As Guid
                Get
                    Return myPrimaryKey
                End Get
            End Property
            Private myTable As Table
            Private myPrimaryKey As Guid
            Private myReferenceTableField As TableNameEnumerationField

            Public Overrides Function GetNextStep() As WizardStepBase
                ' Example: opened without a record and with a table chosen, ReferenceTableName is
                ' non-empty and the wizard continues to ReferenceStep for that table. Opened for a
                ' record, or with no table chosen, it jumps to FinishStep.
                If myTable IsNot Nothing OrElse Me.ReferenceTableName.Length = 0 Then
                    Return New FinishStep
                Else
                    Return New ReferenceStep(Me.ReferenceTableName)
                End If
            End Function

        End Class
        'IntroStep


        Private Class ReferenceStep
            Inherits FieldValuePairWizardStep

            Public Sub New(ByVal tableName As String)
                MyBase.New(Name:="Reference")
                ' Rejects a null or empty name by throwing, so the reference field is built only
                ' from a non-empty table name.
                If String.IsNullOrEmpty(tableName) Then
                    Throw New ArgumentNullException("tableName")
                End If
                myReference = New ReferenceField(DefaultObjects.ApplicationDescription.Database.Tables(tableName), False, ReferenceField.ReferenceType.OneToMany, False)
            End Sub
            'New

            Public Overrides Sub InitializeStep()
                MyBase.InitializeStep()

                MyBase.FriendlyName = myReference.FriendlyName & " wählen"
                MyBase.Description = "Bitte wählen Sie den Datensatz, auf den Sie verweisen möchten:"
                MyBase.Data.Add(myReference)

                CanGoForward = True
            End Sub
            'InitializeStep

            Public ReadOnly Property ReferenceValue() As Guid
                Get
                    ' Guid.Empty is the default passed to FieldValueTyped; DoWork writes whatever
                    ' this returns, together with the table name from IntroStep.
                    Return MyBase.FieldValueTyped(Of Guid)(myReference, Guid.Empty)
                End Get
            End Property
            Private myReference As ReferenceField

            Public Overrides Function GetNextStep() As WizardStepBase
                Return New FinishStep
            End Function

        End Class
        'ReferenceStep


        Private Class FinishStep
            Inherits FieldValuePairWizardStep

            Public Sub New()
                MyBase.New(Name:="Finish")
                MyBase.FriendlyName = "Fertigstellen"
                MyBase.Description = "Der Assistent hat nun alle benötigten Informationen für die neue Wiedervorlage. Wählen Sie 'Fertigstellen', um sie anzulegen."
                ' Only this step sets CanFinish in this wizard; DoWork then reads the values back
                ' from the intro and reference steps.
                CanFinish = True
            End Sub
            'New

        End Class
        'FinishStep


        Public Overrides ReadOnly Property Title() As String
            Get
                ' Matches the intro step's FriendlyName.
                Return "Neue Wiedervorlage"
            End Get
        End Property

    End Class
    'NewReminderWizard

End Namespace
'MiraRex.ApplicationCreator.Wizards
