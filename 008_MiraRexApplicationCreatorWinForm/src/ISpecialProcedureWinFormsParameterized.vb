''' <summary>
''' Gives read-write access to the SpecialProcedureWinFormsArguments used to execute a parameterized
''' procedure.
''' </summary>
Public Interface ISpecialProcedureWinFormsParameterized
    Property ExecutionArguments() As SpecialProcedureWinFormsArguments
End Interface
