' Base for data overview definitions: it holds filter fields, commands and an optional default
' command. Derived classes supply EnsureDefinitionIsReadyInternal, which runs once through
' EnsureDefinitionIsReady, and CreateQuery. Filter value changes pass on as
' FilterFieldValueChanged only after the definition is ready. Each of them asks the UI side for
' its connector by raising QueryUserInterfaceConnector. Removing a command from Commands clears
' the default command if that command was the default.
Imports System
Imports MiraRex.Utilities
Imports MiraRex.Utilities.Collections

Imports MiraRex.ApplicationCreator.AdHocAnalysis

Namespace DataOverview
Public MustInherit Class DataOverviewDefinitionBase
    Inherits NamedObject
    Implements IHintable
    Implements IDisposable

    ''' <summary>
    ''' Handlers answer by setting e.UserInterfaceConnector. Several handlers may each set it in
    ''' turn, and GetUserInterfaceConnector returns whatever value the args hold at the end.
    ''' </summary>
    Public Event QueryUserInterfaceConnector As EventHandler(Of DataOverviewQueryUserInterfaceConnectorEventArgs)
    Protected Sub OnQueryUserInterfaceConnector(ByVal e As DataOverviewQueryUserInterfaceConnectorEventArgs)
        If (e Is Nothing) Then Throw New ArgumentNullException("e")
        RaiseEvent QueryUserInterfaceConnector(Me, e)
    End Sub

    Public Event UserInterfaceConnectorIsInitialized As EventHandler
    Protected Sub OnUserInterfaceConnectorIsInitialized(ByVal e As EventArgs)
        If (e Is Nothing) Then Throw New ArgumentNullException("e")
        RaiseEvent UserInterfaceConnectorIsInitialized(Me, e)
    End Sub
    ''' <summary>
    ''' Lets the UI side raise UserInterfaceConnectorIsInitialized with empty args.
    ''' </summary>
    Public Sub NotifyUserInterfaceConnectorIsInitialized()
        Me.OnUserInterfaceConnectorIsInitialized(EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Set after EnsureDefinitionIsReadyInternal returns, and never reset.
    ''' </summary>
    Private myIsDefinitionReady As Boolean
    Protected MustOverride Sub EnsureDefinitionIsReadyInternal()
    Private myDefaultCommand As IDataOverviewCommand
    Private WithEvents myFilterFields As FieldValuePairCollection = New FieldValuePairCollection

    ''' <summary>
    ''' Its CollectionChanged handler keeps DefaultCommand pointing at a member of this collection.
    ''' </summary>
    Private WithEvents myCommands As DataOverviewCommandCollection = New DataOverviewCommandCollection(True)
    Public Event DefaultCommandChanged As EventHandler
    Protected Sub OnDefaultCommandChanged()
        RaiseEvent DefaultCommandChanged(Me, EventArgs.Empty)
    End Sub
    Protected Sub New(ByVal name As String)
        MyBase.New(name)
    End Sub
    ''' <summary>
    ''' proc must not be Nothing; its name, friendly name and description are copied.
    ''' </summary>
    Protected Sub New(ByVal proc As Procedure)
        MyBase.New(proc.Name)
        Me.FriendlyName = proc.FriendlyName
        Me.Description = proc.Description
    End Sub
    Public Property DefaultCommand() As IDataOverviewCommand
        Get
            Return Me.myDefaultCommand
        End Get
        Set(ByVal value As IDataOverviewCommand)
            ' Only Nothing or an instance already in Commands is accepted. Assigning the current
            ' instance again raises no event.
            If Not value Is Nothing AndAlso Not Me.myCommands.Contains(value) Then Throw New PropertyValueException("DefaultCommand must be empty or one of the Commands of this DataOverviewDefinition.", "DefaultCommand")
            If Not value Is Me.myDefaultCommand Then
                Me.myDefaultCommand = value
                Me.OnDefaultCommandChanged()
            End If
        End Set
    End Property
    ''' <summary>
    ''' Stellt sicher, daß alle Definitionsobjekte vorhanden sind.
    ''' </summary>
    Public Sub EnsureDefinitionIsReady()
        ' If EnsureDefinitionIsReadyInternal throws, the flag stays False, so the next call runs
        ' it again.
        If Not Me.IsDefinitionReady Then
            Me.EnsureDefinitionIsReadyInternal()
            Me.myIsDefinitionReady = True
        End If
    End Sub
    Public ReadOnly Property IsDefinitionReady() As Boolean
        Get
            Return Me.myIsDefinitionReady
        End Get
    End Property
    Public ReadOnly Property FilterFields() As FieldValuePairCollection
        Get
            Return Me.myFilterFields
        End Get
    End Property
    Public ReadOnly Property Commands() As DataOverviewCommandCollection
        Get
            Return Me.myCommands
        End Get
    End Property

    Public Event FilterFieldValueChanged As EventHandler(Of FilterFieldValueChangedEventArgs)
    Protected Sub OnFilterFieldValueChanged(ByVal e As FilterFieldValueChangedEventArgs)
        If (e Is Nothing) Then Throw New ArgumentNullException("e")
        RaiseEvent FilterFieldValueChanged(Me, e)
    End Sub
    ''' <summary>
    ''' Changes made before the definition is ready are dropped. After that, each change raises the
    ''' query event to attach the current connector.
    ''' </summary>
    Private Sub myFilterFields_PairValueChanged(ByVal sender As Object, ByVal e As FieldValuePairCollection.PairValueChangedEventArgs) Handles myFilterFields.PairValueChanged
        If Me.IsDefinitionReady Then Me.OnFilterFieldValueChanged(New FilterFieldValueChangedEventArgs(e.Pair, Me.GetUserInterfaceConnector))
    End Sub
    Private Sub myCommands_CollectionChanged(ByVal sender As Object, ByVal e As EventArgs) Handles myCommands.CollectionChanged
        Me.CheckDefaultCommand()
    End Sub
    Private Sub CheckDefaultCommand()
        ' Goes through the property setter so that DefaultCommandChanged fires when a removed
        ' default command is cleared.
        If Not Me.myDefaultCommand Is Nothing AndAlso Not Me.myCommands.Contains(Me.myDefaultCommand) Then Me.DefaultCommand = Nothing
    End Sub
    Public MustOverride Function CreateQuery() As QueryDefinition
    Property AllowCustomPrecedingOrderByExpression As Boolean

    ''' <summary>
    ''' Gibt an, daß die Readonly-
    ''' Filterfelder als bearbeitbar dargestellt werden sollen.
    ''' </summary>
    ''' <remarks>
    ''' Der Wert <c>True</c> stellt den alten Default-Wert
    ''' dar, der immer dann benötigt wird, wenn diese
    ''' Felder trotzdem änderbar sind, obwohl sie als
    ''' Readonly deklariert sind, wenn z. B. bestimmte
    ''' Rollen aufgrund einer Spezialberechtigung dies dürfen.
    ''' </remarks>
    Public Property ShowReadOnlyFilterFieldsAsEditable As Boolean = True
    ''' <summary>
    ''' Uses new args on each call; the result is Nothing when no handler sets a connector.
    ''' </summary>
    Protected Function GetUserInterfaceConnector() As IDataOverviewUserInterfaceConnector
        Dim e As New DataOverviewQueryUserInterfaceConnectorEventArgs
        Me.OnQueryUserInterfaceConnector(e)
        Return e.UserInterfaceConnector
    End Function
    Private disposedValue As Boolean ' So as to detect redundant calls
    ''' <summary>
    ''' Only disposing = True releases the filter fields. The flag is set in both cases, so later
    ''' calls do nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' Hier Komponenten freigeben
                Me.myFilterFields.Dispose()
            End If
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Dieser Code wird von Visual Basic bereitgestellt, um das Dispose-Muster richtig zu implementieren.
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
    End Sub
#End Region

#Region "Implementation von IHintable"
    ''' <summary>
    ''' Created with this definition as its owner when the instance is constructed.
    ''' </summary>
    Public ReadOnly Property Hints As HintBaseCollection = New HintBaseCollection(Me) Implements IHintable.Hints
#End Region
End Class
End Namespace
