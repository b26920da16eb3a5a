Option Strict On
Imports System.Data

Namespace RowBasedBusinessRuleTypes
  ''' <summary>
  ''' When new fields are inserted and already existing fields are modified, empty
  ''' fields before the first non-NULL field are eliminated.
  ''' </summary>
  ''' <remarks>
  ''' This class is useful for removing leading empty detail rows.
  ''' </remarks>
  Public Class CompactNonNullFields : Inherits RowBasedBusinessRuleBase
#Region " Constructor "
#Region " internal Constructor CompactNonNullFields(ParamArray Field()) "
    ''' <summary>
    ''' Requires at least one field. Every field must be non-null, distinct, and share the first
    ''' field's table and DataType, because values are moved between these columns of one row.
    ''' </summary>
    Public Sub New(ByVal ParamArray fields As Field())
      MyBase.New()
      If fields Is Nothing OrElse fields.Length = 0 Then Throw New ArgumentNullException("fields")
      'Check fields
      Dim CommonParent As Field = Nothing
      ' Used only as a set to reject a field that is passed twice.
      Dim ContainedFields As New Dictionary(Of Field, Boolean)
      For Each currentField As Field In fields
        If currentField Is Nothing Then Throw New ArgumentException( _
          "fields must not contain Null entries.", "fields")
        If CommonParent Is Nothing Then
          CommonParent = currentField
          ContainedFields.Add(currentField, True)
        Else
          If Not (currentField.Parent Is CommonParent.Parent) Then Throw New ArgumentException( _
                "All fields must belong to the same table.", "fields")
          If Not (currentField.DataType Is CommonParent.DataType) Then Throw New ArgumentException( _
            "All fields must have the same data type.", "fields")
          If ContainedFields.ContainsKey(currentField) Then Throw New ArgumentException( _
            "No two fields may be the same.", "fields")
          ContainedFields.Add(currentField, True)
        End If
      Next
      'Save parameters
      myFields = fields
    End Sub
#End Region
#End Region

    Private myFields() As Field

    Public Overrides Sub InterceptBeforeSave(ByVal args As InterceptionArgs)
      For Each row As DataRow In args.ChangedRows
        ' Only added or modified rows are compacted. Unchanged and deleted rows are left alone.
        If row.RowState = DataRowState.Added Or row.RowState = DataRowState.Modified Then
          ' targetIndex is the next slot to fill and never passes currentIndex. Example: A=NULL,
          ' B=5, C=NULL, D=7 gives A=5, B=7, C=NULL, D=NULL.
          Dim targetIndex As Integer = 0
          For currentIndex As Integer = 0 To myFields.Length - 1
            Dim currentColumn As String = myFields(currentIndex).Name
            ' Read on every pass because targetIndex advances only after a non-null value.
            Dim targetColumn As String = myFields(targetIndex).Name
            'Ist die momentane Spalte nicht leer?
            If Not Convert.IsDBNull(row(currentColumn)) Then
              'Kopieren in die nächste leere Spalte: Quelle momentane, Ziel nächste
              If currentIndex > targetIndex Then
                row(targetColumn) = row(currentColumn)
                ' The source must be cleared after the copy, or the value would stay in both
                ' columns.
                row(currentColumn) = DBNull.Value
              End If
              targetIndex += 1
            End If
          Next
        End If
      Next
    End Sub

  End Class
End Namespace
