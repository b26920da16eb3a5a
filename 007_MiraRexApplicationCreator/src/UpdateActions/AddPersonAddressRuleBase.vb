#Region "usings"

Imports System.Globalization
Imports System.Text
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.FieldBasedBusinessRuleTypes
Imports MiraRex.ApplicationCreator.SqlServer
Imports MiraRex.Utilities

#End Region

Namespace UpdateActions

  ''' <summary>
  '''   The common base class for <see cref="AddBuildPersonAddressRule"/> and <see cref="AddBuildLetterAddressRule"/>.
  ''' </summary>
  Public MustInherit Class AddPersonAddressRuleBase
    Inherits UpdateActionBase


#Region "Construction and Destruction"

    ''' <summary>
    '''   Initializes a new instance with the specified arguments.
    ''' </summary>
    ''' <param name="genderField">The gender field for the business rule.
    '''   This field indicates the sex of the person.</param>
    ''' <param name="givenNameField">The given name field for the business rule.
    '''   This field only is required by <see cref="AddBuildLetterAddressRule"/>.
    '''   Specify <see langword="Nothing"/> (in C# <c>null</c>) if <see cref="AddBuildLetterAddressRule"/>
    '''   is responsible for this argument.</param>
    ''' <param name="surnameField">The surname field for the business rule.
    '''   Specify <see langword="Nothing"/> (in C# <c>null</c>) if you do not want 
    '''   to include this field. Specify an empty string if you want to include
    '''   the field but have no value to assign in a given rule.</param>
    ''' <param name="titleNotBelongingToNameDefaultField">The default string field 
    '''   containing the title without a following blank and surname of the person.
    '''   This field only is required by <see cref="AddBuildLetterAddressRule"/>.
    '''   Specify <see langword="Nothing"/> (in C# <c>null</c>) if <see cref="AddBuildLetterAddressRule"/>
    '''   is responsible for this argument.</param>
    ''' <param name="titleNotBelongingToNameFemaleField">The default string field 
    '''   containing the title without a following blank and surname of the person, if
    '''   the person is female.
    '''   This field only is required by <see cref="AddBuildLetterAddressRule"/>.
    '''   Specify <see langword="Nothing"/> (in C# <c>null</c>) if <see cref="AddBuildLetterAddressRule"/>
    '''   is responsible for this argument.</param>
    ''' <param name="titleBelongingToNameDefaultField">The default string field
    '''   containing the title with a following blank and surname of the person.
    '''   Specify <see langword="Nothing"/> (in C# <c>null</c>) to exclude this field 
    '''   from the address.</param>
    ''' <param name="titleBelongingToNameFemaleField">The string field containing 
    '''   the title with a following blank and surname of the person, if the person
    '''   is female.
    '''   Specify <see langword="Nothing"/> (in C# <c>null</c>) to exclude this field 
    '''   from the address.</param>
    ''' <param name="constructAddressAutomaticallyField">The boolean field indicating
    '''   whether the letter address should be constructed automatically using this rule.</param>
    ''' <param name="personAddressField">The string field containing the resulting address 
    '''   based on the business rule.</param>
    Protected Sub New(ByVal genderField As GenderField, ByVal givenNameField As StringField, ByVal surnameField As StringField, ByVal titleNotBelongingToNameDefaultField As StringField, ByVal titleNotBelongingToNameFemaleField As StringField, ByVal titleBelongingToNameDefaultField As StringField, ByVal titleBelongingToNameFemaleField As StringField, ByVal constructAddressAutomaticallyField As BooleanField, ByVal personAddressField As StringField)
      ' The base receives genderField.Parent.Parent.Parent, so genderField must not be Nothing and
      ' must belong to a table inside a full model. No other argument is checked. A Nothing field
      ' simply drops its part from the generated SQL.
      MyBase.New(genderField.Parent.Parent.Parent)

      ' This overload leaves both reference fields Nothing, so derived classes append the plain
      ' default title fields instead of master-table lookups.
      _GenderField = genderField

      _GivenNameField = givenNameField
      _SurnameField = surnameField
      _TitleNotBelongingToNameDefaultField = titleNotBelongingToNameDefaultField
      _TitleNotBelongingToNameFemaleField = titleNotBelongingToNameFemaleField
      _TitleBelongingToNameDefaultField = titleBelongingToNameDefaultField
      _TitleBelongingToNameFemaleField = titleBelongingToNameFemaleField
      _ConstructAddressAutomaticallyField = constructAddressAutomaticallyField
      _PersonAddressField = personAddressField
    End Sub

    ''' <summary>
    '''   Initializes a new instance with the specified arguments.
    ''' </summary>
    ''' <param name="genderField">The gender field for the business rule.
    '''   This field indicates the sex of the person.</param>
    ''' <param name="givenNameField">The given name field for the business rule.
    '''   This field only is required by <see cref="AddBuildLetterAddressRule"/>.
    '''   Specify <see langword="Nothing"/> (in C# <c>null</c>) if <see cref="AddBuildLetterAddressRule"/>
    '''   is responsible for this argument.</param>
    ''' <param name="surnameField">The surname field for the business rule.
    '''   Specify <see langword="Nothing"/> (in C# <c>null</c>) if you do not want 
    '''   to include this field. Specify an empty string if you want to include
    '''   the field but have no value to assign in a given rule.</param>
    ''' <param name="titleNotBelongingToNameReferenceField">The reference field
    '''   referencing a gender and number-dependent title without blank and surname
    '''   of the person.
    '''   Specify <see langword="Nothing"/> (in C# <c>null</c>) to exclude this field 
    '''   from the address.</param>
    ''' <param name="titleNotBelongingToNameDefaultField">The default string field 
    '''   containing the title without a following blank and surname of the person.
    '''   This field only is required by <see cref="AddBuildLetterAddressRule"/>.
    '''   Specify <see langword="Nothing"/> (in C# <c>null</c>) if <see cref="AddBuildLetterAddressRule"/>
    '''   is responsible for this argument.</param>
    ''' <param name="titleNotBelongingToNameFemaleField">The default string field 
    '''   containing the title without a following blank and surname of the person, if
    '''   the person is female.
    '''   This field only is required by <see cref="AddBuildLetterAddressRule"/>.
    '''   Specify <see langword="Nothing"/> (in C# <c>null</c>) if <see cref="AddBuildLetterAddressRule"/>
    '''   is responsible for this argument.</param>
    ''' <param name="titleBelongingToNameReferenceField">The reference field
    '''   referencing a gender and number-dependent title with a following blank 
    '''   and surname of the person.
    '''   Specify <see langword="Nothing"/> (in C# <c>null</c>) to exclude this field 
    '''   from the address.</param>
    ''' <param name="titleBelongingToNameDefaultField">The default string field
    '''   containing the title with a following blank and surname of the person.
    '''   Specify <see langword="Nothing"/> (in C# <c>null</c>) to exclude this field 
    '''   from the address.</param>
    ''' <param name="titleBelongingToNameFemaleField">The string field containing 
    '''   the title with a following blank and surname of the person, if the person
    '''   is female.
    '''   Specify <see langword="Nothing"/> (in C# <c>null</c>) to exclude this field 
    '''   from the address.</param>
    ''' <param name="constructAddressAutomaticallyField">The boolean field indicating
    '''   whether the letter address should be constructed automatically using this rule.</param>
    ''' <param name="personAddressField">The string field containing the resulting address 
    '''   based on the business rule.</param>
    Protected Sub New(ByVal genderField As GenderField, ByVal givenNameField As StringField, ByVal surnameField As StringField, ByVal titleNotBelongingToNameReferenceField As ReferenceField, ByVal titleNotBelongingToNameDefaultField As StringField, ByVal titleNotBelongingToNameFemaleField As StringField, ByVal titleBelongingToNameReferenceField As ReferenceField, ByVal titleBelongingToNameDefaultField As StringField, ByVal titleBelongingToNameFemaleField As StringField, ByVal constructAddressAutomaticallyField As BooleanField, ByVal personAddressField As StringField)
      ' This works like the other overload but adds optional reference fields. When one is set,
      ' derived classes read the matching default field through it from the master table.
      MyBase.New(genderField.Parent.Parent.Parent)

      _GenderField = genderField
      _GivenNameField = givenNameField
      _SurnameField = surnameField
      _TitleNotBelongingToNameReferenceField = titleNotBelongingToNameReferenceField
      _TitleNotBelongingToNameDefaultField = titleNotBelongingToNameDefaultField
      _TitleNotBelongingToNameFemaleField = titleNotBelongingToNameFemaleField
      _TitleBelongingToNameReferenceField = titleBelongingToNameReferenceField
      _TitleBelongingToNameDefaultField = titleBelongingToNameDefaultField
      _TitleBelongingToNameFemaleField = titleBelongingToNameFemaleField
      _ConstructAddressAutomaticallyField = constructAddressAutomaticallyField
      _PersonAddressField = personAddressField
    End Sub


#End Region

#Region "Properties"

    ''' <summary>
    '''   Returns the gender field used by the action.
    ''' </summary>
    ''' <value>The gender field for the business rule. This field indicates the
    '''   sex of the person.</value>
    Protected ReadOnly Property GenderField() As GenderField
      Get
        Return Me._GenderField
      End Get
    End Property

    ''' <summary>
    '''   Returns the given name field used by the action.
    ''' </summary>
    ''' <value>
    '''   The given name field for the business rule.
    '''   <see langword="Nothing"/> (in C# <c>null</c>) if <see cref="AddBuildLetterAddressRule"/>
    '''   is not used.
    ''' </value>
    ''' <remarks>
    '''   This property only returns meaningful results if 
    '''   <see cref="AddBuildLetterAddressRule"/> is used.
    ''' </remarks>
    Protected ReadOnly Property GivenNameField() As StringField
      Get
        Return Me._GivenNameField
      End Get
    End Property

    ''' <summary>
    '''   Returns the surname field used by the action.
    ''' </summary>
    ''' <value>The surname field for the business rule.
    '''   Specify <see langword="Nothing"/> (in C# <c>null</c>) if you do not want 
    '''   to include this field. Specify an empty string if you want to include
    '''   the field but have no value to assign in a given rule.</value>
    Protected ReadOnly Property SurnameField() As StringField
      Get
        ' Nothing here omits the surname from the SQL. A NULL surname in a row is turned into an
        ' empty string by the append helpers.
        Return Me._SurnameField
      End Get
    End Property

    ''' <summary>
    '''   Returns the reference to a title without belonging to surname and
    '''   blank.
    ''' </summary>
    ''' <value>The reference field referencing a title without blank and
    '''   surname. Returns <see langword="Nothing"/> (<c>null</c> in C#),
    '''   if the corresponding reference field has been specified just a string
    '''   field or if <see cref="AddBuildLetterAddressRule"/> is not used.</value>
    Protected ReadOnly Property TitleNotBelongingToNameReferenceField() As ReferenceField
      Get
        ' Nothing selects the plain-field branch in the derived classes. Otherwise
        ' TitleNotBelongingToNameDefaultField is looked up through this reference.
        Return Me._TitleNotBelongingToNameReferenceField
      End Get
    End Property

    ''' <summary>
    '''   Returns the default string field containing the title without blank
    '''   and belonging to surname.
    ''' </summary>
    ''' <value>The default string field containing the title without following 
    '''   blank and surname of the person.
    '''   This field only is returned if <see cref="AddBuildLetterAddressRule"/>
    '''   is used. Otherwise <see langword="Nothing"/> (<c>null</c> in C#) is returned.</value>
    Protected ReadOnly Property TitleNotBelongingToNameDefaultField() As StringField
      Get
        Return Me._TitleNotBelongingToNameDefaultField
      End Get
    End Property

    ''' <summary>
    '''   Returns the default string field containing the title without blank
    '''   and belonging to surname for female persons.
    ''' </summary>
    ''' <value>The default string field containing the title without following 
    '''   blank and surname of female persons.
    '''   This field only is returned if <see cref="AddBuildLetterAddressRule"/>
    '''   is used. Otherwise <see langword="Nothing"/> (<c>null</c> in C#) is returned.</value>
    Protected ReadOnly Property TitleNotBelongingToNameFemaleField() As StringField
      Get
        Return Me._TitleNotBelongingToNameFemaleField
      End Get
    End Property

    ''' <summary>
    '''   Returns the field holding a reference on a title belonging
    '''   to surname and blank.
    ''' </summary>
    ''' <value>The reference field containing the title with following blank and
    '''   surname. <see langword="Nothing"/> (<c>null</c> in C#)
    '''   is returned if the corresponding reference field has been specified just
    '''   a string field.</value>
    Protected ReadOnly Property TitleBelongingToNameReferenceField() As ReferenceField
      Get
        ' Nothing selects the plain-field branch. Otherwise TitleBelongingToNameDefaultField is
        ' looked up through this reference.
        Return Me._TitleBelongingToNameReferenceField
      End Get
    End Property

    ''' <summary>
    '''   Returns the default string field containing the title with following 
    '''   blank and belonging to surname.
    ''' </summary>
    ''' <value>The default string field containing the title and following 
    '''   blank of the person.</value>
    Protected ReadOnly Property TitleBelongingToNameDefaultField() As StringField
      Get
        Return Me._TitleBelongingToNameDefaultField
      End Get
    End Property

    ''' <summary>
    '''   Returns the default string field containing the title with following 
    '''   blank and belonging to surname for female persons.
    ''' </summary>
    ''' <value>The default string field containing the title and following 
    '''   blank of female persons.</value>
    Protected ReadOnly Property TitleBelongingToNameFemaleField() As StringField
      Get
        Return Me._TitleBelongingToNameFemaleField
      End Get
    End Property

    ''' <summary>
    '''   Returns the boolean field indicating whether the letter address should be 
    '''   constructed automatically using this rule.
    ''' </summary>
    ''' <value>The boolean field indicating whether the letter address should be 
    '''   constructed automatically using this rule.</value>
    Protected ReadOnly Property ConstructAddressAutomaticallyField() As BooleanField
      Get
        Return Me._ConstructAddressAutomaticallyField
      End Get
    End Property

    ''' <summary>
    '''   Returns the person address result string field used by the action.
    ''' </summary>
    ''' <value>The string field containing the resulting address 
    '''   based on the business rule.</value>
    Protected ReadOnly Property PersonAddressField() As StringField
      Get
        Return Me._PersonAddressField
      End Get
    End Property


#End Region

#Region "Methods"

    ''' <summary>
    '''   Appends a SQL part describing the content of 
    '''   <paramref name="field"/> to <paramref name="sb"/>.
    ''' </summary>
    ''' <param name="sb">StringBuilder containing the SQL statement.</param>
    ''' <param name="field">The field to append.</param>
    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1011:ConsiderPassingBaseTypesAsParameters")> _
    Protected Sub AppendField(ByVal sb As System.Text.StringBuilder, ByVal field As StringField)
      ' Every fragment starts with " + ", so sb must already hold a string expression such as the
      ' CASE on gender. COALESCE keeps one NULL column from making the whole concatenation NULL.
      If field IsNot Nothing Then
        sb.Append(String.Format(CultureInfo.InvariantCulture, " + COALESCE({0}, N'')", SqlScriptCreator.GetFieldName(field, False, True)))
      End If
    End Sub

    ''' <summary>
    '''   Appends a SQL part describing the content of 
    '''   <paramref name="field"/> to <paramref name="sb"/>.
    ''' </summary>
    ''' <param name="sb">StringBuilder containing the SQL statement.</param>
    ''' <param name="field">The field to append.</param>
    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1011:ConsiderPassingBaseTypesAsParameters")> _
    Protected Sub AppendBlankPrefixedField(ByVal sb As System.Text.StringBuilder, ByVal field As StringField)
      If field IsNot Nothing Then
        ' The blank sits inside the COALESCE, so a NULL value contributes neither blank nor text:
        ' 'Dr.' adds ' Dr.' and NULL adds ''. An empty string is not NULL and still adds a lone
        ' blank.
        sb.Append(String.Format(CultureInfo.InvariantCulture, " + COALESCE(N' ' + {0}, N'')", SqlScriptCreator.GetFieldName(field, False, True)))
      End If
    End Sub

    ''' <summary>
    '''   Appends a SQL part describing the content of 
    '''   <paramref name="field"/>, referenced by <paramref name="reference"/> 
    '''   to <paramref name="sb"/>. The field contents always will be prepended 
    '''   by a blank.
    ''' </summary>
    ''' <param name="sb">StringBuilder containing the SQL statement.</param>
    ''' <param name="reference">The reference pointing to the master table
    '''   referencing the field to append.</param>
    ''' <param name="field">The field to append.</param>
    Protected Sub AppendBlankPrefixedField(ByVal sb As System.Text.StringBuilder, ByVal reference As ReferenceField, ByVal field As StringField)
      ' The subquery fetches field from the master row whose primary key equals the reference
      ' column, so it yields at most one row. A NULL reference or a missing master row gives NULL,
      ' which COALESCE drops together with its blank. Nothing is appended unless both reference
      ' and field are set.
      If reference IsNot Nothing AndAlso field IsNot Nothing Then
        sb.Append(String.Format(CultureInfo.InvariantCulture, " + COALESCE(N' ' + (SELECT {0} FROM {1} WHERE {2} = {3}), N'')", _
            SqlScriptCreator.GetFieldName(field, False, True), _
            SqlScriptCreator.GetNativeTableName(reference.MasterTable), _
            SqlScriptCreator.GetFieldName(reference.MasterTable.PrimaryKeyField, False, True), _
            SqlScriptCreator.GetFieldName(reference, True, True)) _
        )
      End If
    End Sub

    ''' <summary>
    '''   Appends a SQL part describing the content of 
    '''   <paramref name="field"/> to <paramref name="sb"/>.
    ''' </summary>
    ''' <param name="sb">StringBuilder containing the SQL statement.</param>
    ''' <param name="field">The field to append.</param>
    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1011:ConsiderPassingBaseTypesAsParameters")> _
    Protected Sub AppendBlankPostfixedField(ByVal sb As System.Text.StringBuilder, ByVal field As StringField)
      If field IsNot Nothing Then
        ' The blank follows the value, so parts chain as 'Dr. ' + 'Given ' + surname. NULL adds
        ' nothing, but an empty string still adds a blank.
        sb.Append(String.Format(CultureInfo.InvariantCulture, " + COALESCE({0} + N' ', N'')", SqlScriptCreator.GetFieldName(field, False, True)))
      End If
    End Sub

    ''' <summary>
    '''   Appends a SQL part describing the content of 
    '''   <paramref name="field"/>, referenced by <paramref name="reference"/> 
    '''   to <paramref name="sb"/>. The field contents always will be followed 
    '''   by a blank.
    ''' </summary>
    ''' <param name="sb">StringBuilder containing the SQL statement.</param>
    ''' <param name="reference">The reference pointing to the master table
    '''   referencing the field to append.</param>
    ''' <param name="field">The field to append.</param>
    Protected Sub AppendBlankPostfixedField(ByVal sb As System.Text.StringBuilder, ByVal reference As ReferenceField, ByVal field As StringField)
      ' Only field is tested here, and reference is dereferenced at once. Callers therefore pass a
      ' non-Nothing reference together with a field.
      If field IsNot Nothing Then
        sb.Append(String.Format(CultureInfo.InvariantCulture, " + COALESCE((SELECT {0} FROM {1} WHERE {2} = {3}) + N' ', N'')", _
            SqlScriptCreator.GetFieldName(field, False, True), _
            SqlScriptCreator.GetNativeTableName(reference.MasterTable), _
            SqlScriptCreator.GetFieldName(reference.MasterTable.PrimaryKeyField, False, True), _
            SqlScriptCreator.GetFieldName(reference, True, True)) _
        )
      End If
    End Sub

#End Region


#Region "Fields"

    ''' <summary>
    ''' These stay Nothing for parts the calling overload omits. Only the constructors assign them.
    ''' </summary>
    Private _GenderField As GenderField
    Private _GivenNameField As StringField
    Private _SurnameField As StringField
    Private _TitleNotBelongingToNameReferenceField As ReferenceField
    Private _TitleNotBelongingToNameDefaultField As StringField
    Private _TitleNotBelongingToNameFemaleField As StringField
    Private _TitleBelongingToNameReferenceField As ReferenceField
    Private _TitleBelongingToNameDefaultField As StringField
    Private _TitleBelongingToNameFemaleField As StringField
    Private _ConstructAddressAutomaticallyField As BooleanField
    Private _PersonAddressField As StringField


#End Region

  End Class
  '--- end of class


End Namespace
