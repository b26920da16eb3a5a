' Holds the runtime calculators of a table, rejecting null items through its base. It combines or
' searches their output fields, and writes their HTML documentation. Documentation happens in two
' passes over the same enumeration: a linked index, then one section per calculator. Both passes
' number calculators from zero so the links match the bookmarks.
Imports System.Globalization

Public Class RuntimeCalculatorCollection
  Inherits NonNullItemsCollection(Of IRuntimeCalculator)
  Implements IDocumentAsProperty

  Public Sub New()
  End Sub

  ''' <summary>
  ''' Concatenates every calculator's output fields in collection order into a new collection.
  ''' </summary>
  Public Function GetAllOutputFields() As UnboundFieldCollection
    Dim allFields As New UnboundFieldCollection(False)
    For Each calculator As IRuntimeCalculator In Me
      allFields.AddRange(calculator.OutputFields)
    Next calculator

    Return allFields
  End Function

  ''' <summary>
  ''' Returns the first match in calculator order, or Nothing; null and empty names both raise
  ''' ArgumentNullException.
  ''' </summary>
  Public Function FindField(ByVal fieldName As String) As Field
    If String.IsNullOrEmpty(fieldName) Then Throw New ArgumentNullException("fieldName")

    For Each calculator As IRuntimeCalculator In Me
      Dim field As Field = calculator.OutputFields(fieldName)
      If field IsNot Nothing Then Return field
    Next calculator

    Return Nothing
  End Function

  ''' <summary>
  ''' Every IncreaseHeadingLevel is paired with a DecreaseHeadingLevel on every path, so the
  ''' caller's heading level is restored.
  ''' </summary>
  Friend Sub Document(ByVal doc As HtmlDocumenter, ByVal table As Table)
    doc.IncreaseHeadingLevel()
    doc.Heading(String.Format(CultureInfo.InvariantCulture, "RuntimeCalculators ({0})", Me.Count))

    If Me.Count = 0 Then
      doc.Paragraph("(None)")
    Else
      doc.ListBegin()
      Dim i As Integer
      For Each calculator As IRuntimeCalculator In Me
        doc.BookmarkExternalLinkListEntry(String.Concat(table.Name, ".html"), calculator.GetType().FullName, "Table_" + table.Name + "_RuntimeCalculator_" + i.ToString(CultureInfo.InvariantCulture))
        i += 1
      Next calculator
      doc.ListEnd()

      doc.IncreaseHeadingLevel()
      ' Restarts numbering so each bookmark id equals the id linked from the index, e.g.
      ' Table_X_RuntimeCalculator_0 for the first calculator.
      i = 0
      For Each calculator As IRuntimeCalculator In Me
        doc.Bookmark("Table_" + table.Name + "_RuntimeCalculator_" + i.ToString(CultureInfo.InvariantCulture))
        doc.Heading(calculator.GetType().FullName)
        doc.IncreaseHeadingLevel()

        doc.Heading("Settings")
        doc.ListBegin()
        doc.SettingListEntry("Invocations", calculator.Invocations.ToString())
        doc.ListEnd()

        doc.Heading("Input Fields for on Field Value Change Invocation")
        If calculator.InputFieldsForOnFieldValueChangeInvocation.Count = 0 Then
          doc.Paragraph("(None)")
        Else
          doc.ListBegin()
          ' Sorted by name because a HashSet has no stable order.
          For Each field As Field In From f In calculator.InputFieldsForOnFieldValueChangeInvocation Order By f.Name
            doc.BookmarkExternalLinkListEntry(String.Concat(table.Name, ".html"), doc.GetNamedObjectText(field, False, False), "Table_" + table.Name + "_Field_" + field.Name)
          Next field
          doc.ListEnd()
        End If

        doc.Heading("Output Fields")
        If calculator.OutputFields.Count = 0 Then
          doc.Paragraph("(None)")
        Else
          doc.TableBegin()
          doc.TableRowBegin()
          doc.TableCell("Field")
          doc.TableCell("IsNullable")
          doc.TableCell("Type")
          doc.TableCell("CHECK expression")
          doc.TableRowEnd()

          For Each field As Field In calculator.OutputFields
            doc.TableRowBegin()
            doc.TableCell(doc.GetNamedObjectText(field, False, False))
            doc.TableCell(field.IsNullable.ToString())
            doc.TableCell(field.GetType().Name)
            ' Each output field's CHECK condition is built into a fresh ConditionBuilder and shown
            ' as text.
            Dim cb As New ConditionBuilder
            field.AddSqlServerCheckExpression(cb, field.Name)
            doc.TableCell(cb.ToString())
            doc.TableRowEnd()
          Next field

          doc.TableEnd()
        End If

        doc.DecreaseHeadingLevel()
        i += 1
      Next calculator
      doc.DecreaseHeadingLevel()
    End If
    doc.DecreaseHeadingLevel()
  End Sub

#Region "IDocumentAsProperty"

  Public Sub DocumentAsProperty(ByVal propertyName As String, ByVal doc As HtmlDocumenter) Implements IDocumentAsProperty.DocumentAsProperty
    'Nothing to do
  End Sub

#End Region

End Class
