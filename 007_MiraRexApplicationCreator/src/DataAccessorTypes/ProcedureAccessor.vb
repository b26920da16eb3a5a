Namespace DataAccessorTypes
  ''' <summary>
  ''' A ProcedureAccessor allows you to access data from the result of a procedure.
  ''' </summary>
  Public Class ProcedureAccessor
    Inherits DataAccessor

#Region "Constructors"
    ''' <summary>
    ''' Creates a new ProcedureAccessor for the given procedure.
    ''' </summary>
    ''' <param name="procedure">The procedure to be executed.</param>
    Public Sub New(ByVal procedure As Procedure)
      MyBase.New(DefaultObjects.DBFactory, procedure)
    End Sub

    ''' <summary>
    ''' Creates a new ProcedureAccessor for the procedure with the given name
    ''' </summary>
    ''' <param name="procedureName">The name of the procedure to be executed.</param>
    Public Sub New(ByVal procedureName As String)
      ' The name is resolved against DefaultObjects.ApplicationDescription when the accessor is
      ' built, so the procedure must already be defined there at that moment.
      MyBase.New(DefaultObjects.DBFactory, DefaultObjects.ApplicationDescription.Database.Procedures(procedureName))
    End Sub
#End Region

  End Class

End Namespace
