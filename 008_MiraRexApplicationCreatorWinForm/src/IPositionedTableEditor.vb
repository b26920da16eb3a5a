''' <summary>
''' Defines the methods and properties
''' exposed by editor controls that hold a current record.
''' </summary>
Public Interface IPositionedTableEditor
  Inherits ITableEditor, IDefaultFocus

#Region "Current record methods"
  Sub PushCurrentPrimaryKey()
  Sub PopCurrentPrimaryKey()

  ReadOnly Property CurrentPrimaryKey() As Guid
  ReadOnly Property CurrentRow() As DataRow


#End Region

#Region "Move to record methods"

  ''' <summary>
  ''' Zeigt den Datensatz mit dem angegebenen Primärschlüssel an.
  ''' </summary>
  ''' <param name="primaryKey">Der PrimaryKeyValue der Datenzeile, die
  ''' angezeigt werden soll.</param>
  ''' <param name="displayNotFoundError">True, um einen Fehler anzuzeigen, wenn der Datensatz
  ''' nicht gefunden werden konnte, False zum Unterdrücken des Fehlerdialogs.</param>
  ''' <returns>True, wenn die Anzeige erfolgreich war, ansonsten False.</returns>
  Function DisplayRow(ByVal primaryKey As Guid, _
                             ByVal displayNotFoundError As Boolean) As Boolean

  ''' <summary>
  ''' Zeigt die Datensätze mit den angegebenen Primärschlüsseln an.
  ''' </summary>
  ''' <param name="primaryKeys">Die Primärschlüssel der Datensätze, die
  ''' angezeigt werden sollen.</param>
  ''' <param name="displayNotFoundError">True, um einen Fehler anzuzeigen, wenn der Datensatz
  ''' nicht gefunden werden konnte, False zum Unterdrücken des Fehlerdialogs.</param>
  Function DisplayRows(ByVal primaryKeys() As Guid, ByVal displayNotFoundError As Boolean) As Boolean

#End Region

#Region "Add/Change/Delete record methods"
  ''' <summary>
  ''' Indicates whether a new row can be added.
  ''' </summary>
  ReadOnly Property CanAddNewRow() As Boolean

  ''' <summary>
  ''' Adds a new row.
  ''' </summary>
  ''' <returns>True if successful, otherwise false.</returns>
  Function AddNewRow() As Boolean


  ''' <summary>
  ''' Gibt an, ob der aktuelle Datensatz dupliziert werden kann.
  ''' </summary>
  ReadOnly Property CanDuplicateCurrentRow() As Boolean

  ''' <summary>
  ''' Indicates whether the current row can be merged with another data row.
  ''' </summary>
  ReadOnly Property CanMergeCurrentRow() As Boolean

  ''' <summary>
  ''' Dupliziert den aktuellen Datensatz.
  ''' </summary>
  Sub DuplicateCurrentRow()


  ''' <summary>
  ''' Merges the current row with another row.
  ''' </summary>
  Sub MergeCurrentRow()

  ''' <summary>
  ''' Gibt an, ob der aktuelle Datensatz gelöscht werden kann.
  ''' </summary>
  ''' <value>True, wenn DeleteCurrentRow() aufgerufen werden kann, ansonsten False.</value>
  ReadOnly Property CanDeleteCurrentRow() As Boolean

  ''' <summary>
  ''' Löscht den aktuellen Datensatz.
  ''' </summary>
  ''' <returns>True, wenn das Löschen erfolgreich war, ansonsten False.</returns>
  Function DeleteCurrentRow() As Boolean

#End Region

#Region "Checking Current Record Data"
  ''' <summary>
  ''' Prüft, ob die Daten des aktuellen Datensatzes gültig sind.
  ''' </summary>
  Function CheckCurrentRowDataIsValid() As Boolean

#End Region

#Region "Invoke Actions"
  Function TryRowCommand(ByVal command As RowCommand) As Boolean
#End Region

#Region "Invoke DrillDown"
  ''' <summary>
  ''' Gibt die Informationen für die Rückkehr zum aufrufenden Form an oder legt diese fest.
  ''' </summary>
  Property ReferenceFieldReturnInfo() As ReferenceFieldReturnInfo

  ''' <summary>
  ''' Tritt ein, wenn die Editor-Control signalisiert, dass sie zum aufrufenden Form zurückkehren möchte.
  ''' </summary>
  Event ReturnToCallingForm As EventHandler

  ''' <summary>
  ''' Löst den Event ReturnToCallingForm() aus.
  ''' </summary>
  Sub OnReturnToCallingForm()
#End Region

#Region "CurrentPrimaryKeyChanged event and relates entities"
  ''' <summary>
  ''' Raised through OnCurrentPrimaryKeyChanged and carries the new current key.
  ''' </summary>
  Event CurrentPrimaryKeyChanged As EventHandler(Of CurrentPrimaryKeyChangedEventArgs)
  Sub OnCurrentPrimaryKeyChanged(ByVal e As CurrentPrimaryKeyChangedEventArgs)

  Class CurrentPrimaryKeyChangedEventArgs
    Inherits EventArgs

    ''' <summary>
    ''' Unlike LoadPrimaryKeyEventArgs, this constructor accepts Guid.Empty.
    ''' </summary>
    Sub New(ByVal primaryKey As Guid)
      myPrimaryKey = primaryKey
    End Sub

    Private myPrimaryKey As Guid

    ReadOnly Property PrimaryKey() As Guid
      Get
        Return myPrimaryKey
      End Get
    End Property
  End Class
#End Region

#Region "LoadPrimaryKey event and relates entities"

  ''' <summary>
  ''' Raised before a row is loaded, so handlers can refuse the load through Allowed.
  ''' </summary>
  Event LoadPrimaryKey As EventHandler(Of LoadPrimaryKeyEventArgs)
  Sub OnLoadPrimaryKey(ByVal e As LoadPrimaryKeyEventArgs)


  ''' <summary>
  ''' Bietet die Daten, um festzustellen, ob die Daten für einen bestimmten
  ''' Primärschlüssel geladen werden dürfen.
  ''' </summary>
  Class LoadPrimaryKeyEventArgs
    Inherits EventArgs

    ''' <param name="primaryKey">Der Primärschlüssel, der geladen werden soll.</param>
    Sub New(ByVal primaryKey As Guid)
      ' Guid.Empty is rejected, so PrimaryKey always names a specific key.
      If primaryKey.Equals(Guid.Empty) Then Throw New ArgumentException("primaryKey darf nicht Guid.Empty sein.")
      myPrimaryKey = primaryKey
    End Sub

    Private myPrimaryKey As Guid
    ''' <summary>
    ''' Defaults to False until a handler sets it.
    ''' </summary>
    Private myAllowed As Boolean

    ReadOnly Property PrimaryKey() As Guid
      Get
        Return myPrimaryKey
      End Get
    End Property

    ''' <summary>
    ''' True, wenn das Laden der Daten erlaubt ist, ansonsten False.
    ''' </summary>
    Property Allowed() As Boolean
      Get
        Return myAllowed
      End Get
      Set(ByVal value As Boolean)
        myAllowed = value
      End Set
    End Property
  End Class


#End Region

End Interface
