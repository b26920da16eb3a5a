Namespace FieldTypes

  ''' <summary>
  '''   Stores how a <see cref="System.Data.DataRow">data row</see> in a <see
  '''   cref="Table" /> has changed in the database.
  ''' </summary>
  '''
  Public Class RowChangeTypeField

    Inherits EnumerationField


    ''' <exclude />
    '''
    Public Sub New(ByVal name As String, ByVal isNullable As Boolean)

      MyBase.New(name, isNullable)

      With Entries
        ' The stored keys are the English words. The German texts are for display only.
        .Add("Insert", "Hinzufügen")
        .Add("Update", "Ändern")
        .Add("Delete", "Löschen")
      End With

    End Sub

  End Class

End Namespace
