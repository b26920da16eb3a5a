Imports MiraRex.ApplicationCreator.FieldTypes

Namespace SqlServer

  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' Determines the parameter name style to be used with <see cref="Field.GetSqlServerParameterName"/>.
  ''' </summary>
  ''' -----------------------------------------------------------------------------
  Public Enum FieldParameterNameStyle
    ''' <summary>
    ''' The common formatting, prefix and suffix as defined by the database field, applies.
    ''' </summary>
    SimpleInput

    ''' <summary>
    ''' After formatting, prefix and suffix are applied as defined by the database field,
    ''' then a Maximum or Minimum Prefix and / or Suffix are applied, and in the end the
    ''' @IsNull prefix is applied when the parameter value is null or DbNull.Value.
    ''' </summary>
    MinimumSelectionInput

    ''' <summary>
    ''' After formatting, prefix and suffix are applied as defined by the database field,
    ''' then a Maximum or Minimum Prefix and / or Suffix are applied, and in the end the
    ''' @IsEmpty prefix is applied when the parameter value is null or DbNull.Value.
    ''' </summary>
    MaximumSelectionInput


    ''' <summary>
    ''' The values are implicit: SimpleInput 0, MinimumSelectionInput 1, MaximumSelectionInput 2,
    ''' and this member 3.
    ''' </summary>
    LikeSelectionInput

    ''' <summary>
    ''' SimpleOutput is 4 and is the only output style. New members go after it to keep existing
    ''' values stable.
    ''' </summary>
    SimpleOutput
  End Enum

End Namespace
