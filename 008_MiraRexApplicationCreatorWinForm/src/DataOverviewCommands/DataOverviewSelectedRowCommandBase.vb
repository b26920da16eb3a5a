Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.DataOverview

Namespace DataOverviewCommands

    ''' <summary>
    ''' Implementes common tasks of <see cref="DataOverviewCommandBase">data overview commands</see>
    ''' that act on a <see cref="GuidField">field</see> of the selected row of the current query.
    ''' </summary>
    ''' <remarks>
    ''' A selected row command is one that requires the current selected row to have a <see cref="Guid"/>
    ''' encoded in a specific field of the <see cref="Query.OutputFields"/>.
    ''' </remarks>
    Public MustInherit Class DataOverviewSelectedRowCommandBase
        Inherits DataOverviewCommandBase

        ''' <summary>
        ''' Initializes a new instance of the <see cref="DataOverviewSelectedRowCommandBase"/> class with the specified name and field and the indicator, wether the command will lead to opening a form.
        ''' </summary>
        ''' <param name="name">The name of the command.</param>
        ''' <param name="field">The <see cref="Field"/> on whose value the command will work.</param>
        ''' <param name="willOpenForm">Specifies wether the execution of the command will lead to opening a form.</param>
        ''' <exception cref="ArgumentNullException"><paramref name="field"/> = Nothing.</exception>
        ''' <exception cref="ArgumentException"><paramref name="field"/> does not belong to a table.</exception>
        Protected Sub New(name As String, field As PrimaryKeyField, willOpenForm As Boolean)
            ' Holds the table of the field itself. The ReferenceField constructor instead holds
            ' the table that the reference points to.
            MyBase.New(name, willOpenForm)
            If field Is Nothing Then Throw New ArgumentNullException("field")
            ' A primary key field without a parent table cannot name the table whose form would be
            ' opened, so it is rejected here rather than failing later in Execute.
            If field.Parent Is Nothing Then Throw New ArgumentException("field must belong to a table.", "field")
            Me.myField = field
            Me.myTable = field.Parent
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the <see cref="DataOverviewSelectedRowCommandBase"/> class with the specified name and field and the indicator, wether the command will lead to opening a form.
        ''' </summary>
        ''' <param name="name">The name of the command.</param>
        ''' <param name="field">The <see cref="Field"/> on whose value the command will work.</param>
        ''' <param name="willOpenForm">Specifies wether the execution of the command will lead to opening a form.</param>
        ''' <exception cref="ArgumentNullException"><paramref name="field"/> = Nothing.</exception>
        Protected Sub New(name As String, field As ReferenceField, willOpenForm As Boolean)
            MyBase.New(name, willOpenForm)
            If field Is Nothing Then Throw New ArgumentNullException("field")
            Me.myField = field
            ' For a reference field, Table is the referenced master table, not the table that
            ' contains the field. The selected Guid is therefore treated as a key of that master
            ' table.
            Me.myTable = field.MasterTable
        End Sub

        ''' <summary>
        ''' Stores the <see cref="Field"/> on whose value the command will work.
        ''' </summary>
        Private myField As GuidField

        ''' <summary>
        ''' Stores the table to which <see cref="Field"/> belongs.
        ''' </summary>
        Private myTable As Table

        ''' <summary>
        ''' Gets the field on whose value the command will work.
        ''' </summary>
        Protected ReadOnly Property Field() As GuidField
            Get
                Return Me.myField
            End Get
        End Property

        ''' <summary>
        ''' Gets the table to which <see cref="Field"/> belongs.
        ''' </summary>
        Protected ReadOnly Property Table() As Table
            Get
                Return Me.myTable
            End Get
        End Property

        ''' <summary>
        ''' Determines the value of <see cref="Field"/> for the selected row.
        ''' </summary>
        ''' <param name="args">The <see cref="DataOverviewCommandArgs"/> to determine the value from.</param>
        ''' <returns>The value of <see cref="Field"/> of the selected row or <see cref="Guid.Empty"/>.</returns>
        ''' <exception cref="ArgumentNullException"><paramref name="args"/> = Nothing.</exception>
        Protected Function GetFieldGuid(args As DataOverviewCommandArgs) As Guid
            ' Because of this check, CanExecute also throws for Nothing args instead of returning
            ' False.
            If args Is Nothing Then Throw New ArgumentNullException("args")
            Return args.GuidValue(Me.Field)
        End Function

        ''' <summary>
        ''' Determines wether this command can be executed for the selected items of the provided data overview command args. This means that the selected row is available, able to retrieve <see cref="Field"/> and that its value is not <see cref="Guid.Empty"/>.
        ''' </summary>
        ''' <param name="args">The <see cref="DataOverviewCommandArgs"/> to test against.</param>
        ''' <returns>True if the command can be executed with the selected items of the provided data overview command args, False otherwise.</returns>
        ''' <seealso cref="DataOverviewSelectedRowCommandBase.GetFieldGuid(DataOverviewCommandArgs)"/>
        Public Overrides Function CanExecute(args As DataOverviewCommandArgs) As Boolean
            ' Guid.Empty is the value that means no usable record. Subclasses can rely on Execute
            ' receiving a non-empty Guid only when this returned True.
            Return Me.GetFieldGuid(args) <> Guid.Empty
        End Function

    End Class

End Namespace
