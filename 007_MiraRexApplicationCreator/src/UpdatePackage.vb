Imports MiraRex.Utilities
Imports MiraRex.Utilities.Collections

''' <summary>
''' A dated package of update actions. Its unique property for keyed collections is
''' DefinitionDate.
''' </summary>
Public Class UpdatePackage
  Implements IUniqueProperty(Of DateTime)

#Region "Initialization"

  Private Sub SetDefinitionDate(definitionDate As DateTime)
    ' Dates before the year 2000 are rejected. Because of the check against DateTime.Now, a
    ' package dated later today cannot be constructed until that local time has been reached.
    If definitionDate.Year < 2000 Then Throw New ArgumentOutOfRangeException("definitionDate", "definitionDate must be of year 2000 or later.")
    If definitionDate > DateTime.Now Then Throw New ArgumentOutOfRangeException("definitionDate", "definitionDate cannot be in the future.")

    ' The field is assigned only here and only from the constructors. The date therefore never
    ' changes afterwards, which keeps the ascending order of an UpdatePackageCollection valid.
    myDefinitonDate = definitionDate
  End Sub

  Public Sub New(definitionDate As DateTime)
    SetDefinitionDate(definitionDate)
  End Sub

  Public Sub New(definitionDate As DateTime, description As String)
    SetDefinitionDate(definitionDate)
    Me.Description = description
  End Sub

#End Region

#Region "Public Properties"

  ''' <summary>The date to which this <see cref="UpdatePackage"/> transfers the <see cref="VersioningScope"/>.
  ''' This value is fixed forever and determines the order and conceptually the "unique identity" of this package.</summary>
  Public ReadOnly Property DefinitionDate As DateTime
    Get
      Return myDefinitonDate
    End Get
  End Property

  ''' <summary>A (recommended optional) description who did this change and what it stands for.</summary>
  Public Property Description As String
    Get
      Return myDescription
    End Get
    Set(value As String)
      ' The setter never stores Nothing, so ToString and the documentation can read Length.
      If value Is Nothing Then
        myDescription = String.Empty
      Else
        myDescription = value
      End If
    End Set
  End Property

  ''' <summary>Gets the collection of <see cref="UpdateActionBase">UpdateActions</see> of this
  ''' <see cref="UpdatePackage"/>, specifying what do to in this version.</summary>
  Public ReadOnly Property UpdateActions As New UpdateActionBaseCollection

  ''' <summary>Returns or sets whether this <see cref="UpdatePackage"/> needs to be applied to the Database when applying a <see cref="VersioningScope"/> upgrade.
  ''' False stands for this <see cref="UpdatePackage"/> merely transfers the underlying database to this state (a change no affecting data has been made).
  ''' True stands for the <see cref="UpdateActions"/> performed on database have an impact to data or an impact to the state of the underlying database.</summary>
  Public Property MustBeAppliedToDatabase As Boolean

#End Region

#Region "Private Fields"

  Private myDefinitonDate As DateTime
  Private myDescription As String = String.Empty

#End Region

#Region "IUniqueProperty(Of DateTime) Members"

  Protected Sub OnUniquePropertyChanged(e As EventArgs) Implements IUniqueProperty(Of DateTime).OnUniquePropertyChanged
    If e Is Nothing Then Throw New ArgumentNullException("e")

    RaiseEvent UniquePropertyChanged(Me, e)
  End Sub

  Public Event UniquePropertyChanged As EventHandler Implements IUniqueProperty(Of DateTime).UniquePropertyChanged

  ''' <summary>
  ''' This is the same value as DefinitionDate, so packages are keyed and compared by their date.
  ''' </summary>
  Public ReadOnly Property UniquePropertyValue As DateTime Implements IUniqueProperty(Of DateTime).UniquePropertyValue
    Get
      Return myDefinitonDate
    End Get
  End Property

  Protected Sub OnUniquePropertyChanging(e As UniquePropertyChangingEventArgs(Of DateTime)) Implements IUniqueProperty(Of DateTime).OnUniquePropertyChanging
    If e Is Nothing Then Throw New ArgumentNullException("e")

    RaiseEvent UniquePropertyChanging(Me, e)
  End Sub

  Public Event UniquePropertyChanging As EventHandler(Of UniquePropertyChangingEventArgs(Of DateTime)) Implements IUniqueProperty(Of DateTime).UniquePropertyChanging

#End Region

#Region "Public Functions"

  Public Overrides Function ToString() As String
    ' MyBase.ToString yields the type name. The "g" pattern follows the current culture and
    ' drops seconds, so this title is for display only and is no key.
    Dim Title As String = MyBase.ToString() + ": " + DefinitionDate.ToString("g")
    If Description.Length > 0 Then Title += " (" + Description + ")"

    Return Title
  End Function

#End Region

End Class
