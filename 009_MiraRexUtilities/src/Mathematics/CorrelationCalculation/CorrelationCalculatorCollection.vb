' Holds correlation calculators keyed by each one's String unique property, passing checkChanges
' on to the base collection.
Namespace Mathematics.CorrelationCalculation
    Public Class CorrelationCalculatorCollection
        Inherits MiraRex.Utilities.Collections.UniquePropertyItemsCollection(Of String, CorrelationCalculatorBase)

        Public Sub New(ByVal checkChanges As Boolean)
            MyBase.New(checkChanges)

        End Sub
    End Class
End Namespace
