' Base for validators that evaluate other validators. Subclasses decide pass or fail in IsValid,
' and CheckRow then overwrites whatever message the children left with either an empty string or
' this validator's own message.
Namespace RowValidatorTypes
    Public MustInherit Class NestedRowValidatorBase
        Inherits RowValidatorBase

        Private myErrorMessage As String

        Protected Sub New(ByVal action As RowValidatorAction, ByVal errorMessage As String)
            MyBase.New(action)
            ' An empty string is rejected too, so a failure always carries a non-empty message.
            If String.IsNullOrEmpty(errorMessage) Then Throw New ArgumentNullException("errorMessage")
            myErrorMessage = errorMessage
        End Sub

        Public ReadOnly Property ErrorMessage() As String
            Get
                Return myErrorMessage
            End Get
        End Property

        Protected MustOverride Function IsValid(ByVal args As CheckRowArgs) As Boolean

        Public Overrides Sub CheckRow(ByVal args As CheckRowArgs)
            If IsValid(args) Then
                args.ErrorMessage = String.Empty
            Else
                args.ErrorMessage = ErrorMessage
            End If
        End Sub
    End Class
End Namespace
