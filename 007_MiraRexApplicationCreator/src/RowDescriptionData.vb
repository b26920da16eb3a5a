''' <summary>
''' A container for a complete set of data individually 
''' formatted by a <see cref="RowDescriptionFormatter" />, available to
''' <see cref="IRowDescriptionFormatter" /> when formatting the <b>content</b> of
''' a row.
''' </summary>
''' <remarks>
''' This class contains all data that should be used by an 
''' <see cref="IRowDescriptionFormatter" /> when formatting a <see cref="Table.RowDescription" />.
''' </remarks>
Public Class RowDescriptionData
    Private myTable As Table
    Private myTransaction As IDbTransaction
    ''' <summary>
    ''' Created once and never replaced. Callers fill it in place, and formatters read the
    ''' entries in the order they were added.
    ''' </summary>
    Private myFieldData As RowDescriptionFieldDataCollection = New RowDescriptionFieldDataCollection()

    ''' <summary>
    ''' Creates a new instance.
    ''' </summary>
    ''' <param name="table">The <see cref="Table" /> this data is about.</param>
    Public Sub New(ByVal table As Table, ByVal transaction As IDbTransaction)
        If table Is Nothing Then
            Throw New ArgumentNullException("table")
        End If

        Me.myTable = table
        ' Nothing is accepted here, for descriptions evaluated outside a transaction.
        Me.myTransaction = transaction
    End Sub

    ''' <summary>
    ''' Gets the <see cref="Table" /> this data is about.
    ''' </summary>
    Public ReadOnly Property Table() As Table
        Get
            Return Me.myTable
        End Get
    End Property

    ''' <summary>
    ''' Gets the <see cref="IDbTransaction" /> in which database access to this row is wrapped.
    ''' </summary>
    Public ReadOnly Property Transaction() As IDbTransaction
        Get
            Return Me.myTransaction
        End Get
    End Property

    ''' <summary>
    ''' Gets a <see cref="RowDescriptionFieldDataCollection" /> of all 
    ''' <see cref="RowDescriptionFieldData" /> for the described row.
    ''' </summary>
    Public ReadOnly Property FieldData() As RowDescriptionFieldDataCollection
        Get
            Return Me.myFieldData
        End Get
    End Property
End Class
