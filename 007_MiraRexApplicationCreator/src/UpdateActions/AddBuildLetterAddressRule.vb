' Generates a letter address for each person in two ways. It registers a BuildLetterAddress
' business rule on the gender field's table, so the in-memory model gains that rule. It also emits
' one SQL Server UPDATE that fills the person address column of existing rows. The statement
' starts with a salutation chosen by gender. A title is added after it, then a line break, then a
' second title, the given name and the surname. The inherited Append helpers wrap each part in
' COALESCE, so a NULL part adds nothing instead of voiding the address.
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
  '''   Add a field based business rule creating a letter address from a
  '''   person's title, given name and surname.
  ''' </summary>
  Public Class AddBuildLetterAddressRule
    Inherits AddPersonAddressRuleBase


#Region "Construction and Destruction"

    ''' <summary>
    '''   Initializes a new instance with the specified arguments.
    ''' </summary>
    Public Sub New(ByVal genderField As GenderField, ByVal givenNameField As StringField, ByVal surnameField As StringField, ByVal titleNotBelongingToNameDefaultField As StringField, ByVal titleNotBelongingToNameFemaleField As StringField, ByVal titleBelongingToNameDefaultField As StringField, ByVal titleBelongingToNameFemaleField As StringField, ByVal constructAddressAutomaticallyField As BooleanField, ByVal personAddressField As StringField)
      ' The base constructor must run first, because it stores the fields that the GenderField,
      ' GivenNameField and similar properties read on the next line.
      MyBase.New(genderField, givenNameField, surnameField, titleNotBelongingToNameDefaultField, titleNotBelongingToNameFemaleField, titleBelongingToNameDefaultField, titleBelongingToNameFemaleField, constructAddressAutomaticallyField, personAddressField)

      ' genderField.Parent is the table owning the gender column; adding the rule there is a side
      ' effect of building this update action.
      genderField.Parent.FieldBasedBusinessRules.Add(New BuildLetterAddress(GenderField, GivenNameField, SurnameField, titleNotBelongingToNameDefaultField, titleNotBelongingToNameFemaleField, titleBelongingToNameDefaultField, titleBelongingToNameFemaleField, ConstructAddressAutomaticallyField, PersonAddressField))
    End Sub

    ''' <summary>
    '''   Initializes a new instance with the specified arguments.
    ''' </summary>
    Public Sub New(ByVal genderField As GenderField, ByVal givenNameField As StringField, ByVal surnameField As StringField, ByVal titleNotBelongingToNameReferenceField As ReferenceField, ByVal titleNotBelongingToNameDefaultField As StringField, ByVal titleNotBelongingToNameFemaleField As StringField, ByVal titleBelongingToNameReferenceField As ReferenceField, ByVal titleBelongingToNameDefaultField As StringField, ByVal titleBelongingToNameFemaleField As StringField, ByVal constructAddressAutomaticallyField As BooleanField, ByVal personAddressField As StringField)
      ' Overload for titles that are looked up through reference fields rather than stored
      ' directly on the person table.
      MyBase.New(genderField, givenNameField, surnameField, titleNotBelongingToNameReferenceField, titleNotBelongingToNameDefaultField, titleNotBelongingToNameFemaleField, titleBelongingToNameReferenceField, titleBelongingToNameDefaultField, titleBelongingToNameFemaleField, constructAddressAutomaticallyField, personAddressField)

      ' The reference fields are passed along with the default and female string fields, so the
      ' rule gets the same set of inputs that the SQL below uses.
      genderField.Parent.FieldBasedBusinessRules.Add(New BuildLetterAddress(GenderField, GivenNameField, SurnameField, titleNotBelongingToNameReferenceField, titleNotBelongingToNameDefaultField, titleNotBelongingToNameFemaleField, titleBelongingToNameReferenceField, titleBelongingToNameDefaultField, titleBelongingToNameFemaleField, ConstructAddressAutomaticallyField, PersonAddressField))
    End Sub


#End Region

    ''' <summary>
    '''   Overrides <see cref="UpdateActionBase.GetSqlServerVersioningUpdateStatements"/>.
    ''' </summary>
    Protected Overrides Function GetSqlServerVersioningUpdateStatements() As String
      ' The CASE only covers gender values 0 and 1; any other gender value leaves the CASE NULL,
      ' which in SQL Server's default concatenation makes the whole address NULL.
      Dim stb As New StringBuilder(String.Format(CultureInfo.InvariantCulture, "UPDATE {0} SET {1} = CASE {2} WHEN 0 THEN N'Herrn' WHEN 1 THEN 'Frau' END", SqlScriptCreator.GetTableSource(GenderField.Parent, ISqlServerCondition.FieldSource.NativeTable), SqlScriptCreator.GetFieldName(PersonAddressField, False, True), SqlScriptCreator.GetFieldName(GenderField, False, True)))
      ' Without a reference field the title column is read from the person's own row; with one,
      ' the helper emits a subquery on the master table keyed by its primary key.
      If (TitleNotBelongingToNameReferenceField Is Nothing) Then
        AppendBlankPrefixedField(stb, TitleNotBelongingToNameDefaultField)
      Else
        AppendBlankPrefixedField(stb, TitleNotBelongingToNameReferenceField, TitleNotBelongingToNameDefaultField)
      End If
      ' CRLF puts the salutation and first title on one line and the name on the next, e.g. gender
      ' 1, no titles, given name G, surname S gives "Frau", newline, "G S".
      stb.Append(" + CHAR(13) + CHAR(10)")
      ' This title is blank-postfixed because it precedes the given name rather than following the
      ' salutation.
      If (TitleBelongingToNameReferenceField Is Nothing) Then
        AppendBlankPostfixedField(stb, TitleBelongingToNameDefaultField)
      Else
        AppendBlankPostfixedField(stb, TitleBelongingToNameReferenceField, TitleBelongingToNameDefaultField)
      End If
      ' The trailing blank is inside COALESCE, so a NULL given name adds neither text nor a stray
      ' space.
      AppendBlankPostfixedField(stb, GivenNameField)
      ' The surname is last, so it gets no blank of its own.
      AppendField(stb, SurnameField)

      ' The semicolon ends the statement so it can be joined with other update scripts.
      stb.Append(";"c)

      Return stb.ToString
    End Function

  End Class
  '--- end of class


End Namespace
