Namespace TaskPane
    ''' <summary>
    ''' Represents an item to call a database procedure
    ''' </summary>
    ''' <remarks></remarks>
    Public Class ProcedureItem
        Inherits LinkItemBase

        Public Const NamePrefix As String = "ExecuteProcedure"

        ''' <summary>
        ''' Set in each constructor before SetFriendlyName, which reads it.
        ''' </summary>
        Private myProcedure As Procedure

        ''' <summary>
        ''' Runs the base check, then rejects any procedure not marked AutoOffer by throwing
        ''' InvalidTaskPaneItemException.
        ''' </summary>
        Private Sub CheckInternal()
            MyBase.Check()
            If Not myProcedure.AutoOffer Then
                Throw New InvalidTaskPaneItemException(String.Format("Procedure {0} is not auto-offered.", myProcedure.Name))
            End If
        End Sub


        Private Sub SetFriendlyName()
            [FriendlyName] = myProcedure.FriendlyName
            Description = myProcedure.Description
            ' Checking during construction means no item can be created for a procedure without
            ' AutoOffer.
            CheckInternal()
        End Sub

        Public Sub New(ByVal procedure As Procedure)
            MyBase.New(NamePrefix & procedure.Name)
            myProcedure = procedure
            SetFriendlyName()
        End Sub

        Public Sub New(ByVal procedureName As String)
            ' The procedure is looked up by name in the default application description, and its
            ' stored Name forms the item name.
            MyBase.New(NamePrefix & DefaultObjects.ApplicationDescription.Database.Procedures(procedureName).Name)
            myProcedure = DefaultObjects.ApplicationDescription.Database.Procedures(procedureName)
            SetFriendlyName()
        End Sub

        ''' <summary>
        ''' Lets a collection-wide Check rerun the same validation later.
        ''' </summary>
        Public Overrides Sub Check()
            MyBase.Check()
            CheckInternal()
        End Sub

        Public ReadOnly Property Procedure() As Procedure
            Get
                Return myProcedure
            End Get
        End Property

        Public Overloads Shared ReadOnly Property MayOffer(ByVal procedure As Procedure) As Boolean
            Get
                ' AndAlso skips the permission lookup when the procedure is not auto-offered;
                ' otherwise the user's permission entry for SelectFromAllTables decides.
                Return procedure.AutoOffer AndAlso procedure.Permissions.GetCurrentUserPermissions()(Operations.SelectFromAllTables)
            End Get
        End Property

        Public Overloads Overrides ReadOnly Property MayOffer() As Boolean
            Get
                Return MayOffer(Me.Procedure)
            End Get
        End Property

    End Class
End Namespace
