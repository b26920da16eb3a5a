Imports MiraRex.ApplicationCreator.FieldTypes

''' <summary>
''' A container for the data of a single field of a described row, available to
''' <see cref="IRowDescriptionFormatter" /> when formatting the <b>content</b> of
''' a row.
''' </summary>
''' <remarks>
''' This class contains all data that should be used by an 
''' <see cref="IRowDescriptionFormatter" /> when formatting a <see cref="Table.RowDescription" />.
''' </remarks>
Public Class RowDescriptionFieldData
    Private myTransaction As IDbTransaction
    Private myField As Field
    ''' <summary>
    ''' Stays Nothing only for a skipped field; the other constructors reject Nothing, and
    ''' IsSkipped relies on that. The transaction may be Nothing in every constructor.
    ''' </summary>
    Private myValue As Object
    Private myFormattedValue As String = String.Empty
    Private myReferenceData As RowDescriptionData

    ''' <summary>
    ''' Creates a new instance.
    ''' </summary>
    ''' <param name="skippedField">The <see cref="DescriptionSkippedField" /> 
    ''' that should be skipped.</param>
    Public Sub New(ByVal transaction As IDbTransaction, ByVal skippedField As Field)
        ' No value is stored, which marks the instance as skipped, and its formatted value
        ' stays empty.
        If skippedField Is Nothing Then
            Throw New ArgumentNullException("skippedField")
        End If

        Me.myTransaction = transaction
        Me.myField = skippedField
        Me.myFormattedValue = String.Empty
    End Sub

    ''' <summary>
    ''' Creates a new instance.
    ''' </summary>
    ''' <param name="field">The <see cref="Field" /> represented 
    ''' by this instance.</param>
    ''' <param name="ignoreArbitraryRestrictions">See 
    ''' <see cref="Field.FormatValue(IDbTransaction, Boolean, Object)" />.</param>
    ''' <param name="value">The field value to format. The value
    ''' <b>DBNull.Value</b> is allowed.</param>
    ''' <remarks>This constructor should be used for every <see cref="Field" /> except
    ''' <see cref="DescriptionSkippedField" /> for which <see cref="RowDescriptionFieldData(IDbTransaction, Field)" />
    ''' can be used, and <see cref="ReferenceField" /> which must be constructed using
    ''' <see cref="RowDescriptionFieldData(IDbTransaction, ReferenceField, Object, RowDescriptionData)" /> when
    ''' the value is not <b>DBNull.Value</b>.</remarks>
    Public Sub New(ByVal transaction As IDbTransaction, ByVal ignoreArbitraryRestrictions As Boolean, ByVal field As Field, ByVal value As Object)
        If field Is Nothing Then
            Throw New ArgumentNullException("field")
        End If

        ' Nothing is reserved for skipped fields; pass DBNull.Value for an empty value.
        If value Is Nothing Then
            Throw New ArgumentNullException("value")
        End If

        Me.myTransaction = transaction
        Me.myField = field
        Me.myValue = value

        ' Primary keys bypass the field's own formatting. DBNull and Guid.Empty become an
        ' empty string; any other value uses its plain ToString.
        If TypeOf field Is PrimaryKeyField Then
            If value Is Nothing OrElse Convert.IsDBNull(value) Or Guid.Empty.Equals(value) Then
                Me.myFormattedValue = String.Empty
            Else
                Me.myFormattedValue = value.ToString()
            End If
        Else
            ' ignoreArbitraryRestrictions takes effect only here; primary keys ignore it.
            Me.myFormattedValue = Me.myField.FormatValue(transaction, ignoreArbitraryRestrictions, Me.myValue)
        End If
    End Sub

    ''' <summary>
    ''' Creates a new instance.
    ''' </summary>
    ''' <param name="field">The <see cref="ReferenceField" /> represented 
    ''' by this instance.</param>
    ''' <param name="value">The <see cref="Field.Value" /> of the field,
    ''' which must be <b>DBNull.Value</b> or the <see cref="Guid" /> of
    ''' an existing row, except for fields of type <see cref="PrimaryKeyField" />.</param>
    ''' <param name="referenceData">A <see cref="RowDescriptionData" /> representing
    ''' formatted data of the <see cref="RowDescriptionData.Table" /> this
    ''' field of type <see cref="ReferenceField" /> refers to.</param>
    Public Sub New(ByVal transaction As IDbTransaction, ByVal field As ReferenceField, ByVal value As Object, ByVal referenceData As RowDescriptionData)
        If field Is Nothing Then
            Throw New ArgumentNullException("field")
        End If

        If value Is Nothing Then
            Throw New ArgumentNullException("value")
        End If

        ' Only DBNull.Value or a boxed Guid is accepted.
        If (Convert.IsDBNull(value) = False AndAlso (TypeOf value Is Guid) = False) Then
            Throw New ArgumentException("value must be DBNull or a Guid.", "value")
        End If

        If (TypeOf field Is ReferenceField) = False Then
            Throw New ArgumentException("This constructor can only be used for ReferenceFields.")
        End If

        ' Required even when the value is DBNull.Value.
        If referenceData Is Nothing Then
            Throw New ArgumentNullException("referenceData")
        End If

        Me.myTransaction = transaction
        Me.myField = field
        Me.myValue = value
        ' The text comes from the master table's formatter applied to referenceData, not from
        ' the Guid itself, so it reflects whatever referenceData holds.
        Me.myFormattedValue = field.MasterTable.RowDescriptionFormatter.FormatDescription(referenceData)
        Me.myReferenceData = referenceData
    End Sub

    ''' <summary>
    ''' Gets the <see cref="Field" /> represented by this instance.
    ''' </summary>
    Public ReadOnly Property Field() As Field
        Get
            Return Me.myField
        End Get
    End Property

    ''' <summary>
    ''' Gets whether this field is skipped, e.g. the <see cref="Field" /> was of
    ''' type <see cref="DescriptionSkippedField" />.
    ''' </summary>
    Public ReadOnly Property IsSkipped() As Boolean
        Get
            ' True only for instances created by the skipped-field constructor.
            Return Me.myValue Is Nothing
        End Get
    End Property

    ''' <summary>
    ''' Gets whether this field value is set and not <b>DBNull.Value</b>.
    ''' </summary>
    Public ReadOnly Property HasValue() As Boolean
        Get
            ' False both for skipped fields and for DBNull.Value.
            Return Me.myValue Is Nothing = False And Convert.IsDBNull(Me.myValue) = False
        End Get
    End Property

    ''' <summary>
    ''' Gets the <see cref="Field.Value" /> of the <see cref="Field" /> represented
    ''' by this instance.
    ''' </summary>
    Public ReadOnly Property Value() As Object
        Get
            Return Me.myValue
        End Get
    End Property

    ''' <summary>
    ''' Gets the <see cref="Field.FormattedValue" /> of the <see cref="Field" />
    ''' represented by this instance.
    ''' </summary>
    Public ReadOnly Property FormattedValue() As String
        Get
            Return Me.myFormattedValue
        End Get
    End Property

    ''' <summary>
    ''' Gets a <see cref="RowDescriptionData" /> if the value of this field 
    ''' references a row in the master table.
    ''' </summary>
    Public ReadOnly Property ReferenceData() As RowDescriptionData
        Get
            Return Me.myReferenceData
        End Get
    End Property

    ''' <summary>
    ''' Gets the <see cref="System.Data.IDbTransaction" /> in which the description is evaluated.
    ''' </summary>
    ''' <value>The <b>Nothing</b> value if the row description is evaluated outside of a transaction.</value>
    Public ReadOnly Property Transaction() As IDbTransaction
        Get
            Return Me.myTransaction
        End Get
    End Property
End Class
