Imports MiraRex.ApplicationCreator.TableTypes, MiraRex.ApplicationCreator.SqlServer
Imports System.Globalization, System.Text

Namespace ProcedureTypes
    ''' <summary>
    ''' Provides a <see cref="Procedure" /> which executes a list of other 
    ''' procedures in a certain order.
    ''' </summary>
    Public Class ExecuteProcedureInvocationGroupProcedure
        Inherits Procedure

#Region "Public Methods"

        ''' <summary>
        ''' Gets the default file name suffix for report execution.
        ''' </summary>
        ''' <exception cref="ArgumentException">The report option is not supported.</exception>
        Public Shared Function GetReportOutputFileSuffix(ByVal reportOption As ReportExecutionOption) As String
            ' Preview and printing write no file, so they need no suffix.
            Select Case reportOption
                Case ReportExecutionOption.DisplayPreview, ReportExecutionOption.PrintToDefaultPrinter
                    Return String.Empty

                Case ReportExecutionOption.ExportToPdf
                    Return ".pdf"

                Case ReportExecutionOption.ExportToMicrosoftExcel
                    Return ".xls"

                Case ReportExecutionOption.ExportToImage
                    Return ".tif"

            End Select

            ' Any value not listed above ends here instead of getting a default suffix.
            Throw New ArgumentException("Unknown ReportExecutionOption.")
        End Function

        ''' <summary>
        ''' Grants the <see cref="Operations.SelectFromAllTables" /> permission
        ''' on this procedure to all roles.
        ''' </summary>
        Public Sub EnsurePermissions()
            ' Needs the procedure to be attached, because Parent.Parent supplies the roles. Every
            ' role receives the grant on each call.
            For Each currentRole As Role In Me.Parent.Parent.Roles
                Me.Permissions.Grant(currentRole, Operations.SelectFromAllTables)
            Next
        End Sub

#End Region

#Region "Public Properties"

        ''' <summary>
        ''' See <see cref="Procedure.IsAutomatableFromOtherUser" />.
        ''' </summary>
        Public Overrides ReadOnly Property IsAutomatableFromOtherUser() As Boolean
            Get
                Return False
            End Get
        End Property

#End Region

#Region "Construction Methods"

        ''' <summary>
        ''' Creates a new instance.
        ''' </summary>
        Public Sub New(ByVal table As ProcedureInvocationGroupTable)
            MyBase.New("ExecuteProcedureInvocationGroup", ProcedureUsage.ActionOnly)

            If table Is Nothing Then
                Throw New ArgumentNullException("table")
            End If

            Me.FriendlyName = "Befehlsgruppe ausführen"
            Me.AutoOffer = True
        End Sub

#End Region

    End Class
End Namespace
