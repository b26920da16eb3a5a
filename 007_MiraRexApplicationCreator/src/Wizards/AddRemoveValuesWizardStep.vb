Imports System.ComponentModel

Imports MiraRex.Utilities

Namespace Wizards

  Public Class AddRemoveValuesWizardStepEntry
    Inherits TaggedTextBooleanPair(Of Object)

    Public Sub New(tag As Object, text As String)
      MyBase.New(tag, text)
    End Sub

    ''' <summary>
    ''' List controls that call ToString show the entry text, not the tag.
    ''' </summary>
    Public Overrides Function ToString() As String
      Return Text
    End Function

  End Class

  Public Class AddRemoveValuesWizardStepEntryCollection
    Inherits Collections.NonNullItemsCollection(Of AddRemoveValuesWizardStepEntry)

#Region "Constructor"

    ''' <summary>
    '''   Creates a new instance of the <see cref="AddRemoveValuesWizardStepEntryCollection" /> class.
    ''' </summary>
    Public Sub New()
      MyBase.New()
    End Sub

#End Region

#Region "Methods"

#Region "ContainsTag"

    ''' <summary>
    '''   Checks whether the collection contains an item with the same tag as the given one.
    ''' </summary>
    ''' <param name="tag">
    '''   The tag (value) that should be checked whether it is contained.
    ''' </param>
    ''' <returns>
    '''   <c>True</c>, if <paramref name="tag" /> is contained, otherwise <c>False</c>.
    ''' </returns>
    Public Function ContainsTag(tag As Object) As Boolean
      ' A Nothing or DBNull tag never counts as contained, even when an item's tag is Nothing too.
      If (tag IsNot Nothing) AndAlso Not (Convert.IsDBNull(tag)) Then
        For Each item As AddRemoveValuesWizardStepEntry In Me
          ' This is a linear scan that stops at the first equal tag.
          If (Field.AreValuesEqual(tag, item.Tag)) Then
            Return True
          End If
        Next
      End If
      Return False
    End Function

#End Region

#End Region

  End Class

  Public Class AddRemoveValuesWizardStep
    Inherits DataWizardStepBase(Of AddRemoveValuesWizardStepEntryCollection)

    Public Sub New(name As String, template As Field)
      MyBase.New(name, New AddRemoveValuesWizardStepEntryCollection)
      ' The check runs after MyBase.New because a Visual Basic constructor must call the base
      ' first.
      If (template Is Nothing) Then
        Throw New ArgumentNullException("template")
      End If
      Me.Template = template
    End Sub


    Public ReadOnly Property Template As Field

  End Class

  Public Class LogWorkWizardStepResult

    Public Sub New(succeeded As Boolean)
      mySucceeded = succeeded
    End Sub

    ''' <summary>
    ''' An exception always means failure. The Boolean constructor leaves Exception as Nothing, so
    ''' New(False) is a failure without a cause.
    ''' </summary>
    Public Sub New(ex As Exception)
      If (ex Is Nothing) Then
        Throw New ArgumentNullException("ex")
      End If
      mySucceeded = False
      myException = ex
    End Sub

    Private mySucceeded As Boolean

    Public ReadOnly Property Succeeded As Boolean
      Get
        Return mySucceeded
      End Get
    End Property

    Private myException As Exception

    Public ReadOnly Property Exception As Exception
      Get
        Return myException
      End Get
    End Property

  End Class

End Namespace
