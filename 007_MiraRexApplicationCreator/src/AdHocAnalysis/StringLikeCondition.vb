Imports System.Data
Imports System.Text
Imports MiraRex.ApplicationCreator.AdHocAnalysis
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.Utilities.ExceptionManagement

Namespace AdHocAnalysis

  ''' <summary>
  ''' Checks if the assigned field date is like a specified text. See documentation on
  ''' <see cref="Pattern"/> for more information.
  ''' </summary>
  Partial Public Class StringLikeCondition
    Inherits FieldTypeCheckingConditionBase(Of StringField)

    ''' <summary>
    ''' Populates <see cref="Field.InputFields">InputFields</see> collection of the
    ''' parent condition element.
    ''' </summary>
    Protected Overrides Sub PopulateInputFields()
      ' For an aggregate condition on a Count group calculation, the input is an integer from 0 to
      ' Integer.MaxValue instead of a text pattern.
      If Parent.GroupCalculation = FieldInfo.GroupCalculationType.Count AndAlso IsAggregateCondition Then
        myPatternInputField = InputFields.Add(New IntegerField("Count", True, 0, Integer.MaxValue) With {.FriendlyName = "Anzahl"})
      Else
        ' Both branches assign myPatternInputField, so TextInputField returns whichever input was
        ' added here.
        myPatternInputField = InputFields.Add(New StringField("Muster", True, 1, 1000))
      End If
    End Sub

    ''' <summary>
    ''' Creates a <see cref="StringLikeCondition"/> instance.
    ''' </summary>
    Public Sub New()
      MyBase.New()
    End Sub

    ''' <summary>
    ''' Creates a <see cref="StringLikeCondition"/> instance and initializes the
    ''' <see cref="Pattern"/> property.
    ''' </summary>
    ''' <param name="pattern">Specifies the search pattern.</param>
    Public Sub New(ByVal pattern As String)
      MyBase.New()
      Me.Pattern = pattern
    End Sub

    ''' <summary>
    ''' Creates a <see cref="StringLikeCondition"/> instance and initializes the
    ''' <see cref="Pattern"/> as well as the <see cref="ConditionBase.Inverted"/> property.
    ''' </summary>
    ''' <param name="pattern">Specifies the search pattern.</param>
    ''' <param name="inverted">Specifies the value of the <see cref="ConditionBase.Inverted"/> property.</param>
    Public Sub New(ByVal pattern As String, ByVal inverted As Boolean)
      MyBase.New()
      Me.Pattern = pattern
      Me.Inverted = inverted
    End Sub

    ''' <summary>
    ''' Gets a string that describes the condition, besides its runtime parameter
    ''' definitions. This string does not begin with a punctuation mark but directly
    ''' with the explanation.
    ''' </summary>
    Public Overrides ReadOnly Property DescriptionBesidesRuntimeParameterDefinitions() As String
      Get
        If IsUsed Then
          Dim searchString As String
          ' Single quotes are doubled so the pattern can sit inside the quotes of the description;
          ' it's becomes it''s.
          searchString = myPatternInputField.Field.FormatValue(Pattern).Replace("'", "''")
          Return String.Format("{0}{1} {2}wie '{3}'", _
                               GetAggregationGroupCalculationFriendlyPrefix(), _
                               Parent.Field.FriendlyName, InvertedText, searchString)
        Else
          ' Text shown when the condition has no pattern.
          Return "(leerer Mustervergleich)"
        End If
      End Get
    End Property

    ''' <summary>
    ''' Gets the input field used to specify the search pattern.
    ''' </summary>
    Public ReadOnly Property TextInputField() As InputField
      Get
        ' Input fields are created on demand. This call ensures that myPatternInputField exists
        ' before it is returned.
        EnsureInputFields()
        Return myPatternInputField
      End Get
    End Property
    Private myPatternInputField As InputField

    ''' <summary>
    ''' Gets or sets the search pattern with the <c>Like</c> condition.
    ''' </summary>
    ''' <remarks>
    ''' <para>The pattern string is like a SQL Server LIKE pattern, except that the
    ''' wildcard characters are changed here:
    ''' <list>
    ''' <item>Asterisk(<c>*</c>): matches any string (SQL Server wildcard percent <c>%</c>),</item>
    ''' <item>Question mark(<c>?</c>): matches any single character (SQL underscore <c>_</c>).</item>
    ''' </list>
    ''' </para>
    ''' </remarks>
    Public Property Pattern() As String
      Get
        Return myPattern
      End Get
      Set(ByVal value As String)
        ' The change event fires only when the value actually differs, so assigning the same
        ' pattern again raises nothing.
        If Not Field.AreValuesEqual(value, myPattern) Then
          myPattern = value
          OnDescriptionChanged(EventArgs.Empty)
        End If
      End Set
    End Property
    Private myPattern As String

    ''' <summary>
    ''' Builds the condition for the command text.
    ''' </summary>
    ''' <param name="context">The context for the command builder.</param>
    ''' <param name="builder">The fitting condition builder, were the conditions get registered.</param>
    Public Overrides Sub BuildCommandText(ByVal context As CommandBuilderContext, _
                                          ByVal builder As ConditionBuilder)
      Dim patternNative As Object
      ' The value used is whatever the context returns for TextInputField given Pattern. The code
      ' below never reads Pattern directly.
      patternNative = context.GetRuntimeParameterValue(TextInputField, Pattern)

      ' Without a value, no expression is added at all, so this condition adds no restriction.
      If patternNative IsNot Nothing AndAlso Not Convert.IsDBNull(patternNative) Then
        Dim commandText As New StringBuilder

        ' The NOT text comes before the opening parenthesis, so inversion negates the whole LIKE
        ' test.
        commandText.Append(GetNotOperator)
        commandText.Append("("c)

        Dim fieldName As String
        fieldName = Parent.GetQualifiedName(context)
        If IsAggregateCondition Then
          ' For aggregate conditions the column is wrapped in its group calculation, so LIKE tests
          ' the aggregated value.
          fieldName = Parent.GetGroupCalculationExpression(fieldName)
        End If
        commandText.Append(fieldName)
        commandText.Append(" LIKE ")

        If patternNative Is Nothing OrElse Convert.IsDBNull(patternNative) Then
          patternNative = Nothing
        Else
          ' Wildcards are translated: * becomes % and ? becomes _, so A*B? gives A%B_. A literal %
          ' or _ in the pattern keeps its SQL wildcard meaning.
          patternNative = CType(patternNative, String).Replace("*", "%").Replace("?", "_")
        End If

        ' With literal values the translated pattern is formatted into the SQL text. Otherwise an
        ' @ name from the context is written for it.
        If context.UseLiteralValuesForParameters Then
          commandText.Append(TextInputField.Field.FormatValueForSqlServer(patternNative))
        Else
          commandText.Append("@"c)
          commandText.Append(context.GetInputFieldParameterName(TextInputField, patternNative))
        End If

        ' Closes the parenthesis opened after the NOT text.
        commandText.Append(")"c)

        builder.AddExpression(commandText.ToString)
      End If

    End Sub

    ''' <summary>
    ''' Returns <c>true</c> if <see cref="Pattern"/> is specified as a value.
    ''' </summary>
    Public Overrides ReadOnly Property IsUsedBesidesRuntimeParameterDefinitions() As Boolean
      Get
        ' Only Nothing counts as unused; an empty string counts as a set pattern.
        Return Pattern IsNot Nothing
      End Get
    End Property

    ''' <summary>
    ''' Gets or sets the search pattern specified in the condition.
    ''' </summary>
    ''' <param name="inputField"></param>
    ''' <value>A Natively-typed value that represents the condition's pattern.</value>
    Protected Overrides Property NativeValue(ByVal inputField As InputField) As Object
      Get
        Return Pattern
      End Get
      Set(ByVal value As Object)
        ' Goes through the Pattern setter, so a changed value raises the description change event.
        Pattern = CType(value, String)
      End Set
    End Property

  End Class

End Namespace
