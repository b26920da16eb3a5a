' Parses row restriction text into an IRowRestrictionExpression and then stands in for that
' expression, passing SQL generation and documentation on to the parsed result. Construction sets
' up three token finders and reads the first token. Parsing then runs at once, or is put off until
' Check is first called. The grammar itself is spread over the registered builders, which call
' back into the public Found and Expected methods to consume identifiers, quoted strings, symbols,
' tables and fields. Errors reported by the base parser become exceptions, so a failed parse stops
' at the first error.
Imports MiraRex.ApplicationCreator.RowRestrictionBuilders
Imports MiraRex.Utilities.Compiler

Imports System.Globalization

Public Class RowRestrictionBuilder
  Inherits Parser
  Implements IRowRestrictionExpression

#Region "RegisterStandardBuilders()"

  ''' <summary>
  ''' Fills the two shared builder lists once; the Count checks make the call made by every
  ''' constructed parser harmless after the first. Order matters because ExpressionFound and
  ''' TableDependentExpressionFound take the first builder that accepts the input. The
  ''' table-dependent list omits CurrentUserIsInRoleExpressionBuilder and
  ''' ExistsRowRestrictionBuilder.
  ''' </summary>
  Public Shared Sub RegisterStandardBuilders()
    If Builders.Count = 0 Then
      With Builders
        .Add(New AndExpressionBuilder())
        .Add(New OrExpressionBuilder())
        .Add(New NotExpressionBuilder())
        .Add(New IsNullExpressionBuilder())
        .Add(New BooleanFieldHasValueExpressionBuilder())
        .Add(New ContainsSystemUserExpressionBuilder())
        .Add(New EnumerationFieldHasValueExpressionBuilder())
        .Add(New StringFieldHasValueExpressionBuilder())
        .Add(New FieldEqualsFieldExpressionBuilder())
        .Add(New FieldIsInSetRowRestrictionBuilder())
        .Add(New CurrentUserIsInRoleExpressionBuilder())
        .Add(New ExistsRowRestrictionBuilder())
      End With
    End If

    If TableDependentBuilders.Count = 0 Then
      With TableDependentBuilders
        .Add(New AndExpressionBuilder())
        .Add(New OrExpressionBuilder())
        .Add(New NotExpressionBuilder())
        .Add(New IsNullExpressionBuilder())
        .Add(New BooleanFieldHasValueExpressionBuilder())
        .Add(New ContainsSystemUserExpressionBuilder())
        .Add(New EnumerationFieldHasValueExpressionBuilder())
        .Add(New StringFieldHasValueExpressionBuilder())
        .Add(New FieldEqualsFieldExpressionBuilder())
        .Add(New FieldIsInSetRowRestrictionBuilder())
      End With
    End If
  End Sub

#End Region

  ''' <summary>
  ''' Shared by every instance, so a builder added here affects all later parses.
  ''' </summary>
  Private Shared myBuilders As New RowRestrictionExpressionBuilderCollection()
  Public Shared ReadOnly Property Builders() As RowRestrictionExpressionBuilderCollection
    Get
      Return myBuilders
    End Get
  End Property

  Private Shared myTableDependentBuilders As New TableDependentRowRestrictionExpressionBuilderCollection()
  Public Shared ReadOnly Property TableDependentBuilders() As TableDependentRowRestrictionExpressionBuilderCollection
    Get
      Return myTableDependentBuilders
    End Get
  End Property

#Region "Reading and parsing of table and field names and symbols"

  ''' <summary>
  ''' Each index is the ElementFinders count just before its finder is added, so it matches the
  ''' value FoundElementIndex reports for that finder.
  ''' </summary>
  Private myIdentifierElement, mySymbolElement, myStringElement As Integer
  ''' <summary>
  ''' Parsed result; in delayed mode it stays Nothing until Check runs. myTable and myExpressionText
  ''' are only set in delayed mode, and the text is used in Check's error message.
  ''' </summary>
  Private myExpression As IRowRestrictionExpression
  Private myExpressionText As String
  Private myTable As Table

  ''' <summary>
  ''' Turns every error the base parser reports into an exception. When a character has already been
  ''' consumed, the position is stepped back one so the message names that character: offset 5 with
  ''' last char 'x' reports index 4 'x'. Otherwise the current character and offset are used.
  ''' </summary>
  Private Sub RowRestrictionBuilder_ParserError(ByVal sender As Object, ByVal e As MiraRex.Utilities.Compiler.ParserErrorEventArgs) Handles MyBase.ParserError
    Dim offset As Integer = e.Reader.CurrentOffset
    Dim ch As Char? = e.Reader.LastChar
    If offset > 0 AndAlso ch.HasValue Then
      offset -= 1
    Else
      ch = e.Reader.CurrentChar
    End If

    Throw New RowRestrictionBuilderParsingException(String.Format(CultureInfo.CurrentCulture, "Parserfehler bei Zeichenindex {0:N0} '{1}': {2}", offset, ch.Value, e.Message))
  End Sub

#End Region

  ''' <summary>
  ''' The first token is read before any builder runs, so builders always start on a current token.
  ''' Without delay, a whole expression must be parsed and EndExpected rejects trailing input.
  ''' </summary>
  Private Sub Initialize(ByVal table As Table, ByVal text As String, ByVal delayed As Boolean)
    myIdentifierElement = Me.ElementFinders.Count
    Me.ElementFinders.Add(New IdentifierFinder(False))
    myStringElement = Me.ElementFinders.Count
    Me.ElementFinders.Add(New StringFinder("'"c))
    mySymbolElement = Me.ElementFinders.Count
    Me.ElementFinders.Add(New SymbolFinder())
    RegisterStandardBuilders()
    MyBase.NextSymbol()
    If delayed Then
      myTable = table
      myExpressionText = text
    Else
      If table Is Nothing Then
        ExpressionExpected(myExpression)
      Else
        TableDependentExpressionExpected(table, myExpression)
      End If
      MyBase.EndExpected()
    End If
  End Sub

#Region "Constructors"

  Public Sub New(ByVal text As String)
    MyBase.New(New StringReader(text))
    Initialize(Nothing, text, False)
  End Sub

  ''' <summary>
  ''' With delayed True, parsing waits until Check, GetSqlServerCondition or Document is first
  ''' called.
  ''' </summary>
  Public Sub New(ByVal text As String, ByVal delayed As Boolean)
    MyBase.New(New StringReader(text))
    Initialize(Nothing, text, delayed)
  End Sub

  ''' <summary>
  ''' Overloads taking a table parse with the table-dependent builders; the others use the general
  ''' list.
  ''' </summary>
  Public Sub New(ByVal table As Table, ByVal text As String)
    MyBase.New(New StringReader(text))
    Initialize(table, text, False)
  End Sub

  Public Sub New(ByVal table As Table, ByVal text As String, ByVal delayed As Boolean)
    MyBase.New(New StringReader(text))
    Initialize(table, text, delayed)
  End Sub

#End Region

#Region "Find methods"

  Public ReadOnly Property FoundString() As String
    Get
      Return DirectCast(MyBase.FoundElement, String)
    End Get
  End Property

  Public ReadOnly Property FoundSymbol() As Char
    Get
      Return DirectCast(MyBase.FoundElement, Char)
    End Get
  End Property

  Public Function IdentifierFound() As Boolean
    Return MyBase.FoundElementIndex = myIdentifierElement
  End Function

  ''' <summary>
  ''' Compares the upper-cased token with identifier as given, so keywords must be passed in upper
  ''' case: token 'and' matches "AND" but never "and". A match consumes the token; a miss leaves it
  ''' for other builders.
  ''' </summary>
  Public Function IdentifierFound(ByVal identifier As String) As Boolean
    If IdentifierFound() AndAlso FoundString.ToUpper() = identifier Then
      MyBase.NextSymbol()
      Return True
    Else
      Return False
    End If
  End Function

  Public Function StringFound() As Boolean
    Return MyBase.FoundElementIndex = myStringElement
  End Function

  Public Sub StringExpected()
    If Not StringFound() Then
      MyBase.YieldExpectedError("String")
      Return
    End If
  End Sub

  Public Function SymbolFound() As Boolean
    Return MyBase.FoundElementIndex = mySymbolElement
  End Function

  ''' <summary>
  ''' Consumes the symbol only on a match, so callers can probe for optional punctuation.
  ''' </summary>
  Public Function SymbolFound(ByVal symbol As Char) As Boolean
    If SymbolFound() AndAlso DirectCast(MyBase.FoundElement, Char) = symbol Then
      MyBase.NextSymbol()
      Return True
    Else
      Return False
    End If
  End Function

#End Region

#Region "Find and Expected for Tables, Fields and expressions"

  ''' <summary>
  ''' With no table, a table name is read first and a dot is then required, as in Table.Field. With
  ''' a table and dotExpected False, a bare field name is read. A missing dot or identifier returns
  ''' False without consuming; an unknown field name is reported as an error.
  ''' </summary>
  Public Function FieldFound(ByVal table As Table, ByRef field As Field, ByVal dotExpected As Boolean) As Boolean
    field = Nothing
    If table Is Nothing Then
      TableExpected(table)
      dotExpected = True
    End If

    If Not dotExpected OrElse SymbolFound("."c) Then
      If IdentifierFound() Then
        field = table.Fields(FoundString)
        If field Is Nothing Then
          MyBase.YieldError(String.Format(CultureInfo.CurrentCulture, "Feld {0}.{1} existiert nicht.", table.Name, FoundString))
        Else
          MyBase.NextSymbol()
          Return True
        End If
      End If
    End If

    Return False
  End Function

  ''' <summary>
  ''' A field of another type is reported as an error rather than treated as absent.
  ''' </summary>
  Public Function GuidFieldFound(ByVal table As Table, ByRef field As FieldTypes.GuidField, ByVal dotExpected As Boolean) As Boolean
    Dim genericField As Field = Nothing
    If FieldFound(table, genericField, dotExpected) Then
      If TypeOf genericField Is FieldTypes.GuidField Then
        field = CType(genericField, FieldTypes.GuidField)
        Return True
      Else
        MyBase.YieldError(String.Format(CultureInfo.CurrentCulture, "Feld {0}.{1} ist kein GuidField.", genericField.Parent.Name, genericField.Name))
        Return False
      End If
    Else
      field = Nothing
      Return False
    End If
  End Function

  ''' <summary>
  ''' The field is located first, then reported as an error naming TField when it has another type.
  ''' </summary>
  Public Function FieldFound(Of TField As Field)(ByVal table As Table, ByRef field As TField, ByVal dotExpected As Boolean) As Boolean
    Dim genericField As Field = Nothing
    If FieldFound(table, genericField, dotExpected) Then
      field = TryCast(genericField, TField)
      If field Is Nothing Then
        MyBase.YieldError(String.Format(CultureInfo.CurrentCulture, "Feld {0}.{1} ist kein {2}.", genericField.Parent.Name, genericField.Name, GetType(TField).Name))
      Else
        field = CType(genericField, TField)
        Return True
      End If
    Else
      field = Nothing
    End If
    Return False
  End Function

  ''' <summary>
  ''' Tries the shared builders in registration order, each receiving this parser, and stops at the
  ''' first that returns True.
  ''' </summary>
  Public Function ExpressionFound(ByRef expression As IRowRestrictionExpression) As Boolean
    For Each builder As IRowRestrictionExpressionBuilder In Builders
      If builder.ExpressionFound(Me, expression) Then
        Return True
      End If
    Next builder
    Return False
  End Function

  ''' <summary>
  ''' Same first-match search, with the table passed to each builder for resolving fields.
  ''' </summary>
  Public Function TableDependentExpressionFound(ByVal table As Table, ByRef expression As IRowRestrictionExpression) As Boolean
    For Each builder As ITableDependentRowRestrictionExpressionBuilder In TableDependentBuilders
      If builder.ExpressionFound(Me, table, expression) Then
        Return True
      End If
    Next builder
    Return False
  End Function

#End Region

#Region "General Expected routines"

  Public Sub IdentifierExpected()
    If Not IdentifierFound() Then
      MyBase.YieldExpectedError("Identifier")
      Return
    End If
  End Sub

  ''' <summary>
  ''' Keyword must be upper case, for the same reason as in IdentifierFound.
  ''' </summary>
  Public Sub IdentifierExpected(ByVal identifier As String)
    If IdentifierFound() AndAlso FoundString.ToUpper() = identifier Then
      MyBase.NextSymbol()
    Else
      MyBase.YieldExpectedError(identifier)
      Return
    End If
  End Sub

  Public Sub SymbolExpected()
    If Not SymbolFound() Then
      MyBase.YieldExpectedError("Symbol")
      Return
    End If
  End Sub

  Public Sub SymbolExpected(ByVal symbol As Char)
    If SymbolFound() AndAlso Me.FoundSymbol = symbol Then
      MyBase.NextSymbol()
    Else
      MyBase.YieldExpectedError(CStr(symbol))
      Return
    End If
  End Sub

#End Region

#Region "Expected for Tables, Fields and expressions"

  Public Sub FieldExpected(ByVal table As Table, ByRef field As Field, ByVal dotExpected As Boolean)
    If Not FieldFound(table, field, dotExpected) Then
      MyBase.YieldExpectedError("'.Feldname'")
      Return
    End If
  End Sub

  Public Sub FieldExpected(Of TField As Field)(ByVal table As Table, ByRef field As TField, ByVal dotExpected As Boolean)
    If Not FieldFound(Of TField)(table, field, dotExpected) Then
      MyBase.YieldExpectedError(GetType(TField).Name)
      Return
    End If
  End Sub

  ''' <summary>
  ''' Names are resolved against the global application description's database; the token is
  ''' consumed only when the table exists.
  ''' </summary>
  Public Sub TableExpected(ByRef table As Table)
    If IdentifierFound() Then
      table = DefaultObjects.ApplicationDescription.Database.Tables(FoundString)
      If table Is Nothing Then
        MyBase.YieldError("Tabelle '" + FoundString + "' existiert nicht.")
        Return
      Else
        MyBase.NextSymbol()
      End If
    Else
      MyBase.YieldExpectedError("Tabellenname")
      Return
    End If
  End Sub

  Public Sub ExpressionExpected(ByRef expression As IRowRestrictionExpression)
    If Not ExpressionFound(expression) Then
      MyBase.YieldExpectedError("Ausdruck")
      Return
    End If
  End Sub

  Public Sub TableDependentExpressionExpected(ByVal table As Table, ByRef expression As IRowRestrictionExpression)
    If Not TableDependentExpressionFound(table, expression) Then
      MyBase.YieldExpectedError("Tabellenabhängiger Ausdruck")
      Return
    End If
  End Sub

#End Region

#Region "IRowRestrictionExpression"

  ''' <summary>
  ''' Parses first if needed, then delegates to the parsed expression.
  ''' </summary>
  Public Function GetSqlServerCondition(ByVal args As SqlServer.GetSqlServerConditionArgs) As String Implements IRowRestrictionExpression.GetSqlServerCondition
    Check()
    Return myExpression.GetSqlServerCondition(args)
  End Function

  ''' <summary>
  ''' Performs the deferred parse on first use; once myExpression is set, later calls do nothing. A
  ''' failure is rethrown as ArgumentException carrying the original message, the expression text
  ''' and the inner exception.
  ''' </summary>
  Public Sub Check() Implements IRowRestrictionExpression.Check
    If myExpression Is Nothing Then
      Try
        If myTable Is Nothing Then
          ExpressionExpected(myExpression)
        Else
          TableDependentExpressionExpected(myTable, myExpression)
        End If
        MyBase.EndExpected()
        myExpressionText = Nothing
      Catch ex As Exception
        Throw New ArgumentException(ex.Message + " Ausdruck: " + myExpressionText, ex)
      End Try
    End If
  End Sub

  Public Sub Document(ByVal documenter As RowRestrictionDocumenter) Implements IRowRestrictionExpression.Document
    Check()
    myExpression.Document(documenter)
  End Sub

#End Region

End Class
