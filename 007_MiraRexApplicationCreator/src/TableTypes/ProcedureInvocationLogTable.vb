' Describes a log table in which each procedure run gets one row, and provides the nested entry
' type that writes it. StartEntry creates an entry whose constructor inserts and saves the row at
' once. That row holds the procedure name, user, computer, start time and a parameter summary, and
' the constructor then reads back the generated instance number. Finish later stamps the finish
' time and an optional error message on that same row, through the same accessor and transaction.
' The row therefore stays incomplete until Finish is called.
Namespace TableTypes

Public Class ProcedureInvocationLogTable
    Inherits Table

    Friend Sub New(ByVal name As String)
        MyBase.New(name)
        Me.FriendlyName = "Befehlsaufruf-Protokoll"
        Me.ManyRowsExpected = True
        ' UI operations are capped at selecting, so rows come from ProcedureInvocationLogEntry
        ' rather than from user edits.
        Me.MaxUIOperations = Operations.SelectFromAllTables

        With Me.Fields
            _InstanceNumberField = New FieldTypes.IdentityField(InstanceNumberFieldName) With {.FriendlyName = "Ausführungsnummer"}
            .Add(InstanceNumberField)
            _ProcedureNameField = New FieldTypes.SystemNameField(ProcedureNameFieldName, False) With {.FriendlyName = "Befehlsname"}
            .Add(ProcedureNameField)
            _UserNameField = New FieldTypes.SystemUserNameField(FieldTypes.SystemUserNameField.FieldUsage.ServerFilledNotNullable)
            .Add(UserNameField)
            _ComputerNameField = New FieldTypes.StringField(ComputerNameFieldName, False, 1, 255) With {.FriendlyName = "Computer-Name"}
            .Add(ComputerNameField)
            _StartTimeField = New FieldTypes.DateTimeField(StartTimeFieldName, False, FieldTypes.DateTimeField.DateTimeUsage.DateAndTime) With {.FriendlyName = "Start-Zeitpunkt"}
            .Add(StartTimeField)
            ' Finish time is created nullable because it stays empty until Finish runs; the error
            ' message is likewise written only by Finish, and only for a non-empty message.
            _FinishTimeField = New FieldTypes.DateTimeField(FinishTimeFieldName, True, FieldTypes.DateTimeField.DateTimeUsage.DateAndTime) With {.FriendlyName = "End-Zeitpunkt"}
            .Add(FinishTimeField)
            ' Parameters is required and capped at 4096 characters; the entry trims its text to
            ' this length before storing it.
            _ParametersField = New FieldTypes.StringField(ParametersFieldName, False, 1, 4096) With {.FriendlyName = "Parameter"}
            .Add(ParametersField)
            _ErrorMessageField = New FieldTypes.StringField(ErrorMessageFieldName, True, 1, 1024) With {.FriendlyName = "Fehlermeldung"}
            .Add(ErrorMessageField)
        End With

        With Me.RowValidators
            ' Compares start and finish times; this validator and the next abort the save when
            ' their rule fails.
            .Add(New RowValidatorTypes.DateTimeSmallerOrEqualRowValidator(RowValidatorAction.Abort, Me.StartTimeField, Me.FinishTimeField))
            .Add(New RowValidatorTypes.ImplicatedExistenceRowValidator(RowValidatorAction.Abort, Me.ErrorMessageField, Me.FinishTimeField))
        End With

        With Me.Indexes
            ' The unique descending index on the identity is both the default and the import
            ' index, so default ordering lists the newest invocation first.
            With .Add
                .Unique = True
                .Fields.Add(InstanceNumberField, IndexField.IndexFieldOrdering.Descending)
                .SetDefault()
                .SetImportIndex()
            End With
            ' Composite unique index used to describe a row by number, procedure and user; it is
            ' already unique because the identity leads it.
            With .Add
                .Unique = True
                With .Fields
                    .Add(InstanceNumberField)
                    .Add(ProcedureNameField)
                    .Add(UserNameField)
                End With
                .SetRowDescribing()
            End With

            ' Each .Add call here creates a separate index holding just one field.
            .Add.Fields.Add(ProcedureNameField)
            .Add.Fields.Add(UserNameField)
            .Add.Fields.Add(ComputerNameField)
            .Add.Fields.Add(StartTimeField)
            .Add.Fields.Add(FinishTimeField)
        End With
    End Sub

    Public Const InstanceNumberFieldName As String = "InstanceNumber"

    Public ReadOnly Property InstanceNumberField As FieldTypes.IdentityField

    Public Const ProcedureNameFieldName As String = "ProcedureName"

    Public ReadOnly Property ProcedureNameField As FieldTypes.SystemNameField

    Public Const UserNameFieldName As String = "SystemUserName"

    Public ReadOnly Property UserNameField As FieldTypes.SystemUserNameField

    Public Const ComputerNameFieldName As String = "ComputerName"

    Public ReadOnly Property ComputerNameField As FieldTypes.StringField

    Public Const StartTimeFieldName As String = "StartTime"

    Public ReadOnly Property StartTimeField As FieldTypes.DateTimeField

    Public Const FinishTimeFieldName As String = "FinishTime"

    Public ReadOnly Property FinishTimeField As FieldTypes.DateTimeField

    Public Const ParametersFieldName As String = "Parameters"

    Public ReadOnly Property ParametersField As FieldTypes.StringField

    Public Const ErrorMessageFieldName As String = "ErrorMessage"

    Public ReadOnly Property ErrorMessageField As FieldTypes.StringField

    ''' <summary>
    ''' One logged invocation: the row is inserted when the entry is constructed and completed by
    ''' Finish, and the entry holds the accessor until then.
    ''' </summary>
    Public Class ProcedureInvocationLogEntry

        Private myLogTable As ProcedureInvocationLogTable
        Private myAccessor As DataAccessorTypes.TableAccessor

        Friend Sub New(ByVal transaction As System.Data.IDbTransaction, ByVal logTable As ProcedureInvocationLogTable, ByVal procedure As Procedure, ByVal parameterValues() As Object)
            If logTable Is Nothing Then
                Throw New ArgumentNullException("logTable")
            End If
            If procedure Is Nothing Then
                Throw New ArgumentNullException("procedure")
            End If
            If parameterValues Is Nothing Then
                Throw New ArgumentNullException("parameterValues")
            End If

            Me.myLogTable = logTable

            ' The accessor and its transaction are kept so that Finish updates the same row within
            ' the caller's transaction.
            Me.myAccessor = New MiraRex.ApplicationCreator.DataAccessorTypes.TableAccessor(logTable)
            Me.myAccessor.DefaultTransaction = transaction

            With myAccessor.AddNewRow
                .Item(ProcedureNameFieldName) = procedure.Name
                .Item(UserNameFieldName) = FieldTypes.SystemUserNameField.GetCurrentUserName
                .Item(ComputerNameFieldName) = Environment.GetEnvironmentVariable("COMPUTERNAME")
                .Item(StartTimeFieldName) = DateTime.Now
                ' Example: the friendly name "Export" gives "Export:", then a blank line and the
                ' parameter description, all cut to the field's 4096-character maximum.
                .Item(ParametersFieldName) = myLogTable.ParametersField.TrimToMaxLength(procedure.FriendlyName & ":" & Environment.NewLine & Environment.NewLine & procedure.GetParameterDescription(parameterValues))
            End With
            ' Saving right away assigns the identity value, which the next line reads back from
            ' the accessor's first row.
            myAccessor.SaveData(True)

            Me._InstanceNumber = CInt(myAccessor.FirstRow.Item(ProcedureInvocationLogTable.InstanceNumberFieldName))
        End Sub

        Public ReadOnly Property InstanceNumber As Integer

        Public Sub Finish(ByVal errorMessage As String)
            ' The accessor is cleared at the end of Finish, so a second call finds Nothing and
            ' throws.
            If Me.myAccessor Is Nothing Then
                Throw New InvalidOperationException("Finish may only be called once.")
            End If

            With myAccessor.FirstRow
                .Item(ProcedureInvocationLogTable.FinishTimeFieldName) = DateTime.Now
                ' A null or empty message leaves the error field unset.
                If Not String.IsNullOrEmpty(errorMessage) Then
                    .Item(ProcedureInvocationLogTable.ErrorMessageFieldName) = myLogTable.ErrorMessageField.TrimToMaxLength(errorMessage)
                End If
            End With

            Me.myAccessor.SaveData()
            Me.myAccessor = Nothing
        End Sub
    End Class
    ''' <summary>
    ''' Starts a log entry whose row already exists when this returns; the caller calls Finish once
    ''' to record the end time.
    ''' </summary>
    Public Function StartEntry(ByVal transaction As System.Data.IDbTransaction, ByVal procedure As Procedure, ByVal parameterValues() As Object) As ProcedureInvocationLogEntry
        Return New ProcedureInvocationLogEntry(transaction, Me, procedure, parameterValues)
    End Function

    Public Overrides ReadOnly Property IsInfrastructureTable() As Boolean
        Get
            Return True
        End Get
    End Property
End Class

End Namespace
