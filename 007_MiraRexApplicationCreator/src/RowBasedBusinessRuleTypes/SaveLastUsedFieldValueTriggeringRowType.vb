Namespace RowBasedBusinessRuleTypes

  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' Allows Selection of wether a <see cref="[of Field]">Field</see> value is transfered after every row
  ''' change or only after a row has been added.
  ''' </summary>
  ''' -----------------------------------------------------------------------------
  Public Enum SaveLastUsedFieldValueTriggeringRowType
    ''' <summary>
    ''' conditions take effect only after adding a record
    ''' </summary>
    AddedOnly

    ''' <summary>
    ''' after adding or modifying a record
    ''' </summary>
    ModifiedOrAdded
  End Enum


End Namespace
