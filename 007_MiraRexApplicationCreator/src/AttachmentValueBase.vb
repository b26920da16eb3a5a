Option Explicit On
Option Infer Off
Option Strict On

Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters.Binary
Imports MiraRex

Public MustInherit Class AttachmentValueBase
  Inherits FileExtension

  Private mySourceFileName As String = String.Empty
  Private myContentDate As DateTime

  Protected Sub New(ByVal field As FieldTypes.AttachmentFieldBase)
    If field Is Nothing Then Throw New ArgumentNullException("field")
    myField = field
  End Sub

  <Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")> _
  Private Sub DeleteCheckedOutFile()
    Try
      System.IO.File.Delete(CheckoutFileName)
    Catch ex As Exception
      MiraRex.Utilities.Logging.Log(ex)
    End Try
  End Sub

  Private ReadOnly myField As FieldTypes.AttachmentFieldBase

  Public ReadOnly Property Field() As FieldTypes.AttachmentFieldBase
    Get
      Return myField
    End Get
  End Property

  Public Overridable ReadOnly Property IsNull() As Boolean
    Get
      Return ExtensionWithoutDot.Length = 0
    End Get
  End Property

  Public Overrides Function IsExtensionValid(ByVal extension As String) As Boolean
    Return MyBase.IsExtensionValid(extension) AndAlso _
      myField.IsExtensionAcceptable(extension, ActionableFileExtension.ValidActionTypes.Store)
  End Function

  Public Property SourceFileName() As String
    Get
      Return mySourceFileName
    End Get
    Set(ByVal value As String)
      If value Is Nothing Then
        mySourceFileName = String.Empty
      Else
        mySourceFileName = value
      End If
    End Set
  End Property

  Public Property ContentDate() As Date
    Get
      Return myContentDate
    End Get
    Set(ByVal value As Date)
      myContentDate = value
    End Set
  End Property

#Region "Serialization"

  ''' <summary>Loads the meta-data of the <b>Attachment</b> from an encoded form.</summary>
  ''' <param name="formatter">The <see cref="BinaryFormatter"/> to use for serialization.</param>
  ''' <param name="sourceStream">The stream to read from. It must be at the start of the meta-data.</param>
  Protected Overridable Sub DeserializeMetadata(ByVal formatter As IFormatter, ByVal sourceStream As IO.Stream)
    If sourceStream Is Nothing Then Throw New ArgumentNullException("sourceStream")
    ExtensionWithoutDot = CStr(formatter.Deserialize(sourceStream))
    ContentDate = CDate(formatter.Deserialize(sourceStream))
    SourceFileName = CStr(formatter.Deserialize(sourceStream))
    If ReadFlag(sourceStream) Then
      CheckoutFileName = CStr(formatter.Deserialize(sourceStream))
      ExpectStopFlag(sourceStream)
    End If
  End Sub

  ''' <summary>Loads the <b>Attachment</b> from an encoded form.</summary>
  ''' <param name="formatter">The <see cref="BinaryFormatter"/> to use for serialization.</param>
  ''' <param name="sourceStream">The stream to read from. It must be at the start of the <see cref="Attachment"/> data.</param>
  Protected Overridable Sub Deserialize(ByVal formatter As IFormatter, ByVal sourceStream As IO.Stream)
    DeserializeMetadata(formatter, sourceStream)
    ExpectStopFlag(sourceStream)
  End Sub

  ''' <summary>Deserializes the attachment.</summary>
  Public Sub Deserialize(ByVal serializedValue As Byte())
    Try
      Dim formatter As New BinaryFormatter
      Using stream As New IO.MemoryStream(serializedValue)
        Deserialize(formatter, stream)
      End Using
    Catch ex As Exception
      Throw New AttachmentDeserializationException("The AttachmentValue could not be deserialized.", ex)
    End Try
  End Sub

  ''' <summary>Saves the meta-data of the <b>Attachment</b> in an encoded form.</summary>
  ''' <param name="formatter">The <see cref="BinaryFormatter"/> to use for serialization.</param>
  ''' <param name="targetStream">The stream to write to.</param>
  Protected Overridable Sub SerializeMetadata(ByVal formatter As IFormatter, ByVal targetStream As IO.Stream)
    If formatter Is Nothing Then Throw New ArgumentNullException("formatter")
    If targetStream Is Nothing Then Throw New ArgumentNullException("targetStream")
    formatter.Serialize(targetStream, ExtensionWithoutDot)
    formatter.Serialize(targetStream, ContentDate)
    formatter.Serialize(targetStream, SourceFileName)
    WriteContinueFlag(targetStream)
    formatter.Serialize(targetStream, CheckoutFileName)
    WriteStopFlag(targetStream)
  End Sub

  ''' <summary>Saves the <b>Attachment</b> in an encoded form.</summary>
  ''' <param name="formatter">The <see cref="BinaryFormatter"/> to use for serialization.</param>
  ''' <param name="targetStream">The stream to write to.</param>
  Protected Overridable Sub Serialize(ByVal formatter As IFormatter, ByVal targetStream As IO.Stream)
    SerializeMetadata(formatter, targetStream)
    WriteStopFlag(targetStream)
  End Sub

  ''' <summary>Saves the value in a byte array.</summary>
  Public Function Serialize() As Byte()
    Dim formatter As New BinaryFormatter
    Using targetStream As New IO.MemoryStream
      Serialize(formatter, targetStream)
      Return targetStream.ToArray
    End Using
  End Function

  '''<summary>Indicates whether 2 byte seriallized values are equal.</summary>
  Public Shared Function IsSerializedValueEqual(ByVal value1() As Byte, ByVal value2() As Byte) As Boolean
    If (value1 Is Nothing) <> (value2 Is Nothing) Then Return False
    If value1 Is Nothing Then Return True
    If value1.Length <> value2.Length Then Return False
    For i As Integer = 0 To value1.Length - 1
      If value1(i) <> value2(i) Then Return False
    Next i
    Return True
  End Function

#End Region

  ''' <summary>Loads the contents of the specified File, only if it's valid content for the attachment (extensions-wise).</summary>
  Public Overridable Sub Load(ByVal fileName As String)
    If String.IsNullOrEmpty(fileName) Then Throw New ArgumentNullException("fileName")
    If Not myField.IsFileNameAcceptable(fileName, ActionableFileExtension.ValidActionTypes.Store) Then Throw New ArgumentException(
       String.Format("Die Datei {0} hat keine gültige Dateinamenserweiterung.", fileName), "fileName")
    If Not IO.File.Exists(fileName) Then Throw New IO.FileNotFoundException(
      String.Format("Die Datei {0} existiert nicht.", fileName), fileName)

    Try
      myContentDate = New IO.FileInfo(fileName).LastWriteTime
    Catch ex As Exception
      Throw New ArgumentException(String.Format("Der Zeitstempel der Datei {0} konnte nicht bestimmt werden.", fileName), "fileName", ex)
    End Try
    ExtensionWithoutDot = IO.Path.GetExtension(fileName)
    SourceFileName = fileName
  End Sub

  ''' <summary>Writes a 32-bit signed integer in LittleEndian format to the <see cref="IO.Stream"/>.
  ''' The inverse of this method is <see cref="ReadPositiveInteger"/>.</summary>
  Protected Sub WritePositiveInteger(ByVal targetStream As IO.Stream, ByVal value As Integer)
    If value < 0 Then Throw New ArgumentException("value must be greater than 0.", "value")
    For shift As Integer = 0 To 3
      targetStream.WriteByte(CByte(value Mod 256))
      value \= 256
    Next shift
  End Sub

  ''' <summary>Reads a 32-bit signed integer in LittleEndian format from the <see cref="IO.Stream"/>.
  ''' The inverse of this method is <see cref="WritePositiveInteger"/>.</summary>
  Protected Function ReadPositiveInteger(ByVal sourceStream As IO.Stream) As Integer
    Dim value As Integer
    Dim currentFactor As Integer = 1
    For shift As Integer = 0 To 3
      value += sourceStream.ReadByte * currentFactor
      If shift < 3 Then
        currentFactor *= 256
      End If
    Next shift
    Return value
  End Function

  ''' <summary>Writes a flag that signals that there are more data follows to the <see cref="IO.Stream"/>.
  ''' </summary>
  <Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1726:UsePreferredTerms", MessageId:="Flag")> _
  Protected Sub WriteContinueFlag(ByVal targetStream As IO.Stream)
    targetStream.WriteByte(1)
  End Sub

  ''' <summary>Writes a flag that signals no more data follow to the <see cref="IO.Stream"/>.
  ''' </summary>
  <Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1726:UsePreferredTerms", MessageId:="Flag")> _
  Protected Sub WriteStopFlag(ByVal targetStream As IO.Stream)
    targetStream.WriteByte(0)
  End Sub

  ''' <summary>Reads a flag from the <see cref="IO.Stream"/>.
  ''' <exception cref="AttachmentDeserializationException">No valid flag was found. This can mean:
  ''' <list type="bullet">
  ''' <item>we are in the 'binary' section of the value, but a flag was expected.</item>
  ''' <item>the data are corrupted.</item>
  ''' </list>
  ''' </exception>
  ''' </summary>
  <Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1726:UsePreferredTerms", MessageId:="Flag")> _
  Protected Function ReadFlag(ByVal sourceStream As IO.Stream) As Boolean
    Select Case sourceStream.ReadByte()
      Case 0 : Return False
      Case 1 : Return True
      Case Else : Throw New AttachmentDeserializationException("Byte-encoded boolean value expected.")
    End Select
  End Function

  ''' <summary>Reads a flag from the <see cref="IO.Stream"/> and expects it to be a stop-flag (False).</summary>
  ''' <exception cref="AttachmentDeserializationException">The next byte was not <c>0</c>.</exception>
  <Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1726:UsePreferredTerms", MessageId:="Flag")> _
  Protected Sub ExpectStopFlag(ByVal sourceStream As IO.Stream)
    If sourceStream.ReadByte() <> 0 Then Throw New AttachmentDeserializationException("False boolean expected.")
  End Sub

  Protected Function GetSaveStream(ByVal fileName As String, ByVal skipExtensionCheck As Boolean) As IO.FileStream
    If skipExtensionCheck = False AndAlso IO.Path.GetExtension(fileName).ToLower <> DottedExtension Then
      Throw New ArgumentException(String.Format("Der Dateiname muss die Endung {0} haben.", DottedExtension), "fileName")
    End If
    If Not IsExtensionValid(ExtensionWithoutDot) Then
      Throw New ArgumentException(String.Format("The attachment with the extension {0} must not be saved.", _
        DottedExtension), "fileName")
    End If
    If Not Field.IsFileNameAcceptable(fileName, ActionableFileExtension.ValidActionTypes.Save) Then Throw New ArgumentException( _
      String.Format("The attachment must not be saved under the file name '{0}'.", fileName), "fileName")
    Return New IO.FileStream(fileName, IO.FileMode.Create, IO.FileAccess.Write, IO.FileShare.None)
  End Function

  Protected Sub SetLastWriteTime(ByVal fileName As String)
    If ContentDate.Ticks > 0 Then
      My.Computer.FileSystem.GetFileInfo(fileName).LastWriteTime = ContentDate
    End If
  End Sub

  Public Sub Save(ByVal targetStream As IO.Stream)
    If targetStream Is Nothing Then Throw New ArgumentNullException("targetStream")
    SaveContentToStream(targetStream)
  End Sub

  ''' <param name="setLastWriteTime">Indicates whether the last write time of the created file should be set to the <see cref="ContentDate"/>.
  ''' The extra file system access can be avoided by this.</param>
  Public Sub Save(ByVal fileName As String, ByVal setLastWriteTime As Boolean)
    Using targetStream As IO.Stream = GetSaveStream(fileName, False)
      SaveContentToStream(targetStream)
    End Using
    If setLastWriteTime Then Me.SetLastWriteTime(fileName)
  End Sub

  Public Sub Save(ByVal fileName As String)
    Save(fileName, True)
  End Sub

  Protected Sub Save(ByVal targetStream As IO.FileStream)
    Using targetStream
      SaveContentToStream(targetStream)
    End Using
    SetLastWriteTime(targetStream.Name)
  End Sub

  Protected MustOverride Sub SaveContentToStream(ByVal targetStream As IO.Stream)

  '''<summary>Gets an array with the bytes of the Attachment.</summary>
  Public Function GetAttachmentBytes() As Byte()
    If IsNull Then
      Return Nothing
    End If

    Using stream As New System.IO.MemoryStream()
      SaveContentToStream(stream)
      Dim bytes(CInt(stream.Length - 1)) As Byte
      stream.Position = 0
      stream.Read(bytes, 0, CInt(stream.Length))
      Return bytes
    End Using
  End Function

  Protected Function GetTemporarySaveStream() As IO.FileStream
    Dim directoryName As String = IO.Path.GetTempPath
    Dim baseName As String = IO.Path.GetFileNameWithoutExtension(SourceFileName)
    If baseName.Length = 0 Then baseName = String.Format("{0} in {1}", Field.Name, Field.Parent.Name)
    baseName = IO.Path.Combine(directoryName, baseName)
    Dim i As Integer = 0
    Do
      Dim fileName As String
      If i = Nothing Then
        fileName = baseName
      Else
        fileName = baseName & " (" & i.ToString & ")"
      End If
      fileName &= DottedExtension
      Try
        Return New IO.FileStream(fileName, IO.FileMode.CreateNew, IO.FileAccess.Write, IO.FileShare.None)
      Catch ex As IO.IOException When IO.File.Exists(fileName)

      End Try
      i += 1
    Loop
  End Function

  Public Function Launch() As String
    If Not Field.IsExtensionAcceptable(ExtensionWithoutDot, ActionableFileExtension.ValidActionTypes.Launch) Then Throw _
      New InvalidOperationException("Dieser Dateityp kann nicht geöffnet werden.")

    Dim targetFileName As String = String.Empty
    Using targetStream As IO.FileStream = GetTemporarySaveStream()
      targetFileName = targetStream.Name
      Save(targetStream)
    End Using

    'Start the shell process to show the file
    System.Diagnostics.Process.Start(targetFileName)
    Return targetFileName
  End Function

  Private myCheckoutFileName As String = String.Empty

  Public Property CheckoutFileName() As String
    Get
      Return myCheckoutFileName
    End Get
    Protected Set(ByVal value As String)
      If value Is Nothing Then Throw New ArgumentNullException("CheckOutFileName")
      myCheckoutFileName = value
    End Set
  End Property

  ''' <summary>Saves the attachment to a temporary file and opens it with an application. The application is determined by the 
  '''operating system.</summary>
  Public Sub CheckoutAndEdit()
    If Not IsCheckedOut Then myCheckoutFileName = Launch()
  End Sub

  ''' <summary>Must be called after the user is done with the editing of the attachment.</summary>
  Public Sub CheckInAfterEdit()
    If IsCheckedOut Then
      Dim sourceFileName As String = mySourceFileName
      Try
        Load(CheckoutFileName)
      Finally
        mySourceFileName = sourceFileName
      End Try
      DeleteCheckedOutFile()
      CheckoutFileName = String.Empty
    Else
      Throw New InvalidOperationException("CheckInAfterEdit is only valid after a call to CheckoutAndEdit.")
    End If
  End Sub

  Public Sub CancelCheckout()
    If IsCheckedOut Then
      DeleteCheckedOutFile()
      CheckoutFileName = String.Empty
    End If
  End Sub

  Public ReadOnly Property IsCheckedOut() As Boolean
    Get
      Return myCheckoutFileName.Length > 0
    End Get
  End Property

End Class
