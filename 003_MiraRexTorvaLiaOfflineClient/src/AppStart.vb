' Starts the offline client as a Windows Forms application. Main first runs the standard
' application setup, then builds an ApplicationCompleter from placeholder parts, and only then
' starts the message loop on MainForm. The completer is given a describer for an application and
' database both named "Dummy", a database factory whose every member throws, a role checker and a
' main form that adds nothing to its base class. The completer object is never stored or read, so
' only the work its constructor does matters here.
Imports System.Diagnostics.CodeAnalysis
Imports MiraRex.ApplicationCreator
Imports MiraRex.ApplicationCreator.WinForms

Public Module AppStart
    ''' <summary>
    ''' The object is created and then dropped, so the suppressions cover the undisposed object and
    ''' the local that is never read.
    ''' </summary>
    <SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope"), SuppressMessage("Microsoft.Performance", "CA1804:RemoveUnusedLocals", MessageId:="completer")> Private Sub CreateDummyApplicationCompleter()
        Dim completer As New ApplicationCompleter(New DummyApplicationDescriber, New DummyDBFactory, New AlwaysTrueRoleMembershipChecker, New DummyMainForm, False)
    End Sub

    ''' <summary>
    ''' The order of steps matters: the completer is built after the standard setup and before
    ''' MainForm exists.
    ''' </summary>
    Public Sub Main()
        MiraRex.WinForms.StandardForms.ApplicationLauncher.SetupStandardApplication()
        CreateDummyApplicationCompleter()
        ' Application.Run blocks until MainForm closes, so Main returns only when the application
        ' ends.
        Application.Run(New MainForm)
    End Sub


    ''' <summary>
    ''' Gives the completer a fixed description: the application is named "Dummy" and has a database
    ''' definition also named "Dummy".
    ''' </summary>
    Private Class DummyApplicationDescriber
        Implements IApplicationDescriber

#Region "Members"
        ''' <summary>
        ''' Set once in the constructor and never replaced afterwards.
        ''' </summary>
        Private myDescription As ApplicationDescription
#End Region 'Members

#Region "Constructors"
        Public Sub New()
            myDescription = New ApplicationDescription("Dummy")
            myDescription.Database = New DatabaseDefinition("Dummy")
        End Sub

#End Region 'Constructors

#Region "Properties"

        ''' <summary>
        ''' Returns the same instance on every call, so changes a caller makes to it are seen by
        ''' later readers.
        ''' </summary>
        Public ReadOnly Property ApplicationDescription() As ApplicationDescription Implements IApplicationDescriber.ApplicationDescription
            Get
                Return myDescription
            End Get
        End Property

#End Region 'Properties

    End Class


    ''' <summary>
    ''' Every member throws NotImplementedException, so any code path that reaches this factory for
    ''' a command, connection, adapter, realizer or parameter name fails at once.
    ''' </summary>
    Private Class DummyDBFactory
        Implements IDBFactory

#Region "Methods"

        Public Function CreateCommand() As System.Data.IDbCommand Implements IDBFactory.CreateCommand
            Throw New System.NotImplementedException
        End Function

        Public Function CreateConnection() As System.Data.IDbConnection Implements IDBFactory.CreateConnection
            Throw New System.NotImplementedException
        End Function

        Public Function CreateDataAdapter(ByVal query As MiraRex.ApplicationCreator.AdHocAnalysis.QueryDefinition, ByVal allowCustomPrecedingOrderByExpression As Boolean) As System.Data.IDbDataAdapter Implements IDBFactory.CreateDataAdapter
            Throw New System.NotImplementedException
        End Function

        Public Function CreateDataAdapter(ByVal procedure As MiraRex.ApplicationCreator.Procedure, ByVal connection As System.Data.IDbConnection) As System.Data.IDbDataAdapter Implements IDBFactory.CreateDataAdapter
            Throw New System.NotImplementedException
        End Function

        Public Function CreateDataAdapter(ByVal criteria As MiraRex.ApplicationCreator.SearchCriteriaCollection, ByVal connection As System.Data.IDbConnection) As System.Data.IDbDataAdapter Implements IDBFactory.CreateDataAdapter
            Throw New System.NotImplementedException
        End Function

        Public Function CreateDataAdapter(ByVal criteria As MiraRex.ApplicationCreator.SearchCriteriaCollection, ByVal connection As System.Data.IDbConnection, ByVal fieldsToReturn() As MiraRex.ApplicationCreator.ViewField) As System.Data.IDbDataAdapter Implements IDBFactory.CreateDataAdapter
            Throw New System.NotImplementedException
        End Function

        Public Function CreateDataAdapter(ByVal view As MiraRex.ApplicationCreator.View, ByVal connection As System.Data.IDbConnection, ByVal useImport As Boolean) As System.Data.IDbDataAdapter Implements IDBFactory.CreateDataAdapter
            Throw New System.NotImplementedException
        End Function

        Public Function CreateDataAdapter(ByVal view As MiraRex.ApplicationCreator.View, ByVal connection As System.Data.IDbConnection, ByVal detailReferenceField As MiraRex.ApplicationCreator.FieldTypes.ReferenceField) As System.Data.IDbDataAdapter Implements IDBFactory.CreateDataAdapter
            Throw New System.NotImplementedException
        End Function

        Public Function CreateDatabaseRealizer() As MiraRex.ApplicationCreator.IDatabaseRealizer Implements IDBFactory.CreateDatabaseRealizer
            Throw New System.NotImplementedException
        End Function

        Public Function GetParameterName(ByVal restriction As MiraRex.ApplicationCreator.ArbitraryRestriction) As String Implements IDBFactory.GetParameterName
            Throw New System.NotImplementedException
        End Function

        ''' <summary>
        ''' Throws instead of returning False, so userFriendlyMessage is never set and the caller
        ''' receives a new exception.
        ''' </summary>
        Public Function IsUserException(ByVal ex As System.Exception, ByRef userFriendlyMessage As String) As Boolean Implements IDBFactory.IsUserException
            Throw New System.NotImplementedException
        End Function

#End Region 'Methods

    End Class


    ''' <summary>
    ''' Adds nothing to ApplicationMainForm. The instance handed to the completer is separate from
    ''' the MainForm that Main actually runs.
    ''' </summary>
    Private Class DummyMainForm
        Inherits ApplicationMainForm
    End Class


End Module
