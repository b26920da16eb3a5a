''' <summary>
''' Builds an outline of a row restriction in a StringBuilder. Each line starts with a left marker
''' and one indent string per nesting level, and table and field names are written as anchors into
''' per-table HTML pages. Callers drive it step by step: Indent at the start of a line, Write for
''' the content and NewLine at the end. The Begin and End pairs raise and lower the level around
''' nested blocks. GetDocumentation runs this sequence for one expression and returns the finished
''' text.
''' </summary>
Public Class RowRestrictionDocumenter
  ''' <summary>
  ''' Non-breaking spaces (ChrW 160) keep the marker and the indentation from collapsing when the
  ''' text is rendered as HTML.
  ''' </summary>
  Private Const LeftLine As String = "⁞" & ChrW(160)
  Private Const IndentString As String = "·" & ChrW(160) & ChrW(160) & ChrW(160) & ChrW(160)

  Private myBuilder As New Text.StringBuilder
  Private myIndentLevel As Int32

  Public Sub New(ByVal isContentSubfolder As Boolean)
    Me.IsContentSubfolder = isContentSubfolder
  End Sub

  Public Property IsContentSubfolder As Boolean

  Public Sub IncreaseIndent()
    myIndentLevel += 1
  End Sub

  ''' <summary>
  ''' This throws rather than going below zero, so each Begin must be matched by exactly one End or
  ''' separator pair.
  ''' </summary>
  Public Sub DecreaseIndent()
    If (myIndentLevel > 0) Then
      myIndentLevel -= 1
    Else
      Throw New InvalidOperationException("Indent level is already 0.")
    End If
  End Sub

  Public Sub Indent()
    myBuilder.Append(LeftLine)
    For i As Int32 = 1 To myIndentLevel
      myBuilder.Append(IndentString)
    Next
  End Sub

  Public Sub NewLine()
    myBuilder.Append(Environment.NewLine)
  End Sub

  Public Sub WriteIndentedLine(ByVal text As String)
    If (String.IsNullOrEmpty(text)) Then
      Throw New ArgumentNullException("text")
    End If
    Me.Indent()
    Me.Write(text)
    Me.NewLine()
  End Sub

  Public Sub Write(ByVal text As String)
    myBuilder.Append(text)
  End Sub

  Public Sub WriteFixedBlank()
    myBuilder.Append(ChrW(160))
  End Sub

  Public Sub BeginParanthesis()
    Me.WriteIndentedLine("(")
    Me.IncreaseIndent()
  End Sub

  Public Sub BeginBracket()
    Me.WriteIndentedLine("[")
    Me.IncreaseIndent()
  End Sub

  ''' <summary>
  ''' The level is lowered before writing so the closing symbol lines up with its opening one. No
  ''' newline follows, so the caller adds it.
  ''' </summary>
  Public Sub EndParanthesis()
    Me.DecreaseIndent()
    Me.Indent()
    Me.Write(")")
  End Sub

  Public Sub EndBracket()
    Me.DecreaseIndent()
    Me.Indent()
    Me.Write("]")
  End Sub

  ''' <summary>
  ''' Pages inside the content folder link by bare file name, while pages outside reach the same
  ''' files under ./content/.
  ''' </summary>
  Private ReadOnly Property ContentSubfolderPrefix As String
    Get
      If Me.IsContentSubfolder Then
        Return String.Empty
      Else
        Return "./content/"
      End If
    End Get
  End Property

  Public Sub WriteTableName(ByVal table As Table)
    If (table Is Nothing) Then
      Throw New ArgumentNullException("table")
    End If

    ' For example, a table named Orders, written outside the subfolder, links to
    ' ./content/Orders.html#Table_Orders.
    Me.Write("<a href=""" + Me.ContentSubfolderPrefix + table.Name + ".html#Table_" + table.Name + """>" + table.Name + "</a>")
  End Sub

  Public Sub WriteFieldName(ByVal field As Field)
    If (field Is Nothing) Then
      Throw New ArgumentNullException("field")
    End If

    Me.Write("<a href=""" + Me.ContentSubfolderPrefix + field.Parent.Name + ".html#Table_" + field.Parent.Name + "_Field_" + field.Name + """>" + field.Name + "</a>")
  End Sub

  ''' <summary>
  ''' Writes the comma one level further out, between the items of a block, and then restores the
  ''' level.
  ''' </summary>
  Public Sub WriteSeparatorLine()
    Me.DecreaseIndent()
    Me.WriteIndentedLine(",")
    Me.IncreaseIndent()
  End Sub

  Public Sub BeginParanthesisBlock(ByVal header As String)
    If (String.IsNullOrEmpty(header)) Then
      Throw New ArgumentNullException("header")
    End If

    Me.Write(header)
    Me.NewLine()
    Me.BeginParanthesis()
  End Sub

  Public Overrides Function ToString() As String
    Return myBuilder.ToString()
  End Function

  Public Shared Function GetDocumentation(ByVal expression As IRowRestrictionExpression, ByVal isContentSubfolder As Boolean) As String
    If (expression Is Nothing) Then
      Throw New ArgumentNullException("expression")
    End If

    Dim documenter As New RowRestrictionDocumenter(isContentSubfolder)

    documenter.Indent()
    expression.Document(documenter)
    documenter.NewLine()

    Return documenter.ToString()
  End Function

End Class
