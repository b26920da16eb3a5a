Namespace DataOverview

  ''' <summary>
  ''' A command that can be executed from a data overview.
  ''' </summary>
  Public Interface IDataOverviewCommand
    Inherits INamedObject, IHintable

    ''' <summary>
    ''' Tells whether the command can run with args. Execute takes the same argument type, so both
    ''' can be evaluated against one instance.
    ''' </summary>
    Function CanExecute(ByVal args As DataOverviewCommandArgs) As Boolean

    ''' <summary>
    ''' Performs the command with the same kind of arguments that CanExecute was asked about.
    ''' </summary>
    Sub Execute(ByVal args As DataOverviewCommandArgs)

    Property IsImportant As Boolean

    ReadOnly Property WillOpenForm As Boolean

  End Interface

  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' Interacts with the user interface layer.
  ''' </summary>
  ''' -----------------------------------------------------------------------------
  Public Interface IDataOverviewUserInterfaceConnector

    ''' <summary>
    ''' Reloads the data in the overview, except these data have been declared offline.
    ''' <paramref name="force"/> is set to <c>true</c>, the reloading is done even if
    ''' the <see cref="DataOverviewDefinition.PreventDataReload"/> property is set to <c>true</c>.
    ''' </summary>
    ''' <param name="force">If set to <c>true</c>, the data are reloaded even if reloading is not allowed.</param>
    ''' <param name="resetLastRowReIdentification">If set to <c>true</c>, the data are reloaded without storing the last row position and the first row is always the one to be displayed.</param>
    Sub ReloadData(ByVal force As Boolean, ByVal resetLastRowReIdentification As Boolean)


    ''' <summary>
    ''' Turns on and off the possibility to reload the data.
    ''' </summary>
    Property ReloadDataEnabled() As Boolean

    ''' <summary>
    ''' Shows whether the Selection in the DataGridView can be copied to the Clipboard
    ''' </summary>
    ReadOnly Property CanCopyToClipboard() As Boolean

    ''' <summary>
    ''' Copies the Selection in the overview grid to the clipboard
    ''' </summary>
    Sub CopyDataToClipboard()

    ''' <summary>
    ''' Sets the input focus to the first filter field.
    ''' </summary>
    Sub SetFocusToFirstFilterField()

    ''' <summary>
    ''' Sets the input focus to <paramref name="filterField"/>.
    ''' </summary>
    ''' <param name="filterField">Existing filter field.</param>
    Sub SetFocusToFilterField(ByVal filterField As Field)

    ''' <summary>
    ''' Enables or disables the user interface control bound to <paramref name="filterField"/>.
    ''' </summary>
    ''' <param name="filterField">Existing filter field.</param>
    ''' <param name="enable">If set to <c>true</c>, the user interface control becomes enabled. Otherwise it becomes disabled.</param>
    Sub EnableFilterField(ByVal filterField As Field, ByVal enable As Boolean)

    ''' <summary>
    ''' Presents message as a warning and returns the user's response as a Boolean.
    ''' </summary>
    Function QueryWarning(message As String) As Boolean

    ''' <summary>
    ''' Asks a question with three possible answers, returned as YesNoCancelValue: Yes 0, No 1,
    ''' Cancel 2.
    ''' </summary>
    Function QueryYesNoCancelMessage(ByVal message As String) As YesNoCancelValue

    ''' <summary>
    ''' Reloads the reference data shown in the filter fields.
    ''' </summary>
    Sub ReloadReferenceData()

  End Interface

End Namespace
