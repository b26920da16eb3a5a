Imports MiraRex.Utilities
Imports MiraRex.Utilities.Collections

Public Class RowBasedBusinessRuleCollection
  Inherits UniqueReferenceItemsCollection(Of RowBasedBusinessRuleBase)
  Implements IDocumentAsProperty

#Region "IDocumentAsProperty Members"

  'Structure is documented in Table.Document
  Public Sub Document(ByVal doc As MiraRex.Utilities.HtmlDocumenter)
    ' Raised here and lowered at the end of the method, so the caller's heading level is the
    ' same afterwards.
    doc.IncreaseHeadingLevel()
    doc.Heading( _
      String.Format(System.Globalization.CultureInfo.InvariantCulture, "Row-based Business Rules ({0})", Me.Count))

    ' An empty collection gets a "(None)" paragraph instead of a table with only a header row.
    If Me.Count = 0 Then
      doc.Paragraph("(None)")
    Else
      doc.TableBegin()
      doc.TableRowBegin()
      doc.TableCell("Index")
      doc.TableCell("Rule")
      doc.TableCell("Properties")
      doc.TableRowEnd()

      ' Not initialised, so it starts at zero and the Index column is zero-based, in enumeration
      ' order.
      Dim fldCount As System.Int32
      Dim fld As RowBasedBusinessRuleBase
      For Each fld In Me
        doc.TableRowBegin()
        doc.TableCell(fldCount.ToString())
        ' Only the short type name is shown, without its namespace.
        doc.TableCell(fld.GetType().Name)

        doc.TableCellBegin()
        doc.ListBegin()
        doc.DocumentPublicProperties(fld)
        doc.ListEnd()
        doc.TableCellEnd()

        doc.TableRowEnd()
        fldCount += 1
      Next

      doc.TableEnd()
    End If

    doc.DecreaseHeadingLevel()
  End Sub

  Public Sub DocumentAsProperty(ByVal propertyName As String, ByVal doc As HtmlDocumenter) Implements IDocumentAsProperty.DocumentAsProperty
  End Sub

#End Region

End Class
