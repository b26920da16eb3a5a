' Describes a set of proposed data changes as a tree: DataChangeRequestInfo holds RowRequests, and
' each RowRequest names a table, a row Guid and an insert, update or delete request, and holds
' FieldRequests that carry a new value, a previous value and a data type name. Validation and the
' German text description both walk this tree from the top down. Each level passes the change
' request and row request downward, so that filters and fields can see their context. Filters get
' a fresh TableRequestFilterArgs or FieldRequestFilterArgs for each row or field and decide what
' is written. PrepareForSerialization must run down the tree before serializing, and
' RecoverFromSerialization after deserializing, to swap DBNull previous values for Nothing and
' back and to refill row descriptions.
Imports MiraRex.Utilities
Imports MiraRex.Utilities.Collections

Namespace DataChangeRequests
#Region "Filter"
  ''' <summary>
  ''' Delivers the arguments for filters based on RowRequests.
  ''' </summary>
  Public Class TableRequestFilterArgs
    Dim myChangeRequest As DataChangeRequestInfo
    Dim myRowRequest As RowRequest

    ''' <summary>
    ''' Both arguments are checked here, so ChangeRequest and RowRequest never return Nothing for
    ''' the lifetime of the object.
    ''' </summary>
    Public Sub New(ByVal changeRequest As DataChangeRequestInfo, ByVal rowRequest As RowRequest)
      If changeRequest Is Nothing Then
        Throw New ArgumentNullException("changeRequest")
      End If

      If rowRequest Is Nothing Then
        Throw New ArgumentNullException("rowRequest")
      End If

      Me.myChangeRequest = changeRequest
      Me.myRowRequest = rowRequest
    End Sub

    Public ReadOnly Property ChangeRequest() As DataChangeRequestInfo
      Get
        Return Me.myChangeRequest
      End Get
    End Property

    Public ReadOnly Property RowRequest() As RowRequest
      Get
        Return Me.myRowRequest
      End Get
    End Property
  End Class

  ''' <summary>
  ''' Delivers the arguments for filters based on FieldRequests.
  ''' </summary>
  Public Class FieldRequestFilterArgs
    Inherits TableRequestFilterArgs

    Dim myFieldRequest As FieldRequest

    ''' <summary>
    ''' The base constructor checks changeRequest and rowRequest before fieldRequest is checked, so
    ''' a null change request is reported even when fieldRequest is also null.
    ''' </summary>
    Public Sub New(ByVal changeRequest As DataChangeRequestInfo, ByVal rowRequest As RowRequest, ByVal fieldRequest As FieldRequest)
      MyBase.New(changeRequest, rowRequest)
      If fieldRequest Is Nothing Then
        Throw New ArgumentNullException("fieldRequest")
      End If

      Me.myFieldRequest = fieldRequest
    End Sub

    Public ReadOnly Property FieldRequest() As FieldRequest
      Get
        Return Me.myFieldRequest
      End Get
    End Property

    ''' <summary>
    ''' Resolved anew on each read through the FieldRequest default indexer and RowRequest.Table. It
    ''' is Nothing for unknown or system fields, and RowRequest.Table throws for a system table.
    ''' </summary>
    Public ReadOnly Property Field() As Field
      Get
        Return Me.FieldRequest(Me.RowRequest.Table)
      End Get
    End Property
  End Class
#End Region

#Region "Description"
#Region "Field description"
  <Serializable()> _
  Public Class FieldRequest
    Inherits IdentifierNameValuePair

    ''' <summary>
    ''' Starts empty until set, although the setter rejects empty values. IsValid compares it for
    ''' exact equality with the field's DataType.FullName.
    ''' </summary>
    Dim myDataTypeName As String = String.Empty
    Public Property DataTypeName() As String
      Get
        Return Me.myDataTypeName
      End Get
      Set(ByVal value As String)
        If String.IsNullOrEmpty(value) Then Throw New PropertyNullException("DataType")
        Me.myDataTypeName = value
      End Set
    End Property

    ''' <returns>The field to which this field request refers or nothing if the field is unknown or is a system field.</returns>
    Default Public ReadOnly Property Field(ByVal table As Table) As Field
      Get
        ' The field is found by IdentifierName, which comes from the base pair.
        Dim result As Field = table.Fields(Me.IdentifierName)
        If result Is Nothing OrElse result.IsSystemField Then
          Return Nothing
        Else
          Return result
        End If
      End Get
    End Property

    Public Function IsValid(ByVal table As Table) As Boolean
      If Not (table Is Nothing) Then
        Dim field As Field = Me.Field(table)
        ' All three must hold: the field is known and not a system field, its DataType.FullName is
        ' the same string as DataTypeName, and GetValueErrorMessage reports no error for Value.
        ' For example, a request typed "System.String" against an Int32 field fails even if the
        ' value itself would pass.
        If Not (field Is Nothing) AndAlso (field.DataType.FullName = Me.DataTypeName) AndAlso (field.GetValueErrorMessage(Me.Value).Length = 0) Then
          Return True
        End If
      End If
      Return False
    End Function

    ''' <remarks>We assume that this field request belongs to the given row request which in turn belongs to the given change request!</remarks>
    Public Sub WriteDescription(ByVal changeRequest As DataChangeRequestInfo, ByVal rowRequest As RowRequest, ByVal isInsertRequest As Boolean, ByVal target As IO.TextWriter)
      If (changeRequest Is Nothing) Then Throw New ArgumentNullException("changeRequest")
      If (rowRequest Is Nothing) Then Throw New ArgumentNullException("rowRequest")
      If (target Is Nothing) Then Throw New ArgumentNullException("target")

      ' Field lines get two tabs, so they are indented one level deeper than the tab-indented row
      ' header that RowRequest writes.
      target.Write(ControlChars.Tab)
      If rowRequest.Table Is Nothing Then
        target.Write(ControlChars.Tab)
        target.Write("Feld aus unbekannter Tabelle: ")
        target.WriteLine(Me.IdentifierName)
      Else
        ' The field is looked up directly rather than through the Field indexer, so a system field
        ' still gets its FriendlyName written. It then fails IsValid and is reported as ":
        ' Ungültiger Wert".
        Dim Field As Field = rowRequest.Table.Fields(Me.IdentifierName)
        If Field Is Nothing Then
          target.Write(ControlChars.Tab)
          target.Write("Unbekanntes Feld: ")
          target.WriteLine(Me.IdentifierName)
        Else
          target.Write(ControlChars.Tab)
          target.Write(Field.FriendlyName)
          If Me.IsValid(rowRequest.Table) Then
            ' Previous values are shown only for updates, and only when their formatted text is
            ' non-empty. For example, an update from "Alt" to "Neu" gives a line like tab, tab,
            ' "Name: Alt => Neu".
            If Not isInsertRequest Then
              Dim previousDisplayValue As String = Field.FormatValue(Me.PreviousValue)
              If previousDisplayValue.Length > 0 Then
                target.Write(": ")
                target.Write(Field.FormatValue(Me.PreviousValue))
              End If
            End If
            Dim displayValue As String = Field.FormatValue(Me.Value)
            ' The arrow and new value are written when the formatted text is non-empty or the
            ' value is anything but DBNull, so an empty string still gives " => ". Only DBNull
            ' with empty formatting falls to " (leer)" for inserts or ": leeren" for updates.
            If (displayValue.Length > 0) OrElse (Not Convert.IsDBNull(Me.Value)) Then
              target.Write(" => ")
              target.WriteLine(Field.FormatValue(Me.Value))
            Else
              If isInsertRequest Then
                target.WriteLine(" (leer)")
              Else
                target.WriteLine(": leeren")
              End If
            End If
          Else
            ' For invalid requests neither value is formatted. Only the field name and the error
            ' marker are written.
            target.WriteLine(": Ungültiger Wert")
          End If
        End If
      End If
    End Sub

    ''' <summary>
    ''' No validation is done on this value. DBNull stands for a database null while in memory.
    ''' </summary>
    Dim myPreviousValue As Object
    Public Property PreviousValue() As Object
      Get
        Return Me.myPreviousValue
      End Get
      Set(ByVal value As Object)
        Me.myPreviousValue = value
      End Set
    End Property

    ''' <summary>
    ''' DBNull is replaced by Nothing before serializing, after the base class has prepared its own
    ''' state.
    ''' </summary>
    Public Overrides Sub PrepareForSerialization()
      MyBase.PrepareForSerialization()
      If Convert.IsDBNull(Me.PreviousValue) Then
        Me.PreviousValue = Nothing
      End If
    End Sub

    Public Overrides Sub RecoverFromSerialization()
      MyBase.RecoverFromSerialization()
      ' Both a serialized DBNull and a previous value that was genuinely Nothing come back as
      ' DBNull, so the round trip does not keep them apart.
      If Me.PreviousValue Is Nothing Then
        Me.PreviousValue = DBNull.Value
      End If
    End Sub
  End Class

  <Serializable()> _
  Public Class FieldRequestCollection
    Inherits UniquePropertyItemsCollection(Of String, FieldRequest)
    Implements ISerializationPreparation

    ''' <summary>
    ''' RowRequest always passes True here for checkChanges.
    ''' </summary>
    Public Sub New(ByVal checkChanges As Boolean)
      MyBase.New(checkChanges)
    End Sub

    ''' <remarks>We assume that this field request collection belongs to the given row request which in turn belongs to the given change request!</remarks>
    Public Overloads Sub WriteDescription(ByVal changeRequest As DataChangeRequestInfo, ByVal rowRequest As RowRequest, ByVal isInsertRequest As Boolean, ByVal fieldFilter As FieldRequestFilter, ByVal target As IO.TextWriter)
      If (changeRequest Is Nothing) Then Throw New ArgumentNullException("changeRequest")
      If (rowRequest Is Nothing) Then Throw New ArgumentNullException("rowRequest")
      If (fieldFilter Is Nothing) Then Throw New ArgumentNullException("fieldFilter")
      If (target Is Nothing) Then Throw New ArgumentNullException("target")

      For Each request In Me
        ' A new args object is built for each field. A filter returning False skips only that
        ' field, and the others are still written in collection order.
        If fieldFilter(New FieldRequestFilterArgs(changeRequest, rowRequest, request)) Then
          request.WriteDescription(changeRequest, rowRequest, isInsertRequest, target)
        End If
      Next
    End Sub

    ''' <summary>
    ''' An empty collection counts as valid. Checking stops at the first invalid field request.
    ''' </summary>
    Public Overloads Function IsValid(ByVal table As Table) As Boolean
      For Each fieldRequest In Me
        If Not fieldRequest.IsValid(table) Then
          Return False
        End If
      Next
      Return True
    End Function

    Public Sub PrepareForSerialization() Implements ISerializationPreparation.PrepareForSerialization
      For Each fieldRequest In Me
        fieldRequest.PrepareForSerialization()
      Next
    End Sub

    Public Sub RecoverFromSerialization() Implements ISerializationPreparation.RecoverFromSerialization
      For Each fieldRequest In Me
        fieldRequest.RecoverFromSerialization()
      Next
    End Sub
  End Class
#End Region

#Region "Record description"
  <Serializable()> _
  Public Class RowRequest
    Implements ISerializationPreparation

    ''' <summary>
    ''' Starts empty until set, though the setter rejects empty names. A RowRequest built by the
    ''' parameterless constructor therefore has no table until TableName is assigned.
    ''' </summary>
    Dim myTableName As String = String.Empty
    Public Property TableName() As String
      Get
        Return Me.myTableName
      End Get
      Set(ByVal value As String)
        If String.IsNullOrEmpty(value) Then Throw New PropertyNullException("TableName")
        Me.myTableName = value
      End Set
    End Property

    Public ReadOnly Property Table() As Table
      Get
        ' The table is looked up on every read in the global DefaultObjects application
        ' description. An unknown name yields Nothing, while a system table throws, so every
        ' caller of Table, including IsValid and the field description, can throw.
        Dim result As Table = DefaultObjects.ApplicationDescription.Database.Tables(Me.TableName)
        If result IsNot Nothing AndAlso result.IsSystemTable Then
          Throw New InvalidOperationException(
            "RowRequests are invalid for system tables."
          )
        End If
        Return result
      End Get
    End Property

    ''' <summary>
    ''' Guid.Empty makes IsValid return False.
    ''' </summary>
    Dim myRowId As System.Guid
    Public Property RowId() As System.Guid
      Get
        Return Me.myRowId
      End Get
      Set(ByVal value As System.Guid)
        Me.myRowId = value
      End Set
    End Property

    Dim myRequest As TableRequest
    Public Property Request() As TableRequest
      Get
        Return Me.myRequest
      End Get
      Set(ByVal value As TableRequest)
        Me.myRequest = value
      End Set
    End Property

    Dim myOriginalRowDescription As String = String.Empty
    ''' <summary>
    ''' The setter maps Nothing to an empty string, so this property never returns Nothing.
    ''' </summary>
    Public Overloads Property OriginalRowDescription() As String
      Get
        Return Me.myOriginalRowDescription
      End Get
      Set(ByVal value As String)
        If value Is Nothing Then
          Me.myOriginalRowDescription = String.Empty
        Else
          Me.myOriginalRowDescription = value
        End If
      End Set
    End Property

    Dim myFieldRequests As New FieldRequestCollection(True)
    Public ReadOnly Property FieldRequests() As FieldRequestCollection
      Get
        Return Me.myFieldRequests
      End Get
    End Property

    ''' <summary>
    ''' No original row description is captured here. It stays empty until it is set or until
    ''' RecoverFromSerialization fills it.
    ''' </summary>
    Public Sub New()
      ' Initialisation by public properties.
    End Sub

    ''' <summary>
    ''' The order matters: TableName, RowId and Request must be set before SetOriginalRowDescription
    ''' reads them. The TableName setter throws on an empty name, and Table throws for a system
    ''' table.
    ''' </summary>
    Public Sub New(ByVal tableName As String, ByVal rowId As System.Guid, ByVal request As TableRequest)
      Me.TableName = tableName
      Me.RowId = rowId
      Me.Request = request
      Me.SetOriginalRowDescription()
    End Sub

    Private Sub SetOriginalRowDescription()
      ' Inserts have no existing row to describe. A description already set, for instance restored
      ' after deserialization, is kept. Otherwise it is read from Table, and stays empty when the
      ' table is unknown.
      If Me.Request = TableRequest.Insert Then
        Me.myOriginalRowDescription = String.Empty
      ElseIf String.IsNullOrEmpty(Me.myOriginalRowDescription) Then
        Dim table As Table = Me.Table
        If table IsNot Nothing Then
          Me.myOriginalRowDescription = table.RowDescription(Me.RowId)
        End If
      End If
    End Sub

    ''' <remarks>We assume that this record request belongs to the given change request!</remarks>
    Public Overloads Sub WriteDescription( _
      ByVal changeRequest As DataChangeRequestInfo, _
      ByVal fieldFilter As FieldRequestFilter, _
      ByVal target As IO.TextWriter _
    )
      If (changeRequest Is Nothing) Then Throw New ArgumentNullException("changeRequest")
      If (fieldFilter Is Nothing) Then Throw New ArgumentNullException("fieldFilter")
      If (target Is Nothing) Then Throw New ArgumentNullException("target")

      ' The table is looked up directly instead of through Table, so the header part does not go
      ' through the system-table check. An unknown table gives one line and no field lines.
      Dim Table As Table = DefaultObjects.ApplicationDescription _
                          .Database.Tables(Me.TableName)
      If Table Is Nothing Then
        target.Write("Unbekannte Datei: ")
        target.WriteLine(Me.TableName)
      Else
        target.Write(Table.FriendlyName)
        target.WriteLine(":")
        target.Write(ControlChars.Tab)
        ' Any other request value writes no action line, but the original row description still
        ' follows.
        Select Case Me.Request
          Case TableRequest.Insert
            target.WriteLine("Neuen Datensatz anlegen")
          Case TableRequest.Update
            target.WriteLine("Vorhandenen Datensatz ändern:")
          Case TableRequest.Delete
            target.WriteLine("Vorhandenen Datensatz löschen:")
          Case Else
            ' nothing to do
        End Select
        ' Only updates and deletes have an existing row, so only they get the description captured
        ' when the request was built.
        If Me.Request <> TableRequest.Insert Then
          target.Write(ControlChars.Tab)
          target.WriteLine(myOriginalRowDescription)
        End If
        ' Deletes list no fields. For other requests, FirstOrDefault acts as an "any" test, so the
        ' blank line and field list appear only if some field passes the filter. The first
        ' matching field is then filtered again in FieldRequestCollection.WriteDescription.
        If Me.Request <> TableRequest.Delete Then
          If Me.FieldRequests.FirstOrDefault( _
                                Function(fieldRequest As FieldRequest) _
                                  fieldFilter( _
                                    New FieldRequestFilterArgs(changeRequest, Me, fieldRequest) _
                                  ) _
                              ) _
             Is Nothing _
          Then
            'There is no field request to be written
          Else
            target.WriteLine()
            ' The insert flag tells each FieldRequest to skip previous values and to write "
            ' (leer)" instead of ": leeren".
            Me.FieldRequests.WriteDescription(changeRequest, Me, Me.Request = TableRequest.Insert, fieldFilter, target)
          End If
        End If
      End If
    End Sub

    ''' <summary>
    ''' A row is valid only with a known table, a non-empty RowId and all field requests valid. A
    ''' delete with no field requests therefore passes if its table and id are fine, while a system
    ''' table throws rather than returning False.
    ''' </summary>
    Public Function IsValid() As Boolean
      Dim table As Table = Me.Table
      If Not (table Is Nothing) Then
        If Me.RowId <> Guid.Empty Then
          Return FieldRequests.IsValid(table)
        End If
      End If
      Return False
    End Function

    Public Sub PrepareForSerialization() Implements ISerializationPreparation.PrepareForSerialization
      Me.FieldRequests.PrepareForSerialization()
    End Sub

    Public Sub RecoverFromSerialization() Implements ISerializationPreparation.RecoverFromSerialization
      ' The description is refilled before the fields recover. SetOriginalRowDescription keeps a
      ' non-empty description, so only an empty one is read again through Table.RowDescription.
      Me.SetOriginalRowDescription()
      Me.FieldRequests.RecoverFromSerialization()
    End Sub
  End Class

  <Serializable()> _
  Public Class RowRequestCollection
    Inherits UniqueReferenceItemsCollection(Of RowRequest)
    Implements ISerializationPreparation

    Public Sub New()
    End Sub

    ''' <remarks>We assume that this record request collection belongs to the given change request!</remarks>
    Public Overloads Sub WriteDescription(ByVal changeRequest As DataChangeRequestInfo, ByVal tableFilter As TableRequestFilter, ByVal fieldFilter As FieldRequestFilter, ByVal target As IO.TextWriter)
      If (changeRequest Is Nothing) Then Throw New ArgumentNullException("changeRequest")
      If (tableFilter Is Nothing) Then Throw New ArgumentNullException("tableFilter")
      If (fieldFilter Is Nothing) Then Throw New ArgumentNullException("fieldFilter")
      If (target Is Nothing) Then Throw New ArgumentNullException("target")

      ' Puts a blank line between written rows only, never before the first or after the last.
      ' Rows rejected by the table filter do not count, so with three rows and the second filtered
      ' out, the output is row one, a blank line, then row three.
      Dim isFirstEntry As Boolean = True
      For Each request In Me
        If tableFilter(New TableRequestFilterArgs(changeRequest, request)) Then
          If isFirstEntry Then
            isFirstEntry = False
          Else
            target.WriteLine()
          End If
          request.WriteDescription(changeRequest, fieldFilter, target)
        End If
      Next
    End Sub

    ''' <summary>
    ''' An empty collection is valid. Checking stops at the first invalid row, and a row on a system
    ''' table throws through RowRequest.Table.
    ''' </summary>
    Public Overloads Function IsValid() As Boolean
      For Each request In Me
        If Not request.IsValid() Then
          Return False
        End If
      Next
      Return True
    End Function

    Public Sub PrepareForSerialization() Implements ISerializationPreparation.PrepareForSerialization
      For Each rowRequest In Me
        rowRequest.PrepareForSerialization()
      Next
    End Sub

    Public Sub RecoverFromSerialization() Implements ISerializationPreparation.RecoverFromSerialization
      For Each rowRequest In Me
        rowRequest.RecoverFromSerialization()
      Next
    End Sub
  End Class
#End Region

  ''' <summary>
  ''' Stores all data for one set of change requests.
  ''' </summary>
  <Serializable()> _
  Public Class DataChangeRequestInfo
    Implements ISerializationPreparation

#Region "RowRequests"
    ''' <summary>
    ''' Created once with the object and exposed read-only, so callers change its contents but never
    ''' replace it.
    ''' </summary>
    Dim myRowRequests As New RowRequestCollection
    Public ReadOnly Property RowRequests() As RowRequestCollection
      Get
        Return Me.myRowRequests
      End Get
    End Property
#End Region

#Region "Provide description"
    Public Overloads Sub WriteDescription(ByVal target As IO.TextWriter)
      ' Accept-all filters, so every row and every field is described.
      Me.WriteDescription(target, Function(args As TableRequestFilterArgs) True, Function(args As FieldRequestFilterArgs) True)
    End Sub

    Public Overloads Sub WriteDescription(ByVal target As IO.TextWriter, ByVal tableFilter As TableRequestFilter, ByVal fieldFilter As FieldRequestFilter)
      ' The arguments are checked here, although each lower level checks them again before
      ' writing.
      If (target Is Nothing) Then Throw New ArgumentException("target")
      If (tableFilter Is Nothing) Then Throw New ArgumentNullException("tableFilter")
      If (fieldFilter Is Nothing) Then Throw New ArgumentNullException("fieldFilter")

      Me.RowRequests.WriteDescription(Me, tableFilter, fieldFilter, target)
    End Sub

    Public Overloads Function GetDescription() As String
      Return Me.GetDescription(Function(args As TableRequestFilterArgs) True, Function(args As FieldRequestFilterArgs) True)
    End Function

    Public Overloads Function GetDescription(ByVal tableFilter As TableRequestFilter, ByVal fieldFilter As FieldRequestFilter) As String
      ' The text is built in memory. ToString runs before the Using block disposes the writer on
      ' return.
      Using Writer As New IO.StringWriter()
        Me.WriteDescription(Writer, tableFilter, fieldFilter)
        Return Writer.ToString()
      End Using
    End Function
#End Region

#Region "Validity"
    Public Function IsValid() As Boolean
      ' A change request with no row requests is valid.
      Return RowRequests.IsValid()
    End Function
#End Region

#Region "Serialization"
    Public Sub PrepareForSerialization() Implements ISerializationPreparation.PrepareForSerialization
      Me.RowRequests.PrepareForSerialization()
    End Sub

    Public Sub RecoverFromSerialization() Implements ISerializationPreparation.RecoverFromSerialization
      Me.RowRequests.RecoverFromSerialization()
    End Sub
#End Region
  End Class
#End Region

End Namespace
