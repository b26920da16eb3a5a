' Defines the table that stores saved ad-hoc queries: an optional parent reference, a caption,
' remarks, the query definition and, in newer schema versions, an IsPublic flag. The update
' package's definition date decides whether IsPublic is created at construction. If it is not,
' RegisterVersioningScopes adds it later through an update action. Role lists are kept in fields
' so ApplyPermissions can run again once the flag exists, which widens read restrictions from
' creator-only rows to creator-or-public rows.
Imports MiraRex.ApplicationCreator.RowBasedBusinessRuleTypes


Namespace TableTypes
Public Class AdHocAnalysisQueryDefinitionTable
	Inherits Table

	Friend Sub New( _
				  ByVal parentTable As Table, _
				  ByVal package As UpdatePackage)
		MyBase.New(DefaultName)

		CreateFields(parentTable, package)
	End Sub


	Public Const DefaultName As String = "AdHocAnalysisQueryDefinition"
	Public Const DefaultCaptionLength As Integer = 255
	Public Const DefaultFriendlyName As String = "Ad-hoc-Abfrage"


	Private Sub CreateFields( _
					  ByVal parentTable As Table, _
					  ByVal package As UpdatePackage)

		MyBase.FriendlyName = DefaultFriendlyName

		' Without a parent table the parent reference is omitted, and the unique index below then
		' covers the caption alone.
		If Not parentTable Is Nothing Then
			myParentReferenceField = New MiraRex.ApplicationCreator.FieldTypes.ReferenceField( _
				parentTable, _
				False, _
				MiraRex.ApplicationCreator.FieldTypes.ReferenceField.ReferenceType.OneToMany, _
				True)
			Fields.Add(myParentReferenceField)
		End If

		myCaptionField = New MiraRex.ApplicationCreator.FieldTypes.StringField( _
			"Bezeichnung", _
			False, _
			1, _
			DefaultCaptionLength)
		Fields.Add(myCaptionField)

		myRemarksField = New MiraRex.ApplicationCreator.FieldTypes.StringField( _
			"Bemerkungen", _
			True, _
			1, _
			1000)
		Fields.Add(myRemarksField)

		myQueryDefinitionField = New FieldTypes.AdHocAnalysisQueryDefinitionField()
		Fields.Add(myQueryDefinitionField)

		' A package dated at or before IsPublicFieldIntroductionTime describes a schema without
		' the flag, so the field is left out here. With no package at all, the flag is always
		' created.
		If package Is Nothing OrElse package.DefinitionDate > IsPublicFieldIntroductionTime Then
			FillIsPublicField()
			Fields.Add(myIsPublicField)
		End If

		myChangeTracker = New ChangeTracker(Me, True, True)
		RowBasedBusinessRules.Add(myChangeTracker)

		' A single unique default index on the parent reference plus the caption, so two queries
		' under the same parent cannot share a caption. The index also describes rows.
		With Indexes.Add()
			If Not myParentReferenceField Is Nothing Then
				.Fields.Add(myParentReferenceField)
			End If
			.Fields.Add(myCaptionField)
			.Unique = True
			.SetDefault()
			.SetRowDescribing()
		End With
	End Sub


	Private Sub FillIsPublicField()
		myIsPublicField = New FieldTypes.BooleanField("IsPublic")
		myIsPublicField.FriendlyName = "für Andere sichtbar"
	End Sub


	''' <summary>
	''' Cut-over point compared with UpdatePackage.DefinitionDate in CreateFields. It is also the
	''' definition date of the package that adds IsPublic.
	''' </summary>
	Private Const IsPublicFieldIntroductionTime As Date = #7/21/2008 11:45:00 AM#


	Public ReadOnly Property ParentReferenceField() As FieldTypes.ReferenceField
		Get
			Return myParentReferenceField
		End Get
	End Property


	Public ReadOnly Property CaptionField() As FieldTypes.StringField
		Get
			Return myCaptionField
		End Get
	End Property


	Public ReadOnly Property RemarksField() As FieldTypes.StringField
		Get
			Return myRemarksField
		End Get
	End Property


	Public ReadOnly Property QueryDefinitionField() As FieldTypes.AdHocAnalysisQueryDefinitionField
		Get
			Return myQueryDefinitionField
		End Get
	End Property


	Public ReadOnly Property IsPublicField() As FieldTypes.BooleanField
		Get
			Return myIsPublicField
		End Get
	End Property


	Public ReadOnly Property ChangeTracker() As ChangeTracker
		Get
			Return myChangeTracker
		End Get
	End Property


	Public Overrides Sub RegisterVersioningScopes( _
							  ByVal application As ApplicationDescription)

		MyBase.RegisterVersioningScopes(application)
		If application Is Nothing Then Throw New ArgumentNullException("application")

		Dim id As New System.Guid("{6241DAD7-E0A5-4ba8-989F-1ED7FA7A56A9}")

		' The scope id is fixed, so repeated calls register the scope and its update package only
		' once.
		If Not application.VersioningScopes.Contains(id) Then
			Dim scope As New VersioningScope(id, "AdHocAnalysisQueryDefinitionTable")
			application.VersioningScopes.Add(scope)

			Dim isPublicPackage As UpdatePackage = scope.UpdatePackages.Add( _
				New UpdatePackage(IsPublicFieldIntroductionTime))
			' Reached only when CreateFields skipped the flag. The field is created now and
			' recorded as added after the query definition field. Permissions are then reapplied
			' so the restrictions can refer to IsPublic.
			If myIsPublicField Is Nothing Then
				FillIsPublicField()
				isPublicPackage.UpdateActions.Add( _
					New UpdateActions.AddField( _
						myQueryDefinitionField, _
						myIsPublicField, _
						UpdateActions.AddField.AddLocation.AfterExistingField))
				ApplyPermissions()
			End If
		End If
	End Sub


#Region "Permissions"
	''' <summary>
	''' Stores the three role lists before applying them, so RegisterVersioningScopes can grant them
	''' again later. A Nothing list grants nothing for that group.
	''' </summary>
	Public Sub SetPermissions( _
			  ByVal selectAllQueriesRoles As Role(), _
			  ByVal modifyOwnQueriesRoles As Role(), _
			  ByVal modifyAllQueriesRoles As Role())

		mySelectAllQueriesRoles = selectAllQueriesRoles
		myModifyOwnQueriesRoles = modifyOwnQueriesRoles
		myModifyAllQueriesRoles = modifyAllQueriesRoles

		ApplyPermissions()
	End Sub


	Private Sub ApplyPermissions()
		Dim permissions As RolePermissionCollection = AddEditView().Permissions

		'Daten anderer Leute sehen
		If Not mySelectAllQueriesRoles Is Nothing Then
			For Each currentRole As Role In mySelectAllQueriesRoles
				' Without IsPublic the restriction is built from CreationUser alone, with the
				' extra True argument. With IsPublic, a row passes if its creator is the current
				' user or its IsPublic is true.
				If myIsPublicField Is Nothing Then
					permissions.Grant( _
									  currentRole, Operations.SelectFromAllTables).SelectRestriction = New RowRestrictionBuilder( _
								  "CURRENTUSER(AdHocAnalysisQueryDefinition.CreationUser)", _
								  True)
				Else
					permissions.Grant( _
									  currentRole, Operations.SelectFromAllTables).SelectRestriction = New RowRestrictionBuilder( _
								  "OR(CURRENTUSER(AdHocAnalysisQueryDefinition.CreationUser), ISTRUE(AdHocAnalysisQueryDefinition.IsPublic))")
				End If
			Next
		End If

		'Eigene Daten ändern
		If Not myModifyOwnQueriesRoles Is Nothing Then
			For Each currentRole As Role In myModifyOwnQueriesRoles
				' Full rights, but modifications are limited to rows created by the current user.
				' Reading is widened to public rows only when the IsPublic field exists.
				With permissions.Grant(currentRole, Operations.Full)
					.SetAdditionalModifyRestrictions( _
									  New RowRestrictionBuilder( _
								  "CURRENTUSER(AdHocAnalysisQueryDefinition.CreationUser)"))
					If Not myIsPublicField Is Nothing Then
						.SelectRestriction = New RowRestrictionBuilder( _
									  "OR(CURRENTUSER(AdHocAnalysisQueryDefinition.CreationUser), ISTRUE(AdHocAnalysisQueryDefinition.IsPublic))")
					End If
				End With
			Next
		End If

		'Alle Daten ändern
		If Not myModifyAllQueriesRoles Is Nothing Then
			For Each currentRole As Role In myModifyAllQueriesRoles
				' Passing Nothing sets no extra modify restriction, so these roles keep full
				' rights on every row.
				permissions.Grant(currentRole, Operations.Full).SetAdditionalModifyRestrictions(Nothing)
			Next
		End If
	End Sub
#End Region


#Region "Fields"
	Private myParentReferenceField As FieldTypes.ReferenceField
	Private myCaptionField As FieldTypes.StringField
	Private myRemarksField As FieldTypes.StringField
	Private myQueryDefinitionField As FieldTypes.AdHocAnalysisQueryDefinitionField
	Private myIsPublicField As FieldTypes.BooleanField

	Private myChangeTracker As ChangeTracker

	Private mySelectAllQueriesRoles As Role()
	Private myModifyOwnQueriesRoles As Role()
	Private myModifyAllQueriesRoles As Role()
#End Region
End Class
End Namespace
