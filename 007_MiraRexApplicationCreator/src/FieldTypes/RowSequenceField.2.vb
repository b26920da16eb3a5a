Option Strict On
Option Explicit On

Namespace FieldTypes
  ''' <summary>
  ''' Represents a field storing the sequence of the row within its table.
  ''' The values written into an instance of this field class are automatically
  ''' incremented whenever instances of the dynamic business type are created.
  ''' </summary>
  ''' <remarks>
  ''' The storage size of such a field is automatically chosen depending on the
  ''' specified value range.
  ''' </remarks>
  Public Class RowSequenceField
    Inherits IntegerField

    Public Sub New(ByVal name As String)
      ' A sequence starts at 0, so the column is INTEGER.
      MyBase.New(name, False, 0, Integer.MaxValue)
      ' The field is hidden from searching and from the user interface.
      UseForSearching = False
      ' Goes through the override below. Hidden passes, only Editable is refused.
      UserInterface = UserInterfaceOption.Hidden
    End Sub

    '''*****************************************************************************
    ''' <summary>
    ''' Initializes the Field
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    '''*****************************************************************************
    Public Overrides Sub NotifyAddedToTable()
      MyBase.NotifyAddedToTable()

      ' Parent exists only once the field is added, so the table learns of its sequence field here
      ' and not in the constructor.
      Parent.SetRowSequenceField(Me)
    End Sub

    Public Overrides Property UserInterface() As UserInterfaceOption
      Get
        Return MyBase.UserInterface
      End Get
      Set(ByVal value As UserInterfaceOption)
        ' The sequence is maintained automatically and must never be editable by users.
        If value = UserInterfaceOption.Editable Then _
          Throw New ArgumentException("UserInterface cannot be set to Editable for a RowSequenceField.")
        MyBase.UserInterface = value
      End Set
    End Property


    Public Overrides ReadOnly Property SupportsStatisticalComputations() As Boolean
      Get
        Return False
      End Get
    End Property

    ''' <summary>
    ''' The field is still offered in interactive ad hoc queries even though it is hidden.
    ''' </summary>
    Public Overrides ReadOnly Property IsValidForInteractiveAdHocQuery() As Boolean
      Get
        Return True
      End Get
    End Property
  End Class
End Namespace
