' Generates a formal salutation such as "Sehr geehrter Herr Dr. S" for each person. It registers a
' BuildPersonAddress business rule on the gender field's table. It also emits a SQL Server UPDATE
' that fills the person address column of existing rows. It uses only gender, an optional title
' and the surname. Each of these parts is blank-prefixed and wrapped in COALESCE.
Imports System.Globalization
Imports System.Text
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.FieldBasedBusinessRuleTypes
Imports MiraRex.ApplicationCreator.SqlServer
Imports MiraRex.Utilities

Namespace UpdateActions

  ''' <summary>
  '''   Add a field based business rule creating a person address 
  '''   from a person's title and surname.
  ''' </summary>
  Public Class AddBuildPersonAddressRule
    Inherits AddPersonAddressRuleBase

    ''' <summary>
    '''   Initializes a new instance with the specified arguments.
    ''' </summary>
    Public Sub New(ByVal genderField As GenderField, ByVal surnameField As StringField, ByVal titleBelongingToNameDefaultField As StringField, ByVal titleBelongingToNameFemaleField As StringField, ByVal constructAddressAutomaticallyField As BooleanField, ByVal personAddressField As StringField)
      ' The given name and the title-not-belonging-to-name fields are passed as Nothing, so the
      ' base properties for them stay Nothing.
      MyBase.New(genderField, Nothing, surnameField, Nothing, Nothing, titleBelongingToNameDefaultField, titleBelongingToNameFemaleField, constructAddressAutomaticallyField, personAddressField)

      ' The rule is built from the base properties, which are only set once MyBase.New has
      ' returned.
      genderField.Parent.FieldBasedBusinessRules.Add(New BuildPersonAddress(GenderField, SurnameField, titleBelongingToNameDefaultField, titleBelongingToNameFemaleField, ConstructAddressAutomaticallyField, PersonAddressField))
    End Sub

    ''' <summary>
    '''   Initializes a new instance with the specified arguments.
    ''' </summary>
    Public Sub New(ByVal genderField As GenderField, ByVal surnameField As StringField, ByVal titleBelongingToNameReferenceField As ReferenceField, ByVal titleBelongingToNameDefaultField As StringField, ByVal titleBelongingToNameFemaleField As StringField, ByVal constructAddressAutomaticallyField As BooleanField, ByVal personAddressField As StringField)
      ' This overload also passes Nothing for the title-not-belonging reference, leaving only the
      ' title-belonging reference set.
      MyBase.New(genderField, Nothing, surnameField, Nothing, Nothing, Nothing, titleBelongingToNameReferenceField, titleBelongingToNameDefaultField, titleBelongingToNameFemaleField, constructAddressAutomaticallyField, personAddressField)

      ' The same rule type gets the reference field, so it resolves the title through the master
      ' table as the SQL does.
      genderField.Parent.FieldBasedBusinessRules.Add(New BuildPersonAddress(GenderField, SurnameField, titleBelongingToNameReferenceField, titleBelongingToNameDefaultField, titleBelongingToNameFemaleField, ConstructAddressAutomaticallyField, PersonAddressField))
    End Sub

    ''' <summary>
    '''   Overrides <see cref="UpdateActionBase.GetSqlServerVersioningUpdateStatements"/>.
    ''' </summary>
    Protected Overrides Function GetSqlServerVersioningUpdateStatements() As String
      ' The CASE gives a salutation for gender 0 and 1 only; any other value makes the
      ' concatenated address NULL.
      Dim stb As New StringBuilder(String.Format(CultureInfo.InvariantCulture, "UPDATE {0} SET {1} = CASE {2} WHEN 0 THEN N'Sehr geehrter Herr' WHEN 1 THEN 'Sehr geehrte Frau' END", SqlScriptCreator.GetTableSource(GenderField.Parent, ISqlServerCondition.FieldSource.NativeTable), SqlScriptCreator.GetFieldName(PersonAddressField, False, True), SqlScriptCreator.GetFieldName(GenderField, False, True)))
      ' A NULL title becomes an empty string, so gender 0 with surname S and no title yields "Sehr
      ' geehrter Herr S".
      If (TitleBelongingToNameReferenceField Is Nothing) Then
        AppendBlankPrefixedField(stb, TitleBelongingToNameDefaultField)
      Else
        AppendBlankPrefixedField(stb, TitleBelongingToNameReferenceField, TitleBelongingToNameDefaultField)
      End If
      ' The surname is blank-prefixed, unlike in the letter address, because it directly follows
      ' the salutation or title.
      AppendBlankPrefixedField(stb, SurnameField)

      stb.Append(";"c)

      Return stb.ToString
    End Function

  End Class
  '--- end of class

End Namespace
