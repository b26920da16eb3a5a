Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary

Namespace Global.MiraRex.Configuration

  ''' <summary>Where an option is kept: per user, per application, per workstation or per user on this machine.</summary>
  Public Enum OptionScope
    User
    Application
    WorkStation
    Local
    [Global]
  End Enum

  ''' <summary>Keeps option values, serialized to strings, under a key and a scope.</summary>
  Public Interface IPersistenceHandler
    Function Retrieve(ByVal key As String, ByVal scope As OptionScope) As String
    Sub Store(ByVal key As String, ByVal scope As OptionScope, ByVal value As String)
  End Interface

  ''' <summary>
  ''' Keeps options in settings files: one per user (User, Local) and one per machine (Application,
  ''' WorkStation, Global), beside the program's name, so that a stored value is read back after a restart.
  ''' </summary>
  Public Class FilePersistenceHandler
    Implements IPersistenceHandler

    Private ReadOnly myUserFolder As String
    Private ReadOnly myMachineFolder As String
    Private Shared ReadOnly myLockObject As New Object

    Public Sub New()
      Me.New(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData))
    End Sub

    Public Sub New(ByVal userFolder As String, ByVal machineFolder As String)
      Dim program As String = If(Reflection.Assembly.GetEntryAssembly() Is Nothing, "MiraRex", Reflection.Assembly.GetEntryAssembly().GetName().Name)
      myUserFolder = Path.Combine(userFolder, "MiraRex", program)
      myMachineFolder = Path.Combine(machineFolder, "MiraRex", program)
    End Sub

    Private Function GetFileName(ByVal scope As OptionScope) As String
      If scope = OptionScope.User OrElse scope = OptionScope.Local Then Return Path.Combine(myUserFolder, "user.settings")
      Return Path.Combine(myMachineFolder, "machine.settings")
    End Function

    Private Shared Function Load(ByVal fileName As String) As Dictionary(Of String, String)
      Dim values As New Dictionary(Of String, String)
      If File.Exists(fileName) Then
        For Each entry As XElement In XDocument.Load(fileName).Root.Elements("Option")
          values(entry.@Key) = entry.Value
        Next
      End If
      Return values
    End Function

    Public Function Retrieve(ByVal key As String, ByVal scope As OptionScope) As String Implements IPersistenceHandler.Retrieve
      SyncLock myLockObject
        Dim value As String = Nothing
        Load(GetFileName(scope)).TryGetValue(key, value)
        Return value
      End SyncLock
    End Function

    Public Sub Store(ByVal key As String, ByVal scope As OptionScope, ByVal value As String) Implements IPersistenceHandler.Store
      SyncLock myLockObject
        Dim fileName As String = GetFileName(scope)
        Dim values As Dictionary(Of String, String) = Load(fileName)
        If value Is Nothing Then values.Remove(key) Else values(key) = value
        Directory.CreateDirectory(Path.GetDirectoryName(fileName))
        Dim document As New XDocument(New XElement("Options", From pair In values Select New XElement("Option", New XAttribute("Key", pair.Key), pair.Value)))
        document.Save(fileName)
      End SyncLock
    End Sub

  End Class

  ''' <summary>
  ''' Reads and writes options. Values are serialized (binary, as Base64 text) and kept by the
  ''' DefaultPersistenceHandler; workstation and local options always stay in the machine's settings files.
  ''' </summary>
  Public NotInheritable Class ConfigurationManager

    Private Sub New()
    End Sub

    Private Shared ReadOnly myFileHandler As New FilePersistenceHandler()
    Private Shared myDefaultPersistenceHandler As IPersistenceHandler = myFileHandler

    Public Shared Property DefaultPersistenceHandler() As IPersistenceHandler
      Get
        Return myDefaultPersistenceHandler
      End Get
      Set(ByVal value As IPersistenceHandler)
        myDefaultPersistenceHandler = value
      End Set
    End Property

    Private Shared Function GetHandler(ByVal scope As OptionScope) As IPersistenceHandler
      If scope = OptionScope.WorkStation OrElse scope = OptionScope.Local OrElse myDefaultPersistenceHandler Is Nothing Then Return myFileHandler
      Return myDefaultPersistenceHandler
    End Function

    Public Shared Property Item(ByVal key As String, ByVal scope As OptionScope) As Object
      Get
        Return Item(key, scope, Nothing)
      End Get
      Set(ByVal value As Object)
        If String.IsNullOrEmpty(key) Then Throw New ArgumentNullException("key")
        Dim text As String = Nothing
        If value IsNot Nothing Then
          Using stream As New MemoryStream()
            Call New BinaryFormatter().Serialize(stream, value)
            text = Convert.ToBase64String(stream.ToArray())
          End Using
        End If
        GetHandler(scope).Store(key, scope, text)
      End Set
    End Property

    ''' <summary>The stored value, or defaultValue where none is stored.</summary>
    Public Shared ReadOnly Property Item(ByVal key As String, ByVal scope As OptionScope, ByVal defaultValue As Object) As Object
      Get
        If String.IsNullOrEmpty(key) Then Throw New ArgumentNullException("key")
        Dim text As String = GetHandler(scope).Retrieve(key, scope)
        If String.IsNullOrEmpty(text) Then Return defaultValue
        Using stream As New MemoryStream(Convert.FromBase64String(text))
          Return New BinaryFormatter().Deserialize(stream)
        End Using
      End Get
    End Property

    ''' <summary>An entry of the program's appSettings (its .config file).</summary>
    Public Shared ReadOnly Property AppSettings(ByVal key As String) As String
      Get
        Return Global.System.Configuration.ConfigurationManager.AppSettings(key)
      End Get
    End Property

  End Class

End Namespace
