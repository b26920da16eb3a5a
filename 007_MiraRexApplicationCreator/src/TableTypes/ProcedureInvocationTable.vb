' Defines the table of procedure invocations that belong to a procedure invocation group, ordered
' within each group by an execution-order sequence. Each row stores invocation info, and a field
' rule derives a hidden description from it. That description also takes part in the default
' index. RegisterVersioningScopes adds an update package that shrinks the description column in
' existing databases from its declared length to a shorter one.
Namespace TableTypes

Partial Public Class ProcedureInvocationTable
    Inherits Table

    ''' <summary>
    ''' Declared length of the description; the update package later reduces existing columns to
    ''' NewDescriptionLength, from 1000 to 400.
    ''' </summary>
    Private Const OriginalDescriptionLength As Integer = 1000
    Private Const NewDescriptionLength As Integer = 400

    Private myProcedureInvocationGroupField As FieldTypes.ReferenceField
    Private myDescriptionField As FieldTypes.StringField
    Private myProcedureInvocationInfoField As FieldTypes.ProcedureInvocationInfoField

    Friend Sub New(ByVal parentTable As ProcedureInvocationGroupTable)
        MyBase.New("ProcedureInvocation")
        If parentTable Is Nothing Then
            Throw New ArgumentNullException
        End If

        Me.FriendlyName = "Befehlsaufruf"
        Me.ManyRowsExpected = True
        Me.MaxUIOperations = (Operations.SelectFromAllTables Or Operations.UpdateFirstTable Or Operations.DeleteFromFirstTable)

        myProcedureInvocationGroupField = New FieldTypes.ReferenceField(parentTable, False, FieldTypes.ReferenceField.ReferenceType.OneToMany, True)
        Me.Fields.Add(myProcedureInvocationGroupField)

        Me.Fields.Add(New FieldTypes.RowSequenceField("ExecutionOrder")).FriendlyName = "Ausführungsreihenfolge"

        myProcedureInvocationInfoField = New FieldTypes.ProcedureInvocationInfoField("Info", False)
        Me.myProcedureInvocationInfoField.FriendlyName = "Befehl"
        Me.Fields.Add(myProcedureInvocationInfoField)

        myDescriptionField = New FieldTypes.StringField("Description", False, 1, OriginalDescriptionLength)
        Me.myDescriptionField.FriendlyName = "Beschreibung"
        Me.myDescriptionField.UserInterface = Field.UserInterfaceOption.Hidden
        Me.Fields.Add(myDescriptionField)

        ' The change tracker must be added here, because RegisterVersioningScopes looks up its
        ' creation time field for the index swap.
        Me.RowBasedBusinessRules.Add(New RowBasedBusinessRuleTypes.ChangeTracker(Me, True, False))

        ' Unique default and row-describing index; including the primary key keeps it unique even
        ' when group, order and description repeat.
        With Me.Indexes.Add
            .Fields.Add(myProcedureInvocationGroupField)
            .Fields.Add(RowSequenceField)
            .Fields.Add(myDescriptionField)
            .Fields.Add(PrimaryKeyField)
            .Unique = True
            .SetDefault()
            .SetRowDescribing()
        End With

        ' Keeps the description field filled from the invocation info field.
        Me.FieldBasedBusinessRules.Add(New FieldBasedBusinessRuleTypes.ProcedureInvocationInfoDescriptionGenerator(myProcedureInvocationInfoField, myDescriptionField))
    End Sub

    Public ReadOnly Property ProcedureInvocationGroupField() As FieldTypes.ReferenceField
        Get
            Return myProcedureInvocationGroupField
        End Get
    End Property
    Public ReadOnly Property ProcedureInvocationInfoField() As FieldTypes.ProcedureInvocationInfoField
        Get
            Return myProcedureInvocationInfoField
        End Get
    End Property

    Public Overrides ReadOnly Property IsInfrastructureTable() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides Sub RegisterVersioningScopes(ByVal application As ApplicationDescription)
        MyBase.RegisterVersioningScopes(application)

        ' The scope ID is fixed, so the check below finds a scope that is already registered and
        ' does not add it twice.
        Dim versioningScopeID As System.Guid = New Guid("{EDDE7D1C-DE0B-4DA2-948F-3CCA79370218}")
        If application.VersioningScopes.Contains(versioningScopeID) Then
            'no need to enhance (already done), so exit now
            Exit Sub
        End If

        Dim versioningScope As VersioningScope = New VersioningScope(versioningScopeID, NameOf(ProcedureInvocationTable) & "VersioningScope")
        application.VersioningScopes.Add(versioningScope)
        With versioningScope
            Dim updatePkg As UpdatePackage = .UpdatePackages.Add(New UpdatePackage(#10/20/2014 6:15:00 PM#))
            With updatePkg
                Dim myChangeTrackerCreationTimeField As FieldTypes.DateTimeField = Me.RowBasedBusinessRules.FindFirst(Of RowBasedBusinessRuleTypes.ChangeTracker).CreationTimeField

                ' The three actions run in this order: the description is swapped out of the
                ' indexes for the creation time, its length is cut to 400, and then it is swapped
                ' back. This way the column is altered while no index includes it.
                .UpdateActions.Add(New UpdateActions.ReplaceFieldInIndexes(Me.myDescriptionField, myChangeTrackerCreationTimeField))
                .UpdateActions.Add(New UpdateActions.ChangeStringFieldMaxLength(Me.myDescriptionField, NewDescriptionLength))
                .UpdateActions.Add(New UpdateActions.ReplaceFieldInIndexes(myChangeTrackerCreationTimeField, Me.myDescriptionField))
            End With
        End With
    End Sub

End Class

End Namespace
