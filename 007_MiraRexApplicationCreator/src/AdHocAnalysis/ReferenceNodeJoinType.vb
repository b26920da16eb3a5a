Option Strict On
Option Explicit On

Namespace AdHocAnalysis

  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' Defines the different types of joins between two tables.
  ''' </summary>
  ''' -----------------------------------------------------------------------------
  Public Enum ReferenceNodeJoinType
    ''' <summary>
    ''' The values are implicit, 0 to 3 in declaration order, so reordering changes any stored join
    ''' type.
    ''' </summary>
    InnerJoin
    LeftJoin
    Exists
    NotExists
  End Enum


End Namespace
