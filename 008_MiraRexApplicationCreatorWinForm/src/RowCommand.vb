''' <summary>
''' Commands passed to IPositionedTableEditor.TryRowCommand; the member order gives their implicit
''' values 0 to 5.
''' </summary>
Public Enum RowCommand

    ''' <summary>
    ''' Navigiert zur ersten Zeile.
    ''' </summary>
    NavigateToFirstRow

    ''' <summary>
    ''' Navigiert zur letzten Zeile.
    ''' </summary>
    NavigateToLastRow

    ''' <summary>
    ''' Navigiert zur vorherigen Zeile.
    ''' </summary>
    NavigateToPreviousRow

    ''' <summary>
    ''' Navigiert zur nächsten Zeile.
    ''' </summary>
    NavigateToNextRow

    ''' <summary>
    ''' Springt in einen neuen Datensatz.
    ''' </summary>
    NavigateToNewRow

    ''' <summary>
    ''' Löscht den aktuellen Datensatz.
    ''' </summary>
    RemoveCurrentRow
End Enum
