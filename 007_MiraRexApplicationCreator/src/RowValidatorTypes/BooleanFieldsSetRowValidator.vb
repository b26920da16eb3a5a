' Checks a row against a rule on how many of a set of boolean fields are true: exactly one, at
' least one, at most one, all or none, none, or all. CheckRow counts the true fields, writes a
' German error or warning that lists every field, and sets the focus field.
' AddSqlServerCheckExpression expresses the same rule as a SQL condition, comparing each field
' with 1 or 0. Both read the same field array, which SetFields fills from either constructor.
Imports MiraRex.ApplicationCreator.FieldTypes

Namespace RowValidatorTypes

	Partial Public Class BooleanFieldsSetRowValidator
		Inherits RowValidatorBase

		Public ReadOnly Property Check() As BooleanFieldsSetRowValidator.CheckType
			Get
				Return Me._Check
			End Get
		End Property
		Private ReadOnly _Check As CheckType

		''' <summary>
		''' Written only through SetFields, so it is never empty and holds no Nothing element. Its
		''' order sets the order of names in the message and the default focus field.
		''' </summary>
		Private myFields() As BooleanField
		''' <summary>
		''' An empty array is rejected with ArgumentNullException, the same as Nothing.
		''' </summary>
		Private Sub SetFields(ByVal fields() As BooleanField)
			If fields Is Nothing OrElse fields.Length = 0 Then
				Throw New ArgumentNullException("fields")
			ElseIf Array.IndexOf(fields, Nothing) >= 0 Then
				Throw New ArgumentException("fields darf keine Nothing-Elemente enthalen.")
			End If
			Me.myFields = fields
		End Sub

		Public Sub New(ByVal action As RowValidatorAction, ByVal firstField As BooleanField, ByVal secondField As BooleanField, ByVal check As CheckType)
			MyBase.New(action)
			Me.SetFields(New BooleanField() {firstField, secondField})
			Me._Check = check
		End Sub

		Public Sub New(ByVal action As RowValidatorAction, ByVal fields() As BooleanField, ByVal check As CheckType)
			MyBase.New(action)
			SetFields(fields)
			Me._Check = check
		End Sub

		''' <summary>
		''' Counts the fields whose value converts to True; FocusField ends on the last true field.
		''' With three fields, two of them true, ExactlyOneSet fails (2 ≠ 1) and AllSetOrAllNotSet
		''' fails (2 is neither 0 nor 3).
		''' </summary>
		Public Overrides Sub CheckRow(ByVal args As CheckRowArgs)
			Dim numberOfSetFields As Integer
			Dim errorBuilder As System.Text.StringBuilder = Nothing
			numberOfSetFields = 0
			For Each f As Field In Me.myFields
				If CBool(Me(args, f)) Then
					numberOfSetFields += 1
					args.FocusField = f
				End If
			Next
			Select Case Me.Check
				Case CheckType.ExactlyOneSet
					If Not numberOfSetFields = 1 Then
						'--- Keine oder mehr als ein Element aktiviert.
						Select Case Me.Action
							Case RowValidatorAction.Abort
								errorBuilder = New System.Text.StringBuilder("Von den folgenden Feldern muss genau eines aktiviert sein: ")
							Case RowValidatorAction.Warn
								errorBuilder = New System.Text.StringBuilder("Von den folgenden Feldern sollte genau eines aktiviert sein: ")
						End Select
					End If

				Case CheckType.OneOrMoreSet
					If numberOfSetFields = 0 Then
						'--- Kein Element aktiviert.
						Select Case Me.Action
							Case RowValidatorAction.Abort
								errorBuilder = New System.Text.StringBuilder("Von den folgenden Feldern muss mindestens eines aktiviert sein: ")
							Case RowValidatorAction.Warn
								errorBuilder = New System.Text.StringBuilder("Von den folgenden Feldern sollte mindestens eines aktiviert sein: ")
						End Select
					End If

				Case CheckType.ZeroOrOneSet
					If numberOfSetFields > 1 Then
						'--- Mehr als ein Element aktiviert.
						Select Case Me.Action
							Case RowValidatorAction.Abort
								errorBuilder = New System.Text.StringBuilder("Von den folgenden Feldern darf höchstens eines aktiviert sein: ")
							Case RowValidatorAction.Warn
								errorBuilder = New System.Text.StringBuilder("Von den folgenden Feldern sollte höchstens eines aktiviert sein: ")
						End Select
					End If

				Case CheckType.AllSetOrAllNotSet
					If Not (numberOfSetFields = 0 Or numberOfSetFields = Me.myFields.Length) Then
						'--- Nur ein paar Felder aktiviert.
						Select Case Me.Action
							Case RowValidatorAction.Abort
								errorBuilder = New System.Text.StringBuilder("Die folgenden Felder müssen entweder alle aktiviert oder alle nicht aktiviert sein: ")
							Case RowValidatorAction.Warn
								errorBuilder = New System.Text.StringBuilder("Die folgenden Felder sollten entweder alle aktiviert oder alle nicht aktiviert sein: ")
						End Select
					End If

				Case CheckType.NoneSet
					If numberOfSetFields <> 0 Then
						'--- Irgend ein Feld aktiviert.
						Select Case Me.Action
							Case RowValidatorAction.Abort
								errorBuilder = New System.Text.StringBuilder("Die folgenden Felder dürfen nicht aktiviert sein: ")
							Case RowValidatorAction.Warn
								errorBuilder = New System.Text.StringBuilder("Die folgenden Felder sollten nicht aktiviert sein: ")
						End Select
					End If

				Case CheckType.AllSet
					If numberOfSetFields <> Me.myFields.Length Then
						'--- Irgend ein Feld nicht aktiviert.
						Select Case Me.Action
							Case RowValidatorAction.Abort
								errorBuilder = New System.Text.StringBuilder("Die folgenden Felder müssen aktiviert sein: ")
							Case RowValidatorAction.Warn
								errorBuilder = New System.Text.StringBuilder("Die folgenden Felder sollten aktiviert sein: ")
						End Select
					End If
			End Select

			' The message lists the friendly names of all fields, not only the ones that break the
			' rule. The flag turns True after the first name, so each later name is preceded by ",
			' ".
			If errorBuilder IsNot Nothing Then
				Dim isFirst As Boolean = False
				For Each f As Field In Me.myFields
					If isFirst Then
						errorBuilder.Append(", ")
					Else
						isFirst = True
					End If
					errorBuilder.Append(f.FriendlyName)
				Next
				args.ErrorMessage = errorBuilder.ToString
				' When no field was true, for example a failed OneOrMoreSet, the focus falls back
				' to the first field.
				If args.FocusField Is Nothing Then
					args.FocusField = Me.myFields(0)
				End If
			End If
		End Sub

		''' <summary>
		''' Adds one OR'ed group of "name = 1" terms, true when at least one field is set.
		''' </summary>
		Private Sub AddOneOrMoreSet(ByVal cb As ConditionBuilder)
			'--- Irgend ein Feld aktiviert.
			Dim cond As New ConditionBuilder(ConditionBuilder.ConnectingOperator.ConnectWithOr)
			For Each e As Field In Me.myFields
				cond.AddExpression(String.Concat(e.Name, " = 1"))
			Next
			cb.AddExpression(cond.ToString)
		End Sub

		Private Sub AddNoneSet(ByVal cb As ConditionBuilder)
			'--- Kein Feld aktiviert.
			Dim cond As New ConditionBuilder(ConditionBuilder.ConnectingOperator.ConnectWithAnd)
			For Each e As Field In Me.myFields
				cond.AddExpression(String.Concat(e.Name, " = 0"))
			Next
			cb.AddExpression(cond.ToString)
		End Sub

		Private Sub AddAllSet(ByVal cb As ConditionBuilder)
			'--- Alle Felder aktiviert.
			Dim cond As New ConditionBuilder(ConditionBuilder.ConnectingOperator.ConnectWithAnd)
			For Each e As Field In Me.myFields
				cond.AddExpression(String.Concat(e.Name, " = 1"))
			Next
			cb.AddExpression(cond.ToString)
		End Sub

		''' <summary>
		''' For n fields this adds n inner terms, each with one field = 1 and all others = 0, OR'ed
		''' together; for A and B that is (A = 1, B = 0) or (A = 0, B = 1). The number of
		''' expressions grows with n squared.
		''' </summary>
		Private Sub AddExactlyOneSet(ByVal cb As ConditionBuilder)
			'--- Es ist nur ein Feld aktiviert.
			'--- Formulierung für ein aktiviertes Feld in der Liste der Felder:
			'--- Das Feld ist gleich 1 und alle anderen Felder sind 0.
			Dim cond As New ConditionBuilder(ConditionBuilder.ConnectingOperator.ConnectWithOr)
			For Each e As Field In Me.myFields
				Dim innerCond As New ConditionBuilder
				For Each f As Field In Me.myFields
					If e Is f Then
						'--- Der aktivierte Wert.
						innerCond.AddExpression(String.Concat(f.Name, " = 1"))
					Else
						'--- Alle anderen Werte.
						innerCond.AddExpression(String.Concat(f.Name, " = 0"))
					End If
				Next
				cond.AddExpression(innerCond.ToString)
			Next
			cb.AddExpression(cond.ToString)
		End Sub

		''' <summary>
		''' The base expression is added first. ZeroOrOneSet is written as none set OR exactly one
		''' set, and AllSetOrAllNotSet as none set OR all set, each in its own OR group.
		''' </summary>
		Public Overrides Sub AddSqlServerCheckExpression(ByVal conditionBuilder As ConditionBuilder)
			MyBase.AddSqlServerCheckExpression(conditionBuilder)

			Select Case Me.Check
				Case CheckType.ExactlyOneSet
					Me.AddExactlyOneSet(conditionBuilder)

				Case CheckType.OneOrMoreSet
					Me.AddOneOrMoreSet(conditionBuilder)

				Case CheckType.ZeroOrOneSet
					Dim cond0 As New ConditionBuilder(ConditionBuilder.ConnectingOperator.ConnectWithOr)
					Me.AddNoneSet(cond0)
					Me.AddExactlyOneSet(cond0)
					conditionBuilder.AddExpression(cond0.ToString)

				Case CheckType.AllSetOrAllNotSet
					Dim cond As New ConditionBuilder(ConditionBuilder.ConnectingOperator.ConnectWithOr)
					Me.AddNoneSet(cond)
					Me.AddAllSet(cond)
					conditionBuilder.AddExpression(cond.ToString)

				Case CheckType.NoneSet
					Me.AddNoneSet(conditionBuilder)

				Case CheckType.AllSet
					Me.AddAllSet(conditionBuilder)
			End Select
		End Sub

	End Class

End Namespace
