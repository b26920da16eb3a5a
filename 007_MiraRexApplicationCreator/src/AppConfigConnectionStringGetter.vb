' Reads a connection string from the application's appSettings under a key (by default
' "ConnectionString") and caches it on first access.
Imports System.Configuration

''' <summary>
''' Implementiert <see cref="IConnectionStringGetter"/> durch Zugriff auf die App.config.
''' </summary>
Public Class AppConfigConnectionStringGetter
  Implements IConnectionStringGetter

  Public Const DefaultKey As String = "ConnectionString"

  Private myKey As String = DefaultKey
  Private myConnectionString As String = Nothing

  Public Sub New()

  End Sub

  Public Sub New(ByVal key As String)
    ' Both Nothing and an empty key throw ArgumentNullException.
    If (key Is Nothing OrElse key.Length = 0) Then
      Throw New ArgumentNullException("key")
    End If
    myKey = key
  End Sub

  Public ReadOnly Property ConnectionString() As String Implements IConnectionStringGetter.ConnectionString
    Get
      ' A missing setting leaves the cache Nothing, so the lookup repeats on each read until a
      ' value exists.
      If (myConnectionString Is Nothing) Then
        myConnectionString = ConfigurationManager.AppSettings(myKey)
      End If
      Return myConnectionString
    End Get
  End Property

End Class
