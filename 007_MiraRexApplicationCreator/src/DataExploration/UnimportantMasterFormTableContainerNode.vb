Namespace DataExploration
  ''' <summary>
  ''' This node contains all tables that are not marked as 'IsImportant'.
  ''' </summary>
  Public Class UnimportantMasterFormTableContainerNode
    Inherits TableContainerNodeBase

    Friend Sub New()
      MyBase.New("Alle Dateien")
    End Sub

    ''' <summary>
    ''' Lists the tables the root leaves out, with the same permission checks.
    ''' </summary>
    Public Overrides Function PopulateChildren() As Boolean
      AddMasterFormTables(False, Me)
      Return False
    End Function

  End Class

End Namespace
