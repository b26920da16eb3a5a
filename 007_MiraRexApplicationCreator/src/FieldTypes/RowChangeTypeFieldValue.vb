Namespace FieldTypes

  ''' <summary>
  ''' The kinds of row changes.
  ''' </summary>
  Public Enum RowChangeTypeFieldValue
    ''' <summary>
    ''' The values are explicit, 0 to 2, so stored change types stay stable.
    ''' </summary>
    Insert = 0
    Update = 1
    Delete = 2
  End Enum

End Namespace
