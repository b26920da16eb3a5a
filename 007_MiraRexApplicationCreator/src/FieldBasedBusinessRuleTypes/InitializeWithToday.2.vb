Imports MiraRex.Utilities.Exceptions
Imports MiraRex.ApplicationCreator.FieldTypes

Namespace FieldBasedBusinessRuleTypes

    ''' <summary>
    ''' Business Rule to initialize the date values of <see cref="DateTimeField" />.
    ''' </summary>
    ''' <remarks>
    ''' Precondition: The underlying Field is a <see cref="DateTimeField" />.
    ''' </remarks>
    <Serializable()>
    Public Class InitializeWithToday
        Inherits InitializeFieldValueBase

        ''' <summary>
        ''' Creates a new instance of this class.
        ''' </summary>
        ''' <param name="field">The Field whose values awaken this business rule.</param>
        Public Sub New(field As DateTimeField)
            MyBase.New(field)
        End Sub

        Protected Overrides Function GetInitialValue() As Object
            ' Local date with the time part 00:00, so the time of day is never taken over.
            Return DateTime.Today
        End Function

    End Class

    ''' <summary>
    ''' Business Rule to initialize the date values of <see cref="DateTimeField" />.
    ''' </summary>
    ''' <remarks>
    ''' Precondition: The underlying Field is a <see cref="DateTimeField" />.
    ''' </remarks>
    <Serializable()>
    Public Class InitializeWithNow
        Inherits InitializeFieldValueBase

        ''' <summary>
        ''' Creates a new instance of this class.
        ''' </summary>
        ''' <param name="field">The Field whose values awaken this business rule.</param>
        Public Sub New(field As DateTimeField)
            MyBase.New(field)
        End Sub

        Protected Overrides Function GetInitialValue() As Object

            ' The cast relies on the constructor accepting only a DateTimeField. TrimToUsage
            ' reduces the current time to the part the field uses.
            Return DirectCast(Me.WatchedField, DateTimeField).TrimToUsage(DateTime.Now)

        End Function

    End Class

#Region "InitializeWithCurrentYear"

    ''' <summary>
    ''' Business Rule to initialize the value of a <see cref="YearField" /> with the current year.
    ''' </summary>
    ''' <remarks>
    ''' Precondition: The underlying Field is a <see cref="YearField" />.
    ''' </remarks>
    <Serializable()>
    Public Class InitializeWithCurrentYear
        Inherits InitializeFieldValueBase

        ''' <summary>
        ''' Creates a new instance of this class.
        ''' </summary>
        ''' <param name="field">The Field whose values awaken this business rule.</param>
        Public Sub New(field As YearField)
            MyBase.New(field)
        End Sub

        Protected Overrides Function GetInitialValue() As Object
            ' Returns the year as an Integer, for example 2024, not a date.
            Return DateTime.Today.Year
        End Function

    End Class

#End Region

    ''' <summary>
    ''' Business Rule to initialize the value of a <see cref="TimeSpanTickField" /> with the current time of the day.
    ''' </summary>
    ''' <remarks>
    ''' <para>Precondition: The underlying Field is a <see cref="TimeSpanTickField" />.</para></remarks>
    <Serializable()> _
    Public Class InitializeWithCurrentTimeOfDay
        Inherits InitializeFieldValueBase

        ''' <summary>
        ''' Creates a new instance of this class.
        ''' </summary>
        ''' <param name="field">The Field whose values awaken this business rule.</param>
        Public Sub New(field As TimeSpanTickField)

            MyBase.New(field)

        End Sub

        ''' <summary>
        ''' Gets the current time of the day.
        ''' </summary>
        Protected Overrides Function GetInitialValue() As Object
            ' Ticks since local midnight, from 0 to TimeSpan.TicksPerDay - 1. Example: 08:30 is
            ' 8.5 * 36,000,000,000 = 306,000,000,000 ticks.
            Return Date.Now.TimeOfDay.Ticks
        End Function

    End Class

#Region "InitializeWithCurrentUserName"

    ''' <summary>
    ''' Business Rule to initialize the values of <see cref="SystemUserNameField" />
    ''' with the name of the current user.
    ''' </summary>
    <Serializable()>
    Public Class InitializeWithCurrentUserName
        Inherits InitializeWithFixedInitialValue

        ''' <summary>
        ''' Creates a new instance of this class. Initializes its Field with <see cref="SystemUserNameField.GetCurrentUserName" />.
        ''' </summary>
        ''' <param name="field">The Field whose values awaken this business rule.</param>
        Public Sub New(field As SystemUserNameField)

            ' The user name is read once, when the rule is built, and passed to the base as a
            ' fixed value. It is not read again for each new row.
            MyBase.New(field, SystemUserNameField.GetCurrentUserName())

        End Sub

    End Class

#End Region

End Namespace
