Namespace DataChangeRequests

  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' Determines how to treat a table row in the change request process
  ''' </summary>
  ''' -----------------------------------------------------------------------------
  Public Enum TableRequest
    ''' <summary>
    ''' Update has the implicit value 0, so it is what an unassigned TableRequest holds. Insert is 1
    ''' and Delete is 2.
    ''' </summary>
    Update
    Insert
    Delete
  End Enum


  ''' <summary>
  ''' Callback signature for filtering fields displaying in the change request to the
  ''' end user. Return true if the field is availabe.
  ''' </summary>
  ''' <param name="args"></param>
  ''' <returns></returns>
  Public Delegate Function FieldRequestFilter(ByVal args As FieldRequestFilterArgs) As Boolean

  ''' <summary>
  ''' Callback delegate to filter the table rows; return true if it shall be available.
  ''' </summary>
  ''' <param name="args"></param>
  Public Delegate Function TableRequestFilter(ByVal args As TableRequestFilterArgs) As Boolean

End Namespace
