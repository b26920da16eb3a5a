Namespace FieldTypes

  ''' <summary>
  '''   Stores an array of values <see cref="ReferenceField">referencing</see>
  '''   the same <see cref="Table" /> in the database.
  ''' </summary>
  ''' <remarks>
  '''   <para>
  '''     Besides the array's properties, each entry in the database contains an
  '''     object of the same type as the primary key field of the <see
  '''     cref="ReferenceField.TargetTable">referenced table</see>.
  '''   </para>
  ''' </remarks>
  '''
  Public Class MultiReferenceValueField

    Inherits MultiValueField


    ''' <exclude />
    '''
    Public Sub New(ByVal name As String, ByVal isNullable As Boolean,
        ByVal targetTable As Table)

      ' The template must be non-nullable, otherwise MultiValueField rejects it. Default bounds of
      ' 1 to Integer.MaxValue apply.
      MyBase.New(
          name, isNullable,
          New FieldTypes.ReferenceField(targetTable, False,
          ReferenceField.ReferenceType.OneToMany, False))

    End Sub

    ''' <exclude />
    '''
    Public Sub New(ByVal name As String, ByVal isNullable As Boolean,
        ByVal targetTable As Table, ByVal minElements As Integer, ByVal maxElements As Integer)

      ' The bounds are validated by MultiValueField: minElements must not be negative and
      ' maxElements must not be below it.
      MyBase.New(
          name, isNullable,
          New FieldTypes.ReferenceField(targetTable, False,
          ReferenceField.ReferenceType.OneToMany, False),
          minElements, maxElements)

    End Sub


    ''' <summary>
    '''   Gets the field's underlying template.
    ''' </summary>
    ''' <value>
    '''   <para>
    '''     A <see cref="ReferenceField" /> referencing the <see
    '''     cref="Table" /> to use for the array's values.
    '''   </para>
    '''   <para>
    '''     This template should be used to retrieve formatting information, not
    '''     to store or retrieve values.
    '''   </para>
    ''' </value>
    ''' <remarks>
    '''   <para>
    '''     The template's name and nullability are not meaningful. Only the
    '''     field's friendly name and its type are used. These will be inserted
    '''     into the multi-value field's friendly name and formatted value as
    '''     appropriate.
    '''   </para>
    ''' </remarks>
    '''
    Public ReadOnly Property TemplateReference As ReferenceField
      Get
        ' Both constructors pass a ReferenceField, and Template cannot be replaced afterwards, so
        ' this cast always succeeds.
        Return DirectCast(Template, ReferenceField)
      End Get
    End Property

  End Class

End Namespace
