''' <summary>
''' Specifies for which usage a control has been created.
''' </summary>
Public Enum ControlUsage

    ''' <summary>
    ''' The control is used as a data form.
    ''' </summary>
    DataForm

    ''' <summary>
    ''' The control is used within a search dialog.
    ''' </summary>
    SearchDialog

    ''' <summary>
    ''' The control is used to show or edit unbound data.
    ''' </summary>
    UnboundDialog
End Enum
