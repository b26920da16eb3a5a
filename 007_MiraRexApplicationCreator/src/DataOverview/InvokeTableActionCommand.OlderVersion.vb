' Wraps a table action as a data overview command that works on the row selected in the overview.
' Both CanExecute and Execute read a Guid key from the command arguments through the given key
' field, look up the matching row in the given table with a new TableAccessor, and hand that row
' to the action in a TableActionArgs. CanExecute asks the action whether it can be offered, and
' Execute runs it. Execute can also reload the overview afterwards.
Option Infer On 

Imports MiraRex.ApplicationCreator.DataAccessorTypes
Imports MiraRex.ApplicationCreator.FieldTypes
Namespace DataOverview
    ' <summary>
    ' Provides a command which can invoke TableActions.
    ' </summary>
    Partial Public Class InvokeTableActionCommand
        Inherits DataOverviewCommandBase

        ' <summary>
        ' Creates a new instance.
        ' </summary>
        ' <param name="table">Mandatory field: Specifies the table in which the action is defined.</param>
        ' <param name="keyField">Mandatory field: Specifies the GuidField storing the primary key of the table.</param>
        ' <param name="action">Mandatory field: Specifies the action to be invoked.</param>
        Public Sub New(ByVal table As Table, ByVal keyField As GuidField, ByVal action As TableActionBase)
            ' The base receives the action's name and its WillOpenForm option, so the action must
            ' be resolved before the table and key checks below run.
            MyBase.New(action.Name, action(TableActionOptions.WillOpenForm))
            If table Is Nothing Then
                Throw New ArgumentNullException("table")
            End If
            If keyField Is Nothing Then
                Throw New ArgumentNullException("keyField")
            End If
            Me.FriendlyName = action.FriendlyName
            myTable = table
            myKeyField = keyField
            myAction = action
        End Sub

        ''' <summary>
        ''' Same as the first constructor, but also sets whether Execute reloads the overview; the
        ''' first constructor leaves that flag at its default False, so its commands never reload.
        ''' </summary>
        Public Sub New(ByVal table As Table, ByVal keyField As GuidField, ByVal action As TableActionBase, ByVal requeryDataOverviewAfterExecution As Boolean)
            MyBase.New(action.Name, action(TableActionOptions.WillOpenForm))
            If table Is Nothing Then
                Throw New ArgumentNullException("table")
            End If
            If keyField Is Nothing Then
                Throw New ArgumentNullException("keyField")
            End If
            Me.FriendlyName = action.FriendlyName
            myTable = table
            myKeyField = keyField
            myAction = action
            myRequeryDataOverviewAfterExecution = requeryDataOverviewAfterExecution
        End Sub

        Public Overrides Function CanExecute(ByVal args As DataOverviewCommandArgs) As Boolean
            Dim nullablePrimaryKey = args.GuidValue(myKeyField)
            ' An empty Guid means no row is selected, so the command is unavailable and no
            ' database lookup happens.
            If nullablePrimaryKey <> Guid.Empty Then
                Dim parentTableAccessor = New TableAccessor(myTable)
                Dim parentRow = parentTableAccessor.FindRow(nullablePrimaryKey)
                If parentRow IsNot Nothing Then
                    ' The two Nothing arguments and the fresh accessor match what Execute passes,
                    ' so the action sees the same context when it is offered and when it runs.
                    Return myAction.CanOffer(New TableActionArgs(myTable, parentRow, Nothing, Nothing, parentTableAccessor))
                End If
            End If
            Return False
        End Function

        Public Overrides Sub Execute(ByVal args As DataOverviewCommandArgs)
            Dim nullablePrimaryKey = args.GuidValue(myKeyField)
            If nullablePrimaryKey <> Guid.Empty Then
                Dim parentTableAccessor = New TableAccessor(myTable)
                Dim parentRow = parentTableAccessor.FindRow(nullablePrimaryKey)
                If parentRow IsNot Nothing Then
                    myAction.Action(New TableActionArgs(myTable, parentRow, Nothing, Nothing, parentTableAccessor))
                    ' Reloads only when the flag is set and a user interface connector is
                    ' attached; without a connector the action runs and no refresh is attempted.
                    If myRequeryDataOverviewAfterExecution AndAlso args.UserInterfaceConnector IsNot Nothing Then
                        args.UserInterfaceConnector.ReloadData(True, False)
                    End If
                End If
            End If
        End Sub

    End Class

End Namespace
