Namespace FieldTypes

  ''' <summary>
  ''' Filters the rows that a reference field may point to.
  ''' </summary>
  Public Interface IReferenceFieldRowFilter
    ''' <summary>
    ''' Returns the primary keys of the rows a reference field may point to. A HashSet holds each
    ''' key only once and allows fast membership tests.
    ''' </summary>
    Function GetAdequateReferencedPrimaryKeys(ByVal args As ReferenceFieldRowFilterArgs) As HashSet(Of Guid)
  End Interface

  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' Defines what happens to referencing rows upon change or deletion of a row
  ''' that is referenced from a cascade-enabled field.
  ''' </summary>
  ''' -----------------------------------------------------------------------------
  Public Enum ReferenceFieldDeleteCascadeAction
    ''' <summary>
    ''' No action is performed on the fields.
    ''' </summary>
    None
    ''' <summary>
    ''' Referencing key in referencing table is deleted when the referenced row
    ''' is deleted.
    ''' </summary>
    Delete
    ''' <summary>
    ''' Referencing key in referencing table is set to <c>Null</c> when the referenced
    ''' row is deleted.
    ''' </summary>
    SetNull
  End Enum

End Namespace
