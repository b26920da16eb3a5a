Imports System.Globalization
Imports MiraRex.ApplicationCreator.SqlServer
Imports MiraRex.Utilities.Collections

''' <summary>
''' A RowValidator encapsulates logic to validate the content of <see cref="DataRow" />s in a 
''' <see cref="ViewTable" />, with support for SQL Server validation also.
''' </summary>
''' <remarks>
''' To be validated on both client and server, implementations must <b>provide an 
''' implementation of the <see cref="AddSqlServerCheckExpression" /> method</b> that will 
''' add a <c>WHERE</c> expression describing the valid types of values in a <b>row of the Table</b>.
''' </remarks>
Public MustInherit Class RowValidatorBase
    Implements ISqlServerCheckable, IExcludePropertyFromDocumentation, ICheckableFromParentTable

    ''' <summary>
    ''' A class with information about the current state of the row whose state should be 
    ''' checked.
    ''' </summary>
    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1702:CompoundWordsShouldBeCasedCorrectly", MessageId:="CheckRow")> _
    Public Class CheckRowArgs
        ''' <summary>
        ''' Row, view table and row cache are fixed at construction and never Nothing.
        ''' ErrorMessage and FocusField carry the validator's result back to the caller.
        ''' </summary>
        Private myRow As DataRow
        Private myViewTable As ViewTable
        Private myErrorMessage As String = String.Empty
        Private myFocusField As Field
        Private myRowCache As ReadOnlyRowCache

        Public Sub New(ByVal row As DataRow, ByVal viewTable As ViewTable, ByVal rowCache As ReadOnlyRowCache)
            If row Is Nothing Then
                Throw New ArgumentNullException("row")
            End If

            If viewTable Is Nothing Then
                Throw New ArgumentNullException("viewTable")
            End If

            If rowCache Is Nothing Then
                Throw New ArgumentNullException("rowCache")
            End If

            Me.myRow = row
            Me.myViewTable = viewTable
            Me.myRowCache = rowCache
        End Sub

        Public ReadOnly Property Row() As DataRow
            Get
                Return Me.myRow
            End Get
        End Property

        Public ReadOnly Property ViewTable() As ViewTable
            Get
                Return Me.myViewTable
            End Get
        End Property

        Public ReadOnly Property RowCache() As ReadOnlyRowCache
            Get
                Return Me.myRowCache
            End Get
        End Property

        Public Property ErrorMessage() As String
            Get
                Return Me.myErrorMessage
            End Get
            Set(ByVal Value As String)
                ' Nothing is stored as String.Empty, so readers can test the length without a
                ' null check. The validators in this code set a message only when a check
                ' fails.
                If Value Is Nothing Then
                    Me.myErrorMessage = String.Empty
                Else
                    Me.myErrorMessage = Value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Stays Nothing unless a validator names the field to focus.
        ''' </summary>
        Public Property FocusField() As Field
            Get
                Return Me.myFocusField
            End Get
            Set(ByVal Value As Field)
                Me.myFocusField = Value
            End Set
        End Property

        Public ReadOnly Property Transaction() As System.Data.IDbTransaction
            Get
                ' Delegates to the row cache, which the constructor guarantees is set.
                Return myRowCache.Transaction
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Fixed at construction. Warn validators never report a server-side check.
    ''' </summary>
    Private myAction As RowValidatorAction

    ''' <summary>
    ''' Called on client side to check validity of a row.
    ''' </summary>
    ''' <param name="args">A container of data related to this method invocation.</param>
    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1702:CompoundWordsShouldBeCasedCorrectly", MessageId:="CheckRow")> _
    Public MustOverride Sub CheckRow(ByVal args As CheckRowArgs)

    ''' <summary>
    ''' Creates a new instance.
    ''' </summary>
    ''' <param name="action">The action for an invalid value.</param>
    Protected Sub New(ByVal action As RowValidatorAction)
        Me.myAction = action
    End Sub

    ''' <summary>
    ''' Returns the <see cref="RowValidatorBase.Action" /> for an invalid value.
    ''' </summary>
    Public ReadOnly Property Action() As RowValidatorAction
        Get
            Return myAction
        End Get
    End Property

    ''' <summary>
    ''' Provides access to the value of a <see cref="Field" /> in the row.
    ''' </summary>
    Default Protected ReadOnly Property FieldValue(ByVal args As CheckRowArgs, ByVal field As Field) As Object
        Get
            ' The column name comes from the view table's display field, so the field must be
            ' among that view table's display fields. An empty column yields DBNull.Value, not
            ' Nothing.
            Return args.Row(args.ViewTable.DisplayFields.Find(field).Name)
        End Get
    End Property

    ''' <summary>
    ''' Provides access to a specific version of the value of a <see cref="Field" /> in the row.
    ''' </summary>
    ''' <param name="version">The version to provide, or 
    ''' <b>Nothing</b> if the row does not have a version of the specified kind.</param>
    Default Protected ReadOnly Property FieldValue(ByVal args As CheckRowArgs, ByVal field As Field, ByVal version As DataRowVersion) As Object
        Get
            ' The DataRow indexer throws for a missing version, such as Original on an added
            ' row or Proposed outside an edit. This returns Nothing instead.
            If Not args.Row.HasVersion(version) Then
                Return Nothing
            End If

            Return args.Row(args.ViewTable.DisplayFields.Find(field).Name, version)
        End Get
    End Property

    ''' <summary>
    ''' When overridden, adds a condition that must be met for every row in the database table 
    ''' that will be called when the table does not contain erroneous data.
    ''' </summary>
    ''' <remarks>
    ''' Implementations must override this method if they wish to be enforced on server side
    ''' also and do not return an invalid value when called.
    ''' </remarks>
    Public Overridable Sub AddSqlServerCheckExpression(ByVal conditionBuilder As ConditionBuilder) Implements SqlServer.ISqlServerCheckable.AddSqlServerCheckExpression
    End Sub

    ''' <summary>
    ''' Gets a whether this <see cref="RowValidator" /> has a parametrized SQL Server <c>WHERE</c> constraint.
    ''' </summary>
    Public ReadOnly Property HasSqlServerCheckExpression() As Boolean Implements SqlServer.ISqlServerCheckable.HasSqlServerCheckExpression
        Get
            ' A warning never becomes a server-side constraint, whatever the override would
            ' add.
            If Me.Action = RowValidatorAction.Warn Then
                Return False
            End If

            ' A throwaway builder is filled on every read, so each read runs the override
            ' once. A validator counts only if its override actually adds a condition.
            Dim builder As New ConditionBuilder()
            Me.AddSqlServerCheckExpression(builder)
            Return builder.HasCondition
        End Get
    End Property

    ''' <summary>
    ''' Used as the link text in RowValidatorCollection.Document. The base returns the full type
    ''' name.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return MyBase.ToString()
    End Function

    Public Function ExcludeFullTypeNameFromDocumentation() As Boolean Implements IExcludePropertyFromDocumentation.ExcludeFullTypeNameFromDocumentation
        Return False
    End Function

    Public Function ExcludePropertyFromDocumentation(ByVal propertyName As String) As Boolean Implements IExcludePropertyFromDocumentation.ExcludePropertyFromDocumentation
        ' Only the property named Type is left out of the generated documentation.
        Return (propertyName = "Type")
    End Function

    Public Overridable Sub CheckFromParentTable(ByVal parentTable As Table) Implements ICheckableFromParentTable.CheckFromParentTable
        ' The base implementation checks only the argument and does not inspect the table.
        If parentTable Is Nothing Then
            Throw New ArgumentNullException("parentTable")
        End If
    End Sub
End Class

''' <summary>
''' Represents a collection of <see cref="RowValidator" /> instances.
''' </summary>
Public Class RowValidatorCollection
    Inherits UniqueReferenceItemsCollection(Of RowValidatorBase)
    Implements IDocumentAsProperty

#Region "Public Methods"
    ''' <summary>
    ''' Returns the number of the validator which is executed on SQL Server, where the constraints
    ''' of all validators must be combined into one single CHECK constraint.
    ''' </summary>
    ''' <exception cref="ArgumentException">The validator is not a member of this collection.</exception>
    ''' <returns>The validator number on SQL Server side if the validator has a
    ''' <see cref="RowValidatorBase.HasSqlServerCheckExpression" />, or <b>-1</b> if it
    ''' does not.</returns>
    Public Function GetServerSideValidationNumber(ByVal validator As RowValidatorBase) As Integer
        If validator Is Nothing Then
            Throw New ArgumentNullException("validator")
        End If

        ' Numbers are 1-based and count only validators with a server check, in collection
        ' order. Example: A with a check, B set to Warn and C with a check give A = 1, B = -1
        ' and C = 2.
        Dim result As Integer = 0
        For Each testValidator As RowValidatorBase In Me
            ' Read once per validator, because each read rebuilds the whole condition.
            Dim hasCheckExpression As Boolean = testValidator.HasSqlServerCheckExpression

            If hasCheckExpression Then
                result += 1
            End If

            ' Compared by reference identity, not Equals. When this validator has a check, the
            ' counter already includes it.
            If testValidator Is validator Then
                If hasCheckExpression Then
                    Return result
                End If

                Return -1
            End If
        Next

        ' Reached only when the loop never met this instance.
        Throw New ArgumentException("This RowValidator is not a member of this collection.", "validator")
    End Function

    ''' <summary>
    ''' Returns the highest server side validation number, or <b>-1</b> if no validator
    ''' in this collection has a <see cref="RowValidatorBase.HasSqlServerCheckExpression" />.
    ''' </summary>
    Public Function GetHighestServerSideValidationNumber() As Integer
        ' The result is the number of validators with a server check, which is also the number
        ' the last such validator gets (2 in the example above). A count of 0 is reported as
        ' -1, matching the no-check value of GetServerSideValidationNumber.
        Dim result As Integer = 0

        For Each testValidator As RowValidatorBase In Me
            If testValidator.HasSqlServerCheckExpression Then
                result += 1
            End If
        Next
        If result = 0 Then
            Return -1
        Else
            Return result
        End If
    End Function

    Public Sub Document(ByVal doc As HtmlDocumenter, ByVal table As Table)
        ' Every IncreaseHeadingLevel in this method is matched by a DecreaseHeadingLevel on
        ' both branches, so the caller's heading level is restored.
        doc.IncreaseHeadingLevel()

        doc.Heading(String.Format(CultureInfo.InvariantCulture, "Row Validators ({0})", Me.Count))

        If Me.Count = 0 Then
            doc.Paragraph("(None)")
        Else
            doc.IncreaseHeadingLevel()

            doc.Heading("Overview")
            doc.TableBegin()
            doc.TableRowBegin()
            doc.TableCell("Index")
            doc.TableCell("Type")
            doc.TableCell("Action")
            doc.TableCell("Persisted CHECK expression")
            doc.TableRowEnd()
            ' Starts at 0, so documentation indices are 0-based, unlike the 1-based server
            ' numbers.
            Dim index As Integer
            For Each validator As RowValidatorBase In Me
                doc.TableRowBegin()
                doc.TableCell(index.ToString())
                doc.TableCellBegin()
                ' The anchor name must match the bookmark written in the Details loop. Both
                ' loops walk the collection in the same order with the same index. The link
                ' targets the .html file named after the table.
                doc.BookmarkExternalLink(table.Name & ".html", validator.ToString(), "Table_" & table.Name & "_RowValidator_" & index.ToString())
                doc.TableCellEnd()
                doc.TableCell(validator.Action.ToString())
                Dim builder As New ConditionBuilder()
                ' Shown for every validator, including Warn ones whose condition is never
                ' enforced on the server.
                validator.AddSqlServerCheckExpression(builder)
                doc.TableCell(builder.ToString())
                doc.TableRowEnd()
                index += 1
            Next
            doc.TableEnd()

            doc.Heading("Details")
            doc.TableBegin()
            doc.TableRowBegin()
            doc.TableCell("Type")
            doc.TableCell("Properties")
            doc.TableRowEnd()
            ' Reset so the bookmark names line up with the overview links.
            index = 0
            For Each validator As RowValidatorBase In Me
                doc.TableRowBegin()
                doc.TableCellBegin()
                doc.Bookmark("Table_" & table.Name & "_RowValidator_" & index.ToString())
                doc.Text(validator.GetType().Name)
                doc.TableCellEnd()
                doc.TableCellBegin()
                doc.ListBegin()
                Dim builder As New ConditionBuilder()
                validator.AddSqlServerCheckExpression(builder)
                doc.ListEntry("Persisted CHECK expression = " & builder.ToString())
                doc.DocumentPublicProperties(validator)
                doc.ListEnd()
                doc.TableCellEnd()
                doc.TableRowEnd()
                index += 1
            Next
            doc.TableEnd()

            doc.DecreaseHeadingLevel()
        End If

        doc.DecreaseHeadingLevel()
    End Sub
#End Region

    Public Sub DocumentAsProperty(ByVal propertyName As String, ByVal doc As HtmlDocumenter) Implements IDocumentAsProperty.DocumentAsProperty

    End Sub
End Class
