' Resets chosen fields of a row being saved, either to DBNull or to their default value. Whether
' it resets depends on a value in the row that a watched reference field points to. The base class
' looks up the referenced row and passes its field value, or Nothing, to
' InterceptRowAndFieldBeforeSave. Each constructor first runs the base constructor, which checks
' that the referenced field belongs to the watched field's master table, and then stores the
' settings through NewInternal.
Imports MiraRex.ApplicationCreator.FieldTypes

Namespace RowBasedBusinessRuleTypes
  ''' <summary>
  ''' When a watched reference field is changed, the value in the referenced
  ''' field (of any type) is checked. The fields specified are emptied or set to their 
  ''' <see cref="DefaultableField.DefaultValue">default value</see> if the referenced field's
  '''  value is set to a value out of a collection (depending on the valuesMeanReset
  '''  setting) or if the watched reference field is set to 
  '''  <see cref="DBNull"/>.
  ''' </summary>
  ''' <remarks>
  ''' <para>
  ''' This class was introduced in Version 1.0.5735.
  ''' </para>
  ''' </remarks>
  Public Class ValuesInReferencedTableResetsFields
    Inherits ReferencedFieldDependentRuleBase

    Private myNullMeansReset As Boolean
    ''' <summary>
    ''' When True, a referenced value that matches one of myValues causes the reset; when False, a
    ''' value that matches none of them does.
    ''' </summary>
    Private myValuesMeanReset As Boolean
    Private myValues() As Object
    Private myFieldsToSet() As Field

    Private Sub NewInternal( _
      ByVal watchedReferenceField As ReferenceField, _
      ByVal nullMeansReset As Boolean, _
      ByVal values() As Object, _
      ByVal valuesMeanReset As Boolean, _
      ByVal fieldsToSet() As Field _
    )
      ' An empty list is rejected as well as Nothing, so the match test always has at least one
      ' candidate.
      If values Is Nothing OrElse values.Length = 0 Then _
        Throw New ArgumentNullException("values")

      If fieldsToSet Is Nothing OrElse fieldsToSet.Length = 0 Then _
        Throw New ArgumentNullException("fieldsToSet")

      ' Each field must be resettable, meaning nullable or defaultable with a default, and must be
      ' in the watched field's table, because it is written by name into the row being saved.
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

      Me.myNullMeansReset = nullMeansReset
      Me.myValues = values
      Me.myValuesMeanReset = valuesMeanReset
      Me.myFieldsToSet = fieldsToSet
    End Sub

    Public Sub New( _
      ByVal watchedReferenceField As ReferenceField, _
      ByVal nullMeansReset As Boolean, _
      ByVal fieldInReferencedTable As Field, _
      ByVal values() As Object, _
      ByVal valuesMeanReset As Boolean, _
      ByVal ParamArray fieldsToSet() As Field _
    )

      ' Passing False for the nullability check allows a nullable watched field, which is what
      ' makes the null-means-reset case reachable.
      MyBase.New(watchedReferenceField, False, fieldInReferencedTable)
      Me.NewInternal(watchedReferenceField, nullMeansReset, values, valuesMeanReset, fieldsToSet)
    End Sub

    Public Sub New( _
      ByVal watchedReferenceField As ReferenceField, _
      ByVal nullMeansReset As Boolean, _
      ByVal fieldInReferencedTable As Field, _
      ByVal value As Object, _
      ByVal valuesMeanReset As Boolean, _
      ByVal ParamArray fieldsToSet() As Field _
    )
      ' The single-value overload wraps its value in a one-element array, so NewInternal treats
      ' both overloads the same way.
      MyBase.New(watchedReferenceField, False, fieldInReferencedTable)
      Me.NewInternal(watchedReferenceField, nullMeansReset, New Object() {value}, _
        valuesMeanReset, fieldsToSet)
    End Sub

    Protected Overrides Sub InterceptRowAndFieldBeforeSave( _
      ByVal args As InterceptionArgs, _
      ByVal changedRow As System.Data.DataRow, ByVal referencedFieldValue As Object)

      ' Trace with values {1, 2} and valuesMeanReset True: a referenced value of 2 gives one
      ' match, so (count = 0) is False, which differs from True, and the reset runs; a value of 3
      ' gives no match, True equals True, and the method returns. A missing or DBNull value resets
      ' only if nullMeansReset is set.
      If referencedFieldValue Is Nothing OrElse _
        Convert.IsDBNull(referencedFieldValue) Then

        If Me.myNullMeansReset = False Then Return
      ElseIf (Me.myValues.Where(Function(value) Field.AreValuesEqual(value, referencedFieldValue)).Count() = 0) = Me.myValuesMeanReset Then
        Return
      End If

      For Each fld As Field In Me.myFieldsToSet
        ' Nullable fields are set to DBNull even if they also have a default.
        If fld.IsNullable Then
          changedRow(fld.Name) = System.DBNull.Value
        Else
          ' The constructor accepted a non-nullable field only if it was defaultable with a
          ' default, so this branch normally writes that default.
          Dim defFld As DefaultableField = TryCast(fld, DefaultableField)
          If defFld IsNot Nothing AndAlso defFld.HasDefault Then _
            changedRow(fld.Name) = defFld.UntypedDefaultValue
        End If
      Next
    End Sub
  End Class
End Namespace
