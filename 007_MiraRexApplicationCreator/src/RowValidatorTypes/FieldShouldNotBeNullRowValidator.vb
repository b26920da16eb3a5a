Namespace RowValidatorTypes
    ''' <summary>
    ''' A <see cref="RowValidatorBase" /> which warns when a <see cref="Field" /> has no value.
    ''' </summary>
    Public Class FieldShouldNotBeNullRowValidator
        Inherits RowValidatorBase

        Private myField As Field

        ''' <summary>
        ''' Creates a new instance.
        ''' </summary>
        ''' <param name="field">The <see cref="Field" /> that should be filled in.</param>
        Public Sub New(ByVal field As Field)
            ' Always Warn, so this validator never reports a server-side check.
            MyBase.New(RowValidatorAction.Warn)

            If field Is Nothing Then
                Throw New ArgumentNullException("field")
            End If

            Me.myField = field
        End Sub

        ''' <summary>
        ''' Gets the checked <see cref="Field" />.
        ''' </summary>
        Public ReadOnly Property Field() As Field
            Get
                Return Me.myField
            End Get
        End Property

        ''' <summary>
        ''' See <see cref="RowValidatorBase.CheckRow" />.
        ''' </summary>
        Public Overrides Sub CheckRow(ByVal args As CheckRowArgs)
            ' Only DBNull counts as missing; an empty string or zero passes. Rows are checked in
            ' every state, unchanged ones included.
            If Convert.IsDBNull(Me.FieldValue(args, Me.myField)) Then
                args.ErrorMessage = String.Format("Das Feld {0} sollte ausgefüllt werden.", Me.myField.FriendlyName)
                args.FocusField = Me.myField
            End If
        End Sub
    End Class
End Namespace
