Imports System
Imports System.Collections.Generic
Imports System.Data

''' <summary>
''' Eine Klasse zur Speicherung von DataRow-Objekten der SQL-Variante,
''' die nur ausgelesen werden.
''' </summary>
Public Class ReadOnlyRowCache

    Private myDBFactory As IDBFactory
    Private myTransaction As IDbTransaction

    Private myDataAccessorsByTable As New Dictionary(Of Table, TableObjects)

    ''' <summary>
    ''' A Nothing factory is replaced by DefaultObjects.DBFactory. The transaction is kept
    ''' exactly as given, and Nothing is allowed.
    ''' </summary>
    Private Sub NewInternal(ByVal dbFactory As IDBFactory, ByVal transaction As IDbTransaction)
        If dbFactory Is Nothing Then
            myDBFactory = DefaultObjects.DBFactory
        Else
            myDBFactory = dbFactory
        End If
        myTransaction = transaction
    End Sub

    Public Sub New()
        MyBase.New()
        NewInternal(Nothing, Nothing)
    End Sub

    Public Sub New(ByVal transaction As IDbTransaction)
        MyBase.New()
        NewInternal(Nothing, transaction)
    End Sub

    Public Sub New(ByVal dbFactory As IDBFactory)
        MyBase.New()
        NewInternal(dbFactory, Nothing)
    End Sub

    Public Sub New(ByVal dbFactory As IDBFactory, ByVal transaction As IDbTransaction)
        MyBase.New()
        NewInternal(dbFactory, transaction)
    End Sub

    Public ReadOnly Property DBFactory() As IDBFactory
        Get
            Return myDBFactory
        End Get
    End Property

    Public ReadOnly Property Transaction() As IDbTransaction
        Get
            Return myTransaction
        End Get
    End Property

    ''' <summary>
    ''' Liest eine Datenzeile mit der angegebenen Primary Key-ID aus der
    ''' entsprechenden Tabelle aus und gibt sie zurück. Die Datenzeile wird ausschliesslich
    ''' zum Lesen verwendet, ohne LockManagement und ohne Speicherung von Änderungen.
    ''' Falls sie später nochmals angefordert wird, wird sie aus dem Cache zurückgegeben.
    ''' </summary>
    ''' <param name="table">Die Tabelle, aus der die Daten übernommen werden sollen.</param>
    ''' <param name="primaryKey">Der Primärschlüssel der zu findenden Zeile.</param>
    Public Overloads Function GetRow(ByVal table As Table, ByVal primaryKey As Guid) As DataRow
        If table Is Nothing Then Throw New ArgumentNullException("table")
        ' The empty Guid returns Nothing at once. It runs no query and creates no cache entry
        ' for the table.
        If primaryKey.Equals(Guid.Empty) Then Return Nothing

        Dim tableObjs As TableObjects
        If myDataAccessorsByTable.ContainsKey(table) Then
            tableObjs = myDataAccessorsByTable.Item(table)
        Else
            ' There is one accessor per table, built on the table's EditView when the table is
            ' first requested. Every later request for that table reuses it with this
            ' instance's factory.
            tableObjs = New TableObjects(New DataAccessor(myDBFactory, table.EditView))
            myDataAccessorsByTable.Add(table, tableObjs)
        End If

        If tableObjs.RowsByPrimaryKey.ContainsKey(primaryKey) Then
            Return tableObjs.RowsByPrimaryKey.Item(primaryKey)
        Else
            ' Whatever FindRow returns is stored, including Nothing. So a key is queried at
            ' most once until Clear is called.
            Dim row As DataRow = tableObjs.Accessor.FindRow(myTransaction, primaryKey)
            tableObjs.RowsByPrimaryKey.Add(primaryKey, row)
            Return row
        End If
    End Function

    ''' <summary>
    ''' This drops the accessors and rows of all tables. The next GetRow queries again, using
    ''' the transaction this instance was built with.
    ''' </summary>
    Public Sub Clear()
        myDataAccessorsByTable.Clear()
    End Sub

    ''' <summary>
    ''' Holds, for one table, its accessor and the rows already fetched, keyed by primary key.
    ''' </summary>
    Private Class TableObjects

        Private myAccessor As DataAccessor
        Private myRowsByPrimaryKey As New Dictionary(Of Guid, DataRow)

        Public Sub New(ByVal accessor As DataAccessor)
            MyBase.New()
            If accessor Is Nothing Then Throw New ArgumentNullException("accessor")
            myAccessor = accessor
        End Sub

        Public ReadOnly Property Accessor() As DataAccessor
            Get
                Return myAccessor
            End Get
        End Property

        Public ReadOnly Property RowsByPrimaryKey() As Dictionary(Of Guid, DataRow)
            Get
                Return myRowsByPrimaryKey
            End Get
        End Property
    End Class
End Class
