Option Explicit On
Option Infer Off
Option Strict On

Public Class ArbitraryRestriction
  Inherits ParentedNamedObject(Of DatabaseDefinition)

  Public Event ValueChanged As EventHandler

  Protected Sub OnValueChanged(ByVal e As EventArgs)
    'Notify the DatabaseDefinition object that potentially restricted values in dynamic fields have changed.
    DefaultObjects.ApplicationDescription?.Database?.InvalidateDynamicFieldCaches()
    'Unless the event is disabled
    If ValueChangedEventEnabled Then
      'Raise the ValueChanged event.
      RaiseEvent ValueChanged(Me, e)
    End If
  End Sub

  Private myValueChangedEventEnabled As Boolean = True

  Public ReadOnly Property ValueChangedEventEnabled() As Boolean
    Get
      Return myValueChangedEventEnabled
    End Get
  End Property

  Public Sub DisableValueChangedEvent()
    myValueChangedEventEnabled = False
  End Sub

  Public Sub EnableValueChangedEvent()
    If Not myValueChangedEventEnabled Then
      myValueChangedEventEnabled = True
      OnValueChanged(EventArgs.Empty)
    End If
  End Sub

  Public Event DemandValue As EventHandler(Of DemandValueEventArgs)

  Protected Sub OnDemandValue(ByVal e As DemandValueEventArgs)
    If e Is Nothing Then Throw New ArgumentNullException("e")
    RaiseEvent DemandValue(Me, e)
  End Sub

  Public Class DemandValueEventArgs
    Inherits EventArgs
    Private myValue As Guid = Guid.Empty
    Public Property Value() As Guid
      Get
        Return myValue
      End Get
      Set(ByVal newValue As Guid)
        myValue = newValue
      End Set
    End Property
  End Class

  Public Sub New(ByVal name As String, ByVal table As Table)
    MyBase.New(name)
    If table Is Nothing Then Throw New ArgumentNullException("table")
    _Table = table
  End Sub

  Public Property DisplayStyle As ArbitraryRestrictionDisplayStyle = ArbitraryRestrictionDisplayStyle.NoDisplay

  Public ReadOnly Property Table As Table

  Private myValue As Guid = Guid.Empty

  '''<summary>Gets or sets the primary key value that is the value of this restriction. <see cref="Guid.Empty"/> 
  '''indicates no value.</summary>
  Public Property Value() As Guid
    Get
      Return myValue
    End Get
    Set(ByVal newValue As Guid)
      If newValue.Equals(myValue) = False Then
        myValue = newValue
        OnValueChanged(EventArgs.Empty)
      End If
    End Set
  End Property

  Public ReadOnly Property HasValue() As Boolean
    Get
      Return myValue.Equals(Guid.Empty) = False
    End Get
  End Property

  Public Sub Reset()
    Value = Guid.Empty
  End Sub

  Public Function Demand(ByVal tolerant As Boolean) As Boolean
    If Not HasValue Then
      Dim primaryKeys() As Guid = Table.FindPrimaryKeys(2, False)
      Select Case primaryKeys.Length
        Case 0
          'Keine Datensätze vorhanden. Bleibe bei 'kein Wert'.

        Case 1
          'Normalfall. Nehme den einzigen verfügbaren Datensatz.
          Value = primaryKeys(0)

        Case 2
          'Sehr häufiger Fall. Frage nach einem Wert.
          Dim args As New DemandValueEventArgs
          OnDemandValue(args)
          Value = args.Value

      End Select
    End If
    If HasValue Then
      'Wert ist da.
      Return True
    Else
      'Es konnte kein Wert beschafft werden.

      If tolerant = False Then Throw New ArbitraryRestrictionException(String.Format("Die Einschränkung '{0}' konnte keinen Wert erhalten.", FriendlyName))
      Return False
    End If
  End Function

End Class

<Serializable()> _
Public Class ArbitraryRestrictionException
  Inherits Exception

  Public Sub New()
    MyBase.New
  End Sub

  Public Sub New(ByVal message As String)
    MyBase.New(message)
  End Sub

  Public Sub New(ByVal message As String, ByVal inner As Exception)
    MyBase.New(message, inner)
  End Sub

  Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
    MyBase.New(info, context)
  End Sub

End Class

Public Class ArbitraryRestrictionCollection
  Inherits NamedObjectCollection(Of DatabaseDefinition, ArbitraryRestriction)

  Public Sub New(ByVal checkChanges As Boolean, ByVal database As DatabaseDefinition)
    MyBase.New(checkChanges, database)
  End Sub

  <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1043:UseIntegralOrStringArgumentForIndexers")> _
  Default Public Overloads ReadOnly Property Item(ByVal table As Table) As ArbitraryRestriction
    Get
      For Each restriction As ArbitraryRestriction In Me
        If restriction.Table Is table Then Return restriction
      Next restriction
      Return Nothing
    End Get
  End Property

  '''<summary>Requests all <see cref="ArbitraryRestriction"/>s to provide values.</summary>
  '''<returns>Indication whether all <see cref="ArbitraryRestriction"/>s provided values and no exception occurred if
  '''<paramref name="tolerant"/> is True.</returns>
  Public Function DemandAll(ByVal tolerant As Boolean) As Boolean
    For Each restriction As ArbitraryRestriction In Me
      If restriction.Demand(tolerant) = False Then Return False
    Next restriction
    Return True
  End Function

  '''<summary>Indicates whether all <see cref="ArbitraryRestriction"/>s have values.</summary>
  Public Function AreAllFilled() As Boolean
    For Each restriction As ArbitraryRestriction In Me
      If restriction.HasValue = False Then Return False
    Next restriction
    Return True
  End Function

End Class
