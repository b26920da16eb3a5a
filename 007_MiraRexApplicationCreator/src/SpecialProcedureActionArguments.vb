''' <summary>The SpecialProcedureActionArguments class stores the arguments of a requested special procedure.</summary>
''' <remarks><p class="Remarks">A special procedure is a method which is defined in code.</p></remarks>
Public Class SpecialProcedureActionArguments
#Region " Constructors "
    Public Sub New(ByVal procedure As Procedure, ByVal ParamArray parameters() As Object)
        ' Check for parameter errors
        If procedure Is Nothing Then Throw New ArgumentNullException("procedure")
        If parameters Is Nothing Then Throw New ArgumentNullException("parameters")
        ' Fewer arguments than parameters are allowed. For example, 2 arguments for 3 parameters
        ' fill only the first two names, and the third gets no entry.
        If parameters.Length > procedure.Parameters.Count Then Throw New ArgumentException("parameters must not have more elements than the procedure has parameters.")

        ' Store the information
        myProcedure = procedure

        ' Add all parameters to the collection
        For ParameterIndex As Integer = 0 To parameters.Length - 1
            ' Arguments are matched to parameter names by position, so their order must follow
            ' procedure.Parameters.
            myParameters.Add(procedure.Parameters(ParameterIndex).Name, parameters(ParameterIndex))
        Next ParameterIndex
    End Sub
#End Region

#Region " Procedure "
    Public ReadOnly Property Procedure() As Procedure
        Get
            Return myProcedure
        End Get
    End Property
    Private myProcedure As Procedure
#End Region

#Region " Parameters "
    Public ReadOnly Property Parameters() As IdentifierNameValuePairCollection
        Get
            Return myParameters
        End Get
    End Property
    Private myParameters As New IdentifierNameValuePairCollection(True)
#End Region
End Class
