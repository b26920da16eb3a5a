' Applies the not-null rule of FieldsNotNullRowValidator only to rows whose reference field, or
' the record it points to, meets a condition. A null reference triggers the check when
' nullMeansCheck is set; otherwise the referenced row's boolean field must equal trueMeansCheck.
' The constructors differ only in taking two fields or an array, and in giving the boolean field
' as an object or a name. Each hands the fields to the base first, then validates and stores the
' reference settings in NewInternal.
Imports MiraRex.ApplicationCreator.FieldTypes

Namespace RowValidatorTypes
''' <summary>
''' Ein <see cref="FieldsNotNullDependingOnBooleanFieldInReferencedTableRowValidator"
''' /> stellt sicher, daß wenn
''' <list type="Table">
''' <listheader>
''' <term>Fremdschlüssel-Feld (Feldtyp <see cref="ReferenceField"/>)</term>
''' <description>enthält eine FK-ID / ist DBNULL</description>
''' </listheader>
''' </list>
''' eines der Felder in <see cref="FieldsNotNullRowValidator.Fields"/> die
''' ebenfalls in dieser tabelle liegt, nicht NULL ist / NULL ist.
''' </summary>
Public Class FieldsNotNullDependingOnBooleanFieldInReferencedTableRowValidator
  Inherits FieldsNotNullRowValidator

  ''' <summary>
  ''' The watched table is the parent of the first checked field. So the reference must sit in the
  ''' same table as the checked fields, and the boolean field in the table that reference points to.
  ''' </summary>
  Private Sub NewInternal(watchedTable As Table, referencingField As ReferenceField, nullMeansCheck As Boolean, booleanFieldInReferencedTable As BooleanField, trueMeansCheck As Boolean)
    If watchedTable Is Nothing Then Throw New ArgumentNullException("watchedTable")
    If referencingField Is Nothing Then Throw New ArgumentNullException("referencingField")
    If referencingField.Parent IsNot watchedTable Then Throw New ArgumentException("referencingField must belong to the watched table.", "referencingField")
    If booleanFieldInReferencedTable Is Nothing Then Throw New ArgumentNullException("booleanFieldInReferencedTable")
    If referencingField.MasterTable IsNot booleanFieldInReferencedTable.Parent Then Throw New ArgumentException("booleanFieldInReferencedTable must belong to the table referenced by referencingField")
    Me.myReferencingField = referencingField
    Me.myBooleanFieldInReferencedTable = booleanFieldInReferencedTable
    Me.myNullMeansCheck = nullMeansCheck
    Me.myTrueMeansCheck = trueMeansCheck
  End Sub

  Public Sub New(action As RowValidatorAction, firstField As Field, secondField As Field, check As CheckType, referencingField As ReferenceField, nullMeansCheck As Boolean, booleanFieldInReferencedTable As BooleanField, trueMeansCheck As Boolean)
    MyBase.New(action, check, New Field() {firstField, secondField})
    Me.NewInternal(firstField.Parent, referencingField, nullMeansCheck, booleanFieldInReferencedTable, trueMeansCheck)
  End Sub

  Public Sub New(action As RowValidatorAction, fields As Field(), check As CheckType, referencingField As ReferenceField, nullMeansCheck As Boolean, booleanFieldInReferencedTable As BooleanField, trueMeansCheck As Boolean)
    MyBase.New(action, check, fields)
    Me.NewInternal(fields(0).Parent, referencingField, nullMeansCheck, booleanFieldInReferencedTable, trueMeansCheck)
  End Sub

  Public Sub New(action As RowValidatorAction, firstField As Field, secondField As Field, check As CheckType, referencingField As ReferenceField, nullMeansCheck As Boolean, booleanFieldNameInReferencedTable As String, trueMeansCheck As Boolean)
    MyBase.New(action, check, New Field() {firstField, secondField})
    ' The name is looked up in the referenced table's fields and cast with CType, so a field of
    ' another type raises InvalidCastException before NewInternal runs.
    Me.NewInternal(firstField.Parent, referencingField, nullMeansCheck, CType(referencingField.MasterTable.Fields(booleanFieldNameInReferencedTable), BooleanField), trueMeansCheck)
  End Sub

  Public Sub New(action As RowValidatorAction, fields As Field(), check As CheckType, referencingField As ReferenceField, nullMeansCheck As Boolean, booleanFieldNameInReferencedTable As String, trueMeansCheck As Boolean)
    MyBase.New(action, check, fields)
    Me.NewInternal(fields(0).Parent, referencingField, nullMeansCheck, CType(referencingField.MasterTable.Fields(booleanFieldNameInReferencedTable), BooleanField), trueMeansCheck)
  End Sub

  Public Overrides Sub CheckRow(args As CheckRowArgs)
    ' A null reference with nullMeansCheck True runs the base check. A set reference whose row
    ' flag is False runs it when trueMeansCheck is False. The same reference skips it when
    ' trueMeansCheck is True.
    Dim referenceValue As Object = args.Row(Me.myReferencingField.Name)
    Dim mustCheck As Boolean
    If Convert.IsDBNull(referenceValue) Then
      mustCheck = Me.myNullMeansCheck
    Else
      ' The reference value is read as a Guid, and the referenced row is fetched through the row
      ' cache passed in args.
      Dim refRow As DataRow = args.RowCache.GetRow(Me.myBooleanFieldInReferencedTable.Parent, DirectCast(referenceValue, Guid))
      mustCheck = DirectCast(refRow(Me.myBooleanFieldInReferencedTable.Name), Boolean) = Me.myTrueMeansCheck
    End If
    If mustCheck Then MyBase.CheckRow(args)
  End Sub

  ''' <summary>
  ''' Left empty and does not call the base, so neither the base rule nor the condition becomes part
  ''' of the SQL check constraint; the rule is enforced only in CheckRow.
  ''' </summary>
  Public Overrides Sub AddSqlServerCheckExpression(conditionBuilder As ConditionBuilder)
  End Sub

  Private myReferencingField As ReferenceField
  Private myBooleanFieldInReferencedTable As BooleanField
  Private myNullMeansCheck As Boolean
  Private myTrueMeansCheck As Boolean
End Class
End Namespace
