Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.DataOverview

Namespace DataOverviewCommands

    ''' <summary>
    ''' Opens the master form of Table for the Guid found in Field of the selected row. There is one
    ''' instance per primary key or reference field.
    ''' </summary>
    Public Class ShowMasterForm
        Inherits DataOverviewSelectedRowCommandBase

        ''' <summary>
        ''' Extracts the name of the command out of the <paramref name="field"/>.
        ''' </summary>
        ''' <param name="field">The <see cref="Field"/> to generate the name from.</param>
        ''' <returns>The name of the command.</returns>
        Private Overloads Shared Function GetCommandName(field As GuidField) As String
            ' The table name is included when the field has a parent, so equally named fields in
            ' different tables get distinct command names. For example, table "Order" and field
            ' "Id" give "ShowMasterFormTableOrderFieldId".
            If field.Parent Is Nothing Then
                Return "ShowMasterFormField" & field.Name
            Else
                Return "ShowMasterFormTable" & field.Parent.Name & "Field" & field.Name
            End If
        End Function

        ''' <summary>
        ''' Initializes a new instance of the <see cref="ShowMasterForm"/> class with the specified field.
        ''' </summary>
        ''' <param name="field">The <see cref="Field"/> on whose value the command will work.</param>
        Public Sub New(field As PrimaryKeyField)
            MyBase.New(ShowMasterForm.GetCommandName(field), field, False)
            Me.FriendlyName = field.Parent.FriendlyName & " öffnen"
            Me.Description = "Öffnet den gewählten Datensatz " & field.Parent.FriendlyName
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the <see cref="ShowMasterForm"/> class with the specified field.
        ''' </summary>
        ''' <param name="field">The <see cref="Field"/> on whose value the command will work.</param>
        Public Sub New(field As ReferenceField)
            MyBase.New(ShowMasterForm.GetCommandName(field), field, False)
            Me.FriendlyName = field.FriendlyName & " öffnen"
            Me.Description = "Öffnet den gewählten Datensatz in " & field.FriendlyName
        End Sub

        ''' <summary>
        ''' Opens the master form of <see cref="DataOverviewSelectedRowCommandBase.Table"/> for the selected row.
        ''' </summary>
        ''' <param name="args">The <see cref="DataOverviewCommandArgs"/> to execute the command with.</param>
        Public Overrides Sub Execute(args As DataOverviewCommandArgs)
            Dim selectedGuid As Guid = Me.GetFieldGuid(args)
            ' Execute does not rely on CanExecute having been called first. An empty Guid opens
            ' nothing.
            If selectedGuid <> Guid.Empty Then
                ApplicationCompleter.DefaultApplicationCompleter.ShowDatabaseForm(Me.Table.MasterForm, selectedGuid)
            End If
        End Sub

    End Class

End Namespace
