Option Explicit On
Option Infer Off
Option Strict On

''' <summary>
''' Each lookup by Table returns the expression whose restriction applies to that table.
''' </summary>
Public Class ArbitraryRestrictionExpressionCollection
  Inherits MiraRex.Utilities.Collections.UniqueReferenceItemsCollection(Of ArbitraryRestrictionExpression)


  <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1043:UseIntegralOrStringArgumentForIndexers")> _
  Default Public Overloads ReadOnly Property Item(ByVal table As Table) As ArbitraryRestrictionExpression
    Get
      ' This is a linear scan in enumeration order, and the first match wins, so a later
      ' expression with the same table is never returned.
      For Each itemExpression As ArbitraryRestrictionExpression In Me
        ' The match uses Is, so an equal but distinct Table instance does not match.
        If itemExpression.Restriction.Table Is table Then Return itemExpression
      Next itemExpression
      ' No match, including an empty collection, gives Nothing rather than an exception.
      Return Nothing
    End Get
  End Property

End Class
