Imports MiraRex.ApplicationCreator.FindViewSupplementTypes
Imports MiraRex.ApplicationCreator.TableTypes
Imports MiraRex.Utilities.ArgumentValidation
Imports sfs = MiraRex.ApplicationCreator.SqlServer.SqlScriptCreator

Namespace FieldTypes

    ''' <summary>
    ''' A table field that stores a geographical latitude as <see cref="Double"/>, optionally limited to the latitudes of Germany.
    ''' </summary>
    Public Class GeographicalLatitudeField
        Inherits GeographicalCoordinateFieldBase

        ''' <summary>
        ''' Accepts the full latitude range of -90 through 90 degrees.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal isNullable As Boolean)
            MyBase.New(name, isNullable, -90.0, 90.0)
        End Sub

        ''' <summary>
        ''' With limitToGermany the accepted range narrows to 47 through 56 degrees. Otherwise it is
        ''' the full -90 through 90.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal limitToGermany As Boolean)
            MyBase.New(name, isNullable,
                       (If(limitToGermany, 47.0, -90.0)),
                       (If(limitToGermany, 56.0, 90.0)))
        End Sub

    End Class

End Namespace
