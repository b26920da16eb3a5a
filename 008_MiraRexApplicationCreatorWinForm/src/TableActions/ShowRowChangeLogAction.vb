Namespace TableActions

  ''' <summary>
  '''   Table action that shows the row change log for a specific row. Offered if the
  '''   currently logged in user is in one of the row change log table's
  '''   <see cref="RowChangeLogTable.GlobalLogReaderRoles" />.
  ''' </summary>
  Friend Class ShowRowChangeLogAction
    Inherits TableActionBase

#Region "Fields"

    ''' <summary>
    ''' The row change log table.
    ''' </summary>
    Private myLinkTable As TableTypes.RowChangeLogLinkTable

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Creates a new instance of <c>ShowRowChangeLogAction</c> that
    ''' offers row change log data for <paramref name="linkTable" />.
    ''' </summary>
    ''' <param name="linkTable">The link table for which to offer row change log data.</param>
    Friend Sub New(linkTable As TableTypes.RowChangeLogLinkTable)
      MyBase.New("ShowRowChangeLog", TableActionOptions.AllowedWithoutForm Or TableActionOptions.AllowedOnMasterForm Or _
                 TableActionOptions.AllowedOnDetailForm Or TableActionOptions.AllowedOnAnyAvailableRow)

      ' Checked here because MayOffer and Action both dereference the link table.
      If linkTable Is Nothing Then Throw New ArgumentNullException("linkTable")

      Me.FriendlyName = "Datensatzänderungen anzeigen"
      Me.Description = "Zeigt protokollierte Änderungen an diesem Datensatz an."
      Me.myLinkTable = linkTable
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' The action is only offered if it <see cref="MayOffer"/> and if the
    ''' currently logged in user is in one of the 
    ''' <see cref="RowChangeLogTable.GlobalLogReaderRoles" />.
    ''' </summary>
    Public Overrides Function MayOffer(args As TableActionArgs) As Boolean
      ' Roles are checked only if the base conditions pass. An empty GlobalLogReaderRoles list
      ' means the action is never offered.
      If MyBase.MayOffer(args) Then
        For Each role As Role In Me.myLinkTable.RowChangeLogTable.GlobalLogReaderRoles
          ' One matching role is enough.
          If DefaultObjects.RoleMembershipChecker.CurrentUserIsInRole(role) Then
            Return True
          End If
        Next
      End If

      Return False
    End Function

#End Region

#Region "Action"

    ''' <summary>
    ''' Shows the logged change data for <paramref name="args" />.
    ''' </summary>
    ''' <param name="args">The arguments to the action.</param>
    Public Overrides Sub Action(args As TableActionArgs)
      If args Is Nothing Then Throw New ArgumentNullException("args")

      Dim template As New FindViewSearchTemplate("RowChangeLog", Me.myLinkTable.RowChangeLogTable)
      ' The caption is the logged table's friendly name followed by the invoking row's
      ' description, so each opened log names the row it belongs to.
      template.FriendlyName = "Datensatzänderungen für " & Me.myLinkTable.ChangeLoggedRowField. _
                           MasterTable.FriendlyName & " " & Me.myLinkTable.ChangeLoggedRowField. _
                           MasterTable.RowDescription(args.InvokingPrimaryKey)
      ' Limits the log search to entries whose logged row id is the invoking row's key.
      template.Criteria.Add(Me.myLinkTable.RowChangeLogTable.LoggedRowIdField, args.InvokingPrimaryKey)
      Dim result As FindResult = FindDialog.FindPrimaryKeys(ApplicationCompleter.DefaultApplicationCompleter, template,
                                                              False, True)
      ' Any other result type opens nothing.
      If result.ResultType = FindResult.FindResultType.KeyFound Then
        ' All found keys are passed, so the log form gets every matching entry, not only the
        ' first.
        ApplicationCompleter.DefaultApplicationCompleter.ShowDatabaseForm(Me.myLinkTable.RowChangeLogTable.MasterForm,
                                                                result.GetAllFoundPrimaryKeys())
      End If
    End Sub

#End Region

  End Class

End Namespace
