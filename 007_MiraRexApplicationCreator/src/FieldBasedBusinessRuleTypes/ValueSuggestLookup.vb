Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.SearchCriteriaTypes
Imports MiraRex.Utilities.Collections



Namespace FieldBasedBusinessRuleTypes

  Partial Public Class ValueSuggestLookup
    Inherits FieldBasedBusinessRuleBase

#Region " Konstruktoren und New-Routine "

    Private Shared Function ExtendFields(additionalField As Field, ParamArray fields As Field()) As Field()
      If additionalField IsNot Nothing Then
        Array.Resize(fields, fields.Length + 1)
        fields(fields.Length - 1) = additionalField
      End If
      Return fields
    End Function

    ''' <summary>
    ''' Runs after MyBase.New because it reads WatchedField. It keeps the fields only once every
    ''' check has passed.
    ''' </summary>
    Private Sub NewInternal(lookupField As Field, suggestionFields As Field(), ByVal inhibitField As BooleanField, ByVal inhibitIfTrue As Boolean)
      If lookupField Is Nothing Then Throw New ArgumentNullException("lookupField")
      If suggestionFields Is Nothing OrElse suggestionFields.Length = 0 Then Throw New ArgumentNullException("suggestionFields")

      For Each suggestionField In suggestionFields
        If suggestionField Is Nothing Then Throw New ArgumentException("suggestionFields must not contain empty elements.")
        ' All suggestion fields are loaded by one query on the lookup field's view, so they must
        ' come from the lookup field's table.
        If suggestionField.Parent IsNot lookupField.Parent Then Throw New ArgumentException("The suggestionFields must all belong to the same table as lookupField.")
      Next

      ' set only if initialization did not throw an exception
      If inhibitField IsNot Nothing Then
        ' The inhibit value is read from the same row as the watched field, so both fields must
        ' belong to the same table.
        If inhibitField.Parent Is WatchedField.Parent Then
          ' MyBase.New tested for field being a member of the sources collection
          myInhibitField = inhibitField
          myInhibitIfTrue = inhibitIfTrue
        Else
          Throw New ArgumentException("inhibitField must belong to the same table as the watched field.")
        End If
      End If
      myLookupField = lookupField
      ' Positions matter. suggestionFields(i) supplies the value for the i-th needed field.
      mySuggestionFields.AddRange(suggestionFields)
      mySuggestionFields.Lock()
    End Sub

    ''' <summary>
    ''' Creates a new instance of the ValueSuggestLookup business rule type.
    ''' </summary>
    ''' <param name="watchedField">Field which will be watched.</param>
    ''' <param name="otherField">Field to be updated.</param>
    ''' <param name="lookupField">Field which contains the foreign key to be looked up.</param>
    ''' <param name="suggestionField">Field to be retrieved and written into otherField.</param>
    Public Sub New(watchedField As Field, otherField As Field, lookupField As Field, suggestionField As Field)
      MyBase.New(watchedField, otherField)
      NewInternal(lookupField, New Field() {suggestionField}, Nothing, True)
    End Sub

    ''' <summary>
    ''' Creates a new instance of the ValueSuggestLookup business rule type.
    ''' </summary>
    ''' <param name="watchedField">Field which will be watched.</param>
    ''' <param name="otherFields">Fields to be updated.</param>
    ''' <param name="lookupField">Field which contains the foreign key to be looked up.</param>
    ''' <param name="suggestionFields">Fields to be retrieved. The suggestionFields(i) will be written to otherFields(reference to suggestionFields).</param>
    Public Sub New(watchedField As Field, otherFields As Field(), lookupField As Field, suggestionFields As Field())
      MyBase.New(watchedField, otherFields)
      ' Pairing is by position, so otherFields(i) receives suggestionFields(i) and both arrays
      ' must have equal length.
      If otherFields.Length <> suggestionFields.Length Then Throw New ArgumentException("otherFields und suggestionFields müssen gleich viele Elemente enthalten.")
      NewInternal(lookupField, suggestionFields, Nothing, True)
    End Sub

    ''' <summary>
    ''' Creates a new instance of the ValueSuggestLookup business rule type.
    ''' </summary>
    ''' <param name="watchedField">Field which will be watched.</param>
    ''' <param name="otherField">Field to be updated.</param>
    ''' <param name="lookupField">Field which contains the foreign key to be looked up.</param>
    ''' <param name="suggestionField">Field to be retrieved and written into otherField.</param>
    ''' <param name="mode">Determines the updating mode of the business rule.</param>
    Public Sub New(watchedField As Field, otherField As Field, lookupField As Field, suggestionField As Field, mode As UpdateMode)
      MyBase.New(watchedField, otherField)
      NewInternal(lookupField, New Field() {suggestionField}, Nothing, True)
      Me.Mode = mode
    End Sub

    ''' <summary>
    ''' Creates a new instance of the ValueSuggestLookup business rule type.
    ''' </summary>
    ''' <param name="watchedField">Field which will be watched.</param>
    ''' <param name="otherFields">Fields to be updated.</param>
    ''' <param name="lookupField">Field which contains the foreign key to be looked up.</param>
    ''' <param name="suggestionFields">Fields to be retrieved. The suggestionFields(i) will be written to otherFields(reference to suggestionFields).</param>
    ''' <param name="mode">Determines the updating mode of the business rule.</param>
    Public Sub New(watchedField As Field, otherFields As Field(), lookupField As Field, suggestionFields As Field(), mode As UpdateMode)
      MyBase.New(watchedField, otherFields)
      If otherFields.Length <> suggestionFields.Length Then Throw New ArgumentException("otherFields und suggestionFields müssen gleich viele Elemente enthalten.")
      NewInternal(lookupField, suggestionFields, Nothing, True)
      Me.Mode = mode
    End Sub

    ''' <summary>
    ''' Creates a new instance of the ValueSuggestLookup business rule type.
    ''' </summary>
    ''' <param name="watchedField">Field which will be watched.</param>
    ''' <param name="otherField">Field to be updated.</param>
    ''' <param name="lookupField">Field which contains the foreign key to be looked up.</param>
    ''' <param name="suggestionField">Field to be retrieved and written into otherField.</param>
    ''' <param name="mode">Determines the updating mode of the business rule.</param>
    ''' <param name="confirmationMode">Determines whether and under which circumstances the user shall be asked to confirm the field updates.</param>
    Public Sub New(watchedField As Field, otherField As Field, lookupField As Field, suggestionField As Field, mode As UpdateMode, confirmationMode As UserConfirmationMode)
      MyBase.New(watchedField, otherField)
      NewInternal(lookupField, New Field() {suggestionField}, Nothing, True)
      Me.Mode = mode
      Me.ConfirmationMode = confirmationMode
    End Sub

    ''' <summary>
    ''' Creates a new instance of the ValueSuggestLookup business rule type.
    ''' </summary>
    ''' <param name="watchedField">Field which will be watched.</param>
    ''' <param name="otherFields">Fields to be updated.</param>
    ''' <param name="lookupField">Field which contains the foreign key to be looked up.</param>
    ''' <param name="suggestionFields">Fields to be retrieved. The suggestionFields(i) will be written to otherFields(reference to suggestionFields).</param>
    ''' <param name="mode">Determines the updating mode of the business rule.</param>
    ''' <param name="confirmationMode">Determines whether and under which circumstances the user shall be asked to confirm the field updates.</param>
    Public Sub New(watchedField As Field, otherFields As Field(), lookupField As Field, suggestionFields As Field(), mode As UpdateMode, confirmationMode As UserConfirmationMode)
      MyBase.New(watchedField, otherFields)
      If otherFields.Length <> suggestionFields.Length Then Throw New ArgumentException("otherFields und suggestionFields müssen gleich viele Elemente enthalten.")
      NewInternal(lookupField, suggestionFields, Nothing, True)
      Me.Mode = mode
      Me.ConfirmationMode = confirmationMode
    End Sub


    ''' <summary>
    ''' Creates a new instance of the ValueSuggestLookup business rule type.
    ''' </summary>
    ''' <param name="watchedField">Field which will be watched.</param>
    ''' <param name="otherField">Field to be updated.</param>
    ''' <param name="lookupField">Field which contains the foreign key to be looked up.</param>
    ''' <param name="suggestionField">Field to be retrieved and written into otherField.</param>
    ''' <param name="inhibitField">Field that will inhibit the rule entirely when its value reaches a certain state.</param>
    ''' <param name="inhibitIfTrue">Determines the certain state of the inhibitField that will inhibit the rule.</param>
    Public Sub New(watchedField As Field, otherField As Field, lookupField As Field, suggestionField As Field, inhibitField As BooleanField, inhibitIfTrue As Boolean)
      ' The inhibit field is added to the needed fields so the base accepts it as a source. Action
      ' strips it off again before pairing targets with suggestions.
      MyBase.New(watchedField, ExtendFields(inhibitField, New Field() {otherField}))
      NewInternal(lookupField, New Field() {suggestionField}, inhibitField, inhibitIfTrue)
    End Sub

    ''' <summary>
    ''' Creates a new instance of the ValueSuggestLookup business rule type.
    ''' </summary>
    ''' <param name="watchedField">Field which will be watched.</param>
    ''' <param name="otherFields">Fields to be updated.</param>
    ''' <param name="lookupField">Field which contains the foreign key to be looked up.</param>
    ''' <param name="suggestionFields">Fields to be retrieved. The suggestionFields(i) will be written to otherFields(reference to suggestionFields).</param>
    ''' <param name="inhibitField">Field that will inhibit the rule entirely when its value reaches a certain state.</param>
    ''' <param name="inhibitIfTrue">Determines the certain state of the inhibitField that will inhibit the rule.</param>
    Public Sub New(watchedField As Field, otherFields As Field(), lookupField As Field, suggestionFields As Field(), inhibitField As BooleanField, inhibitIfTrue As Boolean)
      MyBase.New(watchedField, ExtendFields(inhibitField, otherFields))
      If otherFields.Length <> suggestionFields.Length Then Throw New ArgumentException("otherFields und suggestionFields müssen gleich viele Elemente enthalten.")
      NewInternal(lookupField, suggestionFields, inhibitField, inhibitIfTrue)
    End Sub

    ''' <summary>
    ''' Creates a new instance of the ValueSuggestLookup business rule type.
    ''' </summary>
    ''' <param name="watchedField">Field which will be watched.</param>
    ''' <param name="otherField">Field to be updated.</param>
    ''' <param name="lookupField">Field which contains the foreign key to be looked up.</param>
    ''' <param name="suggestionField">Field to be retrieved and written into otherField.</param>
    ''' <param name="inhibitField">Field that will inhibit the rule entirely when its value reaches a certain state.</param>
    ''' <param name="inhibitIfTrue">Determines the certain state of the inhibitField that will inhibit the rule.</param>
    ''' <param name="mode">Determines the updating mode of the business rule.</param>
    Public Sub New(watchedField As Field, otherField As Field, lookupField As Field, suggestionField As Field, inhibitField As BooleanField, inhibitIfTrue As Boolean, mode As UpdateMode)
      MyBase.New(watchedField, ExtendFields(inhibitField, New Field() {otherField}))
      NewInternal(lookupField, New Field() {suggestionField}, inhibitField, inhibitIfTrue)
      Me.Mode = mode
    End Sub

    ''' <summary>
    ''' Creates a new instance of the ValueSuggestLookup business rule type.
    ''' </summary>
    ''' <param name="watchedField">Field which will be watched.</param>
    ''' <param name="otherFields">Fields to be updated.</param>
    ''' <param name="lookupField">Field which contains the foreign key to be looked up.</param>
    ''' <param name="suggestionFields">Fields to be retrieved. The suggestionFields(i) will be written to otherFields(reference to suggestionFields).</param>
    ''' <param name="inhibitField">Field that will inhibit the rule entirely when its value reaches a certain state.</param>
    ''' <param name="inhibitIfTrue">Determines the certain state of the inhibitField that will inhibit the rule.</param>
    ''' <param name="mode">Determines the updating mode of the business rule.</param>
    Public Sub New(watchedField As Field, otherFields As Field(), lookupField As Field, suggestionFields As Field(), inhibitField As BooleanField, inhibitIfTrue As Boolean, mode As UpdateMode)
      MyBase.New(watchedField, ExtendFields(inhibitField, otherFields))
      If otherFields.Length <> suggestionFields.Length Then Throw New ArgumentException("otherFields und suggestionFields müssen gleich viele Elemente enthalten.")
      NewInternal(lookupField, suggestionFields, inhibitField, inhibitIfTrue)
      Me.Mode = mode
    End Sub

    ''' <summary>
    ''' Creates a new instance of the ValueSuggestLookup business rule type.
    ''' </summary>
    ''' <param name="watchedField">Field which will be watched.</param>
    ''' <param name="otherField">Field to be updated.</param>
    ''' <param name="lookupField">Field which contains the foreign key to be looked up.</param>
    ''' <param name="suggestionField">Field to be retrieved and written into otherField.</param>
    ''' <param name="inhibitField">Field that will inhibit the rule entirely when its value reaches a certain state.</param>
    ''' <param name="inhibitIfTrue">Determines the certain state of the inhibitField that will inhibit the rule.</param>
    ''' <param name="mode">Determines the updating mode of the business rule.</param>
    ''' <param name="confirmationMode">Determines whether and under which circumstances the user shall be asked to confirm the field updates.</param>
    Public Sub New(watchedField As Field, otherField As Field, lookupField As Field, suggestionField As Field, inhibitField As BooleanField, inhibitIfTrue As Boolean, mode As UpdateMode, confirmationMode As UserConfirmationMode)
      MyBase.New(watchedField, ExtendFields(inhibitField, New Field() {otherField}))
      NewInternal(lookupField, New Field() {suggestionField}, inhibitField, inhibitIfTrue)
      Me.Mode = mode
      Me.ConfirmationMode = confirmationMode
    End Sub

    ''' <summary>
    ''' Creates a new instance of the ValueSuggestLookup business rule type.
    ''' </summary>
    ''' <param name="watchedField">Field which will be watched.</param>
    ''' <param name="otherFields">Fields to be updated.</param>
    ''' <param name="lookupField">Field which contains the foreign key to be looked up.</param>
    ''' <param name="suggestionFields">Fields to be retrieved. The suggestionFields(i) will be written to otherFields(reference to suggestionFields).</param>
    ''' <param name="inhibitField">Field that will inhibit the rule entirely when its value reaches a certain state.</param>
    ''' <param name="inhibitIfTrue">Determines the certain state of the inhibitField that will inhibit the rule.</param>
    ''' <param name="mode">Determines the updating mode of the business rule.</param>
    ''' <param name="confirmationMode">Determines whether and under which circumstances the user shall be asked to confirm the field updates.</param>
    Public Sub New(watchedField As Field, otherFields As Field(), lookupField As Field, suggestionFields As Field(), inhibitField As BooleanField, inhibitIfTrue As Boolean, mode As UpdateMode, confirmationMode As UserConfirmationMode)
      MyBase.New(watchedField, ExtendFields(inhibitField, otherFields))
      If otherFields.Length <> suggestionFields.Length Then Throw New ArgumentException("otherFields und suggestionFields müssen gleich viele Elemente enthalten.")
      NewInternal(lookupField, suggestionFields, inhibitField, inhibitIfTrue)
      Me.Mode = mode
      Me.ConfirmationMode = confirmationMode
    End Sub

#End Region

#Region " Felder für die Vorhaltung der Konstruktor-Parameter "

    Private myLookupField As Field
    Private mySuggestionFields As New UniqueReferenceItemsCollection(Of Field)
    ''' <summary>
    ''' In this default mode all targets are filled as soon as at least one of them is DBNull.
    ''' Otherwise all targets are left alone.
    ''' </summary>
    Private myMode As UpdateMode = UpdateMode.OnlyIfAtLeastOneTargetFieldIsNull
    Private myConfirmationMode As UserConfirmationMode = UserConfirmationMode.NoConfirmation
    Private myInhibitIfTrue As Boolean

#End Region

#Region " Properties "

    Public ReadOnly Property LookupField As Field
      Get
        Return myLookupField
      End Get
    End Property

    Public ReadOnly Property SuggestionFields As UniqueReferenceItemsCollection(Of Field)
      Get
        Return mySuggestionFields
      End Get
    End Property

    Private myInhibitField As BooleanField
    Public ReadOnly Property InhibitField As BooleanField
      Get
        Return myInhibitField
      End Get
    End Property

    Public ReadOnly Property InhibitIfTrue As Boolean
      Get
        Return myInhibitIfTrue
      End Get
    End Property


    ''' <summary>
    ''' Mode and ConfirmationMode can be changed after construction. Both are read on every Action
    ''' call.
    ''' </summary>
    Public Property Mode As UpdateMode
      Get
        Return myMode
      End Get
      Set(value As UpdateMode)
        myMode = value
      End Set
    End Property

    Public Property ConfirmationMode As UserConfirmationMode
      Get
        Return myConfirmationMode
      End Get
      Set(value As UserConfirmationMode)
        myConfirmationMode = value
      End Set
    End Property

#End Region

#Region " Hauptlogik der Aktion "
    Public Overrides Sub Action(args As ActionArgs)
      ' Boolean.Equals(Object) is false for anything but a Boolean, so a DBNull inhibit value
      ' never inhibits the rule. The rule is also skipped when the new reference is DBNull.
      If Not Convert.IsDBNull(args.NewValue) AndAlso (myInhibitField Is Nothing OrElse
                              Not myInhibitIfTrue.Equals(Me(args.Row, myInhibitField))) Then
        ' If newValue is DBNull, we skip the rule entirely
        Dim neededFieldsArray() As Field = NeededFields.ToArray
        ' Drops the trailing inhibit field so that index i again pairs a target field with
        ' mySuggestionFields(i). Example: {A, B, I} becomes {A, B}.
        If myInhibitField IsNot Nothing Then Array.Resize(neededFieldsArray, neededFieldsArray.Length - 1)

        Dim ViewFields As New List(Of ViewField)
        Dim targetFields As New List(Of Field)
        Dim view As View = myLookupField.Parent.FindView
        ' ViewFields and targetFields grow in step. Position k in both lists, and column k of the
        ' loaded row, therefore refer to the same pair.
        Dim anyTargetIsNull As Boolean = Array.Exists(neededFieldsArray, Function(f As Field) Convert.IsDBNull(Me(args.Row, f)))
        For i As Integer = 0 To neededFieldsArray.Length - 1
          If Mode = UpdateMode.Always OrElse anyTargetIsNull Then
            targetFields.Add(neededFieldsArray(i))
            ViewFields.Add(view.FindDisplayField(mySuggestionFields(i)))
          End If
        Next

        ' When no target qualifies, no query is run.
        If ViewFields.Count > 0 Then
          Dim searchCrits As New SearchCriteriaCollection(view)
          ' The lookup field is expected to identify one record, so only the first match is used.
          searchCrits.MaxRows = 1
          ' Filters the lookup field for the new value of the watched field.
          searchCrits.Add(New NumberedViewFieldSearchCriteria(view.FindFilterField(myLookupField), ComparisonType.Equals, args.NewValue))
          ' Auch unsere ArbitraryRestrictionExpressions müssen wir berücksichtigen!
          For Each Expression As ArbitraryRestrictionExpression In view.FirstViewTable.Table.ArbitraryRestrictionExpressions
            searchCrits.Add(New ArbitraryRestrictionSearchCriteria(Expression))
          Next
          Dim displayViewFields(ViewFields.Count - 1) As ViewField
          ViewFields.CopyTo(displayViewFields)

          Dim accessor As New DataAccessor(args.DBFactory, searchCrits, displayViewFields)
          ' If no record matches, the row stays unchanged.
          If accessor.LoadData(args.Transaction) > 0 Then
            ' Wir können alle Felder mit einem Lesevorgang laden, das spart doch Ressourcen!
            Dim sourceRow As DataRow = accessor.FirstRow
            Dim diffFields As New List(Of Integer)
            Dim diffFound As Boolean
            For i As Integer = 0 To targetFields.Count - 1
              Dim oldValue As Object = Me(args.Row, targetFields(i))
              ' sourceRow(i) is read by position, which relies on the column order following
              ' displayViewFields.
              If Not Field.AreValuesEqual(oldValue, sourceRow(i)) Then
                ' Not operator instead of <> handles the issue with unequal types when comparing something with dbnull
                diffFound = True
                ' The confirmation mode only decides which differing fields are listed for the
                ' user. Fields not listed are still written if the update goes ahead.
                Select Case ConfirmationMode
                  Case UserConfirmationMode.NoConfirmation
                    'Nothing needed
                  Case UserConfirmationMode.QueryIfNonNullValuesShouldChange
                    ' In this mode a change away from DBNull is applied without asking.
                    If Not Convert.IsDBNull(oldValue) Then diffFields.Add(i)
                  Case UserConfirmationMode.QueryAlways
                    diffFields.Add(i)
                End Select
              End If
            Next

            ' No difference means nothing is written. Differences that need no confirmation are
            ' written without a prompt.
            If diffFound Then
              If diffFields.Count > 0 Then
                Dim confirmationRequestString As String
                If diffFields.Count = 1 Then
                  Dim confirmIndex As Integer = diffFields(0)
                  Dim targetField As Field = targetFields(confirmIndex)

                  ' A single differing field gets a one-line question with its old and new
                  ' formatted values.
                  confirmationRequestString = String.Format("Soll das Feld {0} von '{1}' auf '{2}' geändert werden?", targetFields(confirmIndex).FriendlyName,
                                                             targetField.FormatValue(args.Transaction, Me(args.Row, targetField)),
                                                             targetField.FormatValue(args.Transaction, sourceRow(confirmIndex)))
                Else
                  ' With several differing fields, each gets its own line: name, old value, new
                  ' value.
                  Dim str As New Text.StringBuilder
                  str.Append("Sollen die Inhalte folgender Felder geändert werden?")
                  For Each confirmIndex As Integer In diffFields
                    Dim targetField As Field = targetFields(confirmIndex)
                    str.Append(String.Format("{0}{1} von '{2}' auf '{3}'", Environment.NewLine, targetFields(confirmIndex).FriendlyName,
                                             targetField.FormatValue(args.Transaction, Me(args.Row, targetField)),
                                             targetField.FormatValue(args.Transaction, sourceRow(confirmIndex))))
                  Next
                  confirmationRequestString = str.ToString()
                End If
                ' The user's answer replaces diffFound. Answering No cancels every update,
                ' including fields the user was not asked about.
                diffFound = args.Connector.QueryConfirmation(confirmationRequestString, IUserInterfaceConnector.ConfirmationStyle.YesNo)
              End If

              If diffFound Then
                ' Writes every target field, including ones whose value did not differ.
                For add As Integer = 0 To targetFields.Count - 1
                  Me(args.Row, targetFields(add)) = sourceRow(add)
                Next
              End If
            End If

          End If
        End If

      End If
    End Sub
#End Region


    Public Enum UpdateMode

      ''' <summary>
      ''' Aktualisiert die Felder nur, wenn mindestens eines von ihnen keinen Wert hält.
      ''' </summary>
      OnlyIfAtLeastOneTargetFieldIsNull = 0

      ''' <summary>
      ''' Aktualisiert die Felder immer.
      ''' </summary>
      Always = 1
    End Enum


    Public Enum UserConfirmationMode

      ''' <summary>
      ''' Bittet den Anwender nicht um eine Bestätigung.
      ''' </summary>
      NoConfirmation = 0

      ''' <summary>
      ''' Nur wenn mindestens eines der Felder vorher einen definierten Wert enthielt
      ''' wird Bestätigung eingeholt.
      ''' </summary>
      QueryIfNonNullValuesShouldChange = 1

      ''' <summary>
      ''' Bittet den Anwender immer um Bestätigung der Feldwert-Angleichung.
      ''' </summary>
      QueryAlways = 2
    End Enum

  End Class

End Namespace
