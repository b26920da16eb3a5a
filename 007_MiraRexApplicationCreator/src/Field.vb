' Models one table column for a generated application and supplies the default behaviour that
' concrete field types override: the SQL Server column definition and CHECK constraint, SQL
' expressions for find-view queries, value formatting for display and for VB and SQL text, and
' value comparison. A field hangs under a parent Table. Find-view, index, row-validator and
' documentation members dereference that parent, while clones are detached from it. UserInterface
' derives its effective value from IsSystemField and IsServerDetermined, so those flags limit what
' may be set. The DataGate region emits VB source text for typed row and procedure-parameter
' accessors: the two writer methods assemble property blocks from getter and setter snippets, and
' those snippets are shaped by the DataGateFieldStyles flags that DataGateFieldStyle derives from
' the data type and nullability.
Option Explicit On
Option Infer Off
Option Strict On

Imports System.Data.SqlClient
Imports MiraRex.ApplicationCreator.SqlServer
Imports System.Text
Imports System.Globalization
Imports System.Collections.ObjectModel
Imports System.IO
Imports System.Data
Imports System.Collections.Specialized

Imports MiraRex.ApplicationCreator.VBCoding

Partial Public MustInherit Class Field
  Inherits ParentedNamedObject(Of Table)
  Implements IHintable, ISqlServerField, ICloneable, ICheckable, IEquatable(Of Field), VBCoding.IVbType, IVbFormattable, ISqlFormattable, IDocumentAsProperty

  ''' <summary>
  ''' Stored editing mode for the generated user interface; the UserInterface property may report a
  ''' stricter value than the one stored.
  ''' </summary>
  Public Enum UserInterfaceOption
    Editable
    VisibleReadOnly
    Hidden
  End Enum

  ''' <summary>
  ''' DataType.IsClass decides whether the DataGate code treats the field as a reference type or a
  ''' value type, and its FullName becomes the generated property type.
  ''' </summary>
  Public MustOverride ReadOnly Property DataType() As Type Implements VBCoding.IVbType.DataType
  ''' <summary>
  ''' May carry a length or precision in parentheses, which SqlServerMainTypeName strips;
  ''' GetSqlServerFieldScript pads it to a fixed column width.
  ''' </summary>
  Public MustOverride ReadOnly Property SqlServerTypeName() As String
  Public MustOverride ReadOnly Property VbTypeName() As String

  Public MustOverride Function CreateSqlServerParameter() As SqlParameter Implements SqlServer.ISqlServerField.CreateSqlServerParameter

  ''' <summary>
  ''' New fields start left-aligned, usable for searching and visible in search results. The hint
  ''' collection is created here and bound to this instance. No parent is set here, so
  ''' parent-dependent members must wait until the field is attached to a table.
  ''' </summary>
  Protected Sub New(ByVal name As String, ByVal isNullable As Boolean)
    MyBase.New(name)
    Me.Alignment = FieldAlignment.Left
    Me.UseForSearching = True
    Me.VisibleInSearchResults = True
    Me.IsNullable = isNullable
    myHints = New HintBaseCollection(Me)
  End Sub

  ''' <summary>
  ''' MemberwiseClone copies only the reference to the hint collection, so without a fresh
  ''' collection here the clone and the original would share one collection that was built for the
  ''' original field.
  ''' </summary>
  Protected Overrides Sub PrepareClone()
    MyBase.PrepareClone()

    myHints = New HintBaseCollection(Me)
  End Sub

  Public Property IsNullable() As Boolean

  ''' <summary>
  ''' Base fields accept indexes; subtypes can return False to refuse.
  ''' </summary>
  Public Overridable ReadOnly Property IsIndexable() As Boolean
    Get
      Return True
    End Get
  End Property

  ''' <summary>
  ''' Adds a new index to the parent table's index collection and puts this single field in it, so
  ''' Parent must be set. Unique is assigned before SetDefault runs, so the index is already
  ''' configured when it is made the default.
  ''' </summary>
  Public Function CreateIndex(ByVal unique As Boolean, ByVal setDefault As Boolean) As Index
    Dim newIndex As Index = Me.Parent.Indexes.Add()
    With newIndex
      .Fields.Add(Me)
      .Unique = unique
      If setDefault Then
        .SetDefault()
      End If
    End With

    Return newIndex
  End Function

  ''' <summary>
  ''' Creates a single-field index that is not made the default.
  ''' </summary>
  Public Function CreateIndex(ByVal unique As Boolean) As Index
    Return CreateIndex(unique, False)
  End Function

  ''' <summary>
  ''' Creates a non-unique, non-default single-field index.
  ''' </summary>
  Public Function CreateIndex() As Index
    Return CreateIndex(False, False)
  End Function

  ''' <summary>
  ''' Returns the column alias this field has in the parent table's find view, so that SQL built
  ''' against that view names the right column. It falls back to the field's own Name when there is
  ''' no parent or when the find view has no matching view field.
  ''' </summary>
  Public Function GetAliasInFindView() As String
    If Parent Is Nothing Then
      'Beim Anlegen mancher Felder noch ohne Parent.
      Return Name
    End If

    Dim findViewField As ViewField = Parent.FindView.FindViewField(Me)
    If findViewField IsNot Nothing Then
      Return findViewField.Name
    Else
      Return Name
    End If
  End Function

  ''' <summary>
  ''' The base check covers only the required-value rule: Nothing or DBNull on a non-nullable field
  ''' yields a message, and an empty string means the value is acceptable. Nullable fields accept
  ''' every value here.
  ''' </summary>
  Public Overridable Function GetValueErrorMessage(ByVal value As Object) As String
    If (value Is Nothing OrElse Convert.IsDBNull(value)) AndAlso Not IsNullable Then
      Return "Das Feld " & Me.FriendlyName & " muss ausgefüllt werden."
    Else
      Return String.Empty
    End If
  End Function

  ''' <summary>
  ''' Owned by this field and replaced during cloning so that clones never share it.
  ''' </summary>
  Private myHints As HintBaseCollection
  Public ReadOnly Property Hints() As HintBaseCollection Implements IHintable.Hints
    Get
      Return myHints
    End Get
  End Property

  ''' <summary>
  ''' Because nothing is added to the builder, the base field produces no CONSTRAINT clause in
  ''' GetSqlServerFieldScript; subtypes add conditions to get one.
  ''' </summary>
  Public Overridable Sub AddSqlServerCheckExpression(ByVal conditionBuilder As ConditionBuilder, ByVal serverFieldName As String) Implements ISqlServerField.AddSqlServerCheckExpression
    'Keine Checks beim allgemeinen Field
  End Sub

  ''' <summary>
  ''' Adds this field to the find view of the parent table.
  ''' </summary>
  ''' <param name="find">Indicates if this field should be used to selecto values from.</param>
  ''' <param name="display">Indicates if this field should be used for displaying values.</param>
  Public Sub AddToFindView(ByVal find As Boolean, ByVal display As Boolean)
    ' At least one role is required; both False throws. The field is added to the first view table
    ' of the first view part of whatever AddFindView(False, False) returns, once as a filter field
    ' if find is True and once as a display field if display is True.
    If find Or display Then
      With Me.Parent.AddFindView(False, False).ViewParts(0).ViewTables(0)
        If find Then
          .FilterFields.Add(Me, True)
        End If
        If display Then
          .DisplayFields.Add(Me, True)
        End If
      End With
    Else
      Throw New InvalidOperationException("find oder display müssen True sein.")
    End If
  End Sub

  ''' <summary>
  ''' Adds this field to the find view of the parent table.
  ''' It will be included both for finding and for displaying.
  ''' </summary>
  Public Sub AddToFindView()
    ' Registers the field for both filtering and display.
    Me.AddToFindView(True, True)
  End Sub

  ''' <summary>
  ''' When True, UserInterface downgrades Editable to VisibleReadOnly, the setter rejects Editable,
  ''' and DataGateGetPropertySetterCode emits no setter unless forced.
  ''' </summary>
  Public Overridable ReadOnly Property IsServerDetermined() As Boolean
    Get
      Return False
    End Get
  End Property

  ''' <summary>
  ''' Backing store that may hold Nothing; HasFormatString reads it directly to tell an unset value
  ''' from an empty one.
  ''' </summary>
  Private myFormatString As String
  ''' <summary>
  ''' The getter never returns Nothing, because a stored Nothing reads as an empty string. The same
  ''' string serves both the VB and the SQL formatting interfaces.
  ''' </summary>
  Public Property FormatString() As String Implements IVbFormattable.FormatString, ISqlFormattable.FormatString
    Get
      If myFormatString Is Nothing Then
        Return String.Empty
      Else
        Return myFormatString
      End If
    End Get
    Set(ByVal value As String)
      myFormatString = value
    End Set
  End Property

  ''' <summary>
  ''' Translates .NET standard numeric formats N and P with a digit count into an Office-style
  ''' pattern, and passes every other format string through unchanged.
  ''' </summary>
  Public Overridable ReadOnly Property MicrosoftOfficeFormatString() As String Implements VBCoding.IVbFormattable.MicrosoftOfficeFormatString
    Get
      Dim numberOfDecimals As Int32
      ' Examples: "N2" gives "#,##0.00", "P0" gives "#,##0%", and "N" alone fails TryParse on the
      ' empty remainder and is returned as "N". A negative count such as "N-1" parses but adds no
      ' decimals, giving "#,##0".
      If (FormatString.StartsWith("N", StringComparison.OrdinalIgnoreCase) OrElse FormatString.StartsWith("P", StringComparison.OrdinalIgnoreCase)) AndAlso Int32.TryParse(FormatString.Substring(1), numberOfDecimals) Then
        Dim clrFormatString As String = "#,##0"
        If numberOfDecimals > 0 Then
          clrFormatString &= "." & New String("0"c, numberOfDecimals)
        End If
        If FormatString.StartsWith("P", StringComparison.OrdinalIgnoreCase) Then
          clrFormatString &= "%"
        End If
        Return clrFormatString
      Else
        Return FormatString
      End If
    End Get
  End Property

  ''' <summary>
  ''' True only for a stored, non-empty string; FormatValue uses it to choose between the formatted
  ''' and the plain ToString output.
  ''' </summary>
  Public ReadOnly Property HasFormatString() As Boolean
    Get
      If myFormatString Is Nothing Then
        Return False
      End If
      Return myFormatString.Length > 0
    End Get
  End Property

  Public Property Alignment() As FieldAlignment

  ''' <summary>
  ''' Within this class the flag can only be raised, never cleared. A system field is hidden, not
  ''' searchable, and gets neither a getter nor an unforced setter in the DataGate code.
  ''' </summary>
  Friend Sub SetSystemField()
    myIsSystemField = True
  End Sub

  Private myIsSystemField As Boolean = False
  Public ReadOnly Property IsSystemField() As Boolean
    Get
      Return myIsSystemField
    End Get
  End Property

  ''' <summary>
  ''' Stored choice, Editable by default. The getter may report a different value when the field is
  ''' a system or server-determined field.
  ''' </summary>
  Private myUserInterface As UserInterfaceOption = UserInterfaceOption.Editable
  ''' <summary>
  ''' The getter applies rules in priority order: a system field is always Hidden, then a
  ''' server-determined field with a stored Editable reads as VisibleReadOnly, and otherwise the
  ''' stored value is returned.
  ''' </summary>
  Public Overridable Property UserInterface() As UserInterfaceOption
    Get
      If IsSystemField Then
        Return UserInterfaceOption.Hidden
      ElseIf Me.IsServerDetermined And myUserInterface = UserInterfaceOption.Editable Then
        Return UserInterfaceOption.VisibleReadOnly
      Else
        Return myUserInterface
      End If
    End Get
    Set(ByVal value As UserInterfaceOption)
      ' The setter enforces the same rules by throwing rather than silently adjusting: system
      ' fields accept only Hidden, and server-determined fields reject Editable. The system check
      ' runs first, so a field that is both gets the system-field message.
      If IsSystemField And value <> UserInterfaceOption.Hidden Then
        Throw New InvalidOperationException("Systemfelder können nicht sichtbar oder editierbar sein.")
      ElseIf IsServerDetermined And value = UserInterfaceOption.Editable Then
        Throw New InvalidOperationException("ServerDetermined Fields können nicht editierbar sein.")
      Else
        myUserInterface = value
      End If
    End Set
  End Property

  ''' <summary>
  ''' Formats the value in a human-redable form.
  ''' This should be used mainly for display purposes.
  ''' The value parameter must accept values of type DBNull or Nothing.
  ''' These should yield the same output as for the correct type non-empty.
  ''' </summary>
  Public Overloads Function FormatValue(ByVal transaction As IDbTransaction, ByVal value As Object) As String
    ' Forwards with ignoreArbitraryRestrictions set to False.
    Return FormatValue(transaction, False, value)
  End Function

  ''' <summary>
  ''' Formats the value in a human-redable form.
  ''' This should be used mainly for display purposes.
  ''' The value parameter must accept values of type DBNull or Nothing.
  ''' These should yield the same output as for the correct type non-empty.
  ''' </summary>
  Public Overridable Overloads Function FormatValue(ByVal transaction As IDbTransaction, ByVal ignoreArbitraryRestrictions As Boolean, ByVal value As Object) As String
    ' The base ignores both the transaction and ignoreArbitraryRestrictions; they exist for
    ' overrides. Nothing and DBNull format as an empty string.
    If value Is Nothing OrElse Convert.IsDBNull(value) Then
      Return String.Empty
    End If

    ' A null format provider makes IFormattable values use the current culture. For example, the
    ' decimal 1234.5 with FormatString "N2" gives "1,234.50" under an English culture, and any
    ' value without a format string uses plain ToString.
    Return If(HasFormatString AndAlso TypeOf value Is IFormattable, _
              DirectCast(value, IFormattable).ToString(FormatString, Nothing), _
              value.ToString())
  End Function

  ''' <summary>
  ''' Formats without a transaction, which the base implementation does not use.
  ''' </summary>
  Public Overloads Function FormatValue(ByVal value As Object) As String
    Return FormatValue(Nothing, value)
  End Function

  ''' <summary>
  ''' Formats the value as VB source code.
  ''' </summary>
  Public Overridable Function FormatValueForVb(ByVal value As Object) As String Implements VBCoding.IVbFormattable.FormatValueForVb
    ' Nothing and DBNull give an empty string rather than a VB literal; other values give their
    ' ToString text with no quoting or escaping.
    If value Is Nothing OrElse Convert.IsDBNull(value) Then
      Return String.Empty
    End If

    Return value.ToString
  End Function

  ''' <summary>
  ''' Formats the value as SqlServer source code.
  ''' </summary>
  Public Overridable Function FormatValueForSqlServer(ByVal value As Object) As String Implements ISqlFormattable.FormatValueForSqlServer
    ' Null values become the SQL keyword NULL. Everything else reuses the VB text, so for the base
    ' field SQL and VB literals are identical unless FormatValueForVb is overridden.
    If value Is Nothing OrElse Convert.IsDBNull(value) Then
      Return "NULL"
    End If

    Return FormatValueForVb(value)
  End Function

  ''' <summary>
  ''' Returns an SQL statement valid in the context of a SQL SELECT clause
  ''' that returns this Field like if it were used in SQL SELECT directly
  ''' as a string. Do not include the 'AS fieldname' part; this is
  ''' done by the caller.
  ''' </summary>
  ''' <param name="tableAliasToUse">The alias of the table in the SELECT query.</param>
  ''' <param name="nestingLevel">The nesting level of outer joins for this field
  ''' in the overall query.</param>
  ''' <param name="potentialGroupByExpressions">A string collection into which potential
  ''' GROUP BY expressions for this field are added. These are required for fields
  ''' returned using SQL methods MIN, MAX, MIN_OCCURENCE, and MAX_OCCURRENCE.</param>
  Public Overridable Function GetSqlToStringExpression(ByVal tableAliasToUse As String, ByVal nestingLevel As Integer, ByVal potentialGroupByExpressions As StringCollection) As String Implements ISqlFormattable.GetSqlToStringExpression
    ' Example: table alias "t" and find-view alias "Amount" give "t.Amount". The Contains check
    ' registers each column expression for GROUP BY only once, even across repeated calls that
    ' share one collection.
    Dim fieldExpression As String = tableAliasToUse & "." & GetAliasInFindView()
    If potentialGroupByExpressions IsNot Nothing Then
      If Not potentialGroupByExpressions.Contains(fieldExpression) Then
        potentialGroupByExpressions.Add(fieldExpression)
      End If
    End If
    With New StringBuilder
      ' For nullable fields the conversion is wrapped so that NULL becomes an empty string: the
      ' result is "COALESCE(CONVERT(NVARCHAR(1024), t.Amount), N'')", while non-nullable fields
      ' give just the CONVERT part. The nestingLevel argument is not used by the base.
      If IsNullable Then .Append("COALESCE(")

      'Conversion ist notwendig, weil auch AS KeysField funktionieren muss.
      'Default Code Page für Konvertierung von VarChar ist 1252. Bitte niemals hier VARCHAR verwenden!
      .Append("CONVERT(NVARCHAR(1024), ")
      .Append(fieldExpression)
      .Append(")"c)

      ' Closes the COALESCE opened above and must stay under the same IsNullable condition, or the
      ' parentheses would not balance.
      If IsNullable Then .Append(", N'')")
      Return .ToString
    End With
  End Function

  ''' <summary>
  ''' Human-readable fields are selected as the bare column. Others go through the string conversion
  ''' at nesting level 0. Both paths register the bare column for GROUP BY.
  ''' </summary>
  Public Overridable Function GetHumanReadableValueExpression(ByVal tableAliasToUse As String, ByVal potentialGroupByExpressions As StringCollection) As String Implements ISqlFormattable.GetHumanReadableValueExpression
    If IsValueHumanReadable Then
      Dim fieldExpression As String = tableAliasToUse & "." & GetAliasInFindView()
      If potentialGroupByExpressions IsNot Nothing Then
        If Not potentialGroupByExpressions.Contains(fieldExpression) Then
          potentialGroupByExpressions.Add(fieldExpression)
        End If
      End If
      Return fieldExpression
    Else
      Return GetSqlToStringExpression(tableAliasToUse, 0, potentialGroupByExpressions)
    End If
  End Function

  ''' <summary>
  ''' The base returns True, so GetHumanReadableValueExpression returns the raw column unless a
  ''' subtype says otherwise.
  ''' </summary>
  Public Overridable ReadOnly Property IsValueHumanReadable() As Boolean Implements ISqlFormattable.IsValueHumanReadable
    Get
      Return True
    End Get
  End Property

  ''' <summary>
  ''' Produces a detached copy that can be added to another table. The order matters: PrepareClone
  ''' must replace the shared hint collection before the cloned hints are added, otherwise they
  ''' would land in the original field's collection.
  ''' </summary>
  Public Overridable Overloads Function Clone() As Object Implements System.ICloneable.Clone
    Dim result As Field = DirectCast(Me.MemberwiseClone(), Field)
    result.Parent = Nothing
    result.PrepareClone()

    For Each oldHint As HintBase In Me.Hints
      result.Hints.Add(DirectCast(oldHint.Clone, HintBase))
    Next

    Return result
  End Function

  ''' <summary>
  ''' Builds on Clone and then overrides nullability, for example to get a nullable copy of a
  ''' required field.
  ''' </summary>
  Public Overridable Overloads Function Clone(ByVal isCloneNullable As Boolean) As Field
    Dim result As Field = DirectCast(Me.Clone, Field)
    result.Parent = Nothing
    result.IsNullable = isCloneNullable
    Return result
  End Function

  ''' <summary>
  ''' The base validates only the hints; overrides can add field-specific checks.
  ''' </summary>
  Public Overridable Sub Check() Implements ICheckable.Check
    Hints.Check()
  End Sub

  ''' <summary>
  ''' Examples: "NVARCHAR(50)" gives "NVARCHAR", and "INT", which has no parenthesis, is returned
  ''' whole.
  ''' </summary>
  Public ReadOnly Property SqlServerMainTypeName() As String
    Get
      Dim result As String = Me.SqlServerTypeName
      Dim parenIndex As Integer = result.IndexOf("("c)
      If parenIndex < 0 Then
        Return result
      End If
      Return result.Substring(0, parenIndex)
    End Get
  End Property

  ''' <summary>
  ''' Nothing and DBNull become an empty parameter value; everything else uses ToString.
  ''' </summary>
  Public Overridable Function FormatValueForSqlServerReportingServicesUrlParameter(ByVal value As Object) As String Implements SqlServer.ISqlServerField.FormatValueForSqlServerReportingServicesUrlParameter
    If value Is Nothing OrElse Convert.IsDBNull(value) Then
      Return String.Empty
    End If

    Return value.ToString()
  End Function

  ''' <summary>
  ''' Not stored anywhere: the value is True when the parent's row validators contain a
  ''' FieldShouldNotBeModifiedRowValidator whose Field is this very instance, compared by reference.
  ''' The getter returns False without a parent, but the setter dereferences Parent and so requires
  ''' one.
  ''' </summary>
  Public Property ShouldNotBeModified() As Boolean
    Get
      If Parent IsNot Nothing Then
        For Each rowValidator As RowValidatorBase In Parent.RowValidators
          If TypeOf rowValidator Is RowValidatorTypes.FieldShouldNotBeModifiedRowValidator _
              AndAlso DirectCast(rowValidator, RowValidatorTypes.FieldShouldNotBeModifiedRowValidator).Field Is Me Then
            Return True
          End If
        Next
      End If
      Return False
    End Get
    Set(ByVal value As Boolean)
      If value Then
        ' Checking first keeps repeated True assignments from adding duplicate validators.
        If Not Me.ShouldNotBeModified Then
          Parent.RowValidators.Add(New RowValidatorTypes.FieldShouldNotBeModifiedRowValidator(Me))
        End If
      Else
        ' Only the first matching validator is removed. Exit For also stops the loop right after
        ' RemoveAt has shifted the list, because the loop's upper bound was fixed before the
        ' removal.
        For i As Integer = 0 To Parent.RowValidators.Count - 1
          If TypeOf Parent.RowValidators(i) Is RowValidatorTypes.FieldShouldNotBeModifiedRowValidator _
              AndAlso DirectCast(Parent.RowValidators(i), RowValidatorTypes.FieldShouldNotBeModifiedRowValidator).Field Is Me Then
            Parent.RowValidators.RemoveAt(i)
            Exit For
          End If
        Next
      End If
    End Set
  End Property

  ''' <summary>
  ''' Plain stored flags that the constructor sets to True. IsSearchable and DisplayInSearchResults
  ''' below do not read them in this class.
  ''' </summary>
  Public Property UseForSearching() As Boolean
  Public Property VisibleInSearchResults() As Boolean

  ''' <summary>
  ''' Builds one column line of a CREATE TABLE script. A positive fieldNameFillLength pads the name
  ''' column and fixes the type column at 17 characters. "    NULL" and "NOT NULL" are both eight
  ''' characters, so the columns line up; a fill length of 0 gives the compact form "name type
  ''' NULL".
  ''' </summary>
  Public Overridable Function GetSqlServerFieldScript(ByVal fieldNameFillLength As Integer) As String Implements ISqlServerField.GetSqlServerFieldScript
    With New StringBuilder

      Dim constraints As New ConditionBuilder

      .Append(SqlScriptCreator.GetFieldName(Me, False, False))
      ' The builder holds only the name at this point, so its Length is the name length. For
      ' example, a 5-character name with fill length 20 gets 15 spaces; a name at or beyond the
      ' fill length gets a single space.
      If .Length < fieldNameFillLength Then
        .Append(New String(" "c, fieldNameFillLength - .Length))
      Else
        .Append(" "c)
      End If

      If fieldNameFillLength = 0 Then
        .Append(SqlServerTypeName)
        .Append(" "c)
      Else
        ' Right-pads the type name to 17 characters; for example "INT" is followed by 14 spaces.
        .Append((SqlServerTypeName & New String(" "c, 17)).Substring(0, 17))
      End If
      If IsNullable Then
        If fieldNameFillLength > 0 Then
          .Append("    NULL")
        Else
          .Append("NULL")
        End If
      Else
        .Append("NOT NULL")
      End If

      ' The constraint clause is appended only when an override added a condition, and it is named
      ' by SqlScriptCreator.
      AddSqlServerCheckExpression(constraints, SqlScriptCreator.GetFieldName(Me, False, False))
      If constraints.HasCondition Then
        .Append(String.Format(" CONSTRAINT {0} CHECK({1})", SqlScriptCreator.GetCheckConstraintName(Me), constraints.ToString))
      End If

      Return .ToString
    End With
  End Function

  ''' <summary>
  ''' System fields are never searchable, regardless of UseForSearching.
  ''' </summary>
  Public Overridable ReadOnly Property IsSearchable() As Boolean
    Get
      Return Not IsSystemField
    End Get
  End Property

  Public Overridable ReadOnly Property DisplayInSearchResults() As Boolean
    Get
      Return True
    End Get
  End Property

  ''' <summary>
  ''' Because a system field always reports Hidden, system fields are excluded here as well.
  ''' </summary>
  Public Overridable ReadOnly Property IsValidForInteractiveAdHocQuery() As Boolean
    Get
      Return Me.DisplayInSearchResults AndAlso Not UserInterface = UserInterfaceOption.Hidden
    End Get
  End Property

  Public Overridable ReadOnly Property IsSortable() As Boolean
    Get
      Return True
    End Get
  End Property

  ''' <summary>
  ''' Hook called with no base behaviour; subtypes override it to react to being attached.
  ''' </summary>
  Public Overridable Sub NotifyAddedToTable()
  End Sub

  ''' <summary>
  ''' Compares raw field values in a fixed order of cases. Nothing equals only Nothing and DBNull
  ''' equals only DBNull, so Nothing versus DBNull is False. Strings are compared ordinally and byte
  ''' arrays element by element. Everything else goes through IComparable.
  ''' </summary>
  Public Shared Function AreValuesEqual(ByVal value1 As Object, ByVal value2 As Object) As Boolean
    If value1 Is Nothing AndAlso value2 Is Nothing Then
      Return True
    ElseIf (value1 Is Nothing) <> (value2 Is Nothing) Then
      Return False
    ElseIf value1 Is value2 Then
      Return True
    ElseIf Convert.IsDBNull(value1) AndAlso Convert.IsDBNull(value2) Then
      Return True
    ElseIf Convert.IsDBNull(value1) <> Convert.IsDBNull(value2) Then
      Return False
    ElseIf TypeOf value1 Is String AndAlso TypeOf value2 Is String Then
      ' Ordinal comparison is case- and culture-sensitive, so "a" and "A" differ.
      Return String.CompareOrdinal(DirectCast(value1, String), DirectCast(value2, String)) = 0

    ElseIf TypeOf value1 Is Byte() AndAlso TypeOf value2 Is Byte() Then
      Dim array1() As Byte = DirectCast(value1, Byte())
      Dim array2() As Byte = DirectCast(value2, Byte())
      ' Arrays of different length differ at once; otherwise the first mismatching byte decides.
      If array1.Length <> array2.Length Then
        Return False
      End If

      For i As Integer = 0 To array1.Length - 1
        If array1(i) <> array2(i) Then
          Return False
        End If
      Next

      Return True

    Else
      'This branch compares values of types like Int32, DateTime etc.
      Dim value1AsIComparable As IComparable
      ' Enums are converted to Int32, so an enum member with underlying value 3 equals the Int32
      ' value 3.
      If TypeOf value1 Is System.Enum Then
        value1AsIComparable = CInt(value1)
      Else
        value1AsIComparable = TryCast(value1, IComparable)
      End If

      Dim value2AsIComparable As IComparable
      If TypeOf value2 Is System.Enum Then
        value2AsIComparable = CInt(value2)
      Else
        value2AsIComparable = TryCast(value2, IComparable)
      End If

      ' For example, two distinct Int32 arrays are neither strings, byte arrays nor IComparable,
      ' so they end here as unequal.
      If value1AsIComparable Is Nothing OrElse _
          value2AsIComparable Is Nothing Then
        'Should never occur, but we want to know if we missed anything.
        Return False
      End If

      ' Example: Int32 5 against Int64 5 makes Int32.CompareTo throw ArgumentException, so the
      ' result is False even though the numbers match.
      Try
        Return value1AsIComparable.CompareTo(value2AsIComparable) = 0

      Catch ex As ArgumentException
        'Some types throw exceptions when compared to others.
        'For the moment, this is a good way to detect this.
        Return False

      End Try

    End If
  End Function

  ''' <summary>
  ''' Identity only: a clone with identical settings is not equal to its source.
  ''' </summary>
  Public Overloads Function Equals(ByVal other As Field) As Boolean Implements IEquatable(Of Field).Equals
    Return other Is Me
  End Function

  ''' <summary>
  ''' One-way flag that can go from False to True but never back; only code in this assembly can set
  ''' it.
  ''' </summary>
  Private myAddedByAddFieldUpdateAction As Boolean = False
  Public Property AddedByAddFieldUpdateAction() As Boolean
    Get
      Return myAddedByAddFieldUpdateAction
    End Get
    Friend Set(ByVal value As Boolean)
      If myAddedByAddFieldUpdateAction And Not value Then
        Throw New InvalidOperationException("AddedByAddFieldUpdateAction cannot be set from True to False.")
      End If
      myAddedByAddFieldUpdateAction = value
    End Set
  End Property

  ''' <summary>
  ''' Delegates to the documenter, which lists this field's public properties.
  ''' </summary>
  Public Sub DocumentSettings(ByVal doc As HtmlDocumenter)
    doc.DocumentPublicProperties(Me)
  End Sub

#Region "DataGate support functions"

  ''' <summary>
  ''' Reference types and non-nullable value types get None. A nullable value type gets flags 2, 4
  ''' and 16, which combine to 22, so its getter uses the nullable API and both the setter parameter
  ''' and the property use Nullable types.
  ''' </summary>
  Protected Overridable ReadOnly Property DataGateFieldStyle() As DataGateFieldStyles
    Get
      If Me.DataType.IsClass Then
        Return DataGateFieldStyles.None
      ElseIf Me.IsNullable Then
        Return DataGateFieldStyles.TreatAsNullableInGetterForValueType Or DataGateFieldStyles.UseNullableTypeInSetterTypeParameter Or DataGateFieldStyles.UseNullableTypeAsPropertyType
      Else
        Return DataGateFieldStyles.None
      End If
    End Get
  End Property

  <Flags()> _
  Public Enum DataGateFieldStyles
    None = 0                                      'The default
    UseNullCodeInGetterForReferenceType = 1       'When a field is of a reference type (i.e. string), the getter will have a parameter for returning the Null value instead of simply returning Nothing.
    TreatAsNullableInGetterForValueType = 2       'When a field is of a value type, use the nullable API in the getter.
    UseNullableTypeInSetterTypeParameter = 4      'The setter has a Nullable type parameter.
    UseNullCodeInSetter = 8                       'The setter substitutes the Null value for Nothing and DBNull. For reference types, UseNullCodeInGetterForReferenceType shall be set too.
    UseNullableTypeAsPropertyType = 16            'The property itself is of Nullable type (and does not explicitly specify AllowDBNull in its getter and setter). This implies UseNullCodeInSetter because a Nothing value may be set using the property.
  End Enum

  ''' <summary>
  ''' True only when every requested bit is set. With style 22, testing 2 is True, while testing 2
  ''' Or 8 = 10 gives 22 And 10 = 2, which is not 10, so it is False. Testing None is always True.
  ''' </summary>
  Friend Function DataGateHasStyle(ByVal styles As DataGateFieldStyles) As Boolean
    Return (Me.DataGateFieldStyle And styles) = styles
  End Function

  ''' <summary>
  ''' An empty code means generated getters and setters pass no substitute null value.
  ''' </summary>
  Protected Overridable ReadOnly Property DataGateNullValueCode() As String
    Get
      Return String.Empty
    End Get
  End Property

  ''' <summary>
  ''' Only Nothing is mapped to DBNull.Value; DBNull and every other value pass through unchanged.
  ''' </summary>
  Public Overridable Function ConvertToDatabaseRepresentation(ByVal value As Object) As Object
    If value Is Nothing Then
      Return DBNull.Value
    Else
      Return value
    End If
  End Function

  ''' <summary>
  ''' Turns CLR array notation into VB notation, for example "System.Byte[]" into "System.Byte()".
  ''' The describerNamespace argument is not used by the base.
  ''' </summary>
  Public Overridable Function DataGatePropertyTypeFullName(ByVal describerNamespace As String) As String
    Return Me.DataType.FullName.Replace("[]", "()")
  End Function

  ''' <summary>
  ''' An empty result makes both writers skip the pre-property line.
  ''' </summary>
  Protected Overridable Function DataGateGetPrePropertyCode() As String
    'Do nothing
    Return String.Empty
  End Function

  ''' <summary>
  ''' Returns a single VB Return statement as text, or an empty string for system fields. With no
  ''' supplement view the format slots are the type, then fieldOrParameterNotion, then the
  ''' row-version argument. With a supplement view they are the type, the select view name and the
  ''' quoted field name.
  ''' </summary>
  Friend Overridable Function DataGateGetPropertyGetterCode( _
      ByVal supplementView As SupplementFieldView, _
      ByVal useDataRowVersionParameter As Nullable(Of Boolean), _
      ByVal describerNamespace As String, _
      ByVal fieldOrParameterNotion As String) As String
    If Me.IsSystemField Then
      Return String.Empty
    Else
      Dim fieldDataType As Type = Me.DataType
      Dim code As String
      Dim nullCode As String = DataGateNullValueCode
      If supplementView Is Nothing Then
        If fieldDataType.IsClass Then
          ' A reference type passes the null code only when one exists and flag 1 is set. Example:
          ' a String field with notion N and row version True gives "Return GetTypedValue(Of
          ' System.String)(N, rowVersion, Nothing)".
          If String.IsNullOrEmpty(nullCode) OrElse Not DataGateHasStyle(DataGateFieldStyles.UseNullCodeInGetterForReferenceType) Then
            code = "Return GetTypedValue(Of {0})({1}{2}, Nothing)"
          Else
            code = "Return GetTypedValue(Of {0})({1}{2}, " & nullCode & ")"
          End If
        Else
          ' The nullable flag is tested before the null code, so nullable value fields always use
          ' GetNullableValue and never pass a null code.
          If DataGateHasStyle(DataGateFieldStyles.TreatAsNullableInGetterForValueType) Then
            code = "Return GetNullableValue(Of {0})({1}{2})"
          ElseIf String.IsNullOrEmpty(nullCode) Then
            code = "Return GetTypedValue(Of {0})({1}{2})"
          Else
            code = "Return GetTypedValue(Of {0})({1}{2}, " & nullCode & ")"
          End If
        End If

        Dim dataRowVersionCode As String
        ' Three cases: Nothing adds no argument, which is what the procedure-parameter writer
        ' passes; True forwards the OfVersion property's rowVersion parameter; False passes
        ' DataRowVersion.Default explicitly.
        If useDataRowVersionParameter Is Nothing Then
          dataRowVersionCode = String.Empty
        ElseIf useDataRowVersionParameter.Value Then
          dataRowVersionCode = ", rowVersion"
        Else
          dataRowVersionCode = ", System.Data.DataRowVersion.Default"
        End If

        Return String.Format(CultureInfo.InvariantCulture, code, _
            Me.DataGatePropertyTypeFullName(describerNamespace), _
            fieldOrParameterNotion, _
            dataRowVersionCode)

      ElseIf fieldDataType.IsClass Then
        If String.IsNullOrEmpty(nullCode) OrElse Not DataGateHasStyle(DataGateFieldStyles.UseNullCodeInGetterForReferenceType) Then
          code = "Return GetSupplementalFieldValue(Of {0})(Procedures.{1}, ""{2}"")"
        Else
          code = "Return GetSupplementalFieldValue(Of {0})(Procedures.{1}, ""{2}"", " & nullCode & ")"
        End If
      Else
        If DataGateHasStyle(DataGateFieldStyles.TreatAsNullableInGetterForValueType) Then
          code = "Return GetNullableSupplementalFieldValue(Of {0})(Procedures.{1}, ""{2}"")"
        ElseIf String.IsNullOrEmpty(nullCode) Then
          code = "Return GetSupplementalFieldValue(Of {0})(Procedures.{1}, ""{2}"")"
        Else
          code = "Return GetSupplementalFieldValue(Of {0})(Procedures.{1}, ""{2}"", " & nullCode & ")"
        End If
      End If

      ' Requires supplementView.SelectView, whose name is placed inside Procedures.{1}.
      Return String.Format(CultureInfo.InvariantCulture, code, _
          Me.DataGatePropertyTypeFullName(describerNamespace), _
          supplementView.SelectView.Name, _
          Me.Name)
    End If
  End Function

  ''' <summary>
  ''' An empty name makes the writers skip the AsRichType, ToRow and NewValue members; the argument
  ''' tells overrides whether to return the nullable form.
  ''' </summary>
  Protected Overridable ReadOnly Property DataGateRichTypeFullName(ByVal nullable As Boolean) As String
    Get
      'This always returns an empty string for the base class
      Return String.Empty
    End Get
  End Property

  ''' <summary>
  ''' Body of the generated NewValue function; it is written only when both this code and a rich
  ''' type name are non-empty.
  ''' </summary>
  Protected Overridable ReadOnly Property DataGateNewValueCode() As String
    Get
      Return String.Empty
    End Get
  End Property

  ''' <summary>
  ''' Writes assembly-level code-analysis suppressions aimed at the generated members. CA1819 is
  ''' suppressed for array-typed properties and their OfVersion companions. CA1702 is suppressed for
  ''' names containing "EMail", but only for table fields, not procedure parameters. The table
  ''' argument supplies the row class name in each target.
  ''' </summary>
  Friend Overridable Sub DataGateWriteAssemblyAttributes(ByVal writer As TextWriter, ByVal describerNamespace As String, ByVal table As Table, ByVal procedureParameter As ProcedureParameter)
    If String.IsNullOrEmpty(describerNamespace) Then
      Throw New ArgumentNullException("describerNamespace")
    End If

    ' Tests the VB form returned by DataGatePropertyTypeFullName, which contains "()" exactly when
    ' the CLR type name had "[]".
    If Me.DataGatePropertyTypeFullName(describerNamespace).Contains("()") Then
      writer.WriteLine("<Assembly: System.Diagnostics.CodeAnalysis.SuppressMessage(""Microsoft.Performance"", ""CA1819:PropertiesShouldNotReturnArrays"", Scope:=""member"", Target:=""{0}.DataGate.{1}Row.#{2}"")>", describerNamespace, table.Name, Me.Name)
      writer.WriteLine("<Assembly: System.Diagnostics.CodeAnalysis.SuppressMessage(""Microsoft.Performance"", ""CA1819:PropertiesShouldNotReturnArrays"", Scope:=""member"", Target:=""{0}.DataGate.{1}Row.#{2}OfVersion[System.Data.DataRowVersion]"")>", describerNamespace, table.Name, Me.Name)
    End If

    If Me.Name.Contains("EMail") AndAlso procedureParameter Is Nothing Then
      writer.WriteLine("<Assembly: System.Diagnostics.CodeAnalysis.SuppressMessage(""Microsoft.Naming"", ""CA1702:CompoundWordsShouldBeCasedCorrectly"", MessageId:=""EMail"", Scope:=""member"", Target:=""{0}.DataGate.{1}Row.#{2}"")>", describerNamespace, table.Name, Me.Name)
      writer.WriteLine("<Assembly: System.Diagnostics.CodeAnalysis.SuppressMessage(""Microsoft.Naming"", ""CA1702:CompoundWordsShouldBeCasedCorrectly"", MessageId:=""EMail"", Scope:=""member"", Target:=""{0}.DataGate.{1}Row.#{2}OfVersion[System.Data.DataRowVersion]"")>", describerNamespace, table.Name, Me.Name)
      writer.WriteLine("<Assembly: System.Diagnostics.CodeAnalysis.SuppressMessage(""Microsoft.Naming"", ""CA1702:CompoundWordsShouldBeCasedCorrectly"", MessageId:=""EMail"", Scope:=""member"", Target:=""{0}.DataGate.Fields.{1}.#{2}"")>", describerNamespace, table.Name, Me.Name)
    End If
  End Sub

  ''' <summary>
  ''' Builds the summary text. Example: a nullable field named Total with friendly name "Grand
  ''' total" and description "Sum of lines" gives "Nullable &lt;runtime type name&gt; Total (Grand
  ''' total): Sum of lines.". The friendly name is shown only when it differs from Name, and a
  ''' missing description ends the text with a plain period.
  ''' </summary>
  Public Overridable Function DataGateGetFieldPropertyXmlCommentText(ByVal namedObjectToUse As INamedObject) As String
    If namedObjectToUse Is Nothing Then
      Throw New ArgumentNullException("namedObjectToUse")
    End If
    Dim comment As New StringBuilder

    If Me.IsNullable Then
      comment.Append("Nullable")
    Else
      comment.Append("Not nullable")
    End If
    comment.Append(" ")
    comment.Append(Me.GetType.Name)
    comment.Append(" ")
    comment.Append(namedObjectToUse.Name)

    If namedObjectToUse.Name <> namedObjectToUse.FriendlyName Then
      comment.Append(" (")
      comment.Append(namedObjectToUse.FriendlyName)
      comment.Append(")")
    End If

    If String.IsNullOrEmpty(namedObjectToUse.Description) Then
      comment.Append("."c)
    Else
      comment.Append(": ")
      ' CRLF and LF are first reduced to CR so that each line break becomes exactly one "|";
      ' replacing CR first would turn CRLF into two bars.
      comment.Append(namedObjectToUse.Description.Replace(vbCrLf, vbCr).Replace(vbLf, vbCr).Replace(vbCr, "|"))
      ' A final period is added only when the description does not already end in punctuation.
      If Not Char.IsPunctuation(namedObjectToUse.Description, namedObjectToUse.Description.Length - 1) Then
        comment.Append("."c)
      End If
    End If
    ' Only & is escaped here. The callers escape < afterwards, and doing & first keeps the later
    ' &lt; from being escaped twice.
    Return comment.ToString.Replace("&", "&amp;")
  End Function

  ''' <summary>
  ''' Writes the members for one field into a generated row class. A table field gets a property,
  ''' which is read/write when setter code exists and ReadOnly otherwise, plus an OfVersion
  ''' property, optional rich-type members and a Format function. A supplement field gets only a
  ''' getter function and a Format function.
  ''' </summary>
  Public Overridable Sub DataGateWriteFieldCode( _
      ByVal writer As TextWriter, _
      ByVal supplementView As SupplementFieldView, _
      ByVal describerNamespace As String, _
      ByVal fieldOrParameterNotion As String, _
      ByVal fieldOrParameterName As String)

    With writer
      Dim nullableSuffix As String
      ' The "?" suffix appears only with flag 16, which in the base styles means a nullable
      ' value-type field.
      If Me.DataGateHasStyle(DataGateFieldStyles.UseNullableTypeAsPropertyType) Then
        nullableSuffix = "?"
      Else
        nullableSuffix = String.Empty
      End If
      .WriteLine()

      Dim preCode As String = Me.DataGateGetPrePropertyCode()
      If Not String.IsNullOrEmpty(preCode) Then
        writer.WriteLine(preCode)
      End If

      Dim setterCode As String
      ' The setter is not forced, so system and server-determined fields get no setter and become
      ' ReadOnly; supplement fields never get a setter.
      If supplementView Is Nothing Then
        setterCode = Me.DataGateGetPropertySetterCode(describerNamespace, fieldOrParameterNotion, False)
      Else
        setterCode = Nothing
      End If

      .WriteLine("''' <summary>")
      .WriteLine("''' " & Me.DataGateGetFieldPropertyXmlCommentText(Me).Replace("<", "&lt;"))
      .WriteLine("''' </summary>")
      ApplicationDescription.DataGateWriteFxCopMemberAttributes(writer)
      ' Chooses the declaration shape: a Function for supplement fields, a ReadOnly Property
      ' without setter code, and a full Property otherwise.
      If String.IsNullOrEmpty(setterCode) Then
        If supplementView Is Nothing Then
          .WriteLine("    Public ReadOnly Property [{0}] As {1}{2}", Me.Name, Me.DataGatePropertyTypeFullName(describerNamespace), nullableSuffix)
          .WriteLine("        Get")
        Else
          .WriteLine("    Public Function [{0}] As {1}{2}", Me.Name, Me.DataGatePropertyTypeFullName(describerNamespace), nullableSuffix)
        End If
      Else
        .WriteLine("    Public Property [{0}] As {1}{2}", Me.Name, Me.DataGatePropertyTypeFullName(describerNamespace), nullableSuffix)
        .WriteLine("        Get")
      End If
      ' Passing False makes the main getter read DataRowVersion.Default explicitly, whereas the
      ' OfVersion property below passes True to forward its rowVersion argument.
      .WriteLine("            {0}", Me.DataGateGetPropertyGetterCode(supplementView, False, describerNamespace, fieldOrParameterNotion))
      ' Only property declarations open a Get block; the supplement function is closed by End
      ' Function further down.
      If supplementView Is Nothing Then
        .WriteLine("        End Get")
      End If

      If Not String.IsNullOrEmpty(setterCode) Then
        .WriteLine("        Set(ByVal value As {0}{1})", Me.DataGatePropertyTypeFullName(describerNamespace), nullableSuffix)
        .WriteLine("            {0}", setterCode)
        .WriteLine("        End Set")
      End If

      If supplementView Is Nothing Then
        .WriteLine("    End Property")
      Else
        .WriteLine("    End Function")
      End If

      If supplementView Is Nothing Then
        .WriteLine()
        .WriteLine("''' <summary>")
        .WriteLine("''' " & Me.DataGateGetFieldPropertyXmlCommentText(Me).Replace("<", "&lt;"))
        .WriteLine("''' <param name=""rowVersion"">The row version of the value to retrieve.</param>")
        .WriteLine("''' </summary>")
        ApplicationDescription.DataGateWriteFxCopMemberAttributes(writer)
        .WriteLine("    Public ReadOnly Property [{0}OfVersion](rowVersion As System.Data.DataRowVersion) As {1}{2}", _
            Me.Name, Me.DataGatePropertyTypeFullName(describerNamespace), nullableSuffix)
        .WriteLine("        Get")
        .WriteLine("            {0}", Me.DataGateGetPropertyGetterCode(supplementView, True, describerNamespace, fieldOrParameterNotion))
        .WriteLine("        End Get")
        .WriteLine("    End Property")
      End If

      ' The rich type is requested in nullable form if the field is nullable or its property type
      ' is Nullable.
      Dim richTypeNullable As Boolean = Me.IsNullable OrElse Me.DataGateHasStyle(DataGateFieldStyles.UseNullableTypeAsPropertyType)
      Dim richTypeFullName As String = Me.DataGateRichTypeFullName(richTypeNullable).Replace("[]", "()")
      ' Rich-type members are written only for table fields with a non-empty rich type name, and
      ' ToRow only when the property also has a setter.
      If supplementView Is Nothing AndAlso Not String.IsNullOrEmpty(richTypeFullName) Then
        .WriteLine()
        ApplicationDescription.DataGateWriteFxCopMemberAttributes(writer)
        .WriteLine("    Public Function {0}AsRichType() As {1}", Me.Name, richTypeFullName)
        .WriteLine("        Return DirectCast({0}, IDataGateRichTyped(Of {1}{2}, {3})).ConvertToRich([{4}])", fieldOrParameterNotion, Me.DataGatePropertyTypeFullName(describerNamespace), nullableSuffix, richTypeFullName, fieldOrParameterName)
        .WriteLine("    End Function")

        If Not String.IsNullOrEmpty(setterCode) Then
          .WriteLine()
          ApplicationDescription.DataGateWriteFxCopMemberAttributes(writer)
          .WriteLine("    Public Sub {0}ToRow(ByVal value As {1})", Me.Name, richTypeFullName)
          .WriteLine("        [{0}] = DirectCast({1}, IDataGateRichTyped(Of {2}{3}, {4})).ConvertToPoor(value)", fieldOrParameterName, fieldOrParameterNotion, Me.DataGatePropertyTypeFullName(describerNamespace), nullableSuffix, richTypeFullName)
          .WriteLine("    End Sub")
        End If

        Dim newValueCode As String = Me.DataGateNewValueCode
        If Not String.IsNullOrEmpty(newValueCode) Then
          .WriteLine()
          ApplicationDescription.DataGateWriteFxCopMemberAttributes(writer)
          .WriteLine("    Public Shared Function {0}NewValue() As {1}", Me.Name, richTypeFullName)
          .WriteLine("        {0}", newValueCode)
          .WriteLine("    End Function")
        End If
      End If

      ' Every field gets a Format function; supplement fields format by field name instead of by
      ' field notion.
      .WriteLine()
      ApplicationDescription.DataGateWriteFxCopMemberAttributes(writer)
      .WriteLine("    Public Function Format{0}() As String", Me.Name)
      If supplementView Is Nothing Then
        .WriteLine("        Return FormatFieldValue({0})", fieldOrParameterNotion)
      Else
        .WriteLine("        Return FormatSupplementFieldValue(""{0}"")", Me.Name)
      End If
      .WriteLine("    End Function")
    End With
  End Sub

  ''' <summary>
  ''' Writes a read/write property for one procedure parameter, identified by its position in the
  ''' parent procedure's parameter list. The setter is forced, so even system and server-determined
  ''' fields get one. The getter passes Nothing for the row version, so no row-version argument is
  ''' emitted.
  ''' </summary>
  Public Overridable Sub DataGateWriteProcedureAccessorParameterCode( _
      ByVal writer As TextWriter, _
      ByVal parameter As ProcedureParameter, _
      ByVal describerNamespace As String)

    If writer Is Nothing Then
      Throw New ArgumentNullException("writer")
    End If
    If parameter Is Nothing Then
      Throw New ArgumentNullException("parameter")
    End If
    If String.IsNullOrEmpty(describerNamespace) Then
      Throw New ArgumentNullException("describerNamespace")
    End If

    With writer
      Dim nullableSuffix As String
      If Me.DataGateHasStyle(DataGateFieldStyles.UseNullableTypeAsPropertyType) Then
        nullableSuffix = "?"
      Else
        nullableSuffix = String.Empty
      End If
      .WriteLine()

      Dim preCode As String = Me.DataGateGetPrePropertyCode()
      If Not String.IsNullOrEmpty(preCode) Then
        writer.WriteLine(preCode)
      End If

      ' The zero-based index is the notion. Example: the third parameter of a nullable Int32 field
      ' gives "SetTypedValue(Of System.Int32?)(2, value)".
      Dim setterCode As String = DataGateGetPropertySetterCode(describerNamespace, parameter.Parent.Parameters.IndexOf(parameter).ToString(CultureInfo.InvariantCulture), True)

      .WriteLine("''' <summary>")
      .WriteLine("''' " & Me.DataGateGetFieldPropertyXmlCommentText(parameter).Replace("<", "&lt;"))
      .WriteLine("''' </summary>")
      ApplicationDescription.DataGateWriteFxCopMemberAttributes(writer)
      .WriteLine("    Public Property [{0}] As {1}{2}", parameter.Name, Me.DataGatePropertyTypeFullName(describerNamespace), nullableSuffix)
      .WriteLine("        Get")
      .WriteLine("            {0}", Me.DataGateGetPropertyGetterCode(Nothing, Nothing, describerNamespace, parameter.Parent.Parameters.IndexOf(parameter).ToString(CultureInfo.InvariantCulture)))
      .WriteLine("        End Get")
      .WriteLine("        Set(ByVal value As {0}{1})", Me.DataGatePropertyTypeFullName(describerNamespace), nullableSuffix)
      .WriteLine("            {0}", setterCode)
      .WriteLine("        End Set")
      .WriteLine("    End Property")

      Dim richTypeNullable As Boolean = Me.IsNullable OrElse Me.DataGateHasStyle(DataGateFieldStyles.UseNullableTypeAsPropertyType)
      Dim richTypeFullName As String = Me.DataGateRichTypeFullName(richTypeNullable).Replace("[]", "()")
      If Not String.IsNullOrEmpty(richTypeFullName) Then
        .WriteLine()
        ApplicationDescription.DataGateWriteFxCopMemberAttributes(writer)
        .WriteLine("    Public Function {0}AsRichType() As {1}", parameter.Name, richTypeFullName)
        ' Rich-type conversion goes through the parameter's Template in ProcedureParameters rather
        ' than through a field object.
        .WriteLine("        Return DirectCast(ProcedureParameters.[{0}].[{1}].Template, IDataGateRichTyped(Of {2}{3}, {4})).ConvertToRich([{1}])", parameter.Parent.Name, parameter.Name, Me.DataGatePropertyTypeFullName(describerNamespace), nullableSuffix, richTypeFullName)
        .WriteLine("    End Function")

        If Not String.IsNullOrEmpty(setterCode) Then
          .WriteLine()
          ApplicationDescription.DataGateWriteFxCopMemberAttributes(writer)
          .WriteLine("    Public Sub {0}ToParameter(ByVal value As {1})", parameter.Name, richTypeFullName)
          .WriteLine("        [{1}] = DirectCast(ProcedureParameters.[{0}].[{1}].Template, IDataGateRichTyped(Of {2}{3}, {4})).ConvertToPoor(value)", parameter.Parent.Name, parameter.Name, Me.DataGatePropertyTypeFullName(describerNamespace), nullableSuffix, richTypeFullName)
          .WriteLine("    End Sub")
        End If

        Dim newValueCode As String = Me.DataGateNewValueCode
        If Not String.IsNullOrEmpty(newValueCode) Then
          .WriteLine()
          ApplicationDescription.DataGateWriteFxCopMemberAttributes(writer)
          .WriteLine("    Public Shared Function {0}NewValue() As {1}", parameter.Name, richTypeFullName)
          .WriteLine("        {0}", newValueCode)
          .WriteLine("    End Function")
        End If
      End If

      .WriteLine()
      ApplicationDescription.DataGateWriteFxCopMemberAttributes(writer)
      .WriteLine("    Public Function Format{0}() As String", parameter.Name)
      .WriteLine("        Return FormatParameterValue({0})", parameter.Parent.Parameters.IndexOf(parameter))
      .WriteLine("    End Function")
    End With
  End Sub

  ''' <summary>
  ''' Examples: a detached field gives only the base text, a table whose name equals its friendly
  ''' name gives "Orders.Total", and otherwise the result is "Orders[Customer orders].Total".
  ''' </summary>
  Public Overrides Function ToString() As String
    If Me.Parent Is Nothing Then
      Return MyBase.ToString()
    ElseIf Me.Parent.Name = Me.Parent.FriendlyName Then
      Return Me.Parent.Name & "." & MyBase.ToString
    Else
      Return Me.Parent.Name & "[" & Me.Parent.FriendlyName & "]." & MyBase.ToString
    End If
  End Function

  ''' <summary>
  ''' Returns one SetTypedValue statement, or an empty string for system or server-determined fields
  ''' unless forceSetter is True. The "?" suffix follows flag 4. The null code is appended only with
  ''' flag 8 and a non-empty code, and the base DataGateFieldStyle never sets flag 8.
  ''' </summary>
  Friend Overridable Function DataGateGetPropertySetterCode(ByVal describerNamespace As String, ByVal fieldOrParameterNotion As String, ByVal forceSetter As Boolean) As String
    If (Me.IsSystemField OrElse Me.IsServerDetermined) AndAlso Not forceSetter Then
      Return String.Empty
    Else
      Dim nullCode As String = Me.DataGateNullValueCode
      Dim nullableInSetterTypeParameterCode As String
      If Me.DataGateHasStyle(DataGateFieldStyles.UseNullableTypeInSetterTypeParameter) Then
        nullableInSetterTypeParameterCode = "?"
      Else
        nullableInSetterTypeParameterCode = String.Empty
      End If

      If String.IsNullOrEmpty(nullCode) OrElse Not Me.DataGateHasStyle(DataGateFieldStyles.UseNullCodeInSetter) Then
        Return String.Format(CultureInfo.InvariantCulture, "SetTypedValue(Of {0}{1})({2}, value)", Me.DataGatePropertyTypeFullName(describerNamespace), nullableInSetterTypeParameterCode, fieldOrParameterNotion)
      Else
        Return String.Format(CultureInfo.InvariantCulture, "SetTypedValue(Of {0}{1})({2}, value, {3})", Me.DataGatePropertyTypeFullName(describerNamespace), nullableInSetterTypeParameterCode, fieldOrParameterNotion, nullCode)
      End If
    End If
  End Function
#End Region

  ''' <summary>
  ''' Base fields offer no statistical functions.
  ''' </summary>
  Public Overridable ReadOnly Property SupportsStatisticalComputations() As Boolean Implements SqlServer.ISqlFormattable.SupportsStatisticalComputations
    Get
      Return False
    End Get
  End Property

  ''' <summary>
  ''' Min/max support follows SupportsStatisticalComputations unless overridden separately.
  ''' </summary>
  Public Overridable ReadOnly Property SupportsMinMaxComputations() As Boolean Implements SqlServer.ISqlFormattable.SupportsMinMaxComputations
    Get
      Return SupportsStatisticalComputations
    End Get
  End Property

  ''' <summary>
  ''' Hook with no base behaviour, for subtypes that add supplemental fields.
  ''' </summary>
  Public Overridable Sub AutoCreateSupplementalFields(ByVal args As AutoCreateSupplementalFieldsArgs)
    'Do nothing.
  End Sub

  ''' <summary>
  ''' The base returns the plain Description; overrides can extend it.
  ''' </summary>
  Public Overridable Function GetFullDescription() As String
    Return Me.Description
  End Function

  ''' <summary>
  ''' DBNull.Value is the base field's empty value.
  ''' </summary>
  Public Overridable ReadOnly Property NullOrDefaultValue() As Object
    Get
      Return DBNull.Value
    End Get
  End Property

  ''' <summary>
  ''' Writes a list entry of the form "propertyName = link". A detached field is written as a plain
  ''' named object. An attached field links to its table page with the bookmark
  ''' "Table_&lt;table&gt;_Field_&lt;field&gt;", and the path is prefixed with "content/" when the
  ''' documenter has no folder.
  ''' </summary>
  Public Overridable Sub DocumentAsProperty(ByVal propertyName As String, ByVal doc As HtmlDocumenter) Implements IDocumentAsProperty.DocumentAsProperty
    doc.ListEntryBegin()
    doc.Text(propertyName)
    doc.Text(" = ")
    If Parent Is Nothing Then
      doc.NamedObject(Me, False, False)
    Else
      If String.IsNullOrEmpty(doc.Folder) Then
        doc.BookmarkExternalLink("content/" & Parent.Name & ".html", Name, "Table_" & Parent.Name & "_Field_" & Name)
      Else
        doc.BookmarkExternalLink(Parent.Name & ".html", Name, "Table_" & Parent.Name & "_Field_" & Name)
      End If
    End If
    doc.ListEntryEnd()
  End Sub

  ''' <summary>
  ''' SqlServerMainTypeName is derived from SqlServerTypeName, so it is left out of the property
  ''' documentation on top of the base exclusions.
  ''' </summary>
  Public Overrides Function ExcludePropertyFromDocumentation(ByVal propertyName As String) As Boolean
    Return MyBase.ExcludePropertyFromDocumentation(propertyName) OrElse _
      propertyName = "SqlServerMainTypeName"
  End Function


End Class
