Imports System.Data
Imports MiraRex.ApplicationCreator.RowValidatorTypes


''' <summary>
'''   Basisklasse von geschäftslogischen Regeln, die einzelne Datenzeilen
'''   einbeziehen.
''' </summary>
Public MustInherit Class RowBasedBusinessRuleBase
  Implements ICheckableFromParentTable


#Region "Eigenschaften"

  ''' <summary>
  '''   Gibt an, ob die geschäftslogische Regel angewendet wird.
  ''' </summary>
  ''' <remarks>
  '''   Bei Wahr wird die geschäftslogische Regel angewendet, bei Falsch
  '''   wird sie ignoriert.
  ''' </remarks>
  Public Property Enabled As Boolean = True

#End Region

#Region "Programmlogik"

  ''' <summary>
  '''   Zeigt die Intervention des Datensatzes außerhalb einer Transaktion an.
  ''' </summary>
  ''' <param name="args">
  '''   Zustandsinformationen zur Datenzeileninervention.
  ''' </param>
  ''' <remarks>
  '''   Wird einmal für jeden geänderten Datensatz vor Beginn der Transaktion
  '''   vor <see cref="InterceptBeforeSave" /> aufgerufen.
  ''' </remarks>
  Public Overridable Sub AnnounceInterceptionBeforeTransaction(args As InterceptionArgs)
  End Sub


  ''' <summary>
  '''   Zeigt die Intervention des Datensatzes an.
  ''' </summary>
  ''' <param name="args">
  '''   Zustandsinformationen zur Datenzeileninervention.
  ''' </param>
  ''' <remarks>
  '''   Wird einmal für jeden Typ geänderter Datensätze als <see cref="DataSet" />
  '''   Objekt, welches nur geänderte Datensätze enthält, innerhalb der Transaktion
  '''   noch vor <see cref="InterceptBeforeSave" /> aufgerufen.
  ''' </remarks>
  Public Overridable Sub AnnounceInterception(args As InterceptionArgs)
  End Sub


  ''' <summary>
  '''   Führt die Intervention des Datensatzes vor der Änderung durch.
  ''' </summary>
  ''' <param name="args">
  '''   Zustandsinformationen zur Datenzeileninervention.
  ''' </param>
  ''' <remarks>
  '''   Wird einmal für jeden Typ geänderter Datensätze als <see cref="DataSet" />
  '''   Objekt, welches nur geänderte Datensätze enthält, innerhalb der Transaktion
  '''   noch vor dem Schreibvorgang aufgerufen.
  ''' </remarks>
  Public Overridable Sub InterceptBeforeSave(args As InterceptionArgs)
  End Sub


  ''' <summary>
  '''   Führt die Intervention des Datensatzes nach der Änderung durch.
  ''' </summary>
  ''' <param name="args">
  '''   Zustandsinformationen zur Datenzeileninervention.
  ''' </param>
  ''' <remarks>
  '''   Wird einmal für jeden Typ geänderter Datensätze als <see cref="DataSet" />
  '''   Objekt, welches nur geänderte Datensätze enthält, innerhalb der Transaktion,
  '''   aber nach dem Schreibvorgang aufgerufen.
  ''' </remarks>
  Public Overridable Sub InterceptAfterSave(args As InterceptionArgs)
  End Sub


  ''' <summary>
  '''   Zeigt an, dass die Intervention innerhalb einer Transaktion beendet
  '''   wurde.
  ''' </summary>
  ''' <param name="args">
  '''   Zustandsinformationen zur Datenzeileninervention.
  ''' </param>
  ''' <remarks>
  '''   Wird einmal für jeden Typ geänderter Datensätze als <see cref="DataSet" />
  '''   Objekt, welches nur geänderte Datensätze enthält, innerhalb der Transaktion,
  '''   nach jedem erfolgten Schreibvorgang und unabhängig davon aufgerufen,
  '''   ob die Transaktion später bestätigt oder abgebrochen wird (Zeitpunkt
  '''   <see cref="FinishInterceptionAfterTransaction" />).
  ''' </remarks>
  Public Overridable Sub FinishInterception(args As InterceptionArgs)
  End Sub


  ''' <summary>
  '''   Zeigt an, dass die Intervention nach Abschluss innerhalb einer
  '''   Transaktion beendet wurde.
  ''' </summary>
  ''' <param name="args">
  '''   Zustandsinformationen zur Datenzeileninervention.
  ''' </param>
  ''' <remarks>
  '''   Wird einmal für jeden Typ geänderter Datensätze als <see cref="DataSet" />
  '''   Objekt, welches nur geänderte Datensätze enthält, außerhalb der
  '''   Transaktion, nach und unabhängig davon, ob die Transaktion bestätigt 
  '''   oder abgebrochen wurde  (Zeitpunkt <see cref="FinishInterception" />)
  '''   aufgerufen.
  ''' </remarks>
  Public Overridable Sub FinishInterceptionAfterTransaction(args As InterceptionAfterTransactionArgs)
  End Sub

  ''' <summary>
  ''' Returns Object.ToString, the full type name of the concrete rule.
  ''' </summary>
  Public Overrides Function ToString() As String
    Return MyBase.ToString()
  End Function

  ''' <summary>
  '''   Prüft das Objekt unter Berücksichtigung der Elterntabelle.
  ''' </summary>
  ''' <param name="parentTable">
  '''   Die Elterntabelle, der das Objekt unterstellt ist.
  ''' </param>
  ''' <exception cref="ValidationException">
  '''   Es liegt ein Validierungsfehler vor.
  ''' </exception>
  Public Overridable Sub CheckFromParentTable(parentTable As Table) Implements ICheckableFromParentTable.CheckFromParentTable
    ' The base only rejects Nothing. Overrides that call MyBase keep that check.
    If parentTable Is Nothing Then Throw New ArgumentNullException("parentTable")
  End Sub

#End Region

#Region "Geschachtelte Typen"

  ''' <summary>
  '''   Übergibt Argumente an die Interventionsmethoden.
  ''' </summary>
  Public Class InterceptionArgs

#Region "Felder"

    ''' <summary>
    '''   Speichert den Wert der <see cref="Accessor" />-Eigenschaft.
    ''' </summary>
    Private myAccessor As DataAccessor


    ''' <summary>
    '''   Speichert den Wert der <see cref="TableToSave" />-Eigenschaft.
    ''' </summary>
    Private myTableToSave As Table


    ''' <summary>
    '''   Speichert den Wert der <see cref="ChangedData" />-Eigenschaft.
    ''' </summary>
    Private myChangedData As DataSet


    ''' <summary>
    '''   Speichert den Wert der <see cref="RowCache" />-Eigenschaft.
    ''' </summary>
    Private myRowCache As ReadOnlyRowCache

#End Region

#Region "Programmlogik"

    ''' <summary>
    '''   Legt eine neue Instanz an.
    ''' </summary>
    ''' <param name="accessor">
    '''   Der Wert für <see cref="Accessor" />.
    ''' </param>
    ''' <param name="tableToSave">
    '''   Der Wert für <see cref="TableToSave" />.
    ''' </param>
    ''' <param name="changedData">
    '''   Der Wert für <see cref="ChangedData" />.
    ''' </param>
    ''' <param name="rowCache">
    '''   Der Wert für <see cref="RowCache" />.
    ''' </param>
    Public Sub New(accessor As DataAccessor, tableToSave As Table, changedData As DataSet, rowCache As ReadOnlyRowCache)
      ' All four arguments are required.
      If accessor Is Nothing Then Throw New ArgumentNullException("accessor")
      If tableToSave Is Nothing Then Throw New ArgumentNullException("tableToSave")
      If changedData Is Nothing Then Throw New ArgumentNullException("changedData")
      ' At least one table is required because ChangedRows reads Tables(0).
      If changedData.Tables.Count = 0 Then Throw New ArgumentException("changedData contains no tables.", "changedData")
      If rowCache Is Nothing Then Throw New ArgumentNullException("rowCache")
      Me.myAccessor = accessor
      Me.myTableToSave = tableToSave
      Me.myChangedData = changedData
      Me.myRowCache = rowCache
    End Sub


    ''' <summary>
    '''   Der Datenzugriffsobjekt.
    ''' </summary>
    Public ReadOnly Property Accessor As DataAccessor
      Get
        Return myAccessor
      End Get
    End Property


    ''' <summary>
    '''   Gibt die Tabelle an, die gerade geschrieben wird.
    ''' </summary>
    Public ReadOnly Property TableToSave As Table
      Get
        Return myTableToSave
      End Get
    End Property


    ''' <summary>
    '''   Enthält alle Daten, die noch geschrieben werden müssen.
    ''' </summary>
    Public ReadOnly Property ChangedData As DataSet
      Get
        Return myChangedData
      End Get
    End Property


    ''' <summary>
    '''   Eine Auflistung der geänderten Datenzeilen.
    ''' </summary>
    ''' <remarks>
    '''   Dies ist eine Hilfseigenschaft. Sie liefert die Zeilen
    '''   (<see cref="Data.DataTable.Rows" />) der ersten Tabelle des
    '''   <see cref="DataSet" />-Objektes der <see cref="ChangedData" />-Eigenschaft.
    ''' </remarks>
    Public ReadOnly Property ChangedRows As DataRowCollection
      Get
        ' Only the first table's rows are returned. Further tables of ChangedData are not
        ' included.
        Return myChangedData.Tables(0).Rows
      End Get
    End Property


    ''' <summary>
    '''   Eine Auflistung der geänderten Datenzeilen eines gegebenen
    '''   Datenzeilenstatus.
    ''' </summary>
    Public ReadOnly Property ChangedRows(rowStates As DataRowState) As IEnumerable(Of DataRow)
      Get
        ' rowStates is a flag combination, and a row is included when its state shares any bit.
        ' Example: DataRowState.Added Or DataRowState.Modified returns added and modified rows,
        ' but not deleted ones.
        Return ChangedRows.Cast(Of DataRow).Where(Function(row) CBool(row.RowState And rowStates))
      End Get
    End Property


    ''' <summary>
    '''   Die Transaktion von <see cref="RowCache" />.
    ''' </summary>
    Public ReadOnly Property Transaction As IDbTransaction
      Get
        ' The transaction is not stored separately. It is always the transaction of the row
        ' cache passed to the constructor.
        Return myRowCache.Transaction
      End Get
    End Property


    ''' <summary>
    '''   Der Cache einer reinlesenden Datenbankverbindung.
    ''' </summary>
    Public ReadOnly Property RowCache As ReadOnlyRowCache
      Get
        Return myRowCache
      End Get
    End Property

#End Region

  End Class


  ''' <summary>
  '''   Übergibt Argumente an die
  '''   <see cref="FinishInterceptionAfterTransaction" />-Methode.
  ''' </summary>
  Public Class InterceptionAfterTransactionArgs
    Inherits InterceptionArgs


#Region "Felder"

    ''' <summary>
    '''   Speichert den Wert der <see cref="Exception" />-Eigenschaft.
    ''' </summary>
    Private myException As Exception

#End Region

#Region "Programmlogik"

    ''' <summary>
    '''   Legt eine neue Instanz an.
    ''' </summary>
    ''' <param name="accessor">
    '''   Der Wert für <see cref="InterceptionArgs.Accessor" />.
    ''' </param>
    ''' <param name="tableToSave">
    '''   Der Wert für <see cref="InterceptionArgs.TableToSave" />.
    ''' </param>
    ''' <param name="changedData">
    '''   Der Wert für <see cref="InterceptionArgs.ChangedData" />.
    ''' </param>
    ''' <param name="rowCache">
    '''   Der Wert für <see cref="InterceptionArgs.RowCache" />.
    ''' </param>
    ''' <param name="exception">
    '''   Der Wert für <see cref="Exception" />.
    ''' </param>
    Public Sub New(accessor As DataAccessor, tableToSave As Table,
        changedData As DataSet, rowCache As ReadOnlyRowCache,
        exception As Exception)
      ' The base constructor validates the four shared arguments. exception is not checked and
      ' may be Nothing.
      MyBase.New(accessor, tableToSave, changedData, rowCache)
      Me.myException = exception
    End Sub


    ''' <summary>
    '''   Die ggf. beim Setzen der Daten ausgelöste Ausnahme oder ein
    '''   Abbruch durch den Anwender.
    ''' </summary>
    Public ReadOnly Property Exception As Exception
      Get
        ' May be Nothing.
        Return myException
      End Get
    End Property

#End Region

  End Class

#End Region

End Class
