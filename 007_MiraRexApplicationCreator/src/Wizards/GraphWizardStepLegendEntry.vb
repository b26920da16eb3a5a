' Legend entries for graph wizard steps, each pairing text with a fill color and fixed once
' constructed. The collection type keeps each entry reference at most once.
Imports MiraRex.Utilities.Collections
Imports Microsoft.Msagl.Drawing

Namespace Wizards
    Public Class GraphWizardStepLegendEntry

        Private myText As String
        Private myFillColor As Color

        Public Sub New(ByVal text As String, ByVal fillColor As Color)
            ' An empty string is rejected the same way as Nothing, also with
            ' ArgumentNullException.
            If String.IsNullOrEmpty(text) Then _
                Throw New ArgumentNullException("text")
            myText = text
            myFillColor = fillColor
        End Sub

        Public ReadOnly Property Text As String
            Get
                Return myText
            End Get
        End Property

        Public ReadOnly Property FillColor As Color
            Get
                Return myFillColor
            End Get
        End Property
    End Class

    Public Class GraphWizardStepLegendEntryCollection
        Inherits UniqueReferenceItemsCollection(Of GraphWizardStepLegendEntry)

    End Class
End Namespace
