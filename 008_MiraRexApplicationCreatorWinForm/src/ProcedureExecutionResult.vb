''' <summary>
''' The outcome of a procedure run. Its two constructors tell an executed run, which carries values
''' after execution and a row count, from one that was not executed. Both record whether the
''' procedure has output parameters and whether the calling dialog should close.
''' </summary>
Public Class ProcedureExecutionResult

  ''' <summary>
  ''' Executed-run constructor: the values array must not be Nothing and rowCount must be 0 or more;
  ''' WasExecuted becomes True.
  ''' </summary>
  Public Sub New(ByVal procedureHasOutputParameters As Boolean, ByVal parameterValuesAfterExecution() As Object, _
   ByVal rowCount As Integer, ByVal closeDialog As Boolean)

    If parameterValuesAfterExecution Is Nothing Then Throw New ArgumentNullException("parameterValuesAfterExecution")
    If rowCount < 0 Then _
     Throw New ArgumentOutOfRangeException("rowCount", "rowCount must not be negative.")

    Me.myProcedureHasOutputParameters = procedureHasOutputParameters
    Me.myWasExecuted = True
    Me.myParameterValuesAfterExecution = parameterValuesAfterExecution
    Me.myRowCount = rowCount
    Me.myCloseDialog = closeDialog

  End Sub

  ''' <summary>
  ''' The not-executed constructor leaves the parameter values as Nothing and RowCount at 0, so
  ''' check WasExecuted before reading them.
  ''' </summary>
  Public Sub New(ByVal procedureHasOutputParameters As Boolean, ByVal closeDialog As Boolean)

    Me.myProcedureHasOutputParameters = procedureHasOutputParameters
    Me.myWasExecuted = False
    Me.myCloseDialog = closeDialog

  End Sub

  Private myParameterValuesAfterExecution() As Object

  Private ReadOnly myProcedureHasOutputParameters As Boolean
  Public ReadOnly Property ProcedureHasOutputParameters() As Boolean
    Get
      Return Me.myProcedureHasOutputParameters
    End Get
  End Property

  Private ReadOnly myWasExecuted As Boolean
  Public ReadOnly Property WasExecuted() As Boolean
    Get
      Return Me.myWasExecuted
    End Get
  End Property

  ''' <summary>
  ''' Unlike ProcedureExecutionArguments.GetParameterValues, this returns the stored array itself,
  ''' so changes made by the caller show up in this result.
  ''' </summary>
  Public Function GetParameterValuesAfterExecution() As Object()
    Return Me.myParameterValuesAfterExecution
  End Function

  Private ReadOnly myRowCount As Integer
  Public ReadOnly Property RowCount() As Integer
    Get
      Return Me.myRowCount
    End Get
  End Property

  Private ReadOnly myCloseDialog As Boolean
  Public ReadOnly Property CloseDialog() As Boolean
    Get
      Return Me.myCloseDialog
    End Get
  End Property

End Class
