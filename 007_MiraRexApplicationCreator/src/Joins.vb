' Represents one link in a join chain: the joined table, the field pair that connects it to the
' preceding table, the join type and, through JoinableBase, an optional extra condition and the
' next link. GetSqlServerCondition emits this link's JOIN clause and then recurses into NextJoin.
' Document writes an indented outline with HTML links through RowRestrictionDocumenter, also
' recursing. The ambiguity helpers decide when the outline must name the join field, because the
' table name alone would not identify the connection. The AddJoin overloads extend the chain
' starting from this link's joined table.
Imports MiraRex.ApplicationCreator.RowRestrictionExpressions
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.SqlServer


Partial Public Class Join
  Inherits JoinableBase
  Implements ISqlServerCondition

  Private myJoinedTable As Table
  Private myJoinType As JoinType
  ''' <summary>
  ''' These are the two fields compared for equality. The constructor does not force each one to
  ''' belong to its own side's table, which is why DocumentPrecedingTable checks the orientation.
  ''' </summary>
  Private myPrecedingField As GuidField
  Private myJoinedField As GuidField

  Friend Sub New(ByVal precedingTable As Table, ByVal precedingField As GuidField, ByVal joinedTable As Table, ByVal joinedField As GuidField, ByVal joinType As JoinType)
    If (precedingTable Is Nothing) Then
      Throw New ArgumentNullException("precedingTable")
    ElseIf (joinedTable Is Nothing) Then
      Throw New ArgumentNullException("joinedTable")
    End If

    ' Both fields are passed ByRef, so any field given as Nothing is filled in here. An
    ' ArgumentException is thrown when one cannot be derived.
    ResolveFields(precedingTable, precedingField, joinedTable, joinedField)

    myPrecedingField = precedingField
    myJoinedTable = joinedTable
    myJoinedField = joinedField
    myJoinType = joinType
  End Sub

  Public ReadOnly Property JoinExpression As IRowRestrictionExpression
    Get
      Dim result As IRowRestrictionExpression
      ' The link condition is always precedingField = joinedField. An extra Condition is ANDed
      ' onto it.
      result = New ComparisonRowRestrictionExpression(New FieldTerm(myPrecedingField), ComparisonType.Equals, New FieldTerm(myJoinedField))

      If (Me.Condition Is Nothing) Then
        Return result
      Else
        Return New AndExpression(result, Condition)
      End If
    End Get
  End Property

  ''' <summary>
  ''' A reference field counts as ambiguous when its name equals its master table's name while it
  ''' lives on another table. It also counts when its table has another reference field pointing at
  ''' the same master table. Non-reference fields never count.
  ''' </summary>
  Friend Shared Function IsAmbiguousReferenceField(ByVal field As GuidField) As Boolean
    If (field Is Nothing) Then
      Throw New ArgumentNullException("field")
    End If

    Dim referenceField As ReferenceField = TryCast(field, ReferenceField)
    If (referenceField IsNot Nothing) Then
      If (referenceField.Parent IsNot referenceField.MasterTable) AndAlso (String.Equals(referenceField.Name, referenceField.MasterTable.Name)) Then
        Return True
      ElseIf (referenceField.Parent.Fields.OfType(Of ReferenceField).Where(Function(r) (r IsNot referenceField) AndAlso (r.MasterTable Is referenceField.MasterTable)).FirstOrDefault() IsNot Nothing) Then
        Return True
      End If
    End If

    Return False
  End Function

  ''' <summary>
  ''' A pair is also ambiguous when either side is a reference field whose partner is not its master
  ''' table's primary key. For example, an Orders reference to Customer paired with Customer's
  ''' primary key is not ambiguous unless one field is ambiguous on its own.
  ''' </summary>
  Friend Shared Function IsAmbiguousReferenceFieldPair(ByVal field1 As GuidField, ByVal field2 As GuidField) As Boolean
    If (IsAmbiguousReferenceField(field1)) OrElse (IsAmbiguousReferenceField(field2)) Then
      Return True
    Else
      Dim joinField As ReferenceField = TryCast(field1, ReferenceField)
      If (joinField IsNot Nothing) AndAlso (field2 IsNot joinField.MasterTable.PrimaryKeyField) Then
        Return True
      Else
        joinField = TryCast(field2, ReferenceField)
        If (joinField IsNot Nothing) AndAlso (field1 IsNot joinField.MasterTable.PrimaryKeyField) Then
          Return True
        Else
          Return False
        End If
      End If
    End If
  End Function

  ''' <summary>
  ''' The previous link's Document calls this to print the table this link starts from, since a link
  ''' with a successor does not print its own joined table.
  ''' </summary>
  Public Sub DocumentPrecedingTable(ByVal documenter As RowRestrictionDocumenter)
    Dim precedingField, joinedField As GuidField

    ' Orients the pair so that precedingField is the field not on the joined table, whatever order
    ' the fields were stored in.
    If (myJoinedField.Parent Is myJoinedTable) Then
      precedingField = myPrecedingField
      joinedField = myJoinedField
    Else
      precedingField = myJoinedField
      joinedField = myPrecedingField
    End If

    documenter.WriteTableName(precedingField.Parent)
    If IsAmbiguousReferenceFieldPair(precedingField, joinedField) Then
      documenter.Write("…")
      documenter.WriteFieldName(precedingField)
    End If
  End Sub

  Public Sub Document(ByVal documenter As RowRestrictionDocumenter) Implements ISqlServerCondition.Document
    Dim joinChar As String

    ' These are the outline symbols, and an inner join is shown as an em dash. An undefined enum
    ' value reaches Case Else.
    Select Case myJoinType
      Case JoinType.InnerJoin
        joinChar = "—"
      Case JoinType.LeftJoin
        joinChar = ">"
      Case JoinType.RightJoin
        joinChar = "<"
      Case JoinType.CrossJoin
        joinChar = "~"
      Case Else
        Throw New InvalidOperationException("Invalid join type.")
    End Select
    documenter.Write(joinChar)

    ' The last link names its joined table. A middle link lets the next link print that shared
    ' table, together with the field when the pair is ambiguous.
    If (Me.NextJoin Is Nothing) Then
      documenter.WriteTableName(myJoinedTable)
      If IsAmbiguousReferenceFieldPair(myPrecedingField, myJoinedField) Then
        documenter.Write(".")
        documenter.WriteFieldName(myJoinedField)
      End If
    Else
      Me.NextJoin.DocumentPrecedingTable(documenter)
    End If

    ' An extra condition is written as an indented bracket block on its own lines.
    If (Me.Condition IsNot Nothing) Then
      documenter.NewLine()
      documenter.BeginBracket()
      documenter.Indent()
      Me.Condition.Document(documenter)
      documenter.NewLine()
      documenter.EndBracket()
    End If

    ' Each further link starts on a new indented line, so the outline reads one link per line.
    If (Me.NextJoin IsNot Nothing) Then
      documenter.NewLine()
      documenter.Indent()
      Me.NextJoin.Document(documenter)
    End If
  End Sub


  ''' <summary>
  ''' The shorter overloads default to an inner join and let the field pair be resolved
  ''' automatically.
  ''' </summary>
  Public Overrides Function AddJoin(ByVal field As GuidField) As Join
    Return Me.AddJoin(field, JoinType.InnerJoin)
  End Function

  Public Overrides Function AddJoin(ByVal field As GuidField, ByVal joinType As JoinType) As Join
    Return Me.AddJoin(Nothing, field, joinType)
  End Function


  Public Overrides Function AddJoin(ByVal precedingField As GuidField, ByVal field As GuidField, ByVal joinType As JoinType) As Join
    If (field Is Nothing) Then
      Throw New ArgumentNullException("field")
    End If

    ' A field on this link's joined table must be a reference field. The new link then joins that
    ' field's master table on the master table's primary key.
    If (field.Parent Is myJoinedTable) Then
      If (TypeOf field Is ReferenceField) Then
        Return Me.AddJoin(New Join(myJoinedTable, field, CType(field, ReferenceField).MasterTable, CType(field, ReferenceField).MasterTable.PrimaryKeyField, joinType))
      Else
        Throw New ArgumentException(String.Format(Globalization.CultureInfo.CurrentCulture, "Feld {0} gehört zwar zur Tabelle {1}, ist aber kein ReferenceField.", field.Name, myJoinedTable.Name))
      End If
    Else
      ' Here the field lies on the table to be joined. precedingField may be Nothing, in which
      ' case ResolveFields looks for the connection from this link's joined table.
      Return Me.AddJoin(New Join(myJoinedTable, precedingField, field.Parent, field, joinType))
    End If
  End Function



  ''' <summary>
  ''' Returns this link's clause followed by every later one, separated by spaces. For example, it
  ''' gives "LEFT JOIN &lt;table source&gt; ON &lt;condition&gt;" followed by the next link's
  ''' clause.
  ''' </summary>
  Public Function GetSqlServerCondition(ByVal args As GetSqlServerConditionArgs) As String Implements ISqlServerCondition.GetSqlServerCondition
    Dim result As New Text.StringBuilder()
    ' A cross join is joined on its condition alone, the others on their JoinExpression.
    Dim onExpression As IRowRestrictionExpression = If(myJoinType = JoinType.CrossJoin, Me.Condition, Me.JoinExpression)

    Select Case myJoinType
      Case JoinType.InnerJoin
        result.Append("INNER")
      Case JoinType.LeftJoin
        result.Append("LEFT")
      Case JoinType.RightJoin
        result.Append("RIGHT")
      Case JoinType.CrossJoin
        ' CROSS JOIN takes no ON, so a cross join with a condition is written as INNER JOIN ON it.
        result.Append(If(onExpression Is Nothing, "CROSS", "INNER"))
    End Select
    result.Append(String.Format(" JOIN {0}", SqlScriptCreator.GetTableSource(myJoinedTable, args.FieldSource)))
    ' Only a cross join without a Condition gets no ON part, which yields a plain CROSS JOIN.
    If (onExpression IsNot Nothing) Then
      result.Append(String.Format(" ON {0}", onExpression.GetSqlServerCondition(args)))
    End If

    If (Me.NextJoin IsNot Nothing) Then
      result.Append(" "c)
      result.Append(Me.NextJoin.GetSqlServerCondition(args))
    End If

    Return result.ToString()
  End Function
End Class
