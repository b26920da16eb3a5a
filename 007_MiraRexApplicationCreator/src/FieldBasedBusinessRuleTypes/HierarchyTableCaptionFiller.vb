' Maintains a full-path caption for rows of a self-referencing table: each row's complete caption
' is its parent's complete caption, a separator and its own formatted caption. The constructors
' accept either field objects or field names and check that all fields belong to the watched
' field's table. They end in NewInternal, which checks the field types and lengths and stores the
' fields. Action ignores which row changed and recomputes the complete caption of every live row
' in the table, looking parents up by their "ID" Guid.
Imports MiraRex.ApplicationCreator.FieldTypes
Namespace FieldBasedBusinessRuleTypes
Partial Public Class HierarchyTableCaptionFiller
    Inherits FieldBasedBusinessRuleBase


    Private myReferenceToParent As ReferenceField
    Private myCaptionField As Field
    Private mySepearator As String
    Private mycompleteCaptionField As StringField


    ''' <summary>
    ''' This overload uses " - " as the separator.
    ''' </summary>
    Public Sub New(ByVal watchedField As Field, ByVal referenceToParentField As ReferenceField, ByVal captionField As Field, ByVal completeCaptionField As StringField)
        MyBase.New(watchedField)
        Me.NewInternalByFields(referenceToParentField, captionField, completeCaptionField, " - ")
    End Sub

    Public Sub New(ByVal watchedField As Field, ByVal referenceToParentField As ReferenceField, ByVal captionField As Field, ByVal completeCaptionField As StringField, ByVal separator As String)
        MyBase.New(watchedField)
        Me.NewInternalByFields(referenceToParentField, captionField, completeCaptionField, separator)
    End Sub

    ''' <summary>
    ''' The name-based constructors also reject a null or empty separator; the field-based ones
    ''' accept any separator.
    ''' </summary>
    Public Sub New(ByVal watchedField As Field, ByVal referenceToParentFieldName As String, ByVal captionFieldName As String, ByVal completeCaptionFieldName As String, ByVal separator As String)
        MyBase.New(watchedField)
        Me.NewInternalByFieldNames(referenceToParentFieldName, captionFieldName, completeCaptionFieldName, separator)
    End Sub

    Public Sub New(ByVal watchedField As Field, ByVal referenceToParentFieldName As String, ByVal captionFieldName As String, ByVal completeCaptionFieldName As String)
        MyBase.New(watchedField)
        Me.NewInternalByFieldNames(referenceToParentFieldName, captionFieldName, completeCaptionFieldName, " - ")
    End Sub

    ''' <summary>
    ''' referenceToParentField is typed Field here because the name-based path passes fields taken
    ''' from the field collection, so the ReferenceField type is checked at run time.
    ''' </summary>
    Private Sub NewInternal(ByVal referenceToParentField As Field, ByVal captionField As Field, ByVal completeCaptionField As StringField, ByVal seperator As String)
        If Not TypeOf referenceToParentField Is ReferenceField Then Throw New ArgumentException("Reference To Parent Field must be a RefenceField.")
        If Not TypeOf completeCaptionField Is StringField Then Throw New ArgumentException("Complete Caption Field must be a StringField.")

        Dim captionStringfield As StringField = TryCast(captionField, StringField)

        ' Only a string caption field is compared; caption fields of other types pass without a
        ' length check.
        If captionStringfield IsNot Nothing AndAlso captionStringfield.MaxLength > completeCaptionField.MaxLength Then Throw New ArgumentException("Length of Complete Caption Field must be at least the length of Caption Field.")

        Me.myReferenceToParent = CType(referenceToParentField, ReferenceField)
        Me.myCaptionField = captionField
        Me.mycompleteCaptionField = completeCaptionField
        Me.mySepearator = seperator
    End Sub

    Private Sub NewInternalByFields(ByVal referenceToParentField As Field, ByVal captionField As Field, ByVal completeCaptionField As StringField, ByVal seperator As String)
        If referenceToParentField Is Nothing Then Throw New ArgumentNullException("referenceToParentField")
        If captionField Is Nothing Then Throw New ArgumentNullException("captionField")
        If completeCaptionField Is Nothing Then Throw New ArgumentNullException("completeCaptionField")

        ' Membership is checked by comparing each field's Parent with the watched field's table.
        If referenceToParentField.Parent IsNot Me.WatchedField.Parent Then Throw New ArgumentException("Reference to Parent Field must be a field of the same table as Watched Field.")
        If captionField.Parent IsNot Me.WatchedField.Parent Then Throw New ArgumentException("Caption Field must be a field of the same table as Watched Field.")
        If completeCaptionField.Parent IsNot Me.WatchedField.Parent Then Throw New ArgumentException("Caption Field must be a field of the same table as Watched Field.")

        NewInternal(referenceToParentField, captionField, completeCaptionField, seperator)
    End Sub

    Private Sub NewInternalByFieldNames(ByVal referenceToParentFieldName As String, ByVal captionFieldName As String, ByVal completeCaptionFieldName As String, ByVal seperator As String)
        If String.IsNullOrEmpty(referenceToParentFieldName) Then Throw New ArgumentNullException("referenceToParentFieldName")
        If String.IsNullOrEmpty(captionFieldName) Then Throw New ArgumentNullException("captionFieldName")
        If String.IsNullOrEmpty(completeCaptionFieldName) Then Throw New ArgumentNullException("completeCaptionFieldName")
        If String.IsNullOrEmpty(seperator) Then Throw New ArgumentNullException("seperator")

        Dim theTable As Table = Me.WatchedField.Parent
        Dim theFields As FieldCollection = theTable.Fields
        ' Names are resolved in the watched field's table, so a name that exists only in another
        ' table is rejected here.
        If Not theFields.Contains(referenceToParentFieldName) Then Throw New ArgumentException("Reference to Parent Field must be a field of the same table as Watched Field.")
        If Not theFields.Contains(captionFieldName) Then Throw New ArgumentException("Caption Field must be a field of the same table as Watched Field.")
        If Not theFields.Contains(completeCaptionFieldName) Then Throw New ArgumentException("Complete Caption Field must be a field of the same table as Watched Field.")

        NewInternal(theFields(referenceToParentFieldName), theFields(captionFieldName), CType(theFields(completeCaptionFieldName), StringField), seperator)
    End Sub

    Public Overrides Sub Action(ByVal args As ActionArgs)
        If args Is Nothing Then Throw New ArgumentNullException("args")
        Dim theTable As DataTable = args.Row.Table
        Dim referenceToParentColumn As DataColumn = theTable.Columns(myReferenceToParent.Name)
        Dim captionColumn As DataColumn = theTable.Columns(myCaptionField.Name)
        Dim completeCaptionColumn As DataColumn = theTable.Columns(mycompleteCaptionField.Name)
        ' Deleted and detached rows are left out. Every live row must have a Guid in its "ID"
        ' column, and a duplicate ID makes Add throw.
        Dim rowByID As New Generic.Dictionary(Of Guid, DataRow)
        For Each row As DataRow In theTable.Rows
            If row.RowState <> DataRowState.Deleted AndAlso row.RowState <> DataRowState.Detached Then rowByID.Add(CType(row("ID"), Guid), row)
        Next
        ' Rows with a null caption are skipped and keep their current complete caption.
        For Each row As DataRow In theTable.Rows
            If row.RowState <> DataRowState.Deleted AndAlso row.RowState <> DataRowState.Detached AndAlso Not Convert.IsDBNull(row(captionColumn)) Then
                Dim parentCaptionPart As String
                If Convert.IsDBNull(row(referenceToParentColumn)) Then
                    parentCaptionPart = String.Empty
                Else
                    ' The parent's complete caption is read as it stands when this row is reached,
                    ' so a parent processed earlier in this loop contributes its updated text. A
                    ' reference to a row that is not in rowByID makes the lookup throw. Example: a
                    ' root "Europe" gets "Europe", and its child "France" gets "Europe - France".
                    parentCaptionPart = CStr(rowByID(CType(row(referenceToParentColumn), Guid))(completeCaptionColumn)) & mySepearator
                End If
                Dim completeCaption As String = parentCaptionPart & myCaptionField.FormatValue(row(captionColumn))
                ' Equals returns False when the cell holds DBNull, so a missing complete caption
                ' is always filled in; an equal text causes no write.
                If Not completeCaption.Equals(row(completeCaptionColumn)) Then
                    row(completeCaptionColumn) = completeCaption
                End If
            End If
        Next
    End Sub
End Class
End Namespace
