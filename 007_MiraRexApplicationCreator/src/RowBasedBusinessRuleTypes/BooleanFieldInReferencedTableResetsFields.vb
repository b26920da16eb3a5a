Imports MiraRex.ApplicationCreator.FieldTypes

Namespace RowBasedBusinessRuleTypes
  ''' <summary>
  ''' When a watched reference field is changed, the value in the referenced
  ''' Boolean field is checked. The fields specified are emptied or set to their 
  ''' <see cref="DefaultableField.DefaultValue">default value</see> if the referenced field's
  '''  value is "true" or if the watched reference field is set to <see cref="DBNull"/>.
  ''' </summary>
  ''' <remarks>
  ''' <para>
  ''' This class was introduced in Version 1.0.3853.38163.
  ''' </para>
  ''' </remarks>
  Public Class BooleanFieldInReferencedTableResetsFields
    Inherits ReferencedFieldDependentRuleBase

    ''' <summary>
    ''' Gets whether or not the fields specified are emptied or reset to default when the watched
    ''' field is set to <see langword="Nothing"/>. Returns <see langword="False"/> if such
    ''' an assignment should have no effect, <see langword="True"/> if it should cause the fields
    ''' to be emptied or reset.
    ''' </summary>
    ''' <value>A <see cref="Boolean"/> expression.</value>
    Public ReadOnly Property NullMeansReset() As Boolean

    ''' <summary>
    ''' Gets whether or not the fields specified are emptied or reset to default when the watched
    ''' field is <see langword="False"/>. Returns <see langword="False"/> if the field's
    ''' value should have no effect, <see langword="True"/> if it should cause the fields
    ''' to be emptied or reset.
    ''' </summary>
    ''' <value>A <see cref="Boolean"/> expression.</value>
    Public ReadOnly Property FalseMeansReset() As Boolean

    Private myFieldsToSet() As Field

    Public Sub New( _
      ByVal watchedReferenceField As ReferenceField, _
      ByVal nullMeansReset As Boolean, _
      ByVal fieldInReferencedTable As BooleanField, _
      ByVal falseMeansReset As Boolean, _
      ByVal fieldsToSet() As Field _
    )
      ' checkNullability False allows a nullable watched field. A DBNull reference is then
      ' governed by NullMeansReset.
      MyBase.New(watchedReferenceField, False, fieldInReferencedTable)
      If fieldsToSet Is Nothing OrElse fieldsToSet.Length = 0 Then _
        Throw New ArgumentNullException("fieldsToSet")

      ' Each field must be resettable, to DBNull or to a default. It must also belong to the
      ' watched field's table, because it is written into the same row.
      For Each fld As Field In fieldsToSet
        If (fld.IsNullable OrElse _
          (TypeOf fld Is DefaultableField AndAlso CType(fld, DefaultableField).HasDefault)) _
          = False Then

          Throw New ArgumentException( _
                      String.Format( _
                        "Field {0}.{1} must be nullable or have a default value.", _
                        fld.Parent.Name, fld.Name _
                      ), _
                      "fieldsToSet" _
                    )
        End If

        If fld.Parent Is watchedReferenceField.Parent = False Then _
          Throw New ArgumentException( _
                      "The fields in fieldsToSet must belong to the same table as the " & _
                      "watchedReferenceField." _
                    )
      Next

      Me.NullMeansReset = nullMeansReset
      Me.FalseMeansReset = falseMeansReset
      Me.myFieldsToSet = fieldsToSet
    End Sub

    Protected Overrides Sub InterceptRowAndFieldBeforeSave( _
      ByVal args As InterceptionArgs, _
      ByVal changedRow As System.Data.DataRow, ByVal referencedFieldValue As Object)

      ' Covers both cases: no referenced row (Nothing) and an empty Boolean field in the
      ' referenced row (DBNull).
      If referencedFieldValue Is Nothing OrElse _
        Convert.IsDBNull(referencedFieldValue) Then

        If Me.NullMeansReset = False Then Return
      ElseIf DirectCast(referencedFieldValue, Boolean) = Me.FalseMeansReset Then
        Return
      End If

      For Each fld As Field In Me.myFieldsToSet
        ' A nullable field becomes DBNull even when it also has a default. The constructor ensures
        ' every other field has a default.
        If fld.IsNullable Then
          changedRow(fld.Name) = System.DBNull.Value
        Else
          Dim defFld As DefaultableField = TryCast(fld, DefaultableField)
          If defFld IsNot Nothing AndAlso defFld.HasDefault Then _
            changedRow(fld.Name) = defFld.UntypedDefaultValue
        End If
      Next
    End Sub
  End Class
End Namespace
