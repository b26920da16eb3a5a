' Builds a German salutation text from a person's gender, names and titles and writes it into an
' address field of the same row. The abstract base validates the configured fields and derives the
' list of watched fields from them. It also offers helpers that read names, resolve titles either
' from the row or from a referenced master row, choose female variants by gender, and store the
' text cut to the field's maximum length. Two concrete rules use these helpers: one builds a
' one-line spoken salutation, the other a two-line letter heading. Each of their Actions first
' asks ConstructValue whether a rebuild is due.
Imports MiraRex.ApplicationCreator.FieldTypes

Namespace FieldBasedBusinessRuleTypes

#Region "PersonAddressRuleBase"

  ''' <summary>
  '''   Damit automatisch ein korrekter Personen-Text erzeugt
  '''   werden kann.
  ''' </summary>
  ''' <remarks>
  '''   <list type="bullet">
  '''     <item>
  '''       Entweder TitleNotBelongingToNameField oder Surname-Field muss vorhanden sein.
  '''     </item>
  '''     <item>
  '''       Entweder TitleBelongingToNameField oder Surname-Field muss vorhanden sein.
  '''     </item>
  '''   </list>
  ''' </remarks>
  Public MustInherit Class PersonAddressRuleBase
    Inherits FieldBasedBusinessRuleBase

#Region "Member"

    ''' <summary>
    ''' IsMale reads this field as an integer, where 0 means male. Gender, surname and the address
    ''' field are the only fields the constructors require.
    ''' </summary>
    Public ReadOnly Property GenderField() As GenderField
      Get
        Return _GenderField
      End Get
    End Property
    Private ReadOnly _GenderField As GenderField

    ''' <summary>
    ''' Optional. BuildPersonAddress always passes Nothing, so only the letter heading uses it.
    ''' </summary>
    Public ReadOnly Property GivenNameField() As StringField
      Get
        Return _GivenNameField
      End Get
    End Property
    Private ReadOnly _GivenNameField As StringField

    Public ReadOnly Property SurnameField() As StringField
      Get
        Return _SurnameField
      End Get
    End Property
    Private ReadOnly _SurnameField As StringField

    ''' <summary>
    ''' When set, the not-belonging title strings are read from the master row this reference points
    ''' to, not from the person's row.
    ''' </summary>
    Public ReadOnly Property TitleNotBelongingToNameReferenceField() As ReferenceField
      Get
        Return _TitleNotBelongingToNameReferenceField
      End Get
    End Property
    Private ReadOnly _TitleNotBelongingToNameReferenceField As ReferenceField

    ''' <summary>
    ''' The fallback title text. It is also used whenever the female variant is absent or formats to
    ''' an empty string.
    ''' </summary>
    Public ReadOnly Property TitleNotBelongingToNameDefaultField() As StringField
      Get
        Return _TitleNotBelongingToNameDefaultField
      End Get
    End Property
    Private ReadOnly _TitleNotBelongingToNameDefaultField As StringField

    Public ReadOnly Property TitleNotBelongingToNameFemaleField() As StringField
      Get
        Return _TitleNotBelongingToNameFemaleField
      End Get
    End Property
    Private ReadOnly _TitleNotBelongingToNameFemaleField As StringField

    ''' <summary>
    ''' Plays the same role as the not-belonging reference, for the titles written directly in front
    ''' of the name.
    ''' </summary>
    Public ReadOnly Property TitleBelongingToNameReferenceField() As ReferenceField
      Get
        Return _TitleBelongingToNameReferenceField
      End Get
    End Property
    Private ReadOnly _TitleBelongingToNameReferenceField As ReferenceField

    Public ReadOnly Property TitleBelongingToNameDefaultField() As StringField
      Get
        Return _TitleBelongingToNameDefaultField
      End Get
    End Property
    Private ReadOnly _TitleBelongingToNameDefaultField As StringField

    Public ReadOnly Property TitleBelongingToNameFemaleField() As StringField
      Get
        Return _TitleBelongingToNameFemaleField
      End Get
    End Property
    Private ReadOnly _TitleBelongingToNameFemaleField As StringField

    ''' <summary>
    ''' Optional switch. When present, its row value must be true before any text is rebuilt.
    ''' </summary>
    Public ReadOnly Property ConstructAddressAutomaticallyField() As BooleanField
      Get
        Return _ConstructAddressAutomaticallyField
      End Get
    End Property
    Private ReadOnly _ConstructAddressAutomaticallyField As BooleanField

    ''' <summary>
    ''' This is where the built text goes. It is excluded from the trigger check in ConstructValue,
    ''' so editing it by hand never causes a rebuild.
    ''' </summary>
    Public ReadOnly Property PersonAddressField() As StringField
      Get
        Return _PersonAddressField
      End Get
    End Property
    Private ReadOnly _PersonAddressField As StringField

#End Region

#Region "Base"

    ''' <summary>
    ''' Shared because it runs inside the MyBase.New call, before the instance exists. Surname,
    ''' gender and the address field are required. For each title group, the strings must come from
    ''' the reference's master table when a reference is given, and from the surname's table
    ''' otherwise. A reference also demands a default field. With a reference, the result lists the
    ''' reference itself instead of its master-table strings.
    ''' </summary>
    Private Shared Function GetNeededFieldsInternal(
        ByVal genderField As GenderField,
        ByVal givenNameField As StringField,
        ByVal surnameField As StringField,
        ByVal titleNotBelongingToNameReferenceField As ReferenceField,
        ByVal titleNotBelongingToNameDefaultField As StringField,
        ByVal titleNotBelongingToNameFemaleField As StringField,
        ByVal titleBelongingToNameReferenceField As ReferenceField,
        ByVal titleBelongingToNameDefaultField As StringField,
        ByVal titleBelongingToNameFemaleField As StringField,
        ByVal constructAddressAutomaticallyField As BooleanField,
        ByVal personAddressField As StringField
      ) As Field()
      If genderField Is Nothing Then
        Throw New ArgumentNullException("genderField")
      End If
      If surnameField Is Nothing Then
        Throw New ArgumentNullException("surnameField")
      End If
      If personAddressField Is Nothing Then
        Throw New ArgumentNullException("personAddressField")
      End If

      ' Für die "TitleNotBelongingTo"-Felder
      Dim titleNotBelongingToNameTable As Table
      If titleNotBelongingToNameReferenceField IsNot Nothing Then
        titleNotBelongingToNameTable = titleNotBelongingToNameReferenceField.MasterTable
        If titleNotBelongingToNameDefaultField Is Nothing Then
          Throw New ArgumentNullException("titleNotBelongingToNameDefaultField")
        End If
      Else
        ' Without a reference, the title strings must sit in the person's table, which is taken to
        ' be the surname's Parent.
        titleNotBelongingToNameTable = surnameField.Parent
      End If
      If titleNotBelongingToNameDefaultField IsNot Nothing AndAlso titleNotBelongingToNameDefaultField.Parent IsNot titleNotBelongingToNameTable Then
        Throw New ArgumentException("titleNotBelongingToNameDefaultField must belong to table " & titleNotBelongingToNameTable.Name & ".")
      End If
      If titleNotBelongingToNameFemaleField IsNot Nothing AndAlso titleNotBelongingToNameFemaleField.Parent IsNot titleNotBelongingToNameTable Then
        Throw New ArgumentException("titleNotBelongingToNameFemaleField must belong to table " & titleNotBelongingToNameTable.Name & ".")
      End If

      ' Für die "TitleBelongingTo"-Felder
      Dim titleBelongingToNameTable As Table
      If titleBelongingToNameReferenceField IsNot Nothing Then
        titleBelongingToNameTable = titleBelongingToNameReferenceField.MasterTable
        If titleBelongingToNameDefaultField Is Nothing Then
          Throw New ArgumentNullException("titleBelongingToNameDefaultField")
        End If
      Else
        titleBelongingToNameTable = surnameField.Parent
      End If
      If titleBelongingToNameDefaultField IsNot Nothing AndAlso titleBelongingToNameDefaultField.Parent IsNot titleBelongingToNameTable Then
        Throw New ArgumentException("titleBelongingToNameDefaultField must belong to table " & titleBelongingToNameTable.Name & ".")
      End If
      If titleBelongingToNameFemaleField IsNot Nothing AndAlso titleBelongingToNameFemaleField.Parent IsNot titleBelongingToNameTable Then
        Throw New ArgumentException("titleBelongingToNameFemaleField must belong to table " & titleBelongingToNameTable.Name & ".")
      End If

      ' The order is gender, given name, surname, the two title groups, the switch, and last the
      ' address field. The base class receives this list as NeededFields.
      Dim result As New List(Of Field)

      If genderField IsNot Nothing Then result.Add(genderField)
      If givenNameField IsNot Nothing Then result.Add(givenNameField)
      result.Add(surnameField)

      If titleNotBelongingToNameReferenceField Is Nothing Then
        If titleNotBelongingToNameDefaultField IsNot Nothing Then result.Add(titleNotBelongingToNameDefaultField)
        If titleNotBelongingToNameFemaleField IsNot Nothing Then result.Add(titleNotBelongingToNameFemaleField)
      Else
        result.Add(titleNotBelongingToNameReferenceField)
      End If

      If titleBelongingToNameReferenceField Is Nothing Then
        If titleBelongingToNameDefaultField IsNot Nothing Then result.Add(titleBelongingToNameDefaultField)
        If titleBelongingToNameFemaleField IsNot Nothing Then result.Add(titleBelongingToNameFemaleField)
      Else
        result.Add(titleBelongingToNameReferenceField)
      End If

      If constructAddressAutomaticallyField IsNot Nothing Then result.Add(constructAddressAutomaticallyField)

      result.Add(personAddressField)

      ' The dictionary is used as a set. The same field passed twice, for example one StringField
      ' as both the default and the female title, fails here.
      Dim duplicateElementFinder As New Dictionary(Of Field, Field)
      For Each quoteField As Field In result
        If duplicateElementFinder.ContainsKey(quoteField) Then Throw New ArgumentException("All fields must be distinct.")
        duplicateElementFinder.Add(quoteField, quoteField)
      Next quoteField

      Return result.ToArray
    End Function

    ''' <summary>
    ''' Returns an empty string both for an unconfigured field and for DBNull, so callers can join
    ''' the results without checks.
    ''' </summary>
    Private Function GetStringValue(ByVal row As DataRow, ByVal field As StringField) As String
      If field Is Nothing Then Return String.Empty
      Dim value As Object = Me.FieldValue(row, field)
      If Convert.IsDBNull(value) Then
        Return String.Empty
      Else
        Return DirectCast(value, String)
      End If
    End Function

    ''' <summary>
    ''' First chooses the source row. That is the person's row, or the master row found through the
    ''' row cache by the reference's Guid; it returns empty when the reference is DBNull. The female
    ''' text is used only for a person who is not male. If it is absent or formats to empty, the
    ''' default text takes over. Example: a female person with an empty female title and a default
    ''' of "Dr." gets "Dr.".
    ''' </summary>
    Private Function GetFormattedValue(ByVal args As ActionArgs, ByVal reference As ReferenceField, ByVal defaultField As StringField, ByVal alternateFemaleField As StringField) As String
      Dim row As DataRow
      If reference Is Nothing Then
        row = args.Row
      Else
        Dim referencedRowId As Object = args.Row(reference.Name)
        If Convert.IsDBNull(referencedRowId) Then Return String.Empty
        row = args.RowCache.GetRow(reference.MasterTable, DirectCast(referencedRowId, Guid))
      End If
      Dim result As String
      If alternateFemaleField Is Nothing OrElse Me.IsMale(args) Then
        result = String.Empty
      Else
        result = alternateFemaleField.FormatValue(row(alternateFemaleField.Name))
      End If
      If result.Length = 0 AndAlso defaultField IsNot Nothing Then
        result = defaultField.FormatValue(row(defaultField.Name))
      End If
      Return result
    End Function

    ''' <summary>
    ''' Variant without reference fields. It passes Nothing for both references, so every title
    ''' field must belong to the surname's table.
    ''' </summary>
    Protected Sub New(
        ByVal genderField As GenderField,
        ByVal givenNameField As StringField,
        ByVal surnameField As StringField,
        ByVal titleNotBelongingToNameDefaultField As StringField,
        ByVal titleNotBelongingToNameFemaleField As StringField,
        ByVal titleBelongingToNameDefaultField As StringField,
        ByVal titleBelongingToNameFemaleField As StringField,
        ByVal constructAddressAutomaticallyField As BooleanField,
        ByVal personAddressField As StringField
      )
      MyBase.New(GetNeededFieldsInternal(genderField, givenNameField, surnameField, Nothing, titleNotBelongingToNameDefaultField, titleNotBelongingToNameFemaleField, Nothing, titleBelongingToNameDefaultField, titleBelongingToNameFemaleField, constructAddressAutomaticallyField, personAddressField))

      Me._GenderField = genderField
      Me._GivenNameField = givenNameField
      Me._SurnameField = surnameField
      Me._TitleNotBelongingToNameDefaultField = titleNotBelongingToNameDefaultField
      Me._TitleNotBelongingToNameFemaleField = titleNotBelongingToNameFemaleField
      Me._TitleBelongingToNameDefaultField = titleBelongingToNameDefaultField
      Me._TitleBelongingToNameFemaleField = titleBelongingToNameFemaleField
      Me._ConstructAddressAutomaticallyField = constructAddressAutomaticallyField
      Me._PersonAddressField = personAddressField
    End Sub

    ''' <summary>
    ''' Full variant. Each reference may be Nothing on its own, which decides per title group
    ''' whether its strings come from the person's row or from a master row.
    ''' </summary>
    Protected Sub New(
        ByVal genderField As GenderField,
        ByVal givenNameField As StringField,
        ByVal surnameField As StringField,
        ByVal titleNotBelongingToNameReferenceField As ReferenceField,
        ByVal titleNotBelongingToNamedefaultField As StringField,
        ByVal titleNotBelongingToNameFemaleField As StringField,
        ByVal titleBelongingToNameReferenceField As ReferenceField,
        ByVal titleBelongingToNameDefaultField As StringField,
        ByVal titleBelongingToNameFemaleField As StringField,
        ByVal constructAddressAutomaticallyField As BooleanField,
        ByVal personAddressField As StringField
      )
      MyBase.New(GetNeededFieldsInternal(genderField, givenNameField, surnameField, titleNotBelongingToNameReferenceField, titleNotBelongingToNamedefaultField, titleNotBelongingToNameFemaleField, titleBelongingToNameReferenceField, titleBelongingToNameDefaultField, titleBelongingToNameFemaleField, constructAddressAutomaticallyField, personAddressField))

      Me._GenderField = genderField
      Me._GivenNameField = givenNameField
      Me._SurnameField = surnameField
      Me._TitleNotBelongingToNameReferenceField = titleNotBelongingToNameReferenceField
      Me._TitleNotBelongingToNameDefaultField = titleNotBelongingToNamedefaultField
      Me._TitleNotBelongingToNameFemaleField = titleNotBelongingToNameFemaleField
      Me._TitleBelongingToNameReferenceField = titleBelongingToNameReferenceField
      Me._TitleBelongingToNameDefaultField = titleBelongingToNameDefaultField
      Me._TitleBelongingToNameFemaleField = titleBelongingToNameFemaleField
      Me._ConstructAddressAutomaticallyField = constructAddressAutomaticallyField
      Me._PersonAddressField = personAddressField
    End Sub

    Protected Function ConstructValue(ByVal args As ActionArgs, ByVal acceptEmptyGenderField As Boolean) As Boolean
      ' Der Personentext wird gebaut, sofern
      ' (wenn AutomatischTextEintragenFeld existiert, AutomatischTextEintragen = True) und
      ' (wenn sowohl Genderfeld existiert als auch Wert eingetragen ist ODER acceptEmptyGenderField = True) und
      ' (wenn eines der relevanten Felder geändert wurde und es sich nicht um PersonTextfeld selbst handelt)

      If (Me.ConstructAddressAutomaticallyField Is Nothing OrElse Convert.ToBoolean(Me.FieldValue(args.Row, ConstructAddressAutomaticallyField))) AndAlso (acceptEmptyGenderField OrElse Not Convert.IsDBNull(Me.FieldValue(args.Row, GenderField))) Then
        ' When no changed field is reported, the text is rebuilt as soon as the switch and gender
        ' checks pass.
        If args.ChangedField Is Nothing Then
          Return True
        Else
          ' Only fields in NeededFields trigger a rebuild. With a reference, an edit to a title
          ' string in the master table does not trigger one; only a change of the reference itself
          ' does.
          For Each quoteField As Field In Me.NeededFields
            If args.ChangedField Is quoteField AndAlso quoteField IsNot PersonAddressField Then
              Return True
            End If
          Next quoteField
        End If
      End If
      Return False
    End Function

    ''' <summary>
    ''' An empty gender counts as male, so the female title variants apply only when a non-zero
    ''' value is stored.
    ''' </summary>
    Protected Function IsMale(ByVal args As ActionArgs) As Boolean
      Dim genderValue As Object = Me.FieldValue(args.Row, GenderField)
      If Convert.IsDBNull(genderValue) Then
        Return True
      Else
        ' Any stored value other than 0, for example 1, counts as not male.
        Return Convert.ToInt32(genderValue) = 0
      End If
    End Function

    Protected Function GetGivenName(args As ActionArgs) As String
      Return Me.GetStringValue(args.Row, Me.GivenNameField)
    End Function

    Protected Function GetSurname(args As ActionArgs) As String
      Return Me.GetStringValue(args.Row, Me.SurnameField)
    End Function

    Protected Function GetTitleNotBelongingToName(args As ActionArgs) As String
      Return Me.GetFormattedValue(args, Me.TitleNotBelongingToNameReferenceField, Me.TitleNotBelongingToNameDefaultField, Me.TitleNotBelongingToNameFemaleField)
    End Function

    Protected Function GetTitleBelongingToName(args As ActionArgs) As String
      Return Me.GetFormattedValue(args, Me.TitleBelongingToNameReferenceField, Me.TitleBelongingToNameDefaultField, Me.TitleBelongingToNameFemaleField)
    End Function

    Protected Default Property PersonAddress(ByVal args As ActionArgs) As String
      Get
        Return Me.GetStringValue(args.Row, Me.PersonAddressField)
      End Get
      Set(ByVal value As String)
        ' An empty text is stored as DBNull, not as an empty string.
        If value Is Nothing OrElse String.IsNullOrEmpty(value) Then
          Me.FieldValue(args.Row, Me.PersonAddressField) = DBNull.Value
        Else
          Dim shortened As String
          shortened = value
          ' Text that is too long is cut, not rejected. With a MaxLength of 10, "Sehr geehrter
          ' Herr" is stored as "Sehr geehr".
          If shortened.Length > Me.PersonAddressField.MaxLength Then
            shortened = shortened.Substring(0, Me.PersonAddressField.MaxLength)
          End If
          Me.FieldValue(args.Row, Me.PersonAddressField) = shortened
        End If
      End Set
    End Property

    ''' <summary>
    ''' Inserts a blank only between words on the same line: none at the start of the builder and
    ''' none right after a line break. An empty text adds nothing.
    ''' </summary>
    Protected Sub AppendBlankPrefixed(sb As Text.StringBuilder, text As String)
      If Not String.IsNullOrEmpty(text) Then
        If sb.Length > 0 AndAlso Not sb.ToString.EndsWith(Environment.NewLine) Then sb.Append(" "c)
        sb.Append(text)
      End If
    End Sub

    ''' <summary>
    ''' Puts the blank after the text, for parts that are followed by another word. An empty text
    ''' adds neither the text nor the blank.
    ''' </summary>
    Protected Sub AppendBlankPostfixed(sb As Text.StringBuilder, text As String)
      If Not String.IsNullOrEmpty(text) Then
        sb.Append(text)
        sb.Append(" "c)
      End If
    End Sub

#End Region

  End Class

#End Region

#Region "BuildPersonAddress"

  ''' <summary>
  '''   Damit automatisch ein korrekter Personentext (umgangssprachlich) erzeugt
  '''   werden kann.
  ''' </summary>
  Public Class BuildPersonAddress
    Inherits PersonAddressRuleBase

#Region "Construction"

    ''' <summary>
    ''' The one-line salutation needs only gender, surname and the belonging title, so the given
    ''' name and the not-belonging fields are passed as Nothing.
    ''' </summary>
    Public Sub New(
        ByVal genderField As GenderField,
        ByVal surnameField As StringField,
        ByVal titleBelongingToNameDefaultField As StringField,
        ByVal titleBelongingToNameFemaleField As StringField,
        ByVal constructAddressAutomaticallyField As BooleanField,
        ByVal personAddressField As StringField
      )
      MyBase.New(genderField, Nothing, surnameField, Nothing, Nothing, titleBelongingToNameDefaultField, titleBelongingToNameFemaleField, constructAddressAutomaticallyField, personAddressField)
    End Sub

    ''' <summary>
    ''' The same salutation, but the belonging title is read through a reference to a master table.
    ''' </summary>
    Public Sub New(
        ByVal genderField As GenderField,
        ByVal surnameField As StringField,
        ByVal titleBelongingToNameReferenceField As ReferenceField,
        ByVal titleBelongingToNameDefaultField As StringField,
        ByVal titleBelongingToNameFemaleField As StringField,
        ByVal constructAddressAutomaticallyField As BooleanField,
        ByVal personAddressField As StringField
      )
      MyBase.New(genderField, Nothing, surnameField, Nothing, Nothing, Nothing, titleBelongingToNameReferenceField, titleBelongingToNameDefaultField, titleBelongingToNameFemaleField, constructAddressAutomaticallyField, personAddressField)
    End Sub

#End Region

    Public Overrides Sub Action(ByVal args As FieldBasedBusinessRuleBase.ActionArgs)
      ' Passes True, so the rule also runs when the gender is empty; that case selects the generic
      ' salutation below.
      If MyBase.ConstructValue(args, True) Then
        Dim sb As New System.Text.StringBuilder
        ' Checks the raw column rather than calling IsMale, because IsMale would report an empty
        ' gender as male.
        If args.Row.IsNull(Me.GenderField.Name) Then
          sb.Append("Sehr geehrte Damen und Herren")
        Else
          If IsMale(args) Then
            sb.Append("Sehr geehrter Herr")
          Else
            sb.Append("Sehr geehrte Frau")
          End If
          ' Example: a female person with belonging title "Dr." and surname "Beispiel" gets "Sehr
          ' geehrte Frau Dr. Beispiel". Empty parts add no extra blanks.
          Me.AppendBlankPrefixed(sb, Me.GetTitleBelongingToName(args))
          Me.AppendBlankPrefixed(sb, Me.GetSurname(args))
        End If

        ' The generic branch leaves out the title and surname entirely, and the text is stored
        ' through the truncating setter.
        Me.PersonAddress(args) = sb.ToString
      End If
    End Sub

  End Class

#End Region

#Region "BuildLetterAddress"

  ''' <summary>
  '''   Damit automatisch ein korrekter Personentext für einen
  '''   Briefkopf erzeugt werden kann.
  ''' </summary>
  Public Class BuildLetterAddress
    Inherits PersonAddressRuleBase

#Region "Construction"

    ''' <summary>
    ''' Variant without references: all title strings come from the person's row.
    ''' </summary>
    Public Sub New(
        ByVal genderField As GenderField,
        ByVal givenNameField As StringField,
        ByVal surnameField As StringField,
        ByVal titleNotBelongingToNameDefaultField As StringField,
        ByVal titleNotBelongingToNameFemaleField As StringField,
        ByVal titleBelongingToNameDefaultField As StringField,
        ByVal titleBelongingToNameFemaleField As StringField,
        ByVal constructAddressAutomaticallyField As BooleanField,
        ByVal personAddressField As StringField
      )
      MyBase.New(genderField, givenNameField, surnameField, titleNotBelongingToNameDefaultField, titleNotBelongingToNameFemaleField, titleBelongingToNameDefaultField, titleBelongingToNameFemaleField, constructAddressAutomaticallyField, personAddressField)
    End Sub

    Public Sub New(
        ByVal genderField As GenderField,
        ByVal givenNameField As StringField,
        ByVal surnameField As StringField,
        ByVal titleNotBelongingToNameReferenceField As ReferenceField,
        ByVal titleNotBelongingToNameDefaultField As StringField,
        ByVal titleNotBelongingToNameFemaleField As StringField,
        ByVal titleBelongingToNameReferenceField As ReferenceField,
        ByVal titleBelongingToNameDefaultField As StringField,
        ByVal titleBelongingToNameFemaleField As StringField,
        ByVal constructAddressAutomaticallyField As BooleanField,
        ByVal personAddressField As StringField
      )
      MyBase.New(genderField, givenNameField, surnameField, titleNotBelongingToNameReferenceField, titleNotBelongingToNameDefaultField, titleNotBelongingToNameFemaleField, titleBelongingToNameReferenceField, titleBelongingToNameDefaultField, titleBelongingToNameFemaleField, constructAddressAutomaticallyField, personAddressField)
    End Sub

#End Region

    Public Overrides Sub Action(ByVal args As FieldBasedBusinessRuleBase.ActionArgs)
      ' Passes False, so while no gender is stored, the address field keeps whatever it held
      ' before.
      If MyBase.ConstructValue(args, False) Then
        Dim sb As New System.Text.StringBuilder

        ' Anrede (Herrn / Frau)
        If IsMale(args) Then
          ' ConstructValue only returns true here when a gender is stored, so IsMale reflects a
          ' real value and not the empty-gender default.
          sb.Append("Herrn")
        Else
          sb.Append("Frau")
        End If
        ' TitelNichtZugehörig
        Me.AppendBlankPrefixed(sb, Me.GetTitleNotBelongingToName(args))

        ' Zeilenumbruch
        sb.Append(Environment.NewLine)

        ' TitelZugehörig
        Me.AppendBlankPostfixed(sb, Me.GetTitleBelongingToName(args))

        ' Vorname
        Me.AppendBlankPostfixed(sb, Me.GetGivenName(args))

        ' Name
        sb.Append(Me.GetSurname(args))

        ' Example: a male person with not-belonging title "Prof.", belonging title "Dr.", given
        ' name "Max" and surname "Beispiel" gets "Herrn Prof.", a line break, then "Dr. Max
        ' Beispiel". The second line starts without a blank because the postfixed parts carry
        ' their own. With an empty surname, the text ends in a blank.
        Me.PersonAddress(args) = sb.ToString
      End If
    End Sub


  End Class

#End Region

End Namespace
