' Defines a reminder table that can optionally hang under a parent table and records a date,
' caption, optional row reference, remarks and resolution state. Toggling the resolved flag drives
' the resolver name and resolved time through a field rule. Row validators keep those two fields
' consistent with the flag. A change tracker supplies the creator and creation time, which the
' indexes and the Grant methods build on. The Grant methods attach per-role permissions to the
' add/edit view, either limited by the creator field or unrestricted.
Namespace TableTypes

Partial Public Class ReminderTable
    Inherits Table

    ''' <summary>
    ''' With a Nothing parent the table gets no parent reference, and its indexes start at the
    ''' reminder date.
    ''' </summary>
    Public Sub New(ByVal parent As Table, ByVal name As String)
        MyBase.New(name)

        Me.ManyRowsExpected = True

        With Me.Fields
            If parent IsNot Nothing Then
                .Add(New FieldTypes.ReferenceField(parent, False, FieldTypes.ReferenceField.ReferenceType.OneToMany, True))
            End If

            Me.myReminderDateField = New FieldTypes.DateTimeField("ReminderDate", False, FieldTypes.DateTimeField.DateTimeUsage.DateOnly)
            Me.myReminderDateField.FriendlyName = "Datum"
            .Add(Me.myReminderDateField)

            Me.myCaptionField = New FieldTypes.StringField("Caption", False, 1, 255)
            Me.myCaptionField.FriendlyName = "Betreff"
            .Add(Me.myCaptionField)

            ' Optional row reference, left empty when the reminder concerns no record.
            Me.myArbitraryReferenceField = New FieldTypes.ArbitraryReferenceField("RowReference", True)
            Me.myArbitraryReferenceField.FriendlyName = "Betrifft Datensatz"
            .Add(Me.myArbitraryReferenceField)

            Me.myRemarksField = New FieldTypes.StringField("Remarks", True, 1, 1000)
            Me.myRemarksField.FriendlyName = "Bemerkungen"
            .Add(Me.myRemarksField)

            Me.myIsResolvedField = New FieldTypes.BooleanField("IsResolved")
            Me.myIsResolvedField.FriendlyName = "Erledigt"
            .Add(Me.myIsResolvedField)

            ' The UI shows the resolver and the resolved date read-only; the rule added below sets
            ' and clears them from IsResolved.
            Me.myResolverNameField = New FieldTypes.SystemUserNameField("Resolver", FieldTypes.SystemUserNameField.FieldUsage.UserFilledNullable)
            Me.myResolverNameField.FriendlyName = "Erledigt von"
            Me.myResolverNameField.UserInterface = Field.UserInterfaceOption.VisibleReadOnly
            .Add(Me.myResolverNameField)

            Me.myResolvedDateField = New FieldTypes.DateTimeField("ResolvedDate", True, FieldTypes.DateTimeField.DateTimeUsage.DateAndHourMinute)
            Me.myResolvedDateField.FriendlyName = "Erledigt am"
            Me.myResolvedDateField.UserInterface = Field.UserInterfaceOption.VisibleReadOnly
            ' "g" is the .NET general short date-and-time pattern, which matches the
            ' date-with-hour-and-minute usage.
            Me.myResolvedDateField.FormatString = "g"
            .Add(Me.myResolvedDateField)

        End With

        With Me.FieldBasedBusinessRules
            .Add(New FieldBasedBusinessRuleTypes.BooleanFieldSetsAndClearsUserNameAndDateTime(Me.myIsResolvedField, Me.myResolverNameField, Me.myResolvedDateField))
        End With

        ' Created before the indexes because they, and the CreationUser and CreationTime
        ' properties, read its creation fields.
        Me.myChangeTracker = New RowBasedBusinessRuleTypes.ChangeTracker(Me, True, True)
        With Me.RowBasedBusinessRules
            .Add(Me.myChangeTracker)
        End With

        ' Primary unique index, also default and row-describing: newest reminder dates come first,
        ' then creator and caption, with creation time descending separating otherwise identical
        ' rows.
        Dim reminderIndex As Index = New Index(Me)
        With reminderIndex
            .Unique = True

            With .Fields
                If parent IsNot Nothing Then
                    .Add(parent)
                End If
                .Add(myReminderDateField, IndexField.IndexFieldOrdering.Descending)
                .Add(myChangeTracker.CreationUserField)
                .Add(myCaptionField)
                .Add(myChangeTracker.CreationTimeField, IndexField.IndexFieldOrdering.Descending)
            End With
        End With
        With Me.Indexes
            .Add(reminderIndex)
            Me.DefaultIndex = reminderIndex
            Me.RowDescribingIndex = reminderIndex
        End With

        ' A second unique ordering puts the creator ahead of the reminder date and otherwise
        ' matches the first.
        With New Index(Me)
            .Unique = True

            With .Fields
                If parent IsNot Nothing Then
                    .Add(parent)
                End If
                .Add(myChangeTracker.CreationUserField)
                .Add(myReminderDateField, IndexField.IndexFieldOrdering.Descending)
                .Add(myCaptionField)
                .Add(myChangeTracker.CreationTimeField, IndexField.IndexFieldOrdering.Descending)
            End With
        End With
        ' Single-field indexes on creation time, resolved date and resolver.
        Me.myChangeTracker.CreationTimeField.CreateIndex()
        Me.myResolvedDateField.CreateIndex()
        Me.myResolverNameField.CreateIndex()

        With Me.RowValidators
            ' The four validators tie the resolver name and the resolved date to both values of
            ' IsResolved, and each aborts the save when its check fails.
            .Add(New RowValidatorTypes.FieldNotNullDependingOnBooleanFieldRowValidator(Me.myIsResolvedField, True, Me.myResolverNameField, True, RowValidatorAction.Abort))
            .Add(New RowValidatorTypes.FieldNotNullDependingOnBooleanFieldRowValidator(Me.myIsResolvedField, False, Me.myResolverNameField, False, RowValidatorAction.Abort))
            .Add(New RowValidatorTypes.FieldNotNullDependingOnBooleanFieldRowValidator(Me.myIsResolvedField, True, Me.myResolvedDateField, True, RowValidatorAction.Abort))
            .Add(New RowValidatorTypes.FieldNotNullDependingOnBooleanFieldRowValidator(Me.myIsResolvedField, False, Me.myResolvedDateField, False, RowValidatorAction.Abort))
        End With
    End Sub

    Private myChangeTracker As RowBasedBusinessRuleTypes.ChangeTracker
    Private myArbitraryReferenceField As FieldTypes.ArbitraryReferenceField
    Private myCaptionField As FieldTypes.StringField
    Private myReminderDateField As FieldTypes.DateTimeField
    Private myRemarksField As FieldTypes.StringField
    Private myIsResolvedField As FieldTypes.BooleanField
    Private myResolvedDateField As FieldTypes.DateTimeField
    Private myResolverNameField As FieldTypes.SystemUserNameField

    Public ReadOnly Property ReminderDateField() As FieldTypes.DateTimeField
        Get
            Return myReminderDateField
        End Get
    End Property

    Public ReadOnly Property CaptionField() As FieldTypes.StringField
        Get
            Return myCaptionField
        End Get
    End Property

    Public ReadOnly Property ArbitraryReferenceField() As FieldTypes.ArbitraryReferenceField
        Get
            Return myArbitraryReferenceField
        End Get
    End Property

    Public ReadOnly Property RemarksField() As FieldTypes.StringField
        Get
            Return myRemarksField
        End Get
    End Property

    Public ReadOnly Property IsResolvedField() As FieldTypes.BooleanField
        Get
            Return myIsResolvedField
        End Get
    End Property

    Public ReadOnly Property ResolverNameField() As FieldTypes.SystemUserNameField
        Get
            Return myResolverNameField
        End Get
    End Property

    Public ReadOnly Property ResolvedDateField() As FieldTypes.DateTimeField
        Get
            Return myResolvedDateField
        End Get
    End Property

    Public ReadOnly Property CreationUserField() As FieldTypes.SystemUserNameField
        Get
            Return myChangeTracker.CreationUserField
        End Get
    End Property

    Public ReadOnly Property CreationTimeField() As FieldTypes.DateTimeField
        Get
            Return myChangeTracker.CreationTimeField
        End Get
    End Property

    ''' <summary>
    ''' Each Grant method grants per role on the add/edit view and checks each role as it goes. A
    ''' Nothing entry therefore throws ArgumentException after earlier roles were already granted,
    ''' and an empty list does nothing. This one allows selecting only rows matched by
    ''' ContainsSystemUserExpression on the creator field.
    ''' </summary>
    Public Sub GrandReadOwn(ByVal ParamArray roles As Role())
        For Each role As Role In roles
            If role Is Nothing Then
                Throw New ArgumentException("roles must not contain Nothing.", "roles")
            End If

            Me.AddEditView.Permissions.Grant(role, Operations.SelectFromAllTables).SelectRestriction = New RowRestrictionExpressions.ContainsSystemUserExpression(Me.CreationUserField)
        Next
    End Sub
    ''' <summary>
    ''' Grants selecting with no row restriction, so the role sees every reminder.
    ''' </summary>
    Public Sub GrantReadAll(ByVal ParamArray roles As Role())
        For Each role As Role In roles
            If role Is Nothing Then
                Throw New ArgumentException("roles must not contain Nothing.", "roles")
            End If

            Me.AddEditView.Permissions.Grant(role, Operations.SelectFromAllTables).SelectRestriction = Nothing
        Next
    End Sub
    ''' <summary>
    ''' Grants Operations.Full, with selection limited to rows matched on the creator field as in
    ''' GrandReadOwn.
    ''' </summary>
    Public Sub GrantEditOwn(ByVal ParamArray roles As Role())
        For Each role As Role In roles
            If role Is Nothing Then
                Throw New ArgumentException("roles must not contain Nothing.", "roles")
            End If

            Me.AddEditView.Permissions.Grant(role, Operations.Full).SelectRestriction = New RowRestrictionExpressions.ContainsSystemUserExpression(Me.CreationUserField)
        Next
    End Sub
    ''' <summary>
    ''' Grants Operations.Full with the select restriction cleared, covering every row.
    ''' </summary>
    Public Sub GrantEditAll(ByVal ParamArray roles As Role())
        For Each role As Role In roles
            If role Is Nothing Then
                Throw New ArgumentException("roles must not contain Nothing.", "roles")
            End If

            Me.AddEditView.Permissions.Grant(role, Operations.Full).SelectRestriction = Nothing
        Next
    End Sub
        Public Overrides ReadOnly Property IsInfrastructureTable() As Boolean
            Get
                Return True
            End Get
        End Property

End Class

End Namespace
