' Shared base for objects that start or continue a chain of joins. Each one holds an optional
' extra condition and at most one following Join, so joins form a singly linked list. Derived
' classes build the next link in their public AddJoin overloads and pass it to the protected
' AddJoin, which stores it. ResolveFields fills in whichever join field the caller left as
' Nothing, using the reference fields that link the two tables. JoinTypeFound turns a parsed join
' symbol into a JoinType.
Imports MiraRex.ApplicationCreator.FieldTypes

Public MustInherit Class JoinableBase
  Private myCondition As IRowRestrictionExpression
  Private myNextJoin As Join

  Protected Sub New()
  End Sub

  ''' <summary>
  ''' Keeps f1 if it is given. Otherwise it picks t1's primary key when f2 references t1. Failing
  ''' that it picks t1's reference field to t2, and then t1's primary key when t2 references t1.
  ''' </summary>
  Private Shared Sub FindField(ByVal t1 As Table, ByRef f1 As GuidField, ByVal t2 As Table, ByVal f2 As GuidField)
    If (f1 Is Nothing) Then
      If TypeOf f2 Is ReferenceField AndAlso CType(f2, ReferenceField).MasterTable Is t1 Then
        f1 = t1.PrimaryKeyField
      Else
        f1 = t1.FindReferenceField(t2)
        If (f1 Is Nothing) AndAlso (t2.FindReferenceField(t1) IsNot Nothing) Then
          f1 = t1.PrimaryKeyField
        End If
      End If
      If (f1 Is Nothing) Then
        Throw New ArgumentException(String.Format(Globalization.CultureInfo.CurrentCulture, "Das Feld für die Tabelle {0} kann nicht automatisch bestimmt werden.", t1.Name))
      End If
    End If
  End Sub

  Public Shared Sub ResolveFields(ByVal table1 As Table, ByRef field1 As GuidField, ByVal table2 As Table, ByRef field2 As GuidField)
    FindField(table1, field1, table2, field2)
    ' This runs second so that the field just found for table1 can guide the choice for table2.
    ' For example, with both fields Nothing and table1 referencing table2, field1 becomes that
    ' reference field and field2 then becomes table2's primary key.
    FindField(table2, field2, table1, field1)
  End Sub

  Public Shared Function JoinTypeFound(ByVal builder As RowRestrictionBuilder, ByRef joinType As JoinType) As Boolean
    ' Symbols are tried in this order and the first match wins. joinType is left untouched when
    ' none matches.
    If (builder.SymbolFound("-"c)) Then
      joinType = JoinType.InnerJoin
      Return True
    ElseIf (builder.SymbolFound(">"c)) Then
      joinType = JoinType.LeftJoin
      Return True
    ElseIf (builder.SymbolFound("<"c)) Then
      joinType = JoinType.RightJoin
      Return True
    ElseIf (builder.SymbolFound("~"c)) Then
      joinType = JoinType.CrossJoin
      Return True
    Else
      Return False
    End If
  End Function

  Protected Function AddJoin(ByVal join As Join) As Join
    If (join Is Nothing) Then
      Throw New ArgumentNullException("join")
    End If

    ' A second call throws, so each link has at most one successor.
    If (myNextJoin Is Nothing) Then
      myNextJoin = join
      Return join
    Else
      Throw New InvalidOperationException("AddJoin wurde bereits aufgerufen.")
    End If
  End Function

  Public MustOverride Function AddJoin(ByVal field As GuidField) As Join
  Public MustOverride Function AddJoin(ByVal field As GuidField, ByVal joinType As JoinType) As Join
  Public MustOverride Function AddJoin(ByVal precedingField As GuidField, ByVal field As GuidField, ByVal joinType As JoinType) As Join

  Public Property Condition As IRowRestrictionExpression
    Get
      Return myCondition
    End Get
    Set(ByVal value As IRowRestrictionExpression)
      myCondition = value
    End Set
  End Property

  Public ReadOnly Property NextJoin As Join
    Get
      Return myNextJoin
    End Get
  End Property

End Class
