' Reorders a field within its table in the model only: GetSqlServerVersioningUpdateStatements
' returns an empty string, so no database script results. Each constructor passes the application
' (the table's grandparent) to the base, moves the field through the Fields collection's
' MoveBefore and then calls ResetViews on the table. Border moves use fixed targets, 2 or Count.
' Inner moves target another field of the same table, found by reference or by name.
Namespace UpdateActions
  Public Class MoveField

    Inherits UpdateActionBase

#Region "Constructors"

    Public Sub New( _
      ByVal field As Field, _
      ByVal position As BorderPosition)

      MyBase.New(field.Parent.Parent.Parent)

      Select Case position
        Case BorderPosition.AsFirstField
          field.Parent.Fields.MoveBefore(field.Parent.Fields.IndexOf(field), 2)
        Case BorderPosition.AsLastField
          ' Count is used as the target for the AsLastField case.
          field.Parent.Fields.MoveBefore(field.Parent.Fields.IndexOf(field), _
                                         field.Parent.Fields.Count)
      End Select

      field.Parent.ResetViews()

    End Sub

    ''' <summary>
    ''' Finds the field by name. A null or empty name throws ArgumentNullException, and a name the
    ''' table does not resolve throws ArgumentException. A null table fails earlier, in the base
    ''' constructor call.
    ''' </summary>
    Public Sub New( _
       ByVal table As Table, _
       ByVal fieldName As String, _
       ByVal position As BorderPosition)

      MyBase.New(table.Parent.Parent)

      If String.IsNullOrEmpty(fieldName) Then
        Throw New ArgumentNullException("fieldName")
      End If

      Dim field As Field = table.Fields(fieldName)

      If field Is Nothing Then
        Throw New ArgumentException("fieldName must denote a field in table.", "fieldName")
      End If

      Select Case position
        Case BorderPosition.AsFirstField
          field.Parent.Fields.MoveBefore(field.Parent.Fields.IndexOf(field), 2)
        Case BorderPosition.AsLastField
          field.Parent.Fields.MoveBefore(field.Parent.Fields.IndexOf(field), _
                                         field.Parent.Fields.Count)
      End Select

      field.Parent.ResetViews()

    End Sub

    ''' <summary>
    ''' Moves field to just before beforeField; both must belong to the same table or
    ''' MoveLocalFieldBeforeField throws.
    ''' </summary>
    Public Sub New( _
      ByVal field As Field, _
      ByVal beforeField As Field)

      MyBase.New(field.Parent.Parent.Parent)

      MoveLocalFieldBeforeField(field, beforeField, InnerPosition.BeforeExistingField)

    End Sub

    ''' <summary>
    ''' The name is resolved in field's own table; a lookup that returns Nothing is rejected by
    ''' MoveLocalFieldBeforeField with ArgumentNullException.
    ''' </summary>
    Public Sub New( _
      ByVal field As Field, _
      ByVal beforeFieldName As String)

      MyBase.New(field.Parent.Parent.Parent)

      If String.IsNullOrEmpty(beforeFieldName) Then
        Throw New ArgumentNullException("beforeFieldName")
      End If

      MoveLocalFieldBeforeField(field, field.Parent.Fields(beforeFieldName), _
                                InnerPosition.BeforeExistingField)
    End Sub

    Public Sub New( _
      ByVal field As Field, _
      ByVal targetField As Field, _
      ByVal position As InnerPosition)

      MyBase.New(field.Parent.Parent.Parent)

      MoveLocalFieldBeforeField(field, targetField, position)
    End Sub

    Public Sub New( _
      ByVal field As Field, _
      ByVal targetFieldName As String, _
      ByVal position As InnerPosition)

      MyBase.New(field.Parent.Parent.Parent)

      If String.IsNullOrEmpty(targetFieldName) Then
        Throw New ArgumentNullException("targetFieldName")
      End If

      MoveLocalFieldBeforeField(field, field.Parent.Fields(targetFieldName), position)
    End Sub

#End Region 'Constructors

#Region "Methods"

    ''' <summary>
    ''' Rejects null fields and fields from different tables. The target index is the target field's
    ''' index, plus one for AfterExistingField. Example: with the target at index 3 and
    ''' AfterExistingField, MoveBefore receives 4, the slot following the target.
    ''' </summary>
    Private Sub MoveLocalFieldBeforeField( _
      ByVal field As Field, _
      ByVal targetField As Field, _
      ByVal position As InnerPosition)

      If field Is Nothing Then Throw New ArgumentNullException("field")
      If targetField Is Nothing Then Throw New ArgumentNullException("targetField")
      If field.Parent IsNot targetField.Parent Then
        Throw New ArgumentException("Both fields must belong to the same table.")
      End If

      Dim targetPos As Integer = targetField.Parent.Fields.IndexOf(targetField)

      If position = InnerPosition.AfterExistingField Then targetPos += 1

      field.Parent.Fields.MoveBefore(field.Parent.Fields.IndexOf(field), targetPos)

      field.Parent.ResetViews()

    End Sub

    ''' <summary>
    ''' Only the model order changes; the database table's column layout is left as it is.
    ''' </summary>
    Protected Overrides Function GetSqlServerVersioningUpdateStatements() As String
      Return String.Empty
    End Function

#End Region 'Methods

#Region "Enums"

    Public Enum BorderPosition
      AsFirstField = 0
      AsLastField = 1
    End Enum

    Public Enum InnerPosition

      BeforeExistingField = 0
      AfterExistingField = 1
    End Enum

#End Region 'Enums

  End Class
End Namespace
