' Describes an integer-backed field whose values are positions in an ordered list of named
' entries. An entry's numeric value is its index, so the first entry is 0, the next is 1, and so
' on. The field uses that index everywhere: validation, the default value, SQL formatting, the SQL
' column type and the generated VB enum. The nested Entry, TaggedEntry, GuidTaggedEntry and
' EntryCollection classes hold the entries. Each entry reaches its value through its parent
' field's collection, so order and membership directly decide the stored numbers.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.CodeDom
Imports MiraRex.CodeDom
Imports System.CodeDom.Compiler
Imports MiraRex.Utilities.Collections
Imports System.Reflection
Imports System.Text

Namespace FieldTypes
  Public Class EnumerationField
  Inherits NumericField

#Region " Implementation "

    ''' <summary>
    ''' The base clone would still share the original's entry collection, so a new collection with
    ''' the same CheckChanges setting is built. Each entry is then cloned into it, leaving the
    ''' clone's entries independent of the original field.
    ''' </summary>
    Public Overrides Function Clone() As Object
      Dim retval As EnumerationField = DirectCast(MyBase.Clone(), EnumerationField)

      retval.myEntries = _
          New EnumerationField.EntryCollection(Me.Entries.CheckChanges, retval)
      For Each singleEntry As EnumerationField.Entry In Me.Entries
        retval.Entries.Add(DirectCast(singleEntry.Clone(), EnumerationField.Entry))
      Next

      Return retval
    End Function

#End Region

#Region " Construction "

    ''' <summary>
    ''' Entries start empty, with change checking on. Left alignment is set because entry values are
    ''' shown as text rather than numbers.
    ''' </summary>
    Public Sub New(ByVal name As String, ByVal isNullable As Boolean)
      MyBase.New(name, isNullable)

      Me.myEntries = New EnumerationField.EntryCollection(True, Me)
      Me.Alignment = FieldAlignment.Left
    End Sub

    Public Sub New(ByVal name As String, _
                   ByVal isNullable As Boolean, _
                   ByVal ParamArray items() As String)
      MyBase.New(name, isNullable)

      Me.myEntries = New EnumerationField.EntryCollection(True, Me)
      Me.AddItems(items)
      Me.Alignment = FieldAlignment.Left
    End Sub

    Public Sub New(ByVal name As String, _
                   ByVal isNullable As Boolean, _
                   ByVal items() As String, _
                   ByVal defaultItemName As String)
      MyBase.New(name, isNullable)

      Me.myEntries = New EnumerationField.EntryCollection(True, Me)
      Me.AddItems(items)
      ' The default is stored as an index, not a name. The entry is looked up by name and its
      ' position is kept in UntypedDefaultValue.
      Me.UntypedDefaultValue = Me.myEntries(defaultItemName).Value
      Me.Alignment = FieldAlignment.Left
    End Sub

#End Region

#Region " Properties "

    ''' <summary>
    ''' The getter reads the stored default as an Integer index into Entries. The setter only
    ''' accepts an entry whose Parent is this field, and stores that entry's current index.
    ''' </summary>
    Public Property DefaultEntry() As EnumerationField.Entry
      Get
        If Not Me.HasDefault Then Return Nothing

        Return Me.myEntries(DirectCast(Me.UntypedDefaultValue, Integer))
      End Get
      Set(ByVal value As EnumerationField.Entry)
        If Not value.Parent Is Me Then _
            Throw New InvalidOperationException("DefaultValue must belong to the entries of the field.")

        Me.UntypedDefaultValue = value.Value
      End Set
    End Property
    ''' <summary>
    ''' -1 stands for no default both ways. The getter returns it when HasDefault is false, and the
    ''' setter clears the default when given -1.
    ''' </summary>
    Public Property DefaultValue() As Integer
      Get
        If Not Me.HasDefault Then Return -1

        Return Me.DefaultEntry.Value
      End Get
      Set(ByVal value As Integer)
        If value = -1 Then
          Me.UntypedDefaultValue = Nothing
        Else
          Me.UntypedDefaultValue = value
        End If
      End Set
    End Property

    Public ReadOnly Property Entries() As EnumerationField.EntryCollection
      Get
        Return Me.myEntries
      End Get
    End Property
    Private myEntries As EnumerationField.EntryCollection

    Public Function AddItem(ByVal name As String) As EnumerationField.Entry
      Return Me.myEntries.Add(name)
    End Function

    Public Function AddItem(ByVal name As String, ByVal friendlyName As String) As EnumerationField.Entry
      Dim retval As EnumerationField.Entry = Me.myEntries.Add(name)
      retval.FriendlyName = friendlyName
      Return retval
    End Function

    ''' <summary>
    ''' Entries are added in array order, so items(0) gets value 0, items(1) gets value 1, and so
    ''' on.
    ''' </summary>
    Public Sub AddItems(ByVal names() As String)
      For Each item As String In names
        Me.myEntries.Add(item)
      Next
    End Sub

#End Region

#Region " Overrides "

    ''' <summary>
    ''' Together with MaxObject, this fixes the allowed numeric range to 0 through Count - 1. Both
    ''' bounds come from the entry list and cannot be set.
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
        Return Me.myEntries.Count - 1
      End Get
      Set(ByVal value As Object)
        Throw New NotSupportedException("EnumerationField.MaxObject kann nicht gesetzt werden.")
      End Set
    End Property

    ''' <summary>
    ''' Runs only once the base check passes and the value is not DBNull. Integer, Short, Byte and
    ''' any enum value must then lie in 0 through Count - 1. Any other type is rejected outright.
    ''' For example, with three entries the value 3 gets the invalid-value message and 2 passes.
    ''' </summary>
    Public Overrides Function GetValueErrorMessage(ByVal value As Object) As String
      Dim result As String = MyBase.GetValueErrorMessage(value)
      If result.Length = 0 AndAlso Not Convert.IsDBNull(value) Then
        If TypeOf value Is Integer OrElse _
           TypeOf value Is Short OrElse _
           TypeOf value Is Byte OrElse _
           value.GetType.IsEnum Then
          Dim valueAsInt As Integer = CInt(value)
          If valueAsInt < 0 Or valueAsInt >= Me.myEntries.Count Then
            Return String.Concat("Das Feld ", Me.FriendlyName, " enthält einen ungültigen Wert.")
          End If
        Else
          Return String.Concat("Das Feld ", Me.FriendlyName, " enthält einen ungültigen Wert.")
        End If
      End If

      Return result
    End Function

    Public Overrides ReadOnly Property VbTypeName() As String
      Get
        Return String.Concat(Me.Name, "Enum")
      End Get
    End Property
    ''' <summary>
    ''' Returns the entry's Name, which is the member name used in the generated enum, not the
    ''' display text.
    ''' </summary>
    Public Overrides Function FormatValueForVb(ByVal value As Object) As String
      If value Is Nothing OrElse Convert.IsDBNull(value) Then Return String.Empty
      Return Me.myEntries(Convert.ToInt32(value)).Name
    End Function
    ''' <summary>
    ''' Nothing and DBNull return Nothing.
    ''' </summary>
    Public Overrides Function FormatValueForSqlServer(ByVal value As Object) As String
      If value Is Nothing OrElse Convert.IsDBNull(value) Then Return Nothing

      ' An Entry is written as its index; anything else is converted to Int32 first. Both use the
      ' invariant culture, so the index becomes a plain digit string.
      If TypeOf value Is EnumerationField.Entry Then
        Return DirectCast(value, EnumerationField.Entry).Value. _
               ToString(System.Globalization.CultureInfo.InvariantCulture)
      End If
      Return Convert.ToInt32(value). _
             ToString(System.Globalization.CultureInfo.InvariantCulture)
    End Function
    ''' <summary>
    ''' Builds a SQL CASE expression that maps each stored index to the entry's friendly name. A
    ''' temporary StringField is used only to format those names as SQL string literals. For a
    ''' nullable field the CASE is wrapped in COALESCE with an empty string, so NULL shows as ''.
    ''' The raw column expression is added to potentialGroupByExpressions at most once.
    ''' </summary>
    Public Overrides Function GetSqlToStringExpression(ByVal tableAliasToUse As String, _
                                                       ByVal nestingLevel As Integer, _
                                                       ByVal potentialGroupByExpressions As System.Collections.Specialized.StringCollection) As String
      Dim thisExpression As String = tableAliasToUse & "." & Me.GetAliasInFindView()
      If Not potentialGroupByExpressions Is Nothing Then
        If Not potentialGroupByExpressions.Contains(thisExpression) Then potentialGroupByExpressions.Add(thisExpression)
      End If

      Dim retval As New StringBuilder()
      With New StringField("F", False, 1, 1024)
        If Me.IsNullable Then retval.Append("COALESCE(")
        retval.Append("CASE ")
        retval.Append(tableAliasToUse)
        retval.Append("."c)
        retval.Append(Me.GetAliasInFindView())
        For Each myEntry As EnumerationField.Entry In Me.Entries
          retval.Append(" WHEN ")
          retval.Append(myEntry.Value. _
                        ToString(System.Globalization.CultureInfo.InvariantCulture))
          retval.Append(" THEN ")
          retval.Append(.FormatValueForSqlServer(myEntry.FriendlyName))
        Next
        retval.Append(" END")
        If Me.IsNullable Then retval.Append(", N'')")
      End With
      Return retval.ToString()
    End Function
    Public Overrides ReadOnly Property IsValueHumanReadable() As Boolean
      Get
        Return False
      End Get
    End Property
    Public Overrides Function FormatValue(ByVal transaction As System.Data.IDbTransaction, _
                                          ByVal ignoreArbitraryRestrictions As Boolean, _
                                          ByVal value As Object) As String
      If value Is Nothing OrElse Convert.IsDBNull(value) Then Return String.Empty
      If TypeOf value Is EnumerationField.Entry Then Return DirectCast(value, EnumerationField.Entry).FriendlyName

      ' Numbers are looked up by index and shown with the entry's FriendlyName, the text a user
      ' sees.
      Return Me.myEntries(Convert.ToInt32(value)).FriendlyName
    End Function
    Public Overrides ReadOnly Property DataType() As System.Type
      Get
        ' The default Integer local is used only to obtain the Integer type.
        Dim valueAsType As Integer
        Return valueAsType.GetType()
      End Get
    End Property
    ''' <summary>
    ''' Picks the column type by entry count. Up to 256 entries fit TINYINT (indices 0 to 255), and
    ''' up to 32768 fit SMALLINT (indices up to 32767). Larger lists use INTEGER.
    ''' CreateSqlServerParameter must use the same thresholds so parameters match the column.
    ''' </summary>
    Public Overrides ReadOnly Property SqlServerTypeName() As String
      Get
        If Me.Entries.Count <= 256 Then
          Return "TINYINT"
        ElseIf Me.Entries.Count <= 32768 Then
          Return "SMALLINT"
        Else
          Return "INTEGER"
        End If
      End Get
    End Property
#Disable Warning CA2000
    Public Overrides Function CreateSqlServerParameter() As System.Data.SqlClient.SqlParameter
#Enable Warning CA2000
      If Me.Entries.Count <= 256 Then
        Return New System.Data.SqlClient.SqlParameter(Me.Name, System.Data.SqlDbType.TinyInt)
      ElseIf Me.Entries.Count <= 32768 Then
        Return New System.Data.SqlClient.SqlParameter(Me.Name, System.Data.SqlDbType.SmallInt)
      Else
        Return New System.Data.SqlClient.SqlParameter(Me.Name, System.Data.SqlDbType.Int)
      End If
    End Function
    ''' <summary>
    ''' Emits a VB enum named after the field with "Value" appended, listing the entries in
    ''' collection order. VB enum members without explicit values start at 0 and rise by 1, so each
    ''' generated member equals the entry's index.
    ''' </summary>
    Protected Overrides Function DataGateGetPrePropertyCode() As String
      Dim retval As String
#Disable Warning CA2000
      Using writer As New System.IO.StringWriter()
#Enable Warning CA2000
        ApplicationDescription.DataGateWriteFxCopMemberAttributes(writer)
        writer.WriteLine("    Public Enum [{0}Value]", _
                         Me.Name)
#Disable Warning CA1062
        For Each entry As EnumerationField.Entry In Me.Entries
#Enable Warning CA1062
          ApplicationDescription.DataGateWriteFxCopMemberAttributes(writer)
          writer.WriteLine("        [{0}]", _
                           entry.Name)
        Next
        writer.WriteLine("    End Enum")
        retval = writer.ToString()
      End Using

      Return retval
    End Function
    ''' <summary>
    ''' Without a parent table only the bare enum name is returned. Otherwise the name is qualified
    ''' as a type nested in the table's generated row class, for example
    ''' describerNamespace.DataGate.PersonRow.GenderValue.
    ''' </summary>
    Public Overrides Function DataGatePropertyTypeFullName(ByVal describerNamespace As String) As String
      If Me.Parent Is Nothing Then
        Return String.Concat(Me.Name, "Value")
      End If
      Return String.Concat(describerNamespace, ".DataGate.", _
                           Me.Parent.Name, "Row.", _
                           Me.Name, "Value")
    End Function
    Friend Overrides Sub DataGateWriteAssemblyAttributes(ByVal writer As System.IO.TextWriter, _
                                                         ByVal describerNamespace As String, _
                                                         ByVal table As Table, _
                                                         ByVal procedureParameter As ProcedureParameter)
      If String.IsNullOrEmpty(describerNamespace) Then Throw New ArgumentNullException("describerNamespace")
      MyBase.DataGateWriteAssemblyAttributes(writer, describerNamespace, table, procedureParameter)
      ' Table fields target the enum nested in the generated row class. Procedure parameters
      ' target the enum nested in the procedure accessor. The "+" in the target name separates a
      ' nested type from its containing type.
      If procedureParameter Is Nothing Then
        writer.WriteLine("<Assembly: System.Diagnostics.CodeAnalysis.SuppressMessage(""Microsoft.Design"", ""CA1034:NestedTypesShouldNotBeVisible"", Scope:=""type"", Target:=""{0}.DataGate.{1}Row+{2}Value"")>", _
                         describerNamespace, _
                         table.Name, _
                         Me.Name)
      Else
        writer.WriteLine("<Assembly: System.Diagnostics.CodeAnalysis.SuppressMessage(""Microsoft.Design"", ""CA1034:NestedTypesShouldNotBeVisible"", Scope:=""type"", Target:=""{0}.DataGate.Procedure{1}Accessor+{2}Value"")>", _
                         describerNamespace, _
                         procedureParameter.Parent.Name, _
                         procedureParameter.Name)
      End If
    End Sub
    Public Overrides Sub Check()
      MyBase.Check()
      ' Validation runs on the field first and then down through each entry's hints.
      Me.Entries.Check()
    End Sub
#End Region

#Region " Overridables "

    Public Overrides ReadOnly Property SupportsStatisticalComputations() As Boolean
      Get
        Return False
      End Get
    End Property

    ''' <summary>
    ''' Adds one line per entry that has a non-empty Description. Entries without one are left out.
    ''' </summary>
    Public Overrides Function GetFullDescription() As String
      Dim retval As New StringBuilder(MyBase.GetFullDescription())

      For Each entry As EnumerationField.Entry In Me.Entries
        If entry.Description.Length > 0 Then
          retval.Append(System.Environment.NewLine)
          retval.Append("- ")
          retval.Append(entry.FriendlyName)
          retval.Append(": ")
          retval.Append(entry.Description)
        End If
      Next

      Return retval.ToString()
    End Function
#End Region

#Region " Inner Classes "

    ''' <summary>
    ''' One named member of an enumeration field. It has no stored number: its value depends on the
    ''' parent field.
    ''' </summary>
    Public Class Entry
    Inherits ParentedNamedObject(Of EnumerationField)
    Implements IHintable
    Implements System.ICloneable
    Implements ICheckable

#Region " Implementation "

      Public Function Clone() As Object Implements System.ICloneable.Clone
        Dim retval As EnumerationField.Entry = DirectCast(Me.MemberwiseClone(), EnumerationField.Entry)
        ' The clone starts with no parent, so it is not tied to the original field until it is
        ' added to another collection. It gets its own hint collection, but the hint objects
        ' themselves are added as they are, not cloned.
        retval.Parent = Nothing

        retval.myHints = New HintBaseCollection(retval)
        For Each hint As HintBase In Me.myHints
          retval.Hints.Add(hint)
        Next

        Return retval
      End Function

#End Region

#Region " Construction "

      Public Sub New(ByVal name As String)
        MyBase.New(name)
      End Sub

      Public Sub New(ByVal name As String, _
                     ByVal friendlyName As String)
        MyBase.New(name)
        Me.FriendlyName = friendlyName
      End Sub

#End Region

#Region " Properties "

      ''' <summary>
      ''' Found by a linear walk over the parent's entries, counting until this entry is reached.
      ''' For the third entry the result is 2. Inserting or removing an earlier entry shifts this
      ''' value.
      ''' </summary>
      Public ReadOnly Property Value() As Integer
        Get
          Dim counter As Integer = 0
          For Each entry As EnumerationField.Entry In Me.Parent.Entries
            If entry Is Me Then _
                Return counter
            counter += 1
          Next
        End Get
      End Property

      ''' <summary>
      ''' Goes through the parent's DefaultEntry setter, which stores this entry's current index.
      ''' </summary>
      Public Sub SetDefault()
        Me.Parent.DefaultEntry = Me
      End Sub

      Public ReadOnly Property Hints() As HintBaseCollection Implements IHintable.Hints
        Get
          Return Me.myHints
        End Get
      End Property
      Private myHints As HintBaseCollection = New HintBaseCollection(Me)

#End Region

#Region " Methods "

      Public Overridable Sub Check() Implements ICheckable.Check
        Me.Hints.Check()
      End Sub

#End Region

#Region " Overriden "

      Public Overrides Function ExcludePropertyFromDocumentation(ByVal propertyName As String) As Boolean
        ' Value is derived from position rather than set, so it is kept out of generated
        ' documentation.
        Return (MyBase.ExcludePropertyFromDocumentation(propertyName) OrElse _
                propertyName = "Value")
      End Function

      Public Overrides Function ToString() As String
        If Me.Name = Me.FriendlyName Then
          ' For example, an entry Male with friendly name männlich at index 0 gives "0 = Male
          ' [männlich]: " followed by the type name. The brackets are dropped when the two names
          ' are equal.
          Return String.Concat(Me.Value.ToString(), " = ", Me.Name, ": ", Me.GetType().FullName)
        Else
          Return String.Concat(Me.Value.ToString(), " = ", Me.Name, " [", Me.FriendlyName, "]: ", Me.GetType().FullName)
        End If
      End Function

#End Region

    End Class

    ''' <summary>
    ''' An entry that carries an extra value of type T alongside its name. The tag is not used in
    ''' the field's numbering or SQL output.
    ''' </summary>
    Public Class TaggedEntry(Of T)
    Inherits EnumerationField.Entry

#Region " Construction "

      Public Sub New(ByVal name As String)
        MyBase.New(name)
      End Sub
      Public Sub New(ByVal name As String, _
                     ByVal friendlyName As String)
        MyBase.New(name, _
                   friendlyName)
      End Sub
      Public Sub New(ByVal name As String, _
                     ByVal tag As T)
        MyBase.New(name)
        Me.myTag = tag
      End Sub
      Public Sub New(ByVal name As String, _
                     ByVal friendlyName As String, _
                     ByVal tag As T)
        MyBase.New(name, _
                   friendlyName)
        Me.myTag = tag
      End Sub

#End Region

#Region " Properties "

      Public Property Tag() As T
        Get
          Return Me.myTag
        End Get
        Set(ByVal value As T)
          Me.myTag = value
        End Set
      End Property
      Private myTag As T

#End Region

    End Class

    Public Class GuidTaggedEntry
    Inherits EnumerationField.TaggedEntry(Of Guid)

#Region " Construction "

      Public Sub New(ByVal name As String)
        MyBase.New(name)
      End Sub

      Public Sub New(ByVal name As String, _
                     ByVal friendlyName As String)
        MyBase.New(name, friendlyName)
      End Sub

      Public Sub New(ByVal name As String, _
                     ByVal tag As Guid)
        MyBase.New(name, tag)
      End Sub

      Public Sub New(ByVal name As String, _
                     ByVal friendlyName As String, _
                     ByVal tag As Guid)
        MyBase.New(name, _
                   friendlyName, _
                   tag)
      End Sub

      ''' <summary>
      ''' The name is "G" followed by the GUID text with its hyphens removed. The leading letter
      ''' keeps the name from starting with a digit when it becomes an enum member in generated
      ''' code.
      ''' </summary>
      Public Sub New(ByVal tag As Guid, ByVal friendlyName As String)
        MyBase.New(String.Concat("G", _
                                 tag.ToString().Replace("-", String.Empty)), _
                   friendlyName, _
                   tag)
      End Sub

#End Region

    End Class

    Public Class EntryCollection
    Inherits NamedObjectCollection(Of EnumerationField, EnumerationField.Entry)
    Implements ICheckable

#Region " Construction "

      Public Sub New(ByVal checkChanges As Boolean, _
                     ByVal parent As EnumerationField)
        MyBase.New(checkChanges, parent)
      End Sub

#End Region

#Region " Methods "

      Public Overloads Function Add(ByVal name As String) As EnumerationField.Entry
        Return MyBase.Add(New EnumerationField.Entry(name))
      End Function

      Public Overloads Function Add(ByVal name As String, _
                                    ByVal friendlyName As String) As EnumerationField.Entry
        ' Goes through the single-name Add, so the entry joins the collection before its friendly
        ' name is set.
        Dim retval As EnumerationField.Entry = Me.Add(name)
        retval.FriendlyName = friendlyName
        Return retval
      End Function

      Public Overridable Sub Check() Implements ICheckable.Check
        For Each entry As EnumerationField.Entry In Me
          entry.Check()
        Next
      End Sub

#End Region

    End Class

#End Region

  End Class
End Namespace
