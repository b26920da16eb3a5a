Namespace FieldTypes

  ''' <summary>
  '''   Stores an array of values based on an <see cref="EnumerationField" />
  '''   in the database.
  ''' </summary>
  ''' <remarks>
  '''   <para>
  '''     Besides the array's properties, each entry in the database contains a
  '''     string that can be converted into the enumeration's value data type by
  '''     the <see cref="EnumerationField.EntryValueToDataType" /> method.
  '''   </para>
  ''' </remarks>
  '''
  Public Class MultiEnumerationValueField

    Inherits MultiValueField


    ''' <exclude />
    '''
    Public Sub New(ByVal name As String, ByVal isNullable As Boolean,
        ByVal template As EnumerationField)

      ' No comparison with the entry count here, so MaxElements stays Integer.MaxValue.
      MyBase.New(name, isNullable, template)

    End Sub

    ''' <exclude />
    '''
    Public Sub New(ByVal name As String, ByVal isNullable As Boolean,
        ByVal template As EnumerationField, ByVal minElements As Integer, ByVal maxElements As Integer)

      MyBase.New(name, isNullable, template, minElements, maxElements)

      ' The base constructor runs first, so negative or reversed bounds throw there before these
      ' checks. The entry count is read once, at construction. For example, with 3 entries a
      ' maxElements of 4 throws.
      If minElements > template.Entries.Count Then
        Throw New ArgumentOutOfRangeException("minElements cannot be greater than the number of entries in the EnumerationField.")
      End If

      If maxElements > template.Entries.Count Then
        Throw New ArgumentOutOfRangeException("maxElements cannot be greater than the number of entries in the EnumerationField.")
      End If

    End Sub

  End Class

End Namespace
