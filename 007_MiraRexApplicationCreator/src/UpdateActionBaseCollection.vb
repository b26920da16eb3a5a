' Holds update actions and has each one work out its SQL Server update statement in one pass.
Imports MiraRex.Utilities.Collections

Public Class UpdateActionBaseCollection
  Inherits UniqueReferenceItemsCollection(Of UpdateActionBase)

#Region "Initialization"

  Public Sub New()
  End Sub

#End Region

#Region "Public Functions"

  ''' <summary>Determines the update statements for all update actions.</summary>
  Public Sub DetermineUpdateStatements()
    For Each UpdateAction As UpdateActionBase In Me
      ' Each action caches its statement after the first call, so running this again does not
      ' recompute it.
      UpdateAction.DetermineUpdateStatement()
    Next
  End Sub

#End Region

End Class
