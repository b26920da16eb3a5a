Namespace HintTypes

  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' Provides the access possibilities for the row duplicator.
  ''' </summary>
  ''' -----------------------------------------------------------------------------
  Public Enum RowDuplicationAuthorization
    ''' <summary>
    ''' Duplication of rows is not allowed, even though the current user is
    ''' authorized.
    ''' </summary>
    Deny

    ''' <summary>
    ''' Duplication of rows is allowed, provided the current user is
    ''' authorized and maximum allowable operations authorization allows
    ''' insert into the table to be duplicated.
    ''' </summary>
    AllowRespectMaxUIOperations

    ''' <summary>
    ''' Duplication of rows is allowed, provided the current user is
    ''' authorized.
    ''' </summary>
    AllowIgnoreMaxUIOperations

  End Enum

End Namespace
