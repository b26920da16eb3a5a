Namespace AdHocAnalysis
	''' <summary>
	''' Fluent helpers that each create one condition, add it to the given collection and return
	''' that same instance so the caller can keep configuring it. The null check runs before
	''' anything is created, so a failed call never adds a condition.
	''' </summary>
	Public Module ExtensionMethods

#Region "Add Condition Helpers"

#Region "ItemEqualsToCondition"

		''' <summary>
		''' Add a new condition to the conditions collection: "input field is null".
		''' </summary>
		''' <param name="conditions">The collection receiving the new condition.</param>
		''' <returns>The new condition is returend so that users can do fluent calls.</returns>
		''' <remarks></remarks>
		<System.Runtime.CompilerServices.Extension()> _
		Public Function IsNull(ByVal conditions As ConditionBaseCollection) As EqualsCondition

			If (conditions Is Nothing) Then Throw New ArgumentNullException("conditions")

			' Nothing as the comparison value expresses the null test; there is no separate null
			' condition type.
			Dim condition As New EqualsCondition(Nothing)
			conditions.Add(condition)
			Return condition
		End Function

		''' <summary>
		''' Add a new condition to the conditions collection: "input field is not null".
		''' </summary>
		''' <param name="conditions">The collection receiving the new condition.</param>
		''' <returns>The new condition is returend so that users can do fluent calls.</returns>
		''' <remarks></remarks>
		<System.Runtime.CompilerServices.Extension()> _
		Public Function IsNotNull(ByVal conditions As ConditionBaseCollection) As EqualsCondition

			If (conditions Is Nothing) Then Throw New ArgumentNullException("conditions")

			' The same Nothing comparison as IsNull, with the second argument True inverting it.
			Dim condition As New EqualsCondition(Nothing, True)
			conditions.Add(condition)
			Return condition
		End Function

		''' <summary>
		''' Add a new condition to the conditions collection: "input field equals value".
		''' <paramref name="value">The value to compare against.</paramref>
		''' </summary>
		''' <param name="conditions">The collection receiving the new condition.</param>
		''' <param name="value">The value compared against.</param>
		''' <returns>The new condition is returend so that users can do fluent calls.</returns>
		''' <remarks></remarks>
		<System.Runtime.CompilerServices.Extension()> _
		Public Function IsEqual(ByVal conditions As ConditionBaseCollection, ByVal value As Object) As EqualsCondition

			If (conditions Is Nothing) Then Throw New ArgumentNullException("conditions")

			' The value is stored as given; no conversion to the field's type happens here.
			Dim condition As New EqualsCondition(value)
			conditions.Add(condition)
			Return condition
		End Function

		''' <summary>
		''' Add a new condition to the conditions collection: "input field does not equal value".
		''' <paramref name="value">The value to compare against.</paramref>
		''' </summary>
		''' <param name="conditions">The collection receiving the new condition.</param>
		''' <param name="value">The value compared against.</param>
		''' <returns>The new condition is returend so that users can do fluent calls.</returns>
		''' <remarks></remarks>
		<System.Runtime.CompilerServices.Extension()> _
		Public Function IsNotEqual(ByVal conditions As ConditionBaseCollection, ByVal value As Object) As EqualsCondition

			If (conditions Is Nothing) Then Throw New ArgumentNullException("conditions")

			' True inverts the equality test; the value itself is stored unchanged.
			Dim condition As New EqualsCondition(value, True)
			conditions.Add(condition)
			Return condition
		End Function

#End Region

#Region "ItemRangeCondition"

		''' <summary>
		''' Add a new condition to the conditions collection: "input field is in range".
		''' </summary>
		''' <param name="conditions">The collection receiving the new condition.</param>
		''' <param name="fromValue">The lower bound of the range.</param>
		''' <param name="toValue">The upper bound of the range.</param>
		''' <returns>The new condition is returend so that users can do fluent calls.</returns>
		''' <remarks></remarks>
		<System.Runtime.CompilerServices.Extension()> _
		Public Function IsInRange(ByVal conditions As ConditionBaseCollection _
			, ByVal fromValue As Object, ByVal toValue As Object) As RangeCondition

			If (conditions Is Nothing) Then Throw New ArgumentNullException("conditions")

			' Either bound may be Nothing, and the one-sided helpers below rely on that to leave a
			' side open.
			Dim condition As New RangeCondition(fromValue, toValue)
			conditions.Add(condition)
			Return condition
		End Function

		''' <summary>
		''' Add a new condition to the conditions collection: "input field is not in range".
		''' </summary>
		''' <param name="conditions">The collection receiving the new condition.</param>
		''' <param name="fromValue">The lower bound of the range.</param>
		''' <param name="toValue">The upper bound of the range.</param>
		''' <returns>The new condition is returend so that users can do fluent calls.</returns>
		''' <remarks></remarks>
		<System.Runtime.CompilerServices.Extension()> _
		Public Function IsNotInRange(ByVal conditions As ConditionBaseCollection _
			, ByVal fromValue As Object, ByVal toValue As Object) As RangeCondition

			If (conditions Is Nothing) Then Throw New ArgumentNullException("conditions")

			' The True argument negates the whole range, giving "outside the range" rather than a
			' second pair of bounds.
			Dim condition As New RangeCondition(fromValue, toValue, True)
			conditions.Add(condition)
			Return condition
		End Function

		''' <summary>
		''' Add a new condition to the conditions collection: "input field is smaller than value".
		''' <paramref name="value">The value to compare against.</paramref>
		''' </summary>
		''' <param name="conditions">The collection receiving the new condition.</param>
		''' <param name="value">The value compared against.</param>
		''' <returns>The new condition is returend so that users can do fluent calls.</returns>
		''' <remarks></remarks>
		<System.Runtime.CompilerServices.Extension()> _
		Public Function IsSmallerThan(ByVal conditions As ConditionBaseCollection _
			, ByVal value As Object) As RangeCondition

			If (conditions Is Nothing) Then Throw New ArgumentNullException("conditions")

			' Negates the same range that IsGreaterThanOrEqual builds, (value, Nothing), so these
			' two helpers always split the values between them.
			Dim condition As New RangeCondition(value, Nothing, True)
			conditions.Add(condition)
			Return condition
		End Function

		''' <summary>
		''' Add a new condition to the conditions collection: "input field is smaller than or equal".
		''' <paramref name="value">The value to compare against.</paramref>
		''' </summary>
		''' <param name="conditions">The collection receiving the new condition.</param>
		''' <param name="value">The value compared against.</param>
		''' <returns>The new condition is returend so that users can do fluent calls.</returns>
		''' <remarks></remarks>
		<System.Runtime.CompilerServices.Extension()> _
		Public Function IsSmallerThanOrEqual(ByVal conditions As ConditionBaseCollection _
			, ByVal value As Object) As RangeCondition

			If (conditions Is Nothing) Then Throw New ArgumentNullException("conditions")

			' Only an upper bound and no negation. This is the range that IsGreaterThan negates.
			Dim condition As New RangeCondition(Nothing, value)
			conditions.Add(condition)
			Return condition
		End Function

		''' <summary>
		''' Add a new condition to the conditions collection: "input field is greater than".
		''' <paramref name="value">The value to compare against.</paramref>
		''' </summary>
		''' <param name="conditions">The collection receiving the new condition.</param>
		''' <param name="value">The value compared against.</param>
		''' <returns>The new condition is returend so that users can do fluent calls.</returns>
		''' <remarks></remarks>
		<System.Runtime.CompilerServices.Extension()> _
		Public Function IsGreaterThan(ByVal conditions As ConditionBaseCollection _
			, ByVal value As Object) As RangeCondition

			If (conditions Is Nothing) Then Throw New ArgumentNullException("conditions")

			' Negates the same range that IsSmallerThanOrEqual builds, (Nothing, value), so these
			' two helpers always split the values between them.
			Dim condition As New RangeCondition(Nothing, value, True)
			conditions.Add(condition)
			Return condition
		End Function

		''' <summary>
		''' Add a new condition to the conditions collection: "input field is greater than or equal".
		''' <paramref name="value">The value to compare against.</paramref>
		''' </summary>
		''' <param name="conditions">The collection receiving the new condition.</param>
		''' <param name="value">The value compared against.</param>
		''' <returns>The new condition is returend so that users can do fluent calls.</returns>
		''' <remarks></remarks>
		<System.Runtime.CompilerServices.Extension()> _
		Public Function IsGreaterThanOrEqual(ByVal conditions As ConditionBaseCollection _
			, ByVal value As Object) As RangeCondition

			If (conditions Is Nothing) Then Throw New ArgumentNullException("conditions")

			' Only a lower bound and no negation. This is the range that IsSmallerThan negates.
			Dim condition As New RangeCondition(value, Nothing)
			conditions.Add(condition)
			Return condition
		End Function

#End Region

#Region "StringLikeCondition"

		''' <summary>
		''' Add a new condition to the conditions collection: "string input field is like pattern".
		''' </summary>
		''' <param name="conditions">The collection receiving the new condition.</param>
		''' <param name="pattern">The search pattern.</param>
		''' <returns>The new condition is returend so that users can do fluent calls.</returns>
		''' <remarks></remarks>
		<System.Runtime.CompilerServices.Extension()> _
		Public Function IsLike(ByVal conditions As ConditionBaseCollection _
			, ByVal pattern As String) As StringLikeCondition

			If (conditions Is Nothing) Then Throw New ArgumentNullException("conditions")

			' The pattern is passed through as given; no escaping or checking happens here.
			Dim condition As New StringLikeCondition(pattern)
			conditions.Add(condition)
			Return condition
		End Function

		''' <summary>
		''' Add a new condition to the conditions collection: "string input field is not like pattern".
		''' </summary>
		''' <param name="conditions">The collection receiving the new condition.</param>
		''' <param name="pattern">The search pattern.</param>
		''' <returns>The new condition is returend so that users can do fluent calls.</returns>
		''' <remarks></remarks>
		<System.Runtime.CompilerServices.Extension()> _
		Public Function IsNotLike(ByVal conditions As ConditionBaseCollection _
			, ByVal pattern As String) As StringLikeCondition

			If (conditions Is Nothing) Then Throw New ArgumentNullException("conditions")

			' True inverts the pattern match, as in the other Not helpers.
			Dim condition As New StringLikeCondition(pattern, True)
			conditions.Add(condition)
			Return condition
		End Function

#End Region

#Region "FindViewSupplementCondition"

		''' <summary>
		''' Add a new condition to the conditions collection: "input field matches in find view".
		''' <paramref name="value">The value to compare against.</paramref>
		''' </summary>
		''' <param name="conditions">The collection receiving the new condition.</param>
		''' <param name="value">The value compared against.</param>
		''' <returns>The new condition is returend so that users can do fluent calls.</returns>
		''' <remarks></remarks>
		<System.Runtime.CompilerServices.Extension()> _
		Public Function IsFindViewMatch(ByVal conditions As ConditionBaseCollection, ByVal value As Object) As FindViewSupplementCondition

			If (conditions Is Nothing) Then Throw New ArgumentNullException("conditions")

			' The value is handed to the condition unchanged.
			Dim condition As New FindViewSupplementCondition(value)
			conditions.Add(condition)
			Return condition
		End Function

		''' <summary>
		''' Add a new condition to the conditions collection: "input field does not match in find view".
		''' </summary>
		''' <param name="conditions">The collection receiving the new condition.</param>
		''' <param name="value">The value compared against.</param>
		''' <returns>The new condition is returend so that users can do fluent calls.</returns>
		''' <remarks></remarks>
		<System.Runtime.CompilerServices.Extension()> _
		Public Function IsNotFindViewMatch(ByVal conditions As ConditionBaseCollection, ByVal value As Object) As FindViewSupplementCondition

			If (conditions Is Nothing) Then Throw New ArgumentNullException("conditions")

			' True inverts the find view match, as in the other Not helpers.
			Dim condition As New FindViewSupplementCondition(value, True)
			conditions.Add(condition)
			Return condition
		End Function

#End Region

#End Region

	End Module
End Namespace
