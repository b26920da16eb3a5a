Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.RowBasedBusinessRuleTypes
Imports MiraRex.ApplicationCreator.RowValidatorTypes
Imports MiraRex.ApplicationCreator.SqlServer
Imports MiraRex.ApplicationCreator.StringEncrypters
Imports MiraRex.ApplicationCreator.UpdateActions
Imports Xunit

''' <summary>
''' Field types, rules and validators at work in a DataAccessor row, as the data forms use it
''' (a SqlFactory that is never opened: no row is loaded or saved).
''' </summary>
Public Class FieldRuleTests

  ''' <summary>
  ''' Builds a new Contact table with one field of each type under test, an edit view and a
  ''' DataAccessor over it. Each call returns new objects, so tests that change fields or add
  ''' validators cannot affect each other. ContactName is indexed and describes the row.
  ''' </summary>
  Friend Shared Function ContactAccessor() As DataAccessor
    Dim contact As Table = New DatabaseDefinition("RuleDb").Tables.Add("Contact")
    contact.Fields.Add(New StringField("ContactName", False, 1, 80)).CreateIndex(True, True).SetRowDescribing()
    contact.Fields.Add(New IbanBankingField(True))
    contact.Fields.Add(New BicBankingField(True))
    contact.Fields.Add(New EmailField(True))
    contact.Fields.Add(New PhoneNumberField("Phone", True, 1, 30))
    contact.Fields.Add(New MonthField("Month", True))
    contact.Fields.Add(New HourField("Hour", True))
    contact.Fields.Add(New DayOfWeekField("Weekday", True))
    ' The secret allows 4 to 20 characters, and the bounds apply to the decrypted text, as the
    ' test with a three-character value shows.
    contact.Fields.Add(New EncryptedStringField("Secret", True, 4, 20, New SymmetricPasswordEncrypter("sixteen byte key")))
    contact.Fields.Add(New DateTimeField("ValidFrom", True))
    contact.Fields.Add(New DateTimeField("ValidTo", True))
    contact.AddEditView()
    Return New DataAccessor(New SqlFactory(New ConstantConnectionStringGetter("Data Source=localhost")), contact.EditView)
  End Function

  ''' <summary>
  ''' ContactName is filled on every new row, so the checks below look only at the column under
  ''' test.
  ''' </summary>
  Private Shared Function RowWith(accessor As DataAccessor, column As String, value As Object) As DataRow
    Dim row As DataRow = accessor.AddNewRow()
    row("ContactName") = "Muster"
    row(column) = value
    Return row
  End Function

  <Theory>
  <InlineData("Iban", "DE89 3704 0044 0532 0130 00", True)>
  <InlineData("Iban", "1234 5678 9012 3456 7890 12", False)>
  <InlineData("Bic", "COBADEFFXXX", True)>
  <InlineData("Bic", "COBA1234", False)>
  Public Sub BankingFieldsValidateIbanAndBicOnEntry(column As String, value As String, valid As Boolean)
    Dim row As DataRow = RowWith(ContactAccessor(), column, value)
    ' Entry validation sets a column error as soon as the value is assigned; an empty error text
    ' means the value was accepted.
    Assert.Equal(valid, row.GetColumnError(column).Length = 0)
  End Sub

  <Theory>
  <InlineData("EMail", "Max Muster <max@example.com>", "max@example.com", True)>
  <InlineData("EMail", "no address", "no address", False)>
  <InlineData("Phone", "+49 (0)30 1234567", "+49 30 1234567", True)>
  Public Sub EmailAndPhoneNumberRulesParseTheEnteredText(column As String, entered As String, stored As String, valid As Boolean)
    Dim row As DataRow = RowWith(ContactAccessor(), column, entered)
    ' The rules rewrite the entered text before storing it: a named e-mail address keeps only the
    ' address, and the phone number loses the bracketed zero. Text that is not an address is
    ' stored unchanged but gets an error.
    Assert.Equal(stored, row(column))
    Assert.Equal(valid, row.GetColumnError(column).Length = 0)
  End Sub

  <Theory>
  <InlineData("Month", 3, "03", True)>
  <InlineData("Month", 13, "13", False)>
  <InlineData("Hour", 24, "24", False)>
  <InlineData("Weekday", 1, "Montag", True)>
  <InlineData("Weekday", 7, "", False)>
  Public Sub DatePartAndEnumerationFieldsFormatAndCheckTheirRange(column As String, value As Integer, formatted As String, valid As Boolean)
    Dim accessor As DataAccessor = ContactAccessor()
    Dim row As DataRow = RowWith(accessor, column, value)
    Assert.Equal(valid, row.GetColumnError(column).Length = 0)
    ' Month accepts 3 and shows it with two digits, 13 is out of range, as is 24 for Hour; for
    ' Weekday 1 is shown by its German name and 7 is refused. FormatValue is checked only for
    ' accepted values.
    If valid Then Assert.Equal(formatted, accessor.Table.Fields(column).FormatValue(row(column)))
  End Sub

  <Fact>
  Public Sub NarrowingARangeDropsADefaultOutsideIt()
    Dim quantity As New IntegerField("Quantity", False, 0, 100, 50)
    ' Lowering MaxValue below the default of 50 drops the default instead of failing. SetRange
    ' does the same for the other numeric fields and for the date field, whose default lies after
    ' the narrowed end.
    quantity.MaxValue = 10
    Assert.False(quantity.HasDefault)
    Assert.Equal(10, quantity.MaxValue)
    Dim weight As New FloatField("Weight", False, 0, 100, 50)
    weight.SetRange(0, 10)
    Dim price As New DecimalField("Price", False, 0, 100, 50)
    price.SetRange(0, 10)
    Dim count As New LongIntegerField("Count", False, 0, 100, 50)
    count.SetRange(0, 10)
    Dim due As New DateTimeField("Due", False, #1/1/2020#, #12/31/2030#, #6/1/2025#)
    due.SetRange(#1/1/2020#, #12/31/2021#)
    Assert.False(weight.HasDefault Or price.HasDefault Or count.HasDefault Or due.HasDefault)
  End Sub

  <Fact>
  Public Sub EncryptedStringIsStoredEncryptedAndReadBackDecrypted()
    Dim accessor As DataAccessor = ContactAccessor()
    Dim secret As EncryptedStringField = DirectCast(accessor.Table.Fields("Secret"), EncryptedStringField)
    ' ConvertToPoor encrypts, so the row stores cipher text, and the length check on the decrypted
    ' value passes.
    Dim row As DataRow = RowWith(accessor, "Secret", secret.ConvertToPoor("Geheim 42"))
    Assert.NotEqual("Geheim 42", row("Secret"))
    Assert.Equal("", row.GetColumnError("Secret"))
    Assert.Equal("Geheim 42", secret.ConvertToRich(CStr(row("Secret"))))
    ' With FormatDecrypted set, FormatValue shows the plain text instead of the stored cipher
    ' text.
    secret.FormatDecrypted = True
    Assert.Equal("Geheim 42", secret.FormatValue(row("Secret")))
    ' Encrypt gives the stored form of a three-character text, one below the minimum of 4, so the
    ' error names the range of 4 to 20.
    row("Secret") = secret.Encrypt("abc")
    Assert.Contains("zwischen 4 und 20 Zeichen", row.GetColumnError("Secret"))
  End Sub

  ''' <summary>
  ''' A nullable secret may stay empty, kept as the empty text that ConvertToPoor gives. Only the letter case that the
  ''' field allows passes, and a demanded case is met only by a letter of that case.
  ''' </summary>
  <Fact>
  Public Sub EncryptedStringMayStayEmptyAndChecksTheLetterCase()
    Dim accessor As DataAccessor = ContactAccessor()
    Dim secret As EncryptedStringField = DirectCast(accessor.Table.Fields("Secret"), EncryptedStringField)
    ' An empty plain text passes on this nullable field.
    Dim row As DataRow = RowWith(accessor, "Secret", secret.ConvertToPoor(""))
    Assert.Equal("", row.GetColumnError("Secret"))

    secret.AllowedCharacterTypes = EncryptedStringField.CharacterTypes.UppercaseAsciiLetter Or EncryptedStringField.CharacterTypes.Digit
    ' Only upper-case ASCII letters and digits are allowed, so the lower-case letters raise an
    ' error listing the allowed groups.
    row("Secret") = secret.Encrypt("ABcd12")
    Assert.Equal("Das Feld Secret darf nur Zeichen aus folgenden Gruppen enthalten: Ziffern, Grossbuchstaben A - Z.", row.GetColumnError("Secret"))
    secret.AllowedCharacterTypes = EncryptedStringField.CharacterTypes.All
    secret.DemandedCharacterTypes = EncryptedStringField.CharacterTypes.UppercaseAsciiLetter
    ' Every character is now allowed but an upper-case letter is demanded: a value with none
    ' fails, and a single capital is enough.
    row("Secret") = secret.Encrypt("abcd12")
    Assert.Contains("mindestens ein Zeichen", row.GetColumnError("Secret"))
    row("Secret") = secret.Encrypt("abcD12")
    Assert.Equal("", row.GetColumnError("Secret"))
  End Sub

  ''' <summary>
  ''' The row change log keeps a field's old value as XML text; formatted, it reads as the value itself.
  ''' </summary>
  <Fact>
  Public Sub ChangeLogValueIsFormattedAsTheLoggedValue()
    Dim app As New ApplicationDescription("LogApp")
    app.Database = New DatabaseDefinition("LogDb")
    ' The log table's old-value field stores the value as XML text, and FormatValue turns that
    ' text back into the value's display.
    Dim oldValue As SerializableValueField(Of Object) = TableTypes.RowChangeLogTable.Create(app, 30).FieldValueTable.OldValueField
    Assert.Equal("Muster", oldValue.FormatValue(oldValue.Serialize("Muster", True)))
  End Sub

  ''' <summary>
  ''' A web address handed in as a Uri is stored as it is written, escapes included, and so passes the field's check.
  ''' </summary>
  <Fact>
  Public Sub UriFieldStoresAnEscapedAddressAsItIsWritten()
    Dim web As New UriField("Website", True, 200, True)
    ' The escaped space stays escaped in the stored text, so the field's own check accepts what
    ' ConvertToPoor returns.
    Dim stored As String = web.ConvertToPoor(New Uri("https://www.example.com/Preisliste%202024.pdf"))
    Assert.Equal("https://www.example.com/Preisliste%202024.pdf", stored)
    Assert.Equal("", web.GetValueErrorMessage(stored))
  End Sub

  ''' <summary>
  ''' A letter address rule given no title fields builds the address from the gender, given name and surname as they
  ''' are entered.
  ''' </summary>
  <Fact>
  Public Sub LetterAddressIsBuiltWithoutTitleFields()
    Dim person As Table = New DatabaseDefinition("RuleDb").Tables.Add("Person")
    Dim gender As New GenderField(True)
    Dim givenName As New StringField("GivenName", True, 1, 40)
    Dim surname As New StringField("Surname", False, 1, 40)
    Dim address As New StringField("LetterAddress", True, 1, 120)
    person.Fields.Add(gender)
    person.Fields.Add(givenName)
    person.Fields.Add(surname).CreateIndex(True, True).SetRowDescribing()
    person.Fields.Add(address)
    ' The rule gets Nothing for every title field and writes its result into LetterAddress.
    person.FieldBasedBusinessRules.Add(New FieldBasedBusinessRuleTypes.BuildLetterAddress(gender, givenName, surname, Nothing, Nothing, Nothing, Nothing, Nothing, address))
    person.AddEditView()
    Dim accessor As New DataAccessor(New SqlFactory(New ConstantConnectionStringGetter("Data Source=localhost")), person.EditView)
    Dim row As DataRow = accessor.AddNewRow()
    ' The gender field's column is named Geschlecht; the value 1 gives the salutation Frau, then a
    ' line break, then given name and surname.
    row("Geschlecht") = 1
    row("GivenName") = "Erika"
    row("Surname") = "Muster"
    Assert.Equal("Frau" & Environment.NewLine & "Erika Muster", row("LetterAddress"))
  End Sub

  ''' <summary>
  ''' Coordinates as a coordinate text box reads and shows them: a number after the degree sign needs its minute or
  ''' second mark, and seconds that round up to a full minute carry over.
  ''' </summary>
  <Fact>
  Public Sub GeographicalCoordinatesAreReadAndShownInDegreesMinutesSeconds()
    Dim value As Double
    ' Degrees, minutes and seconds add up as 7 + 30/60 + 36/3600 = 7.51.
    Assert.True(GeographicalCoordinateFieldBase.TryParse("7° 30' 36""", value))
    Assert.Equal(7.51, value, 10)
    ' A number after the degree sign without its minute mark fails, and value still reads 7.51
    ' afterwards.
    Assert.False(GeographicalCoordinateFieldBase.TryParse("7° 30", value))
    Assert.Equal(7.51, value, 10)
    ' -7.99999999 is 0.000036 seconds short of 8 degrees, so the seconds are 59.999964; rounded to
    ' 4 decimals they reach 60 and carry into the minutes and then the degrees.
    Assert.Equal("-8° 0' 0.0000""", GeographicalCoordinateFieldBase.FormatAsDegreesMinutesSeconds(-7.99999999, 4, Globalization.CultureInfo.InvariantCulture))
  End Sub

  <Fact>
  Public Sub RowValidatorsReportTheFirstFailingRule()
    Dim accessor As DataAccessor = ContactAccessor()
    Dim table As Table = accessor.Table
    ' Both validators abort: one checks the IBAN, the other demands that ValidFrom come before
    ' ValidTo.
    table.RowValidators.Add(New CheckIbanBankingField(RowValidatorAction.Abort, DirectCast(table.Fields("Iban"), IbanBankingField)))
    table.RowValidators.Add(New DateTimeSmallerRowValidator(RowValidatorAction.Abort, DirectCast(table.Fields("ValidFrom"), DateTimeField), DirectCast(table.Fields("ValidTo"), DateTimeField)))
    Dim row As DataRow = RowWith(accessor, "Iban", "DE89 3704 0044 0532 0130 00")
    row("ValidFrom") = #2024-01-02#
    row("ValidTo") = #2024-01-01#
    ' With a valid IBAN and an end before the start, only the date fields get an error.
    Assert.Equal(DataCheckResult.ErrorInData, accessor.CheckRowDataIsValid(row, True, Nothing))
    Assert.Equal("", row.GetColumnError("Iban"))
    Assert.NotEqual("", row.GetColumnError("ValidFrom") & row.GetColumnError("ValidTo"))

    row("ValidTo") = #2024-02-01#
    ' With the dates put right and the IBAN's check digits changed, the IBAN validator now fails
    ' with its own message.
    row("Iban") = "DE88 3704 0044 0532 0130 00"
    Assert.Equal(DataCheckResult.ErrorInData, accessor.CheckRowDataIsValid(row, True, Nothing))
    Assert.Equal("Diese IBAN konnte nicht erfolgreich überprüft werden.", row.GetColumnError("Iban"))
    ' An empty IBAN is not checked, so the row passes.
    row("Iban") = DBNull.Value
    Assert.Equal(DataCheckResult.OK, accessor.CheckRowDataIsValid(row, True, Nothing))
  End Sub

  <Fact>
  Public Sub RowValidatorsRefuseWhatTheirCheckConstraintsRefuse()
    Dim accessor As DataAccessor = ContactAccessor()
    Dim table As Table = accessor.Table
    Dim validFrom As DateTimeField = DirectCast(table.Fields("ValidFrom"), DateTimeField)
    Dim validTo As DateTimeField = DirectCast(table.Fields("ValidTo"), DateTimeField)
    validFrom.Usage = DateTimeField.DateTimeUsage.DateAndHourMinute
    validTo.Usage = DateTimeField.DateTimeUsage.DateAndHourMinute
    ' Hour-minute usage keeps the times, and at most 1 day is allowed. From evening to morning two
    ' days later is only 39 hours, but DATEDIFF(D) counts the 2 day boundaries crossed, and the
    ' row check refuses the row as well.
    Dim dateRange As New DateRangeNotTooLongRowValidator(RowValidatorAction.Abort, validFrom, validTo, 1)
    table.RowValidators.Add(dateRange)
    Dim row As DataRow = RowWith(accessor, "ValidFrom", #2024-01-01 6:00:00 PM#)
    row("ValidTo") = #2024-01-03 9:00:00 AM#
    Dim constraint As New ConditionBuilder()
    dateRange.AddSqlServerCheckExpression(constraint)
    ' A row with either field empty satisfies the constraint.
    Assert.Equal("(ValidFrom IS NULL) OR (ValidTo IS NULL) OR (DATEDIFF(D, ValidFrom, ValidTo) <= 1)", constraint.ToString())
    Assert.Equal(DataCheckResult.ErrorInData, accessor.CheckRowDataIsValid(row, True, Nothing))
    Assert.Equal("Das Feld ValidTo darf nicht mehr als 1 Tage hinter ValidFrom liegen.", row.GetColumnError("ValidTo"))

    Dim onlyOne As New OnlyOneFieldHasAGivenValue(RowValidatorAction.Abort, 1, table.Fields("Month"), table.Fields("Hour"), table.Fields("Weekday"))
    constraint = New ConditionBuilder()
    onlyOne.AddSqlServerCheckExpression(constraint)
    ' One OR term is written for each pair of fields, three pairs for three fields, so at most one
    ' of them may equal 1.
    Assert.Equal("(Month <> 1 OR Hour <> 1) AND (Month <> 1 OR Weekday <> 1) AND (Hour <> 1 OR Weekday <> 1)", constraint.ToString())
  End Sub

  <Fact>
  Public Sub RowBasedRuleFillsAnEmptyFieldOfTheRowsToSave()
    Dim accessor As DataAccessor = ContactAccessor()
    Dim table As Table = accessor.Table
    ' The rule copies ValidFrom into ValidTo where ValidTo is empty.
    Dim rule As New CopyFieldIntoEmptyField(table.Fields("ValidFrom"), table.Fields("ValidTo"))
    table.RowBasedBusinessRules.Add(rule)
    RowWith(accessor, "ValidFrom", #2024-03-01#)
    RowWith(accessor, "ValidTo", #2024-04-01#)("ValidFrom") = #2024-03-15#
    Dim changes As DataSet = accessor.Data.GetChanges()
    ' The rule works on the DataSet of changes it is given before saving: the first row gets its
    ' own ValidFrom as ValidTo, while the second row already has a ValidTo and keeps it.
    rule.InterceptBeforeSave(New RowBasedBusinessRuleBase.InterceptionArgs(accessor, table, changes, New ReadOnlyRowCache(accessor.DbFactory)))
    Assert.Equal(#2024-03-01#, changes.Tables(0).Rows(0)("ValidTo"))
    Assert.Equal(#2024-04-01#, changes.Tables(0).Rows(1)("ValidTo"))
  End Sub

  <Fact>
  Public Sub UpdateActionsWriteTheirSqlServerStatements()
    Dim customer As Table = SampleDescription.Create().Database.Tables("Customer")
    ' Renaming drops the check constraint, renames the column with sp_rename, and adds the
    ' constraint again under the new name with the new column name in its expression.
    Dim rename As String = New RenameField(customer.Fields("Email"), "MailAddress").SqlServerUpdateStatement
    Assert.StartsWith("ALTER TABLE dbo.Customer DROP CONSTRAINT CK_Customer_Email;", rename)
    Assert.Contains("EXECUTE sp_rename 'dbo.Customer.Email', 'MailAddress', 'COLUMN';", rename)
    Assert.Contains("ADD CONSTRAINT CK_Customer_MailAddress CHECK (", rename)
    Assert.Contains("MailAddress LIKE '_%@_%._%'", rename)
    Dim widen As String = New ChangeStringFieldMaxLength(DirectCast(customer.Fields("CustomerName"), StringField), 120).SqlServerUpdateStatement
    ' Widening the column keeps NOT NULL in the ALTER COLUMN statement.
    Assert.Contains("ALTER TABLE dbo.Customer ALTER COLUMN CustomerName NVARCHAR(120) NOT NULL;", widen)
    Dim sequence As String = New AddRowSequenceField(customer, "Sequence").SqlServerUpdateStatement
    ' Existing rows get 0 in the new sequence field.
    Assert.Contains("UPDATE dbo.Customer SET Sequence = 0;", sequence)
  End Sub

  <Fact>
  Public Sub EnumerationEntryActionsKeepTheDefaultOnItsEntry()
    Dim status As New EnumerationField("Status", False, {"Open", "Closed"}, "Closed")
    SampleDescription.Create().Database.Tables("Customer").Fields.Add(status)
    ' After each entry change the default constraint is written again with the code of the default
    ' entry, which stays Closed by name while its code in the statement changes.
    Dim insert As String = New InsertEnumerationFieldEntry(status, "Closed", "InProgress").SqlServerUpdateStatement
    Assert.Equal("Closed", status.DefaultEntry.Name)
    Assert.Contains("ALTER TABLE dbo.Customer ADD CONSTRAINT DF_Customer_Status DEFAULT(2) FOR Status;", insert)
    Dim remove As String = New RemoveEnumerationFieldEntry(status, "InProgress", "Open").SqlServerUpdateStatement
    Assert.Equal("Closed", status.DefaultEntry.Name)
    Assert.Contains("ALTER TABLE dbo.Customer ADD CONSTRAINT DF_Customer_Status DEFAULT(1) FOR Status;", remove)
  End Sub

End Class
