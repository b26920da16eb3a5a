Option Strict On
Option Explicit On

Namespace My.Resources

  ''' <summary>
  '''   A strongly typed resource class for the SQL Server statements in SqlServerSqlStatements.resx.
  ''' </summary>
  <Global.System.Diagnostics.DebuggerNonUserCode(), Global.System.Runtime.CompilerServices.CompilerGenerated()>
  Friend Class SqlServerSqlStatements

    Private Shared resourceMan As Global.System.Resources.ResourceManager

    Private Shared resourceCulture As Global.System.Globalization.CultureInfo

    Friend Sub New()
    End Sub

    Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
      Get
        If Object.ReferenceEquals(resourceMan, Nothing) Then
          resourceMan = New Global.System.Resources.ResourceManager("MiraRex.ApplicationCreator.SqlServerSqlStatements", GetType(SqlServerSqlStatements).Assembly)
        End If
        Return resourceMan
      End Get
    End Property

    Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
      Get
        Return resourceCulture
      End Get
      Set(ByVal value As Global.System.Globalization.CultureInfo)
        resourceCulture = value
      End Set
    End Property

    ''' <summary>
    '''   SQL that renames every default constraint to DF_Table_Column.
    ''' </summary>
    Friend Shared ReadOnly Property FixDefaultConstraintNamesStatements() As String
      Get
        Return ResourceManager.GetString("FixDefaultConstraintNamesStatements", resourceCulture)
      End Get
    End Property

  End Class

End Namespace
