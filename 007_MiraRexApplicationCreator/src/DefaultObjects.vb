''' <summary>
''' Process-wide objects that are set once. Reset clears them so they can be set again.
''' </summary>
Public NotInheritable Class DefaultObjects

    ''' <summary>
    ''' Each of these shared fields stays Nothing until its setter runs, and again after Reset;
    ''' until then the getters return Nothing rather than throwing.
    ''' </summary>
    Private Shared myDbFactory As IDBFactory
    Private Shared myApplicationDescription As ApplicationDescription
    Private Shared myRoleMembershipChecker As RoleMembershipCheckerBase

    ''' <summary>
    ''' The private constructor means the class is used only through its shared members.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Shared Property DBFactory() As IDBFactory
        Get
            Return myDbFactory
        End Get
        Set(ByVal value As IDBFactory)
            ' Nothing is rejected before the set-once check, so assigning Nothing can never clear
            ' the value; only Reset does that.
            If value Is Nothing Then Throw New ArgumentNullException("DBFactory")
            ' A second assignment throws, even with the same instance.
            If myDbFactory Is Nothing Then
                myDbFactory = value
            Else
                Throw New System.InvalidOperationException("DBFactory kann nur ein Mal gesetzt werden.")
            End If
        End Set
    End Property

    Public Shared Property ApplicationDescription() As ApplicationDescription
        Get
            Return myApplicationDescription
        End Get
        Set(ByVal value As ApplicationDescription)
            If value Is Nothing Then Throw New ArgumentNullException("ApplicationDescription")
            If myApplicationDescription Is Nothing Then
                myApplicationDescription = value
            ElseIf Not myApplicationDescription Is value Then
                Throw New System.InvalidOperationException("ApplicationDescription kann nur ein Mal gesetzt werden.")
            End If
        End Set
    End Property

    Public Shared Property RoleMembershipChecker() As RoleMembershipCheckerBase
        Get
            Return myRoleMembershipChecker
        End Get
        Set(ByVal value As RoleMembershipCheckerBase)
            If value Is Nothing Then Throw New ArgumentNullException("RoleMembershipChecker")
            ' Any second assignment throws here, even with the same instance, just as with
            ' DBFactory.
            If myRoleMembershipChecker Is Nothing Then
                myRoleMembershipChecker = value
            Else
                Throw New System.InvalidOperationException("RoleMembershipChecker kann nur ein Mal gesetzt werden.")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Clears all three so they can be assigned anew.
    ''' </summary>
    Public Shared Sub Reset()
        ' Afterwards each setter accepts exactly one new value again, as on first use.
        myDbFactory = Nothing
        myApplicationDescription = Nothing
        myRoleMembershipChecker = Nothing
    End Sub
End Class
