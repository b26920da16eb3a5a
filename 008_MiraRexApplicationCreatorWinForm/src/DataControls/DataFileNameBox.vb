' Binds a file-name field to a FileNameBox through IDataControl. DatabaseValue goes to the
' inherited DBFileName, and the base's RaiseChangeEvents is forwarded as ContentChanged plus
' DatabaseValueChanged. NoEdit makes the inner text box read-only and also turns off the Clear and
' Search buttons. wasClearEnabled and wasSearchEnabled hold what was last set from outside, so
' leaving NoEdit restores those choices instead of switching both buttons on.
Imports MiraRex.WinForms.Controls

Namespace DataControls

    Public Class DataFileNameBox
        Inherits FileNameBox
        Implements IDataControl

        ''' <summary>
        ''' Last ClearEnabled and SearchEnabled values set from outside; both start True.
        ''' </summary>
        Private wasClearEnabled As Boolean = True, wasSearchEnabled As Boolean = True

        Public Event ContentChanged As EventHandler Implements IDataControl.ContentChanged
        Protected Sub OnContentChanged()
            RaiseEvent ContentChanged(Me, EventArgs.Empty)
        End Sub

        Public Shadows Event DatabaseValueChanged As EventHandler Implements IDataControl.DatabaseValueChanged
        Protected Sub OnDatabaseValueChanged()
            RaiseEvent DatabaseValueChanged(Me, EventArgs.Empty)
        End Sub

        Public Event NoEditChanged As EventHandler Implements IDataControl.NoEditChanged
        Protected Sub OnNoEditChanged()
            RaiseEvent NoEditChanged(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub RaiseChangeEvents()
            MyBase.RaiseChangeEvents()
            OnContentChanged()
            OnDatabaseValueChanged()
        End Sub

        Public Overloads Property DatabaseValue As Object Implements IDataControl.DatabaseValue
            Get
                Return DBFileName
            End Get
            Set(Value As Object)
                MyBase.DBFileName = Value
            End Set
        End Property

        Private myField As Field
        Public Property Field As Field Implements IDataControl.Field
            Get
                Return myField
            End Get
            Set(Value As Field)
                ' Only a FileNameField is accepted; Nothing is not one, so clearing the field also
                ' throws ArgumentException.
                If TypeOf Value Is FieldTypes.FileNameField Then
                    myField = Value
                Else
                    Throw New ArgumentException("Field muss ein FileNameField enthalten.")
                End If
            End Set
        End Property

        Public Overloads Property NoEdit As Boolean Implements IDataControl.NoEdit
            Get
                Return cFileName.ReadOnly
            End Get
            Set(Value As Boolean)
                If Not cFileName.ReadOnly = Value Then
                    cFileName.ReadOnly = Value
                    ' The handle flags are off while ClearEnabled and SearchEnabled are forced, so
                    ' the change handlers do not store these forced values as the caller's choice.
                    ' Example: the caller set ClearEnabled False, then NoEdit goes True and back
                    ' to False, which gives False And True, so Clear stays off.
                    handleClearEnabledChanged = False
                    handleSearchEnabledChanged = False
                    ClearEnabled = wasClearEnabled And Not Value
                    SearchEnabled = wasSearchEnabled And Not Value
                    handleClearEnabledChanged = True
                    handleSearchEnabledChanged = True
                    OnNoEditChanged()
                End If
            End Set
        End Property

        ''' <summary>
        ''' True except during NoEdit's own update of the buttons.
        ''' </summary>
        Private handleClearEnabledChanged As Boolean = True
        Private handleSearchEnabledChanged As Boolean = True

        Private Sub DataFileNameBox_ClearEnabledChanged(sender As Object, e As EventArgs) Handles MyBase.ClearEnabledChanged
            If handleClearEnabledChanged Then wasClearEnabled = ClearEnabled
        End Sub

        Private Sub DataFileNameBox_SearchEnabledChanged(sender As Object, e As EventArgs) Handles MyBase.SearchEnabledChanged
            If handleSearchEnabledChanged Then wasSearchEnabled = SearchEnabled
        End Sub
    End Class

End Namespace
