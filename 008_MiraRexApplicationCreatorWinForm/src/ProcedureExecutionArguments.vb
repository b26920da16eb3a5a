' An immutable bundle of what is needed to run a procedure: the procedure, report option, copy
' count, target file, an optional parameters dialog and positional parameter values. The
' constructor checks everything up front. Readers can then rely on a non-null procedure, at least
' one copy, a non-empty file name and no more values than the procedure has parameters.
Imports MiraRex.ApplicationCreator

Public Class ProcedureExecutionArguments

  ''' <summary>
  ''' Because of ParamArray, callers may pass no values and get an empty array. Fewer values than
  ''' parameters is allowed: two values for a three-parameter procedure pass, four fail.
  ''' parametersDialog is not checked and may be Nothing.
  ''' </summary>
  Public Sub New(ByVal procedure As Procedure, ByVal reportOption As ReportExecutionOption, _
   ByVal numberOfPrintCopies As Short, ByVal targetFileName As String, _
   ByVal parametersDialog As System.Windows.Forms.Form, ByVal ParamArray parameterValues() As Object)

    If procedure Is Nothing Then Throw New ArgumentNullException("procedure")
    If numberOfPrintCopies < 1 Then _
     Throw New ArgumentOutOfRangeException("numberOfPrintCopies", "numberOfPrintCopies must be greater than 0.")
    ' An empty string is rejected with ArgumentNullException just like Nothing.
    If String.IsNullOrEmpty(targetFileName) Then Throw New ArgumentNullException("targetFileName")

    If parameterValues.Length > procedure.Parameters.Count Then _
     Throw New ArgumentException( _
     "parameterValues cannot have more elements than the procedure has parameters.")

    Me.myProcedure = procedure
    Me.myReportOption = reportOption
    Me.myNumberOfPrintCopies = numberOfPrintCopies
    Me.myTargetFileName = targetFileName
    Me.myParametersDialog = parametersDialog
    Me.myParameterValues = parameterValues

  End Sub

  ''' <summary>
  ''' The array is kept as received, so an array passed explicitly by the caller is shared with this
  ''' instance.
  ''' </summary>
  Private ReadOnly myParameterValues() As Object

  Private ReadOnly myProcedure As Procedure
  Public ReadOnly Property Procedure() As Procedure
    Get
      Return Me.myProcedure
    End Get
  End Property

  Private ReadOnly myReportOption As ReportExecutionOption
  Public ReadOnly Property ReportOption() As ReportExecutionOption
    Get
      Return Me.myReportOption
    End Get
  End Property

  Private ReadOnly myNumberOfPrintCopies As Short
  Public ReadOnly Property NumberOfPrintCopies() As Short
    Get
      Return Me.myNumberOfPrintCopies
    End Get
  End Property

  Private ReadOnly myTargetFileName As String
  Public ReadOnly Property TargetFileName() As String
    Get
      Return Me.myTargetFileName
    End Get
  End Property

  Private ReadOnly myParametersDialog As System.Windows.Forms.Form
  Public ReadOnly Property ParametersDialog() As System.Windows.Forms.Form
    Get
      Return Me.myParametersDialog
    End Get
  End Property

  ''' <summary>
  ''' Returns a shallow copy, so callers cannot replace elements of the stored array, though the
  ''' element objects themselves are shared.
  ''' </summary>
  Public Function GetParameterValues() As Object()
    Return DirectCast(Me.myParameterValues.Clone, Object())
  End Function


End Class
