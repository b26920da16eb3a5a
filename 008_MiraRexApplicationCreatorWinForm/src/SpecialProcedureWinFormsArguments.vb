Imports System.Windows.Forms

''' <summary>
''' Argumente der Ausführung einer Sonderfunktion.
''' </summary>
''' <seealso cref="SpecialProcedureBase.Execute"/>
Public Class SpecialProcedureWinFormsArguments
    Inherits SpecialProcedureActionArguments

    Private myParameterDialog As Form
    Private myCloseDialog As Boolean

    ''' <summary>
    ''' Erstellt eine neue Klasse mit Eigenschaften.
    ''' </summary>
    ''' <param name="procedure"><see cref="Procedure"/></param>
    ''' <param name="parameterDialog"><see cref="ParameterDialog"/></param>
    ''' <param name="parameters">Gefundene Parameter.</param>
    Public Sub New(ByVal procedure As Procedure, ByVal parameterDialog As Form, ByVal ParamArray parameters() As Object)
        MyBase.New(procedure, parameters)
        ' May be Nothing when no parameter was asked for. Actions using it as owner must allow
        ' for that.
        myParameterDialog = parameterDialog
        ' procedure must not be Nothing. By default the dialog closes unless the procedure
        ' asks to keep it open. Actions can change this through CloseDialog.
        myCloseDialog = Not procedure.KeepDialogOpen
    End Sub

    ''' <summary>
    ''' Liefert den Parameterdialog.
    ''' </summary>
    Public ReadOnly Property ParameterDialog As Form
        Get
            Return myParameterDialog
        End Get
    End Property

    ''' <summary>
    ''' Liefert oder legt fest, ob der Dialog geschlossen werden soll, wenn der Prozess
    ''' abgebrochen wurde.
    ''' </summary>
    Public Property CloseDialog As Boolean
        Get
            Return myCloseDialog
        End Get
        Set(value As Boolean)
            myCloseDialog = value
        End Set
    End Property

End Class
