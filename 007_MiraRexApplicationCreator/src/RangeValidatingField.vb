' Adds a minimum and maximum bound, kept as untyped objects, to defaultable fields. Every read
' goes through the overridable MinObject and MaxObject properties, so a subclass that overrides
' them changes all the places where the bounds are used. The bounds feed the validation message,
' an inclusive BETWEEN CHECK expression for SQL Server, and the generated property comment text.
Option Explicit On
Option Strict On

Public MustInherit Class RangeValidatingField
  Inherits DefaultableField

  ''' <summary>
  ''' Creates a new instance of a <c>RangeValidatingField</c>.
  ''' </summary>
  ''' <param name="name">The name of the field.</param>
  ''' <param name="isNullable">Set this parameter to <c>True</c> if the field should be nullable, e.g. if the database field should be able to contain null/Nothing/DBNull values.</param>
  Protected Sub New(ByVal name As String, ByVal isNullable As Boolean)
    MyBase.New(name, isNullable)
  End Sub

#Region "Range"

  Private myMinObject As Object
  Private myMaxObject As Object

  Protected Overridable Property MinObject() As Object
    Get
      Return myMinObject
    End Get
    Set(ByVal value As Object)
      myMinObject = value
    End Set
  End Property

  Protected Overridable Property MaxObject() As Object
    Get
      Return myMaxObject
    End Get
    Set(ByVal value As Object)
      myMaxObject = value
    End Set
  End Property

  Public ReadOnly Property HasMinValue() As Boolean
    Get
      ' Presence is read through the overridable property, not the field, so a bound supplied by
      ' an override counts as set.
      Return Not MinObject Is Nothing
    End Get
  End Property

  Public ReadOnly Property HasMaxValue() As Boolean
    Get
      Return Not MaxObject Is Nothing
    End Get
  End Property

  Public ReadOnly Property UntypedMinValue() As Object
    Get
      Return MinObject
    End Get
  End Property

  Public ReadOnly Property UntypedMaxValue() As Object
    Get
      Return MaxObject
    End Get
  End Property

#Region "Checks"

  Protected ReadOnly Property RangeErrorMessage() As String
    Get
      ' Bounds are formatted with FormatValue for display, while the CHECK expression below uses
      ' FormatValueForSqlServer.
      Return String.Format("Das Feld {0} muss zwischen {1} und {2} liegen.", FriendlyName, FormatValue(MinObject), FormatValue(MaxObject))
    End Get
  End Property

  Public Overrides Sub AddSqlServerCheckExpression(ByVal conditionBuilder As ConditionBuilder, ByVal serverFieldName As String)
    MyBase.AddSqlServerCheckExpression(conditionBuilder, serverFieldName)

    If [IsNullable] Then
      ' BETWEEN includes both ends. For a nullable field [Qty] with bounds 1 and 10, this yields a
      ' condition like "[Qty] IS NULL OR [Qty] BETWEEN 1 AND 10", which is added to those from the
      ' base class.
      conditionBuilder.AddExpression(String.Format("{0} IS NULL OR {0} BETWEEN {1} AND {2}", serverFieldName, Me.FormatValueForSqlServer(MinObject), Me.FormatValueForSqlServer(MaxObject)))
    Else
      conditionBuilder.AddExpression(String.Format("{0} BETWEEN {1} AND {2}", serverFieldName, Me.FormatValueForSqlServer(MinObject), Me.FormatValueForSqlServer(MaxObject)))
    End If
  End Sub

#End Region ' Checks

#Region "Conversion to client"

  Public Overrides Function DataGateGetFieldPropertyXmlCommentText(ByVal namedObjectToUse As INamedObject) As String
    Dim result As String = MyBase.DataGateGetFieldPropertyXmlCommentText(namedObjectToUse)

    ' The range sentence is built in two parts, for example " Minimal value 1, maximal value 10."
    ' or " No minimal value, no maximal value.", and follows the default value text from the base
    ' class.
    If Me.HasMinValue Then
      result &= " Minimal value " & Me.FormatValue(Me.UntypedMinValue)
    Else
      result &= " No minimal value"
    End If
    If Me.HasMaxValue Then
      result &= ", maximal value " & Me.FormatValue(Me.UntypedMaxValue) & "."
    Else
      result &= ", no maximal value."
    End If

    Return result
  End Function

#End Region ' Conversion to client

  Public Overrides ReadOnly Property SupportsMinMaxComputations() As Boolean
    Get
      Return True
    End Get
  End Property

#End Region ' Range

End Class
