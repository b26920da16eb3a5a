' Imports a list of files one at a time, handing each file name to the ImportFile method that
' subclasses supply. FileNames must be set before DoImport runs. Each file is bracketed by started
' and finished notifications, and CurrentFileName shows the file being processed. The first
' failure ends the loop and is rethrown as an ImportException that names the file.
Imports System.Collections.Generic

Public MustInherit Class FileDataImporterBase
    Inherits DataImporterBase

#Region " Constructors "
    Protected Sub New()
        'nothing to do
    End Sub

    Protected Sub New(ByVal dbFactory As IDBFactory)
        MyBase.New(dbFactory)
    End Sub
#End Region

    Public Property FileNames() As IEnumerable(Of String)
        Get
            Return m_FileNames
        End Get
        Set(ByVal value As IEnumerable(Of String))
            ' Check for program errors
            If value Is Nothing Then Throw New ArgumentNullException("value")
            ' Names are checked when they are set, so DoImport can rely on every entry being
            ' non-empty. The sequence is stored as given and enumerated again in DoImport.
            For Each FileName As String In value
                If String.IsNullOrEmpty(FileName) Then Throw New ArgumentException("fileNames must contain non-empty strings only")
            Next FileName

            ' Store the new list of filenames
            m_FileNames = value
        End Set
    End Property
    Private m_FileNames As IEnumerable(Of String)

    Protected Overrides Sub DoImport()
        ' Check for program errors
        If m_FileNames Is Nothing Then Throw New InvalidOperationException("You must set the FileNames property prior to importing data.")

        ' Abort is checked only between files, never inside one. Once it is set, the remaining
        ' files are skipped without an error.
        For Each FileName As String In m_FileNames
            ' Try every file until Abort() is called
            If Aborted Then
                myCurrentFileName = String.Empty
                Exit For
            Else
                myCurrentFileName = FileName
            End If

            OnActionStarted("Beginne Import von " & FileName)
            Try
                ' Call ImportData of subclasses
                ImportFile(FileName)
            Catch ex As Exception
                ' Throw an ImportException to the caller
                Throw New ImportException(ex.Message & " beim Import von " & FileName, ex)
            Finally
                ' This runs on success and on failure, so every started action is finished and
                ' CurrentFileName is reset even while the ImportException propagates.
                myCurrentFileName = String.Empty
                OnActionFinished()
            End Try
        Next FileName
    End Sub

    Protected MustOverride Sub ImportFile(ByVal fileName As String)

    Public ReadOnly Property CurrentFileName() As String
        Get
            Return myCurrentFileName
        End Get
    End Property
    Private myCurrentFileName As String = String.Empty
End Class
