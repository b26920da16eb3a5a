' Models a pattern-match condition on a string column for ad hoc queries. The pattern is kept in
' Pattern and is edited through one string input field created in PopulateInputFields.
' BuildCommandText turns it into a SQL LIKE expression. The value used at query time comes from
' the command context for that input field, with Pattern as the fallback. Before the value is
' written out, the user wildcards * and ? are translated to % and _.
Option Strict On
Option Explicit On

Imports System.ComponentModel

Namespace AdHocAnalysis
  ''' -----------------------------------------------------------------------------
  ''' Project	 : ApplicationCreator
  ''' Class	 : AdHocAnalysis.StringLikeCondition
  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' Simple condition based on string field. Adopted to what the field can store
  ''' in the underlying database.
  ''' </summary>
  ''' <remarks>
  ''' </remarks>
  '''
  Public Class StringLikeCondition
    Inherits FieldTypeCheckingConditionBase(Of FieldTypes.StringField)

    Protected Overrides Sub PopulateInputFields()
      MyBase.PopulateInputFields()
      ' The pattern input is non-nullable and accepts 1 to 1000 characters. The reference is
      ' cached so that TextInputField and BuildCommandText can look up its runtime value later.
      myPatternInputField = InputFields.Add(New FieldTypes.StringField("Muster", False, 1, 1000))
    End Sub

    Public Sub New()
    End Sub

    Public Sub New(ByVal pattern As String)
      MyClass.Pattern = pattern
    End Sub

    Public Sub New(ByVal pattern As String, ByVal inverted As Boolean)
      MyClass.Pattern = pattern
      MyBase.Inverted = inverted
    End Sub

    Public Overrides ReadOnly Property DescriptionBesidesRuntimeParameterDefinitions() As String
      Get
        If IsUsed Then
          ' Single quotes in the formatted pattern are doubled so that the text reads as a quoted
          ' literal, e.g. O'Neil is shown as 'O''Neil'.
          Return String.Format("{0} {1}wie '{2}'", Parent.Field.FriendlyName, InvertedText, Parent.Field.FormatValue(Pattern).Replace("'", "''"))
        Else
          Return "(leerer Mustervergleich)"
        End If
      End Get
    End Property

    Public ReadOnly Property TextInputField() As InputField
      Get
        EnsureInputFields()
        Return myPatternInputField
      End Get
    End Property
    Private myPatternInputField As InputField

    Public Property Pattern() As String
      Get
        Return myPattern
      End Get
      Set(ByVal value As String)
        ' Equality goes through the field's own comparison, so assigning an equal value raises no
        ' DescriptionChanged notification.
        If Not Field.AreValuesEqual(value, myPattern) Then
          myPattern = value
          OnDescriptionChanged(EventArgs.Empty)
        End If
      End Set
    End Property
    Private myPattern As String

    Public Overrides Sub BuildCommandText(ByVal context As CommandBuilderContext, ByVal builder As ConditionBuilder)
      Dim inputFieldValue As Object
      inputFieldValue = context.GetRuntimeParameterValue(TextInputField, Pattern)
      ' A null or DBNull value adds no expression at all, so the condition then filters nothing.
      If inputFieldValue IsNot Nothing AndAlso Not Convert.IsDBNull(inputFieldValue) Then
        Dim b As New System.Text.StringBuilder
        b.Append(GetNotOperator())
        b.Append("("c)
        b.Append(Parent.GetQualifiedName(context))
        b.Append(" LIKE ")
        ' For example, M*er? becomes M%er_ before it is emitted as a literal or bound as a
        ' parameter.
        inputFieldValue = DirectCast(inputFieldValue, String).Replace("*"c, "%"c).Replace("?"c, "_"c)
        If context.UseLiteralValuesForParameters Then
          b.Append(TextInputField.Field.FormatValueForSqlServer(inputFieldValue))
        Else
          b.Append("@"c)
          b.Append(context.GetInputFieldParameterName(TextInputField, inputFieldValue))
        End If
        b.Append(")"c)

        builder.AddExpression(b.ToString)
      End If
    End Sub

    Public Overrides ReadOnly Property IsUsedBesidesRuntimeParameterDefinitions() As Boolean
      Get
        Return (Pattern IsNot Nothing)
      End Get
    End Property

    ''' <exclude />
    Protected Overrides Property NativeValue(ByVal inputField As InputField) As Object
      Get
        Return Pattern
      End Get
      Set(ByVal value As Object)
        Pattern = CStr(value)
      End Set
    End Property

  End Class
End Namespace
