' Hint classes that attach display settings to the items they apply to. A data overview definition
' gets an icon, a column auto-size style, and flags for browsing, context menus, selection and
' closing. A data overview command gets a required image, and an enumeration field entry gets a
' required icon image. Each class answers IsApplicableToType with a type test on the target, so a
' hint is accepted only by its matching kind of item. EnumerationFieldEntryIconHint.Find picks
' such a hint out of a hint collection.
Imports MiraRex.WinForms.StandardForms
Imports System.Drawing
Imports MiraRex.Utilities

Namespace Hints

    'This Hint is applicable to DataOverviewDefinition.
    Public Class DataOverviewDefinitionHint
        Inherits HintBase

        Public Property Icon() As Icon
        Public Property ColumnAutoSizeStyle() As AdHocAnalysisQueryExecutionControl.AutoSizeStyle
        Public Property EnableBrowsing() As Boolean
        Public Property EnableContextMenus() As Boolean
        Public Property SelectFullRowsOnly() As Boolean
        Public Property SelectFullRowDefaultContextMenuField() As FieldTypes.TableGuidFieldBase
        Public Property ShouldCloseOnCloseAllWindows() As Boolean

        ''' <summary>
        ''' Defaults: user-defined column sizing, browsing and context menus off, full-row selection
        ''' on, and closing together with all other windows. Icon and
        ''' SelectFullRowDefaultContextMenuField stay Nothing until they are set.
        ''' </summary>
        Public Sub New()
            ColumnAutoSizeStyle = AdHocAnalysisQueryExecutionControl.AutoSizeStyle.UserDefined
            EnableBrowsing = False
            EnableContextMenus = False
            SelectFullRowsOnly = True
            ShouldCloseOnCloseAllWindows = True
        End Sub

        Public Sub New(ByVal icon As Icon)
            ' Chains to the parameterless constructor so the defaults apply before the icon is
            ' stored.
            Me.New()
            Me.Icon = icon
        End Sub

        Public Sub New(ByVal icon As Icon, ByVal columnAutoSizeStyle As AdHocAnalysisQueryExecutionControl.AutoSizeStyle)
            Me.New()
            Me.Icon = icon
            Me.ColumnAutoSizeStyle = columnAutoSizeStyle
        End Sub

        Public Overrides Function IsApplicableToType(ByVal targetParent As IHintable) As Boolean
            Return TypeOf targetParent Is DataOverview.DataOverviewDefinitionBase
        End Function

    End Class

    Public Class DataOverviewCommandImageHint
        Inherits HintBase

        Public ReadOnly Property Image As Image

        ''' <summary>
        ''' Scales the stored image through GraphicsHelper, with maxPixel as the size limit.
        ''' </summary>
        Public Function GetScaledImage(ByVal maxPixel As Integer) As Image
            Return GraphicsHelper.GetScaledImage(Image, maxPixel)
        End Function

        Public Overrides Function IsApplicableToType(ByVal targetParent As IHintable) As Boolean
            Return TypeOf targetParent Is DataOverview.DataOverviewCommandBase
        End Function

        Public Sub New(ByVal image As Image)
            ' Image is read-only, so this constructor check is what keeps it from ever being
            ' Nothing.
            If image Is Nothing Then Throw New ArgumentNullException("image")
            Me._Image = image
        End Sub

    End Class

    Public Class EnumerationFieldEntryIconHint
        Inherits HintBase
        Private myImage As Image

        Public Sub New(ByVal image As Image)
            If image Is Nothing Then Throw New ArgumentNullException("image")
            Me.myImage = image
        End Sub

        'Dies ergibt die Standard-Höhe des PopupViews Combo-Pfeils, was wiederum 
        'die von uns nutzbare Bildgröße bestimmt.
        Public Shared Function GetDefaultImageHeight() As Integer
            ' A temporary Label is created only to read its default height, and Using disposes of
            ' it right after.
            Using lbl As New Label
                Return VisualStyleForm.ScaleForUser(lbl.Height - 8)
            End Using
        End Function

        Public Overrides Function IsApplicableToType(ByVal targetParent As IHintable) As Boolean
            Return TypeOf targetParent Is FieldTypes.EnumerationField.Entry
        End Function

        Public Property Image() As Image
            Get
                Return Me.myImage
            End Get
            Set(ByVal value As Image)
                ' Applies the same non-null rule as the constructor, so Image never returns
                ' Nothing.
                If value Is Nothing Then Throw New ArgumentNullException("Image")
                Me.myImage = value
            End Set
        End Property

        Public Shared Function Find(ByVal hints As HintBaseCollection) As EnumerationFieldEntryIconHint
            ' Returns Nothing when the collection holds no such hint; with several, the first in
            ' enumeration order wins.
            Return hints.OfType(Of EnumerationFieldEntryIconHint).FirstOrDefault
        End Function

    End Class

End Namespace
