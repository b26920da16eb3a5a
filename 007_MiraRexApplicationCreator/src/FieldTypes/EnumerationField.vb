' Models a field whose stored value is an integer index into an ordered list of named entries.
' Each Entry derives its Value from its position in the owning EntryCollection, so the default,
' the range check, the SQL column type, the generated enum and the display text all depend on
' entry order. The field turns an index into the technical name for VB, the friendly name for
' display and a CASE expression for SQL. It also writes a nested VB enum declaration for generated
' DataGate code. TaggedEntry and GuidTaggedEntry attach an extra value to an entry without
' changing how it is stored.
Imports System.Globalization
Imports System.IO
Imports MiraRex.Utilities.Collections


Namespace FieldTypes
  Public Class EnumerationField
    Inherits NumericField


    Public Overrides Function Clone() As Object
      ' The base clone is taken first. The entry collection is then replaced with a new one owned
      ' by the clone, keeping the same CheckChanges setting, and filled with copies of each entry,
      ' so later edits to the clone's entries leave this field's entries alone.
      Dim myClone = DirectCast(MyBase.Clone(), EnumerationField)

      ' Item uniqueness is checked by property, so be sure to check changes - default is True
      ' so we don't need to guard against Not CheckChanges any more.
      myClone.myEntries = New EntryCollection(Me.Entries.CheckChanges, myClone)
      For Each entry In Me.Entries
        myClone.Entries.Add(DirectCast(entry.Clone(), Entry))
      Next

      Return myClone
    End Function

    Public Sub New(ByVal name As String, ByVal isNullable As Boolean)
      MyBase.New(name, isNullable)

      ' Enumeration values display as text, so they are aligned left rather than right like other
      ' numbers.
      Me.Alignment = FieldAlignment.Left
    End Sub

    ''' <summary>
    ''' Creates a new field of this type, based on parameters given.
    ''' </summary>
    ''' <param name="name">Technical name of the enumeration field</param>
    ''' <param name="isNullable">Whether NULL is allowed in this field</param>
    ''' <param name="items">The items to be added</param>
    Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal ParamArray items() As String)
      MyBase.New(name, isNullable)

      Me.AddItems(items)
      Me.Alignment = FieldAlignment.Left
    End Sub


    ''' <summary>
    ''' Creates a new field of this type, based on parameters given.
    ''' </summary>
    ''' <param name="name">Technical name of the enumeration field</param>
    ''' <param name="isNullable">Whether NULL is allowed in this field</param>
    ''' <param name="items">The items to be added</param>
    ''' <param name="defaultItemName">Name of the default item to be set</param>
    Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal items() As String, ByVal defaultItemName As String)
      MyBase.New(name, isNullable)

      Me.AddItems(items)
      ' Looks up the default by technical name and stores its position; for items {"A", "B", "C"}
      ' and defaultItemName "B", the stored default is 1.
      Me.UntypedDefaultValue = myEntries(defaultItemName).Value
      Me.Alignment = FieldAlignment.Left
    End Sub

    ''' <summary>
    ''' The default is held as an Integer position in UntypedDefaultValue, not as an entry
    ''' reference, so inserting or removing entries ahead of it makes the default point at a
    ''' different entry.
    ''' </summary>
    Public Property DefaultEntry() As Entry
      Get
        If Me.HasDefault Then
          Return myEntries(DirectCast(Me.UntypedDefaultValue, Integer))
        Else
          Return Nothing
        End If
      End Get
      Set(ByVal value As Entry)
        ' Nothing clears the default. Otherwise the entry must belong to this field's own
        ' collection, which also rejects entries still detached after Entry.Clone.
        If value Is Nothing Then
          Me.UntypedDefaultValue = Nothing
        ElseIf value.Parent Is Me Then
          Me.UntypedDefaultValue = value.Value
        Else
          Throw New InvalidOperationException("DefaultValue must belong to the entries of the field.")
        End If
      End Set
    End Property

    ''' <summary>
    ''' Integer view of the default in which -1 means "no default"; setting -1 clears it, and any
    ''' other number is stored without checking it against the entry count.
    ''' </summary>
    Public Property DefaultValue() As Integer
      Get
        If Me.HasDefault Then
          Return Me.DefaultEntry.Value
        Else
          Return -1
        End If
      End Get
      Set(ByVal value As Integer)
        If value = -1 Then
          Me.UntypedDefaultValue = Nothing
        Else
          Me.UntypedDefaultValue = value
        End If
      End Set
    End Property

    ''' <summary>
    ''' Created with change checking on and this field as parent; Clone replaces it so that a copy
    ''' never shares it with the original.
    ''' </summary>
    Private myEntries As New EntryCollection(True, Me)

    Public ReadOnly Property Entries() As EntryCollection
      Get
        Return myEntries
      End Get
    End Property

    ''' <summary>
    ''' Adds (appends) an item definition to the field type.
    ''' </summary>
    ''' <param name="name">The item's name</param>
    Public Function AddItem(ByVal name As String) As Entry
      Return myEntries.Add(name)
    End Function

    ''' <summary>
    ''' Adds (appends) an item definition to the field type.
    ''' </summary>
    ''' <param name="name">The item's name</param>
    ''' <param name="friendlyName">The item's friendly name</param>
    Public Function AddItem(ByVal name As String, ByVal friendlyName As String) As Entry
      Dim item As Entry = myEntries.Add(name)
      item.FriendlyName = friendlyName

      Return item
    End Function

    ''' <summary>
    ''' Adds (appends) item definitions to the field type.
    ''' </summary>
    Public Sub AddItems(ByVal names() As String)
      For Each name In names
        Me.myEntries.Add(name)
      Next
    End Sub

    ''' <summary>
    ''' The valid range is fixed at 0 to Count - 1 and follows the entry list, so setting either
    ''' bound is rejected.
    ''' </summary>
    Protected Overrides Property MinObject() As Object
      Get
        Return 0
      End Get
      Set(ByVal value As Object)
        Throw New NotSupportedException("EnumerationField.MinObject kann nicht gesetzt werden.")
      End Set
    End Property

    Protected Overrides Property MaxObject() As Object
      Get
        ' With three entries this gives 2; with no entries it gives -1, which leaves no valid
        ' value.
        Return Me.myEntries.Count - 1
      End Get
      Set(ByVal value As Object)
        Throw New NotSupportedException("EnumerationField.MaxObject kann nicht gesetzt werden.")
      End Set
    End Property

    ''' <summary>
    ''' The base check runs first; the range check here applies only when that check passes and the
    ''' value isn't DBNull.
    ''' </summary>
    Public Overrides Function GetValueErrorMessage(ByVal value As Object) As String
      Dim message As String = MyBase.GetValueErrorMessage(value)

      If message.Length = 0 AndAlso Not Convert.IsDBNull(value) Then
        ' Only Integer, Int16, Byte and enum values are range-checked; any other type, such as
        ' Long or String, always gets the invalid-value message.
        If TypeOf value Is Integer OrElse _
                TypeOf value Is Int16 OrElse _
                TypeOf value Is Byte OrElse _
                value.GetType.IsEnum Then
          ' We have to do it manually
          Dim intValue As Integer = CType(value, Integer)
          ' For three entries, 0 to 2 pass and -1 or 3 return the message.
          If intValue < 0 Or intValue >= Me.myEntries.Count Then
            Return "Das Feld " & Me.FriendlyName & " enthält einen ungültigen Wert."
          End If
        Else
          ' Value is of wrong type; return an error message
          Return "Das Feld " & Me.FriendlyName & " enthält einen ungültigen Wert."
        End If
      End If

      Return message
    End Function

    Public Overrides ReadOnly Property VbTypeName() As String
      Get
        ' For a field named "Status" this returns "StatusEnum".
        Return String.Concat(Me.Name, "Enum")
      End Get
    End Property

    ''' <summary>
    ''' Returns the technical Name of the entry at that index, while FormatValue returns the
    ''' FriendlyName.
    ''' </summary>
    Public Overrides Function FormatValueForVb(ByVal value As Object) As String
      If value Is Nothing OrElse Convert.IsDBNull(value) Then
        Return String.Empty
      Else
        Return Me.myEntries(Convert.ToInt32(value)).Name
      End If
    End Function

    ''' <summary>
    ''' Unlike FormatValue, a missing value gives Nothing here rather than an empty string; an Entry
    ''' is written as its position.
    ''' </summary>
    Public Overrides Function FormatValueForSqlServer(ByVal value As Object) As String
      If value Is Nothing OrElse Convert.IsDBNull(value) Then
        Return Nothing
      ElseIf TypeOf value Is Entry Then
        Return CType(value, Entry).Value.ToString(CultureInfo.InvariantCulture)
      Else
        Return Convert.ToInt32(value).ToString(CultureInfo.InvariantCulture)
      End If
    End Function

    ''' <summary>
    ''' Builds a SQL expression that shows the friendly name instead of the stored index. For
    ''' entries 0 "Ja" and 1 "Nein" it yields "CASE t.col WHEN 0 THEN &lt;literal&gt; WHEN 1 THEN
    ''' &lt;literal&gt; END", where each literal is formatted by a temporary StringField. A nullable
    ''' field is wrapped in COALESCE(..., N'') so NULL reads as an empty string.
    ''' </summary>
    Public Overrides Function GetSqlToStringExpression(ByVal tableAliasToUse As String, ByVal nestingLevel As Integer, ByVal potentialGroupByExpressions As System.Collections.Specialized.StringCollection) As String
      Dim columnName As String = String.Concat(tableAliasToUse, ".", Me.GetAliasInFindView())
      ' The raw column is recorded once so the caller can group by it; a Nothing collection skips
      ' this step.
      If potentialGroupByExpressions IsNot Nothing AndAlso Not potentialGroupByExpressions.Contains(columnName) Then
        potentialGroupByExpressions.Add(columnName)
      End If

      Dim commandText As New System.Text.StringBuilder()
      Dim dummyField As New StringField("F", False, 1, 1024)

      If Me.IsNullable Then
        commandText.Append("COALESCE(")
      End If
      commandText.Append("CASE ")
      commandText.Append(tableAliasToUse)
      commandText.Append("."c)
      commandText.Append(Me.GetAliasInFindView())

      For Each entry As Entry In Me.Entries
        commandText.Append(" WHEN ")
        commandText.Append(entry.Value.ToString(CultureInfo.InvariantCulture))
        commandText.Append(" THEN ")
        commandText.Append(dummyField.FormatValueForSqlServer(entry.FriendlyName))
      Next

      commandText.Append(" END")
      If Me.IsNullable Then
        commandText.Append(", N'')")
      End If

      Return commandText.ToString()
    End Function

    Public Overrides ReadOnly Property IsValueHumanReadable() As Boolean
      Get
        Return False
      End Get
    End Property

    ''' <summary>
    ''' The transaction and ignoreArbitraryRestrictions arguments play no part; the result is the
    ''' friendly name, taken from the Entry itself or from the entry at the given index.
    ''' </summary>
    Public Overrides Function FormatValue(ByVal transaction As System.Data.IDbTransaction, ByVal ignoreArbitraryRestrictions As Boolean, ByVal value As Object) As String
      If value Is Nothing OrElse Convert.IsDBNull(value) Then
        Return String.Empty
      ElseIf TypeOf value Is Entry Then
        Return CType(value, Entry).FriendlyName
      Else
        Return Me.myEntries(Convert.ToInt32(value)).FriendlyName
      End If
    End Function

    Public Overrides ReadOnly Property DataType() As System.Type
      Get
        Return GetType(Integer)
      End Get
    End Property

    Public Overrides ReadOnly Property SqlServerTypeName() As String
      Get
        ' The largest stored value is Count - 1. Up to 256 entries, values 0 to 255 fit TINYINT;
        ' up to 32768 entries, values up to 32767 fit SMALLINT; beyond that INTEGER is used.
        If Me.Entries.Count <= (2 ^ 8) Then
          Return "TINYINT"
        ElseIf Me.Entries.Count <= (2 ^ 15) Then
          Return "SMALLINT"
        Else
          Return "INTEGER"
        End If
      End Get
    End Property

    Public Overrides Function CreateSqlServerParameter() As System.Data.SqlClient.SqlParameter
      ' These thresholds must stay in step with SqlServerTypeName so that the parameter type
      ' matches the column type.
      If Me.Entries.Count <= (2 ^ 8) Then
        Return New System.Data.SqlClient.SqlParameter(Me.Name, System.Data.SqlDbType.TinyInt)
      ElseIf Me.Entries.Count <= (2 ^ 15) Then
        Return New System.Data.SqlClient.SqlParameter(Me.Name, System.Data.SqlDbType.SmallInt)
      Else
        Return New System.Data.SqlClient.SqlParameter(Me.Name, System.Data.SqlDbType.Int)
      End If
    End Function

    Protected Overrides Function DataGateGetPrePropertyCode() As String
      ' Writes a VB enum named after the field with one member per entry in collection order.
      ' Because VB numbers enum members from 0 upward, each member's value equals the matching
      ' Entry.Value.
      Using writer As New StringWriter()
        ApplicationDescription.DataGateWriteFxCopMemberAttributes(writer)
        writer.WriteLine("    Public Enum [{0}Value]", Me.Name)

        For Each entry In Me.Entries
          ApplicationDescription.DataGateWriteFxCopMemberAttributes(writer)
          writer.WriteLine("        [{0}]", entry.Name)
        Next

        writer.WriteLine("    End Enum")

        Return writer.ToString()
      End Using
    End Function

#Region "DataGate"
    ''' <summary>
    ''' Without a parent this is just the enum name. With a parent named "Person", namespace "App"
    ''' and field "Gender", it becomes "App.DataGate.PersonRow.GenderValue", the enum nested in the
    ''' generated row class.
    ''' </summary>
    Public Overrides Function DataGatePropertyTypeFullName(ByVal describerNamespace As String) As String
      If Me.Parent Is Nothing Then
        Return Me.Name & "Value"
      Else
        Return describerNamespace & ".DataGate." & Me.Parent.Name & "Row." & Me.Name & "Value"
      End If
    End Function

    Friend Overrides Sub DataGateWriteAssemblyAttributes(ByVal writer As System.IO.TextWriter, ByVal describerNamespace As String, ByVal table As Table, ByVal procedureParameter As ProcedureParameter)
      ' Both Nothing and an empty namespace throw, because the namespace forms the start of the
      ' suppression target.
      If String.IsNullOrEmpty(describerNamespace) Then
        Throw New ArgumentNullException("describerNamespace")
      End If

      MyBase.DataGateWriteAssemblyAttributes(writer, describerNamespace, table, procedureParameter)

      ' When there is no procedure parameter, the table is used for the target, so table must be
      ' non-null in that case. The '+' in each target is the CLR notation for a nested type.
      If procedureParameter Is Nothing Then
        ' This suppresses one FxCop warning
        writer.WriteLine("<Assembly: System.Diagnostics.CodeAnalysis.SuppressMessage(""Microsoft.Design"", ""CA1034:NestedTypesShouldNotBeVisible"", Scope:=""type"", Target:=""{0}.DataGate.{1}Row+{2}Value"")>", describerNamespace, table.Name, Me.Name)
      Else
        ' This suppresses one FxCop warning
        writer.WriteLine("<Assembly: System.Diagnostics.CodeAnalysis.SuppressMessage(""Microsoft.Design"", ""CA1034:NestedTypesShouldNotBeVisible"", Scope:=""type"", Target:=""{0}.DataGate.Procedure{1}Accessor+{2}Value"")>", describerNamespace, procedureParameter.Parent.Name, procedureParameter.Name)
      End If
    End Sub
#End Region

    Public Overrides Sub Check()
      MyBase.Check()
      ' After the base checks, each entry checks its hints.
      Me.Entries.Check()
    End Sub

    Public Overrides ReadOnly Property SupportsStatisticalComputations() As Boolean
      Get
        Return False
      End Get
    End Property

    Public Overrides Function GetFullDescription() As String
      ' We simply conctinate the descriptions of the items at the end of the
      ' field's description.
      Dim builder As New Text.StringBuilder(MyBase.GetFullDescription())
      ' Entries without a description are skipped; an entry "Ja" with description "Zustimmung"
      ' adds a line "- Ja: Zustimmung".
      For Each item As Entry In Me.Entries
        If item.Description.Length > 0 Then
          builder.Append(Environment.NewLine)
          builder.Append("- ")
          builder.Append(item.FriendlyName)
          builder.Append(": ")
          builder.Append(item.Description)
        End If
      Next

      Return builder.ToString()
    End Function

    Public Class Entry
      Inherits ParentedNamedObject(Of EnumerationField)
      Implements IHintable, ICloneable, ICheckable


      Public Sub New(ByVal name As String)
        MyBase.New(name)
      End Sub


      Public Sub New(ByVal name As String, ByVal friendlyName As String)
        MyBase.New(name)
        Me.FriendlyName = friendlyName
      End Sub

      ''' <summary>
      ''' Zero-based position in the parent's Entries, found by a linear scan. Parent must be set,
      ''' so an entry fresh from Clone has no usable Value until it is added to a field.
      ''' </summary>
      Public ReadOnly Property Value() As Integer
        Get
          Dim index As Integer = 0
          For Each item In Me.Parent.Entries
            If item Is Me Then
              Return index
            End If

            index += 1
          Next
        End Get
      End Property

      Public Sub SetDefault()
        ' Goes through the DefaultEntry setter, which throws unless this entry belongs to that
        ' field.
        Me.Parent.DefaultEntry = Me
      End Sub

      Private myHints As New HintBaseCollection(Me)

      Public ReadOnly Property Hints() As HintBaseCollection Implements IHintable.Hints
        Get
          Return myHints
        End Get
      End Property

      Public Function Clone() As Object Implements ICloneable.Clone
        ' MemberwiseClone copies fields shallowly, so a TaggedEntry's tag is shared with the
        ' original. Parent is cleared so the copy can be added to another field's collection.
        Dim myClone = DirectCast(MyBase.MemberwiseClone(), Entry)

        myClone.Parent = Nothing

        ' We need a new hint collection
        myClone.myHints = New HintBaseCollection(myClone)
        For Each hint In Me.myHints
          myClone.Hints.Add(hint)
        Next

        Return myClone
      End Function

      Public Overridable Sub Check() Implements ICheckable.Check
        Me.Hints.Check()
      End Sub

      Public Overrides Function ExcludePropertyFromDocumentation(ByVal propertyName As String) As Boolean
        ' Value is derived from position rather than set, so it is kept out of the documentation.
        Return MyBase.ExcludePropertyFromDocumentation(propertyName) OrElse propertyName = "Value"
      End Function

      Public Overrides Function ToString() As String
        If Me.Name = Me.FriendlyName Then
          ' Gives text such as "0 = Nein: " followed by the runtime type's full name; the friendly
          ' name appears in brackets only when it differs from Name.
          Return Me.Value.ToString & " = " & Me.Name & ": " & Me.GetType.FullName
        Else
          Return Me.Value.ToString & " = " & Me.Name & " [" & Me.FriendlyName & "]: " & Me.GetType.FullName
        End If
      End Function
    End Class

    ''' <summary>
    ''' Carries an extra value of type T alongside the entry; the tag plays no part in the stored
    ''' index or the generated SQL and VB.
    ''' </summary>
    Public Class TaggedEntry(Of T)
      Inherits Entry

      Public Sub New(ByVal name As String)
        MyBase.New(name)
      End Sub

      Public Sub New(ByVal name As String, ByVal friendlyName As String)
        MyBase.New(name, friendlyName)
      End Sub

      Public Sub New(ByVal name As String, ByVal tag As T)
        MyBase.New(name)
        myTag = tag
      End Sub

      Public Sub New(ByVal name As String, ByVal friendlyName As String, ByVal tag As T)
        MyBase.New(name, friendlyName)
        myTag = tag
      End Sub


      Private myTag As T

      Public Property Tag() As T
        Get
          Return myTag
        End Get
        Set(ByVal value As T)
          myTag = value
        End Set
      End Property
    End Class

    Public Class GuidTaggedEntry
      Inherits TaggedEntry(Of Guid)

      Public Sub New(ByVal name As String)
        MyBase.New(name)
      End Sub

      Public Sub New(ByVal name As String, ByVal friendlyName As String)
        MyBase.New(name, friendlyName)
      End Sub

      Public Sub New(ByVal name As String, ByVal tag As Guid)
        MyBase.New(name, tag)
      End Sub

      Public Sub New(ByVal name As String, ByVal friendlyName As String, ByVal tag As Guid)
        MyBase.New(name, friendlyName, tag)
      End Sub

      Public Sub New(ByVal tag As Guid, ByVal friendlyName As String)
        ' The name is built from the Guid's default string form with hyphens removed, so tag
        ' 0f8fad5b-d9cb-469f-a165-70867728950e gives "G0f8fad5bd9cb469fa16570867728950e".
        MyBase.New("G" & tag.ToString.Replace("-", String.Empty), friendlyName, tag)
      End Sub
    End Class

    Public Class EntryCollection
      Inherits NamedObjectCollection(Of EnumerationField, Entry)
      Implements ICheckable

      Public Sub New(ByVal checkChanges As Boolean, ByVal parent As EnumerationField)
        MyBase.New(checkChanges, parent)
      End Sub

      ''' <summary>
      ''' Adds a new item.
      ''' </summary>
      ''' <param name="name">Item name</param>
      Public Overloads Function Add(ByVal name As String) As Entry
        ' Wraps the name in a plain Entry and returns what the base Add returns, so the caller can
        ' chain calls such as SetDefault.
        Return MyBase.Add(New Entry(name))
      End Function

      ''' <summary>
      ''' Adds a new item.
      ''' </summary>
      ''' <param name="name">Item name</param>
      ''' <param name="friendlyName">Friendly name of the item</param>
      Public Overloads Function Add(ByVal name As String, ByVal friendlyName As String) As Entry
        ' The friendly name is set only after the entry has been added, so the base Add sees the
        ' entry with only its name set.
        Dim item As Entry = Me.Add(name)
        item.FriendlyName = friendlyName
        Return item
      End Function

      Public Overridable Sub Check() Implements ICheckable.Check
        For Each item In Me
          item.Check()
        Next
      End Sub
    End Class
  End Class
End Namespace
