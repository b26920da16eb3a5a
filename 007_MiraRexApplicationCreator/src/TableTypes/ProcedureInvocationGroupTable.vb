' Defines a caption table of invocation groups, optionally owned by a parent table, with comments,
' a visible-for-others flag and creation tracking. SetPermissions grants every role full rights on
' this table and on the procedure invocation table. Roles outside the given list are then limited
' to groups they created or that are marked visible, and may modify only their own.
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.RowBasedBusinessRuleTypes
Imports MiraRex.ApplicationCreator.RowRestrictionExpressions

Namespace TableTypes

    Partial Public Class ProcedureInvocationGroupTable
        Inherits CaptionTable

        Public Const MaxCaptionLength As Int32 = 255

        Private myChangeTracker As ChangeTracker
        Private myParentReferenceField As ReferenceField
        Private myCommentsField As StringField
        Private myVisibleForOthersField As BooleanField

        ''' <summary>
        ''' When a parent table is given, its reference goes just before the caption field and at
        ''' the front of the default index. The creating user is appended to the index in every
        ''' case, so the index runs parent, then the base index fields, then the creating user.
        ''' </summary>
        Private Sub CreateFields(ByVal parentTable As Table)
            FriendlyName = "Befehlsgruppe"

            If Not parentTable Is Nothing Then
                myParentReferenceField = New ReferenceField(parentTable, False, ReferenceField.ReferenceType.OneToMany, True)
                Fields.Insert(Fields.IndexOf(CaptionField), myParentReferenceField)
                DefaultIndex.Fields.Insert(0, New IndexField(myParentReferenceField, IndexField.IndexFieldOrdering.Ascending))
            End If

            myCommentsField = New StringField("Comments", True, 1, 1000)
            myCommentsField.FriendlyName = "Bemerkungen"
            Fields.Add(myCommentsField)

            myVisibleForOthersField = New BooleanField("VisibleForOthers")
            myVisibleForOthersField.FriendlyName = "für Andere sichtbar"
            Fields.Add(myVisibleForOthersField)

            myChangeTracker = New ChangeTracker(Me, True, False)
            RowBasedBusinessRules.Add(myChangeTracker)

            DefaultIndex.Fields.Add(New IndexField(myChangeTracker.CreationUserField, IndexField.IndexFieldOrdering.Ascending))
        End Sub

        Friend Sub New()
            MyBase.New("ProcedureInvocationGroup", MaxCaptionLength)
            CreateFields(Nothing)
        End Sub

        Friend Sub New(ByVal parentTable As Table)
            MyBase.New("ProcedureInvocationGroup", MaxCaptionLength)
            CreateFields(parentTable)
        End Sub

        Public ReadOnly Property ParentReferenceField() As ReferenceField
            Get
                Return myParentReferenceField
            End Get
        End Property

        Public ReadOnly Property VisibleForOthersField() As BooleanField
            Get
                Return myVisibleForOthersField
            End Get
        End Property

        Public ReadOnly Property CommentsField() As StringField
            Get
                Return myCommentsField
            End Get
        End Property

        Public ReadOnly Property CreationUserField() As SystemUserNameField
            Get
                Return myChangeTracker.CreationUserField
            End Get
        End Property

        Public ReadOnly Property CreationTimeField() As DateTimeField
            Get
                Return myChangeTracker.CreationTimeField
            End Get
        End Property

        ''' <summary>
        ''' Covers every role of Parent.Parent. Listed roles get their restrictions cleared, so
        ''' calling again with a different list resets earlier limits. With no arguments,
        ''' Array.IndexOf returns -1 for every role, so all roles are restricted.
        ''' </summary>
        Public Sub SetPermissions(ByVal ParamArray fullControlRoles() As Role)
            For Each aRole As Role In Parent.Parent.Roles
                Dim aPermission As RolePermission = AddEditView().Permissions.Grant(aRole, Operations.Full)
                Dim anotherPermission As RolePermission = Parent.ProcedureInvocationTable.AddEditView().Permissions.Grant(aRole, Operations.Full)

                If Array.IndexOf(fullControlRoles, aRole) < 0 Then
                    ' Unlisted roles may read groups they created or that are marked visible, and
                    ' may modify only rows carrying the current system user.
                    aPermission.SelectRestriction = New RowRestrictionBuilder(Me, "OR(CURRENTUSER, ISTRUE(VisibleForOthers))")
                    aPermission.SetAdditionalModifyRestrictions(New ContainsSystemUserExpression(Me))
                    ' Invocations follow their group: they are readable when the group is readable
                    ' and modifiable only when the current user created the group.
                    anotherPermission.SelectRestriction = New RowRestrictionBuilder("IN(ProcedureInvocation, ProcedureInvocationGroup[OR(CURRENTUSER, ISTRUE(VisibleForOthers))])")
                    anotherPermission.SetAdditionalModifyRestrictions(New RowRestrictionBuilder("IN(ProcedureInvocation, ProcedureInvocationGroup[CURRENTUSER])"))
                Else
                    aPermission.SelectRestriction = Nothing
                    aPermission.SetAdditionalModifyRestrictions(Nothing)
                    anotherPermission.SelectRestriction = Nothing
                    anotherPermission.SetAdditionalModifyRestrictions(Nothing)
                End If
            Next
        End Sub

        Public Overrides ReadOnly Property IsInfrastructureTable() As Boolean
            Get
                Return True
            End Get
        End Property

    End Class

End Namespace
