Imports MiraRex.ApplicationCreator.DataChangeRequests

Namespace TableTypes

  ''' <summary>
  ''' Wird ausgelöst, wenn die Ausführung einer Datenänderungsanforderung fehlschlägt
  ''' </summary>
  <Serializable>
  Public Class DataChangeRequestExecutionException
    Inherits Exception

    Public Sub New()
      MyBase.New
    End Sub

    Public Sub New(message As String)
      MyBase.New(message)
    End Sub

    Public Sub New(message As String, inner As Exception)
      MyBase.New(message, inner)
    End Sub

    ''' <summary>
    ''' Needed so the exception can be deserialized, which the Serializable attribute requires of
    ''' derived exceptions.
    ''' </summary>
    Protected Sub New(info As Runtime.Serialization.SerializationInfo,
          context As Runtime.Serialization.StreamingContext)
      MyBase.New(info, context)
    End Sub

  End Class

  ''' <summary>
  ''' Einstellungen für das Ausführen einer Datenänderungsanforderungen
  ''' </summary>
  Public Class DataChangeRequestExecutedEventArgs
    Inherits EventArgs

    'Datensatz in der Datenänderungsanfrage-Tabelle
    Private myRequestRow As Data.DataRow
    ''' <summary>
    ''' Datensatz in der Datenänderungsanfrage-Tabelle
    ''' </summary>
    ''' <value>Die auszuführende Datenänderungsanforderung</value>
    ''' <returns>Die auszuführende Datenänderungsanforderung</returns>
    Public ReadOnly Property RequestRow As Data.DataRow
      Get
        Return myRequestRow
      End Get
    End Property

    'ID des zugehörigen Datensatzes in der Datenänderungsanfrage-Tabelle
    Private myPrimaryKey As Guid
    ''' <summary>
    ''' Die ID des zugehörigen Datensatzes in der Datenänderungsanfrage-Tabelle, von dem diese Datenänderungsanfrage ausgegangen ist
    ''' </summary>
    ''' <value>Die Anfragekennung in der Datenänderungsprotokoll-Tabelle</value>
    ''' <returns>Die Anfragekennung in der Datenänderungsprotokoll-Tabelle</returns>
    Public ReadOnly Property PrimaryKey As Guid
      Get
        Return myPrimaryKey
      End Get
    End Property

    'Auszuführende Datenänderung
    Private myRequest As DataChangeRequestInfo

    ''' <summary>
    ''' Die auszuführende Datenänderungsanfrage
    ''' </summary>
    ''' <returns>Die auszuführende Datenänderungsanfrage</returns>
    ''' <remarks>Dieser Wert wird vom Framework gemäß Datensatzinhalt aus der Datenänderungsprotokolltabelle geholt</remarks>
    Public ReadOnly Property Request As DataChangeRequestInfo
      Get
        Return myRequest
      End Get
    End Property

    ''' <summary>
    ''' PrimaryKey and Request are read once here. Later edits to the row do not change them.
    ''' </summary>
    Public Sub New(requestRow As Data.DataRow)
      If requestRow Is Nothing Then
        Throw New ArgumentNullException("requestRow")
      End If
      ' Only Unchanged rows pass; Added, Modified, Deleted and Detached rows are rejected, so the
      ' row matches what is stored.
      If requestRow.RowState <> DataRowState.Unchanged Then
        Throw New ArgumentException("requestRow must be a existing, saved row", "requestRow")
      End If
      Me.myRequestRow = requestRow
      ' DirectCast fails if ID is DBNull or not a Guid.
      Me.myPrimaryKey = DirectCast(requestRow("ID"), Guid)
      ' Relies on DefaultObjects.ApplicationDescription already being set, with a
      ' DataChangeRequestTable.
      Me.myRequest = DefaultObjects.ApplicationDescription.Database.DataChangeRequestTable.RequestInfoField.Deserialize(requestRow("RequestInfo"))
    End Sub

  End Class


End Namespace
