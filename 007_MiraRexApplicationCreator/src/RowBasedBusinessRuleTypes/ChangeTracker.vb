Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.UpdateActions
Imports MiraRex.ApplicationCreator.HintTypes

Namespace RowBasedBusinessRuleTypes
  ''' <summary>
  ''' Sets the creation and/or the last-update fields for a specific table.
  ''' </summary>
  ''' <remarks>
  ''' <para>
  ''' It is not checked whether the fields are already being set by other means or were already there.
  ''' </para>
  ''' <para>
  ''' The <see cref="FieldTypes.SystemUserNameField"/> fields created by this are set from
  ''' <see cref="FieldTypes.SystemUserNameField.GetCurrentUserName()"/>.
  ''' </para>
  ''' </remarks>
  Public Class ChangeTracker
    Inherits RowBasedBusinessRuleBase

    Public Const CreationTimeFieldName = "CreationTime"
    Public Const CreationUserFieldName = "CreationUser"
    Public Const LastUpdateTimeFieldName = "LastUpdateTime"
    Public Const LastUpdateUserFieldName = "LastUpdateUser"

    Private myCreationTimeField As DateTimeField
    Private myCreationUserField As SystemUserNameField
    Private myLastUpdateTimeField As DateTimeField
    Private myLastUpdateUserField As SystemUserNameField

    ''' <summary>
    ''' Builds only the field objects. The constructors decide whether they go straight into the
    ''' table or into an update package.
    ''' </summary>
    Private Sub CreateFields( _
      ByVal table As Table, ByVal trackCreation As Boolean, ByVal trackLastUpdate As Boolean)

      ' Checked before the flags, so a null table is reported even when both flags are False.
      If table Is Nothing Then Throw New System.ArgumentNullException("Table")
      ' Guarantees that CreationTracked or LastUpdateTracked, or both, is True for every instance.
      ' Nothing has been created yet when this throws.
      If trackCreation = False And trackLastUpdate = False Then _
        Throw New ArgumentException("trackCreation und trackLastUpdate dürfen nicht beide False sein.")

      If trackCreation Then
        myCreationTimeField = _
          New DateTimeField( _
            CreationTimeFieldName, False, DateTimeField.DateTimeUsage.DateAndTime)
        With myCreationTimeField
          .FriendlyName = "angelegt am"
          .IsNullable = True
          .UserInterface = Field.UserInterfaceOption.VisibleReadOnly
          .FormatString = "G"
          .Hints.Add(New RowDuplicatorFieldHint() With {.CopyFieldValue = False})
        End With

        myCreationUserField = _
          New SystemUserNameField( _
            CreationUserFieldName, SystemUserNameField.FieldUsage.ServerFilledNotNullable)
        With myCreationUserField
          .FriendlyName = "angelegt von"
          .IsNullable = True
        End With
      End If

      If trackLastUpdate Then
        myLastUpdateTimeField = _
          New DateTimeField(LastUpdateTimeFieldName, False, DateTimeField.DateTimeUsage.DateAndTime)
        With myLastUpdateTimeField
          .FriendlyName = "zuletzt geändert am"
          .IsNullable = True
          .UserInterface = Field.UserInterfaceOption.VisibleReadOnly
          .FormatString = "G"
        End With

        myLastUpdateUserField = _
          New SystemUserNameField( _
            LastUpdateUserFieldName, SystemUserNameField.FieldUsage.UserFilledNotNullable)
        With myLastUpdateUserField
          .FriendlyName = "zuletzt geändert von"
          .IsNullable = True
          .UserInterface = Field.UserInterfaceOption.VisibleReadOnly
        End With
      End If
    End Sub

    ''' <summary>
    ''' Creates the rule and adds the necessary fields to <paramref name="table"/>.
    ''' </summary>
    ''' <param name="table"></param>
    ''' <param name="trackCreation">
    ''' Specifies whether to create a <see cref="CreationTimeFieldName"/> and a
    ''' <see cref="CreationUserFieldName"/> field in <paramref name="table"/>.
    ''' </param>
    ''' <param name="trackLastUpdate">
    ''' Specifies whether to create a <see cref="LastUpdateTimeFieldName"/> and a
    ''' <see cref="LastUpdateUserFieldName"/> field in <paramref name="table"/>.
    ''' </param>
    ''' <remarks></remarks>
    Public Sub New( _
      ByVal table As Table, _
      ByVal trackCreation As Boolean, _
      ByVal trackLastUpdate As Boolean _
    )
      ' Adds the fields to table.Fields directly. The package overload creates the columns through
      ' update actions instead.
      Call MyBase.New()
      Call CreateFields(table, trackCreation, trackLastUpdate)
      If trackCreation Then
        table.Fields.Add(myCreationTimeField)
        table.Fields.Add(myCreationUserField)
      End If

      If trackLastUpdate Then
        table.Fields.Add(myLastUpdateTimeField)
        table.Fields.Add(myLastUpdateUserField)
      End If
    End Sub

    ''' <summary>
    ''' Creates the rule and adds the necessary fields to <paramref name="table"/> and
    ''' <paramref name="package"/>.
    ''' </summary>
    ''' <param name="table"></param>
    ''' <param name="trackCreation">
    ''' Specifies whether to create a <see cref="CreationTimeFieldName"/> and a
    ''' <see cref="CreationUserFieldName"/> field in <paramref name="table"/>.
    ''' </param>
    ''' <param name="trackLastUpdate">
    ''' Specifies whether to create a <see cref="LastUpdateTimeFieldName"/> and a
    ''' <see cref="LastUpdateUserFieldName"/> field in <paramref name="table"/>.
    ''' </param>
    ''' <remarks></remarks>
    Public Sub New(ByVal table As Table, ByVal trackCreation As Boolean, _
      ByVal trackLastUpdate As Boolean, ByVal package As UpdatePackage)
      ' Leaves table.Fields untouched and only queues AddField actions: for each pair, the time
      ' field first, then the user field.
      Call MyBase.New()
      Call CreateFields(table, trackCreation, trackLastUpdate)
      If trackCreation Then
        package.UpdateActions.Add(New UpdateActions.AddField(table, myCreationTimeField))
        package.UpdateActions.Add(New UpdateActions.AddField(table, myCreationUserField))
      End If

      If trackLastUpdate Then
        package.UpdateActions.Add(New UpdateActions.AddField(table, myLastUpdateTimeField))
        package.UpdateActions.Add(New UpdateActions.AddField(table, myLastUpdateUserField))
      End If
    End Sub

    ''' <summary>
    ''' A user field is always created together with its time field, so testing the time field alone
    ''' tells whether the pair exists.
    ''' </summary>
    Public ReadOnly Property CreationTracked() As Boolean
      Get
        Return myCreationTimeField IsNot Nothing
      End Get
    End Property

    Public ReadOnly Property LastUpdateTracked() As Boolean
      Get
        Return myLastUpdateTimeField IsNot Nothing
      End Get
    End Property

    Public ReadOnly Property CreationTimeField() As FieldTypes.DateTimeField
      Get
        Return myCreationTimeField
      End Get
    End Property

    Public ReadOnly Property CreationUserField() As FieldTypes.SystemUserNameField
      Get
        Return myCreationUserField
      End Get
    End Property

    Public ReadOnly Property LastUpdateTimeField() As FieldTypes.DateTimeField
      Get
        Return myLastUpdateTimeField
      End Get
    End Property

    Public ReadOnly Property LastUpdateUserField() As FieldTypes.SystemUserNameField
      Get
        Return myLastUpdateUserField
      End Get
    End Property

    Public Overrides Sub InterceptBeforeSave(ByVal args As InterceptionArgs)
      ' Read once per save. Every row saved together gets the same time and user, and an added row
      ' gets equal creation and last-update values. Now() is local time.
      Dim dt As System.DateTime = Now()
      Dim userName As String = SystemUserNameField.GetCurrentUserName()

      For Each row As DataRow In args.ChangedRows
        'CreationTimeField/-UserField auf dt/userName setzen
        If row.RowState = DataRowState.Added And Me.CreationTracked Then
          If Convert.IsDBNull(row(Me.myCreationTimeField.Name)) Then row(Me.myCreationTimeField.Name) = dt
          If Convert.IsDBNull(row(Me.myCreationUserField.Name)) Then row(Me.myCreationUserField.Name) = userName
        End If

        'LastUpdateTimeField/-UserField auf dt/userName setzen
        If (row.RowState = DataRowState.Added Or row.RowState = DataRowState.Modified) And _
          Me.LastUpdateTracked Then

          ' Overwritten unconditionally for added and modified rows. Deleted rows are skipped.
          row(Me.myLastUpdateTimeField.Name) = dt
          row(Me.myLastUpdateUserField.Name) = userName
        End If
      Next
    End Sub
  End Class
End Namespace
