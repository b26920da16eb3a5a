''' <summary>
''' Defines the contract for calculators that fill unbound output fields at run time, plus the
''' argument object passed to Invoke. It carries the accessor, an optional transaction and the row
''' that triggered the calculation.
''' </summary>
Public Interface IRuntimeCalculator

  ReadOnly Property Invocations() As RuntimeCalculatorInvocations
  Sub Invoke(ByVal invokeArgs As RuntimeCalculatorInvocationArgs)

  ReadOnly Property OutputFields() As UnboundFieldCollection
  Sub ResetOutputFieldValues(ByVal accessor As DataAccessor)

  ReadOnly Property InputFieldsForOnFieldValueChangeInvocation() As Generic.HashSet(Of Field)
End Interface

Public Class RuntimeCalculatorInvocationArgs
  Public Sub New(ByVal transaction As IDbTransaction, ByVal accessor As DataAccessor, ByVal invokingRow As DataRow)
    ' Only the accessor is required; transaction and invokingRow may be Nothing.
    If accessor Is Nothing Then Throw New ArgumentNullException("accessor")
    myTransaction = transaction
    myAccessor = accessor
    myInvokingRow = invokingRow
  End Sub

  Private myTransaction As IDbTransaction
  Public ReadOnly Property Transaction() As IDbTransaction
    Get
      Return myTransaction
    End Get
  End Property

  Private myAccessor As DataAccessor
  Public ReadOnly Property Accessor() As DataAccessor
    Get
      Return myAccessor
    End Get
  End Property

  Private myInvokingRow As DataRow
  Public ReadOnly Property InvokingRow() As DataRow
    Get
      ' Deleted or detached rows are reported as Nothing, so callers need not check row state
      ' themselves.
      If myInvokingRow Is Nothing OrElse myInvokingRow.RowState = DataRowState.Deleted OrElse myInvokingRow.RowState = DataRowState.Detached Then Return Nothing
      Return myInvokingRow
    End Get
  End Property

  ''' <summary>
  ''' Reads the ID column as a Guid. Guid.Empty stands for no usable row, including a
  ''' RowNotInTableException while reading.
  ''' </summary>
  Public ReadOnly Property InvokingPrimaryKey() As Guid
    Get
      If Me.InvokingRow Is Nothing Then
        Return Guid.Empty
      Else
        Try
          Return CType(myInvokingRow("ID"), Guid)
        Catch ex As RowNotInTableException
          Return Guid.Empty
        End Try
      End If
    End Get
  End Property
End Class
