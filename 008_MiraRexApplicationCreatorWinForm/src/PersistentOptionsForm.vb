''' <summary>
''' Restores the values of the form's data controls when it loads and stores them again when it
''' closes, using the configuration manager at application scope under a key derived from the form's
''' name. SaveOptions walks the direct child controls, records each IDataControl's name and
''' DatabaseValue in a serializable collection and replaces the stored entry. LoadOptions reads that
''' collection back and assigns each value to the child with the same name. Setting PersistOptions
''' to False turns off both steps.
''' </summary>
Public Class PersistentOptionsForm

    Public Sub New()
        MyBase.New()

        'Diese Anweisung ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Only direct children are searched, so data controls inside panels or group boxes are neither
    ''' found here nor saved; the first matching name wins.
    ''' </summary>
    Private Function DataControlByName(ByVal name As String) As IDataControl
        For Each currentControl As System.Windows.Forms.Control In Controls
            If currentControl.Name = name AndAlso TypeOf currentControl Is IDataControl Then
                Return CType(currentControl, IDataControl)
            End If
        Next
        Return Nothing
    End Function

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        ' The base raises Load first, so restored values overwrite whatever Load handlers set.
        If myPersistOptions Then LoadOptions()
    End Sub

    Protected Overrides Sub OnClosed(ByVal e As EventArgs)
        ' Saving happens before the base raises Closed.
        If myPersistOptions Then SaveOptions()
        MyBase.OnClosed(e)
    End Sub

    Private myPersistOptions As Boolean = True
    Public Property PersistOptions() As Boolean
        Get
            Return myPersistOptions
        End Get
        Set(ByVal Value As Boolean)
            myPersistOptions = Value
        End Set
    End Property

    Protected Overridable ReadOnly Property PersistenceKey() As String
        Get
            ' Forms with the same Name share stored values; a form named SearchForm uses the key
            ' "PersistentOptions SearchForm".
            Return "PersistentOptions " & Name
        End Get
    End Property

    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")> _
    Sub LoadOptions()
        Dim controlList As DataControlValueCollection = _
             CType(Configuration.ConfigurationManager.Item(PersistenceKey, Configuration.OptionScope.Application), DataControlValueCollection)
        ' A missing entry leaves the controls untouched, and entries whose control no longer
        ' exists are skipped.
        If Not controlList Is Nothing Then
            Dim currentControlValue As DataControlValue
            For Each currentControlValue In controlList
                Dim currentDataControl As IDataControl = DataControlByName(currentControlValue.ControlName)
                If Not currentDataControl Is Nothing Then
                    ' A value the control rejects is logged, and the remaining controls are still
                    ' restored.
                    Try
                        currentDataControl.DatabaseValue = currentControlValue.Value
                    Catch ex As Exception
                        Utilities.Logging.Log(ex)
                    End Try
                End If
            Next
        End If
    End Sub

    Sub SaveOptions()
        Dim controlList As New DataControlValueCollection
        For Each myControl As System.Windows.Forms.Control In Controls
            If TypeOf myControl Is IDataControl Then
                ' Each data control needs a non-empty Name, since DataControlValue rejects empty
                ' names with ArgumentNullException.
                controlList.Add(myControl.Name, CType(myControl, IDataControl).DatabaseValue)
            End If
        Next
        ' The whole stored collection is replaced, so entries for controls removed from the form
        ' disappear on the next close.
        Configuration.ConfigurationManager.Item(PersistenceKey, Configuration.OptionScope.Application) = controlList
    End Sub

    <Serializable()> _
    Private Class DataControlValue
        Friend Sub New()
        End Sub

        Friend Sub New(ByVal controlName As String, ByVal value As Object)
            If controlName Is Nothing OrElse controlName.Length = 0 Then Throw New ArgumentNullException("controlName")
            myControlName = controlName
            myValue = value
        End Sub

        <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
             Property ControlName() As String
            Get
                Return myControlName
            End Get
            Set(ByVal Value As String)
                If Value Is Nothing OrElse Value.Length = 0 Then Throw New ArgumentNullException("ControlName")
                myControlName = Value
            End Set
        End Property

        <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
             Property Value() As Object
            Get
                Return myValue
            End Get
            Set(ByVal Value As Object)
                myValue = Value
            End Set
        End Property

        Private myControlName As String = String.Empty
        Private myValue As Object
    End Class

    <Serializable()> _
    Private Class DataControlValueCollection
        Inherits CollectionBase

        Public Function Add(ByVal controlName As String, ByVal value As Object) As Integer
            ' Returns the index of the new entry.
            Return List.Add(New DataControlValue(controlName, value))
        End Function

        <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
             Default ReadOnly Property Item(ByVal index As Integer) As DataControlValue
            Get
                Return CType(List.Item(index), DataControlValue)
            End Get
        End Property

        <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
          Default ReadOnly Property Item(ByVal controlName As String) As DataControlValue
            Get
                For Each controlValue As DataControlValue In Me
                    ' Linear search: with duplicate names the first entry is returned, and Nothing
                    ' when none matches.
                    If controlValue.ControlName = controlName Then Return controlValue
                Next
                Return Nothing
            End Get
        End Property

    End Class
End Class
