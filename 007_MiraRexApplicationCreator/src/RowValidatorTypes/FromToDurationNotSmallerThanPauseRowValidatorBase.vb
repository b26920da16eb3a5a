' Generic base for rules saying that the span between a from field and a to field must be at least
' as long as the summed pause fields of the same row. Subclasses supply only two things: how a
' from/to pair becomes a TimeSpan, and the matching SQL tick expression. The base handles nulls,
' sums the pauses, writes the German message and builds the SQL condition from those two hooks.
Imports MiraRex.ApplicationCreator.FieldTypes

Namespace RowValidatorTypes
	Public MustInherit Class FromToDurationNotSmallerThanPauseRowValidatorBase(Of TFromToField As {RangeValidatingField}, TFromToValue)
		Inherits RowValidatorBase

		''' <summary>
		''' All fields must be non-null and belong to one table; an empty pause list is treated as
		''' missing.
		''' </summary>
		Protected Sub New(ByVal fromField As TFromToField, ByVal toField As TFromToField, ByVal action As RowValidatorAction, ByVal ParamArray pauseFields As TimeSpanTickField())
			MyBase.New(action)
			If fromField Is Nothing Then
				Throw New ArgumentNullException("fromField")
			End If
			If toField Is Nothing Then
				Throw New ArgumentNullException("toField")
			End If
			If pauseFields Is Nothing OrElse pauseFields.Length = 0 Then
				Throw New ArgumentNullException("pauseFields")
			End If
			If fromField.Parent IsNot toField.Parent Then
				Throw New ArgumentException("fromField and toField must belong to the same table.")
			End If
			For Each eachField As TimeSpanTickField In pauseFields
				If eachField Is Nothing Then
					Throw New ArgumentException("pauseFields may not contain Nothing.")
				ElseIf eachField.Parent IsNot fromField.Parent Then
					Throw New ArgumentException("All pauseFields must belong to the same table as fromField.")
				End If
			Next

			myFromField = fromField
			myToField = toField
			myPauseFields = pauseFields
		End Sub

		Private myFromField As TFromToField
		Public ReadOnly Property FromField() As TFromToField
			Get
				Return myFromField
			End Get
		End Property

		Private myToField As TFromToField
		Public ReadOnly Property ToField() As TFromToField
			Get
				Return myToField
			End Get
		End Property

		Private myPauseFields As TimeSpanTickField()
		''' <summary>
		''' A copy is returned so callers cannot change the validator's own array.
		''' </summary>
		Public Function GetPauseFields() As TimeSpanTickField()
			'wegen den Arrays, die nicht wirklich konstant sind...
			Return CType(myPauseFields.Clone(), TimeSpanTickField())
		End Function

		Public Overrides Sub CheckRow(ByVal args As CheckRowArgs)
			Dim fromValue As Object = Me(args, myFromField)
			Dim toValue As Object = Me(args, myToField)

			' A missing from or to value skips the check; missing pause values count as zero.
			If Not Convert.IsDBNull(fromValue) AndAlso Not Convert.IsDBNull(toValue) Then
				Dim durationPause As New TimeSpan(0)

				For Each eachPauseTimeField As TimeSpanTickField In myPauseFields
					Dim pauseTimeValue As Object = Me(args, eachPauseTimeField)
					If Not Convert.IsDBNull(pauseTimeValue) Then
						' Pause values are tick counts, so pauses of 30 and 15 minutes add up to a
						' 45-minute TimeSpan.
						durationPause += New TimeSpan(CLng(pauseTimeValue))
					End If
				Next

				' The check fails only when the pauses are strictly longer than the range. 45
				' minutes of pause against a 4-hour range passes; 45 minutes against 30 minutes
				' fails.
				If durationPause > Me.GetFromToDuration(CType(fromValue, TFromToValue), CType(toValue, TFromToValue)) Then
					Dim actionText As String = String.Empty
					Select Case Me.Action
						Case RowValidatorAction.Warn
							actionText = "sollte"
						Case RowValidatorAction.Abort
							actionText = "kann"
					End Select

					args.ErrorMessage = String.Format("Der Zeitbereich zwischen {0} und {1} {2} nicht kleiner sein als die ", myFromField.FriendlyName, myToField.FriendlyName, actionText)

					' A single pause field is named directly; several are listed, comma-separated,
					' as a sum.
					If myPauseFields.Length = 1 Then
						args.ErrorMessage &= String.Format("im Feld {0} angegebene Zeit.", myPauseFields(0).FriendlyName)
					Else
						Dim sb As New Text.StringBuilder()
						For Each eachPauseField As TimeSpanTickField In myPauseFields
							If sb.Length = 0 Then
								sb.Append("Summe der in den Feldern ")
							Else
								sb.Append(", ")
							End If
							sb.Append(eachPauseField.FriendlyName)
						Next
						sb.Append(" angegebenen Zeiten.")
						args.ErrorMessage &= sb.ToString()
					End If
				End If
			End If
		End Sub

		Public Overrides Sub AddSqlServerCheckExpression(ByVal conditionBuilder As ConditionBuilder)
			MyBase.AddSqlServerCheckExpression(conditionBuilder)
			' The alternatives are joined with OR, so a null from or to field satisfies the
			' constraint, just as a null skips CheckRow.
			Dim subBuilder As New ConditionBuilder(ConditionBuilder.ConnectingOperator.ConnectWithOr)

			If Me.FromField.IsNullable Then
				subBuilder.AddExpression(FromField.Name & " IS NULL")
			End If
			If Me.ToField.IsNullable Then
				subBuilder.AddExpression(ToField.Name & " IS NULL")
			End If

			Dim s As New Text.StringBuilder()
			For Each eachPauseTimeField As TimeSpanTickField In myPauseFields
				' The first pass writes the range and ">=", and later passes add " + ". Nullable
				' pauses are wrapped in COALESCE so they act as zero, e.g. "To - From >=
				' CONVERT(BIGINT, COALESCE(P1, 0)) + P2".
				If s.Length = 0 Then
					s.Append(GetSqlServerFromToRangeInTicksExpression())
					s.Append(" >= ")
				Else
					s.Append(" + ")
				End If

				If eachPauseTimeField.IsNullable Then
					s.Append(String.Format("CONVERT(BIGINT, COALESCE({0}, 0))", eachPauseTimeField.Name))
				Else
					s.Append(eachPauseTimeField.Name)
				End If
			Next

			subBuilder.AddExpression(s.ToString())
			conditionBuilder.AddExpression(subBuilder.ToString())

		End Sub

		''' <summary>
		''' Must return the span between the two values; CheckRow compares this span with the summed
		''' pauses.
		''' </summary>
		Protected MustOverride Function GetFromToDuration(ByVal fromValue As TFromToValue, ByVal toValue As TFromToValue) As TimeSpan
		''' <summary>
		''' Must return a SQL expression giving the range in ticks, which is placed to the left of
		''' "&gt;=".
		''' </summary>
		Protected MustOverride Function GetSqlServerFromToRangeInTicksExpression() As String

	End Class
End Namespace
