' Builds a diagram of database tables and the references between them, as a bitmap and as an HTML
' image map. Each constructor picks a list of tables and hands it to NewInternal, which runs
' MsaglSolutionFinder: an MSAGL layered layout turns tables into TableNode grid cells (column,
' row), wrapped in a Solution with a crossing cost. ToBitmap then converts the grid to pixels,
' stores Left/Top/Width/Height on every node, and draws reference lines, table boxes, optional
' role-permission bars and a legend. Document reuses those stored node pixels and the last scaled
' padding values for its map areas, so the map only matches an image drawn earlier.
Option Explicit
Option Strict

Imports System.Drawing
Imports System.Text
Imports Microsoft.Msagl.Core.Layout
Imports Microsoft.Msagl.Layout.Layered
Imports Microsoft.Msagl.Miscellaneous
Imports MiraRex.Utilities.Collections
Imports MiraRex.ApplicationCreator.FieldTypes

Namespace DatabaseDiagrams
  ''' <summary>
  ''' &#214;ffentliche Klasse zum Erstellen von Datenbankdiagrammen.
  ''' </summary>
  Public Class DatabaseDiagram
    ''' <summary>
    ''' Unscaled padding inside and around table boxes; ToBitmap multiplies it by the scale factor
    ''' of each attempt.
    ''' </summary>
    Private Const DefaultPaddingInPixels As Integer = 3
    ''' <summary>
    ''' Unscaled height of the strip above row 0 that holds the arcs drawn for self-referencing
    ''' tables.
    ''' </summary>
    Private Const DefaultSpaceForSelfReferencesInPixels As Integer = 10

    ''' <summary>
    ''' Set by NewInternal and never Nothing after construction, so Nodes and Cost can be read at
    ''' once.
    ''' </summary>
    Private mySolution As Solution
    ''' <summary>
    ''' Dauer der Berechnung des Schaubilds
    ''' </summary>
    ''' <remarks>Wird f&#252;r Test verwendet</remarks>
    Private myDurationWatch As New Stopwatch()
    ''' <summary>
    ''' Gibt an, ob die Berechnung des Schaubilds zum Timeout gef&#252;hrt hat.
    ''' </summary>
    ''' <remarks>Wird f&#252;r Tests verwendet</remarks>
    Private myTimedOut As Boolean
    ''' <summary>
    ''' Table drawn with the highlighted background; only the single-table constructor sets it, and
    ''' the comparison is by reference.
    ''' </summary>
    Private myHighlightedTable As Table
    ''' <summary>
    ''' When set, boxes get colored permission bars, the legend gets its permission columns, and map
    ''' tooltips and links switch to role permissions.
    ''' </summary>
    Private myRole As Role
    ''' <summary>
    ''' Overwritten by each ToBitmap(scaleFactor) attempt; Document reads whatever value the last
    ''' attempt left here.
    ''' </summary>
    Private myPaddingInPixels As Integer = DefaultPaddingInPixels
    ''' <summary>
    ''' Scaled together with the padding, because row tops, self-reference arcs and their map
    ''' rectangles all depend on it.
    ''' </summary>
    Private mySpaceForSelfReferencesInPixels As Integer = DefaultSpaceForSelfReferencesInPixels

    ''' <summary>
    ''' Shared tail of all constructors: stores the highlight and role, times the layout, and
    ''' ensures a Solution exists. The tables list decides which tables can become nodes; any
    ''' reference to a table outside it is later skipped when drawing and mapping.
    ''' </summary>
    Private Sub NewInternal(ByVal tables As IList(Of Table), ByVal highlightedTable As Table, ByVal role As Role)
      myHighlightedTable = highlightedTable
      myRole = role

      ' The stopwatch covers only the layout search, not table selection or drawing, so Duration
      ' measures the layout cost alone.
      myDurationWatch.Start()
      Dim solutionFinder As ISolutionFinder = New MsaglSolutionFinder(tables)
      mySolution = solutionFinder.FindSolution()
      myDurationWatch.Stop()
      ' Copied after FindSolution returns, because an aborted flag is only meaningful once the
      ' search has ended.
      myTimedOut = solutionFinder.WasAborted

      ' Fallback to an empty node collection with the largest possible cost, so Nodes, Cost and
      ' ToBitmap still work if a finder yields no solution.
      If mySolution Is Nothing Then
        mySolution = New Solution(New TableNodeCollection(False), Integer.MaxValue)
      End If
    End Sub

    ''' <summary>
    ''' Erstelt ein neues Diagramm f&#252;r alle Tabellen der Applikation.
    ''' </summary>
    Public Sub New(ByVal description As ApplicationDescription, ByVal includeSystemTables As Boolean)
      ' A missing description is rejected up front rather than failing on the Database access
      ' below.
      If description Is Nothing Then
        Throw New ArgumentNullException("description")
      End If

      ' Tables are collected in creatable order, which is the order later passed to the layout.
      Dim tables As New List(Of Table)
      For Each table As Table In description.Database.TablesInCreatableOrder
        ' Or evaluates both sides, but both are plain Boolean reads; with includeSystemTables
        ' False only tables whose IsSystemTable is False are kept.
        If includeSystemTables Or Not table.IsSystemTable Then
          tables.Add(table)
        End If
      Next
      ' No highlight and no role: a plain overview diagram.
      NewInternal(tables, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Erstellt ein neues Diagramm f&#252;r alle durch den Filter aufgelisteten Tabellen.
    ''' </summary>
    Public Sub New(ByVal description As ApplicationDescription, ByVal filter As Predicate(Of Table))
      ' Same null rule as the other description constructor.
      If description Is Nothing Then
        Throw New ArgumentNullException("description")
      End If

      Dim tables As New List(Of Table)
      For Each table As Table In description.Database.TablesInCreatableOrder
        ' A filter of Nothing keeps every table; OrElse keeps filter from being invoked in that
        ' case.
        If filter Is Nothing OrElse filter(table) Then
          tables.Add(table)
        End If
      Next
      ' No highlight and no role, as in the other overview constructor.
      NewInternal(tables, Nothing, Nothing)
    End Sub


    ''' <summary>
    ''' Walks from startTable to the master tables of its reference fields, one level per call, and
    ''' for each master also walks down to its detail tables, so every relation is followed in both
    ''' directions while the budget lasts. Recursion ends when maxNestingLevel reaches 0; with a
    ''' budget of 1 only the direct masters are added and the nested calls do nothing. A table
    ''' referencing itself is skipped, and a master rejected by the filter is neither added nor
    ''' expanded further.
    ''' </summary>
    Private Sub IncludeParents(ByVal tableSet As ObjectSet(Of Table), ByVal startTable As Table, ByVal maxNestingLevel As Integer, ByVal filter As Predicate(Of Table))
      If maxNestingLevel > 0 Then
        For Each field As Field In startTable.Fields
          Dim ref As ReferenceField = TryCast(field, ReferenceField)
          If ref IsNot Nothing Then
            ' The self-reference check matters because following it would re-enter the same table
            ' at every level without adding anything.
            If ref.MasterTable IsNot startTable AndAlso (filter Is Nothing OrElse filter(ref.MasterTable)) Then
              tableSet.Include(ref.MasterTable)
              IncludeParents(tableSet, ref.MasterTable, maxNestingLevel - 1, filter)
              ' Expanding a master's children as well pulls in sibling tables that share the same
              ' master once the budget is 2 or more.
              IncludeChildren(tableSet, ref.MasterTable, maxNestingLevel - 1, filter)
            End If
          End If
        Next
      End If
    End Sub

    ''' <summary>
    ''' Mirror of IncludeParents in the other direction: detailReference.Parent is the detail table
    ''' that owns the reference field pointing at startTable. Each accepted detail table is added,
    ''' then expanded both downward and upward with one level less, so a budget of 2 reaches the
    ''' other masters of each child.
    ''' </summary>
    Private Sub IncludeChildren(ByVal tableSet As ObjectSet(Of Table), ByVal startTable As Table, ByVal maxNestingLevel As Integer, ByVal filter As Predicate(Of Table))
      If maxNestingLevel > 0 Then
        For Each detailReference As ReferenceField In startTable.FindDetailReferences(False, False)
          ' The filter is applied to the detail table, so a rejected child also cuts off
          ' everything reachable only through it.
          If filter Is Nothing OrElse filter(detailReference.Parent) Then
            tableSet.Include(detailReference.Parent)
            IncludeChildren(tableSet, detailReference.Parent, maxNestingLevel - 1, filter)
            IncludeParents(tableSet, detailReference.Parent, maxNestingLevel - 1, filter)
          End If
        Next
      End If
    End Sub

    ''' <summary>
    '''   Erstellt ein neues Datenbankdiagramm f&#252;r eine &#220;bersicht einer Tabelle mit ihren
    '''   direkten &#220;bergeordneten-Tabellen (Eltern-Tabellen) und untergeordneten Tabellen
    '''   (Kind-Tabellen).
    ''' </summary>
    ''' <param name="maxNestingLevel">
    '''   Maximale Verschachtelungstiefe &#252;ber die die Abh&#228;ngigkeiten verfolgt werden sollen. Ein
    '''   Wert von 0 entspricht dem Ausschluss der &#220;bersichten, hierbei enth&#228;lt das Diagramm
    '''   ausschlie&#223;lich die einzeln &#252;bergebene Tabelle (ohne Referenzfelder). Ein Wert von 1
    '''   entspricht den direkt referenzierten, &#252;bergeordneten Tabellen (Eltern-Tabellen). Ein Wert
    '''   gr&#246;&#223;er 1 bedeutet, dass auch die nachfolgenden Eltern-Abh&#228;ngigkeiten
    '''   ber&#252;cksichtigt werden. Ein negativer Wert ist nicht zul&#228;ssig.
    ''' </param>
    Public Sub New(ByVal table As Table, ByVal maxNestingLevel As Integer, ByVal filter As Predicate(Of Table))
      ' Both guards run before any traversal; a negative depth would make the walks below silently
      ' add nothing.
      If table Is Nothing Then
        Throw New ArgumentNullException("table")
      End If
      If maxNestingLevel < 0 Then
        Throw New ArgumentOutOfRangeException("maxNestingLevel", "maxNestingLevel must not be negative.")
      End If

      ' The start table is added unconditionally, so the filter never removes the table the
      ' diagram is about.
      Dim dependentTables As New ObjectSet(Of Table)
      ' Alle Tabellen, von denen die Tabelle "Table" abh&#228;ngt &#252;bernehmen.
      dependentTables.Include(table)
      ' Parents and children are walked from the same start with the full budget; tables reached
      ' by both walks end up once in the final list, because that list is built from the database
      ' order below.
      IncludeParents(dependentTables, table, maxNestingLevel, filter)
      IncludeChildren(dependentTables, table, maxNestingLevel, filter)

      Dim tables As New List(Of Table)
      ' Rebuilds the collected set in the database's creatable order, so the layout sees the same
      ' ordering as the overview constructors; table.Parent is read as the owning database here.
      For Each subTable As Table In table.Parent.TablesInCreatableOrder
        If dependentTables.Contains(subTable) Then
          tables.Add(subTable)
        End If
      Next

      ' The start table becomes the highlighted one, drawn with the highlighted background.
      NewInternal(tables, table, Nothing)
    End Sub

    ''' <summary>
    ''' Role diagram: passes a role so that boxes show the role's permissions. Unlike the other
    ''' description constructors it reads Tables instead of TablesInCreatableOrder and has no
    ''' system-table switch; a Nothing filter passes the database's list on unchanged.
    ''' </summary>
    Public Sub New(ByVal description As ApplicationDescription, ByVal filter As Predicate(Of Table), ByVal role As Role)
      If filter Is Nothing Then
        NewInternal(description.Database.Tables, Nothing, role)
      Else
        NewInternal((From table In description.Database.Tables
                    Where filter(table)
                    Select table).ToList, Nothing, role)
      End If
    End Sub

    ''' <summary>
    ''' Dauer der Berechnung des Schaubilds
    ''' </summary>
    ''' <remarks>f&#252;r Test verwendet</remarks>
    Public ReadOnly Property Duration() As TimeSpan
      Get
        ' Elapsed time of the layout search measured in NewInternal.
        Return myDurationWatch.Elapsed
      End Get
    End Property

    ''' <summary>
    ''' Gibt an, ob die Berechnung des Schaubilds zum Timeout gef&#252;hrt hat.
    ''' </summary>
    ''' <remarks>f&#252;r Tests verwendet</remarks>
    Public ReadOnly Property TimedOut() As Boolean
      Get
        ' Always False with MsaglSolutionFinder, whose WasAborted is constant.
        Return myTimedOut
      End Get
    End Property

    ''' <summary>
    ''' Liste aller Tabellenknoten, die im Schaubild eingezeichnet werden.
    ''' </summary>
    Public ReadOnly Property Nodes() As TableNodeCollection
      Get
        ' Nodes of the chosen solution; after ToBitmap they also carry the pixel geometry that
        ' Document uses.
        Return mySolution.Nodes
      End Get
    End Property

    ''' <summary>
    ''' Eigenschaft die den Aufwand an Pfeil&#252;berschneidungen beschreibt. Je niedriger desto besser. Bei vergleich mehrerer Diagramme k&#246;nnen die am wenigsten betroffen mit geringeren Kosten empfohlen werden.
    ''' </summary>
    Public ReadOnly Property Cost() As Integer
      Get
        ' Sum over all non-self references of squared column distance times squared row distance,
        ' as computed by Solution.CalculateCost.
        Return mySolution.Cost
      End Get
    End Property
    ''' <summary>
    ''' True, wenn die beiden Knoten in derselben Zeile liegen und sich zwischen ihnen ein weiterer Knoten dieser Zeile befindet, eine horizontale Linie also Knoten kreuzen w&#252;rde.
    ''' </summary>
    Private Function IsHorizontalLineCrossingNodes(ByVal leftNode As TableNode, ByVal rightNode As TableNode, ByVal nodes As IEnumerable(Of TableNode)) As Boolean
      ' Only equal rows are checked, and the column range is open on both ends and assumes
      ' leftNode lies further left. Example: master in column 0, detail in column 3, another node
      ' in the same row at column 1 gives True; with the arguments swapped the range is empty and
      ' the result is False.
      Debug.Assert(leftNode IsNot rightNode)
      If leftNode.Row = rightNode.Row Then
        For Each node As TableNode In nodes
          If node.Row = leftNode.Row AndAlso node.Column > leftNode.Column AndAlso node.Column < rightNode.Column Then
            Return True
          End If
        Next
      End If
      Return False
    End Function


    ''' <summary>
    ''' Measures each table name on a throwaway 1x1 bitmap graphics, because GDI+ text measurement
    ''' needs a Graphics. It fills textWidth per node and grows each column to the widest padded
    ''' name in it; columnWidthInPixels must already have one slot per column. rowHeightInPixels is
    ''' overwritten by every node, so the last measured height wins; with no nodes it keeps the
    ''' caller's value.
    ''' </summary>
    Private Sub MeasureTextSizes(ByVal font As Font, ByRef rowHeightInPixels As Integer, ByVal textWidth As Dictionary(Of TableNode, Integer), ByVal columnWidthInPixels As Integer())
      ' HACK: Eine m&#246;glichst kleine Graphics instanzieren, um die ben&#246;tigte Schrifthöhe
      '       und die Textbreiten festzustellen
      Using bmp As New Bitmap(1, 1)
        Using textGr As Graphics = Graphics.FromImage(bmp)
          For Each node As TableNode In Me.Nodes
            Dim textSize As SizeF = textGr.MeasureString(node.UniquePropertyValue.Name, font)
            ' The row height includes the padding above and below the text. Example: text height
            ' 13 and padding 3 give a row height of 19.
            rowHeightInPixels = CInt(textSize.Height) + 2 * myPaddingInPixels
            Dim width As Integer = CInt(textSize.Width)
            ' The raw width is kept so DrawNodeRectangles can center the text; Add throws if the
            ' same node is met twice.
            textWidth.Add(node, width)
            width += 2 * myPaddingInPixels
            ' The column width is the widest padded text. Example: names 80 and 60 pixels wide
            ' with padding 3 in one column give 86.
            If width > columnWidthInPixels(node.Column) Then
              columnWidthInPixels(node.Column) = width
            End If
          Next
        End Using
      End Using
    End Sub

    ''' <summary>
    ''' Paints one permission bar inside the given rectangle. With no row restrictions the whole bar
    ''' is the operation color; with row restrictions the upper half uses the normal background and
    ''' the lower half the color. isRestrictedByMaxUIPermissons replaces the fill with a line: 3
    ''' pixels wide at the top edge for the unrestricted case, 2 pixels wide across the middle for
    ''' the half-filled case.
    ''' </summary>
    Private Sub DrawRolePermission(ByVal gr As Graphics, ByVal color As Color, ByVal hasRowRestrictions As Boolean, ByVal isRestrictedByMaxUIPermissons As Boolean, ByVal top As Integer, ByVal left As Integer, ByVal width As Integer, ByVal height As Integer)
      Dim upperColor, lowerColor As Color
      If hasRowRestrictions Then
        upperColor = BitmapNormalBackground
        lowerColor = color
      Else
        upperColor = color
        lowerColor = upperColor
      End If

      ' The branch depends on the two colors rather than on the flag, so an operation color equal
      ' to the normal background is drawn like an unrestricted fill.
      If upperColor = lowerColor Then
        If isRestrictedByMaxUIPermissons Then
          Using p As New Pen(upperColor, 3)
            gr.DrawLine(p, left, top, left + width, top)
          End Using
        Else
          Using b As New SolidBrush(upperColor)
            gr.FillRectangle(b, left, top, width, height)
          End Using
        End If
      Else
        ' Integer halves. Example: height 12 gives middle at top+6 and two 6-pixel halves; with
        ' height 13 both halves are still 6, so the lowest pixel row stays unpainted.
        Dim middle As Integer = top + height \ 2
        If isRestrictedByMaxUIPermissons Then
          Using p As New Pen(color, 2)
            gr.DrawLine(p, left, middle, left + width, middle)
          End Using
        Else
          Using b As New SolidBrush(upperColor)
            gr.FillRectangle(b, left, top, width, height \ 2)
          End Using
          Using b As New SolidBrush(lowerColor)
            gr.FillRectangle(b, left, middle, width, height \ 2)
          End Using
        End If
      End If
    End Sub

    ''' <summary>
    ''' Returns True if the row restrictions for all 4 table-restricting operations (SFT, IFT, UFT, DFF) have the same value, otherwise False.
    ''' </summary>
    Private Function HasRestrictionsUnified(ByVal rp As RolePermission) As Boolean
      ' Import is left out of the comparison because import permissions are never drawn or
      ' described with row restrictions.
      Dim SftHasRowRestriction As Boolean = rp.HasRestriction(Operations.SelectFromAllTables)
      Return rp.HasRestriction(Operations.InsertIntoFirstTable) = SftHasRowRestriction AndAlso _
             rp.HasRestriction(Operations.UpdateFirstTable) = SftHasRowRestriction AndAlso _
             rp.HasRestriction(Operations.DeleteFromFirstTable) = SftHasRowRestriction
    End Function

    ''' <summary>
    ''' Draws the bottom third of a node as permission bars for one role. Full rights with uniform
    ''' row restrictions give one Full-colored bar; exactly one of the four table operations, or
    ''' import alone, gives one bar in that operation's color. Any other combination splits the bar
    ''' into five equal slots, one per operation in the order of singleOperations, and paints only
    ''' the granted ones.
    ''' </summary>
    Private Sub DrawColorCodedPermissions(ByVal gr As Graphics, ByVal node As TableNode, ByVal rp As RolePermission)
      ' singleOperations and colors are paired by index, and Array.IndexOf on singleOperations picks the
      ' color, so both arrays must keep the same order.
      Dim singleOperations() As Operations = {Operations.SelectFromAllTables, Operations.InsertIntoFirstTable, Operations.UpdateFirstTable, Operations.DeleteFromFirstTable, Operations.ImportIntoFirstTable}
      Dim colors() As Color = {BitmapOperationSelectColor, BitmapOperationInsertColor, BitmapOperationUpdateColor, BitmapOperationDeleteColor, BitmapOperationImportColor}
      ' Example: node height 19 gives bars 6 pixels high starting 13 pixels below the node top.
      Dim permissionRowHeight As Integer = node.Height \ 3
      Dim top As Integer = node.Top + node.Height - permissionRowHeight
      Dim permission As Operations = rp.PermissionSet.Operations
      If permission = Operations.Full AndAlso HasRestrictionsUnified(rp) Then
        ' Restricted by MaxUIOperations means the table's UI limit is anything less than Full.
        DrawRolePermission(gr, BitmapOperationFullColor, rp.HasRestriction(Operations.SelectFromAllTables), node.UniquePropertyValue.MaxUIOperations <> Operations.Full, top, node.Left, node.Width, permissionRowHeight)
      ElseIf permission = Operations.SelectFromAllTables OrElse permission = Operations.InsertIntoFirstTable OrElse permission = Operations.UpdateFirstTable OrElse permission = Operations.DeleteFromFirstTable Then
        ' For a single operation, the restriction line is drawn when the table's MaxUIOperations
        ' mask lacks that operation's bit.
        DrawRolePermission(gr, colors(Array.IndexOf(singleOperations, permission)), rp.HasRestriction(permission), (permission And node.UniquePropertyValue.MaxUIOperations) = 0, top, node.Left, node.Width, permissionRowHeight)
      ElseIf permission = Operations.ImportIntoFirstTable Then
        ' Import is passed False for row restrictions, so it is always drawn as a full-height bar
        ' or a top line.
        DrawRolePermission(gr, colors(Array.IndexOf(singleOperations, permission)), False, (permission And node.UniquePropertyValue.MaxUIOperations) = 0, top, node.Left, node.Width, permissionRowHeight)
      Else
        ' VB arrays take an upper bound, so this holds six boundaries for five slots and slot i
        ' spans columnLeft(i) to columnLeft(i+1). Multiplication happens before integer division,
        ' so rounding never accumulates: width 98 gives offsets 0, 19, 39, 58, 78, 98.
        Dim columnLeft(singleOperations.Length) As Integer
        For i As Integer = 0 To singleOperations.Length
          columnLeft(i) = node.Left + node.Width * i \ singleOperations.Length()
        Next
        For i As Integer = 0 To singleOperations.Length - 1
          Dim operation As Operations = singleOperations(i)
          ' Slots of operations not granted stay unpainted. This branch also covers Full rights
          ' with differing row restrictions, drawing all five slots separately.
          If rp.PermissionSet(operation) Then
            DrawRolePermission(gr, colors(i), operation <> Operations.ImportIntoFirstTable AndAlso rp.HasRestriction(operation), (node.UniquePropertyValue.MaxUIOperations And operation) = 0, top, columnLeft(i), columnLeft(i + 1) - columnLeft(i), permissionRowHeight)
          End If
        Next
      End If
    End Sub

    ''' <summary>
    ''' Zeichnet die einzelnen Zellen des Diagramms
    ''' </summary>
    Private Sub DrawNodeRectangles(ByVal gr As Graphics, ByVal font As Font, ByVal textWidth As Dictionary(Of TableNode, Integer))
      ' Draws every node box. The order inside each box is: translucent background, permission
      ' bars, centered name, then the border, so the border and text stay visible over the bars.
      For Each node As TableNode In Me.Nodes
        Dim backgroundColor As Color
        If node.UniquePropertyValue Is myHighlightedTable Then
          backgroundColor = BitmapHighlightedBackground
        Else
          backgroundColor = BitmapNormalBackground
        End If

        ' Zelle eintragen
        Using b As New SolidBrush(Color.FromArgb(128, backgroundColor))
          ' Alpha 128 makes the fill half transparent, so reference lines drawn earlier still show
          ' faintly through the boxes.
          gr.FillRectangle(b, node.Left, node.Top, node.Width, node.Height)
        End Using

        Dim rp As RolePermission
        ' Permissions come from the table's EditView; without a role or an EditView no bar is
        ' drawn.
        If myRole IsNot Nothing AndAlso node.UniquePropertyValue.EditView IsNot Nothing Then
          rp = node.UniquePropertyValue.EditView.Permissions(myRole)
        Else
          rp = Nothing
        End If
        If rp IsNot Nothing Then
          DrawColorCodedPermissions(gr, node, rp)
        End If


        Dim textBrush, lineBrush As Brush
        ' Black is the default for text and border; system and infrastructure tables switch both
        ' to gray, matching the legend's rectangle entries.
        lineBrush = BitmapNonSystemTableBrush
        textBrush = BitmapNonSystemTableBrush
        If node.UniquePropertyValue.IsSystemTable OrElse node.UniquePropertyValue.IsInfrastructureTable Then
          lineBrush = BitmapSystemTableBrush
        End If
        If node.UniquePropertyValue.IsSystemTable OrElse node.UniquePropertyValue.IsInfrastructureTable Then
          textBrush = BitmapSystemTableBrush
        End If
        ' Centers the name using the raw text width. Example: column width 86 and text width 80
        ' place the text 3 pixels from the left edge; for the widest name this equals the padding.
        gr.DrawString(node.UniquePropertyValue.Name, font, textBrush, CSng(node.Left + ((node.Width - textWidth(node)) \ 2)), CSng(node.Top + myPaddingInPixels))
        Dim penWidth As Integer
        ' Pen widths 3 and 1 match BitmapManyRowsTableWidth and BitmapFewRowsTableWidth, which the
        ' legend shows.
        If node.UniquePropertyValue.ManyRowsExpected Then
          penWidth = 3
        Else
          penWidth = 1
        End If
        Using pen As New Pen(lineBrush, penWidth)
          gr.DrawRectangle(pen, node.Left, node.Top, node.Width, node.Height)
        End Using
      Next
    End Sub

    ''' <summary>
    ''' Zeichnet alle Pfeile
    ''' </summary>
    Private Sub DrawReferenceLines(ByVal gr As Graphics, ByVal rowHeightInPixels As Integer)
      ' Draws one line per reference of each node to its master: width by reference type (2 for
      ' 1:n, 4 for 1:1, the same values as the legend constants), color by delete cascade action,
      ' dots for nullable fields. Width and color are declared outside the loop, so a type or
      ' action not matched by the Select Case keeps the value from the previous reference.
      Dim deleteCascadeActionsHandled As Integer
      Dim lineColor As Color
      For Each node As TableNode In Me.Nodes
        For Each reference As ReferenceField In node.ParentReferences
          Select Case reference.Type
            Case ReferenceField.ReferenceType.OneToMany
              deleteCascadeActionsHandled = 2
            Case ReferenceField.ReferenceType.OneToOne
              deleteCascadeActionsHandled = 4
          End Select
          Select Case reference.DeleteCascadeAction
            Case ReferenceFieldDeleteCascadeAction.None
              lineColor = BitmapNoCascadeDeletesColor
            Case ReferenceFieldDeleteCascadeAction.Delete
              lineColor = BitmapCascadeDeletesColor
            Case ReferenceFieldDeleteCascadeAction.SetNull
              lineColor = BitmapCascadeNullColor
          End Select
          ' Abh&#228;ngigkeit eintragen
          Using pen As New Pen(lineColor, deleteCascadeActionsHandled)
            If reference.IsNullable Then
              pen.DashStyle = BitmapNullableDashStyle
            Else
              pen.DashStyle = BitmapNotNullableDashStyle
            End If
            ' Self-reference: DrawArc from 180 degrees sweeping 180 draws the upper half of an
            ' ellipse centered on the node's top edge, so the arc sits in the strip reserved above
            ' row 0 and above each box.
            If reference.Parent Is reference.MasterTable Then
              gr.DrawArc(pen, node.Left + myPaddingInPixels, node.Top - mySpaceForSelfReferencesInPixels, node.Width - 2 * myPaddingInPixels, 2 * mySpaceForSelfReferencesInPixels, 180, 180)
            Else
              ' A master outside this diagram yields Nothing and no line, which is how references
              ' to filtered-out tables disappear.
              Dim masterNode As TableNode = Me.Nodes(reference.MasterTable)
              If masterNode IsNot Nothing Then
                ' Lines run from the master's right edge to the detail's left edge, so the master
                ' is expected in an earlier column.
                If IsHorizontalLineCrossingNodes(masterNode, node, Me.Nodes) Then
                  Dim arcHeight As Integer = rowHeightInPixels - 2 * myPaddingInPixels
                  ' Sweeping 0 to 180 draws the lower half of an ellipse centered on the master's
                  ' middle, bowing down toward the bottom of the row instead of going straight
                  ' through the nodes between. Example: row height 19, padding 3 gives an ellipse
                  ' 13 pixels high, reaching 6 pixels below the row middle.
                  gr.DrawArc(pen, masterNode.Right, masterNode.VerticalMiddle - (arcHeight \ 2), node.Left - masterNode.Right, arcHeight, 0, 180)
                Else
                  gr.DrawLine(pen, node.Left, node.VerticalMiddle, masterNode.Right, masterNode.VerticalMiddle)
                End If
              End If
            End If
          End Using
        Next
      Next
    End Sub

    ''' <summary>
    ''' One rendering attempt at a given scale. It returns Nothing when the bitmap cannot be
    ''' allocated, so the parameterless ToBitmap can retry smaller. As a side effect it stores pixel
    ''' geometry on every node and rescales the padding fields that Document uses later.
    ''' </summary>
    Private Overloads Function ToBitmap(ByVal scaleFactor As Double) As Bitmap
      ' Column gap and font size scale together. Example: scale 0.95 gives CInt(28.5) = 28 pixels,
      ' since CInt rounds halves to even, and a font size of CInt(7.6) = 8.
      Dim spaceBetweenColumns As Integer = CInt(30 * scaleFactor)
      Using font As New Font(FontFamily.GenericSansSerif, CInt(8 * scaleFactor))
        Dim totalColumns As Integer = Nodes.TotalColumns
        Dim totalRows As Integer = Nodes.TotalRows
        ' Column widths start at zero and are grown by MeasureTextSizes; with no nodes this
        ' declares an empty array.
        Dim columnWidths(totalColumns - 1) As Integer
        Dim textWidth As New Dictionary(Of TableNode, Integer)
        Dim rowHeightInPixels As Integer
        ' Set before measuring, because MeasureTextSizes adds this padding to row heights and
        ' column widths.
        myPaddingInPixels = CInt(DefaultPaddingInPixels * scaleFactor)
        mySpaceForSelfReferencesInPixels = CInt(DefaultSpaceForSelfReferencesInPixels * scaleFactor)
        MeasureTextSizes(font, rowHeightInPixels, textWidth, columnWidths)
        Dim columnLefts(totalColumns - 1) As Integer
        Dim rowTops(totalRows - 1) As Integer

        Dim totalWidth As Integer
        ' Columns sit side by side: the first at the padding offset, each next one after the
        ' previous width plus the gap. Example: widths 86 and 60, padding 3, gap 30 give lefts 3
        ' and 119.
        For nodeColumn As Integer = 0 To totalColumns - 1
          Dim width As Integer = columnWidths(nodeColumn)
          totalWidth += width
          If nodeColumn = 0 Then
            columnLefts(0) = myPaddingInPixels
          Else
            columnLefts(nodeColumn) = columnLefts(nodeColumn - 1) + columnWidths(nodeColumn - 1) + spaceBetweenColumns
          End If
        Next

        For nodeRow As Integer = 0 To totalRows - 1
          ' Rows follow each other with no gap below the self-reference strip. Example: strip 10,
          ' padding 3, row height 19 place row 0 at 13 and row 2 at 51.
          rowTops(nodeRow) = mySpaceForSelfReferencesInPixels + myPaddingInPixels + rowHeightInPixels * nodeRow
        Next

        ' These stored values are what DrawReferenceLines, DrawNodeRectangles and Document's image
        ' map all read.
        For Each node As TableNode In Me.Nodes
          node.Left = columnLefts(node.Column)
          node.Top = rowTops(node.Row)
          node.Width = columnWidths(node.Column)
          node.Height = rowHeightInPixels
        Next

        Dim legend As New Legend(font, myRole IsNot Nothing)
        ' Width covers the columns, the gaps between them and padding on both sides. Example: 86 +
        ' 60 + 30 + 6 = 182; a wider legend widens the whole bitmap instead.
        Dim bitmapWidth As Integer = totalWidth + (totalColumns - 1) * spaceBetweenColumns + 2 * myPaddingInPixels
        Dim legendWidth As Integer = legend.Width
        If legendWidth > bitmapWidth Then
          bitmapWidth = legendWidth
        End If
        ' Height covers the strip, the grid rows, one empty row, the legend rows, and one padding
        ' per legend row plus one. Example: 3 grid rows, 5 legend rows, row height 19, padding 3,
        ' strip 10 give 10 + 9*19 + 6*3 = 199.
        Dim bitmapHeight As Integer = mySpaceForSelfReferencesInPixels + (Me.Nodes.TotalRows + 1 + legend.Rows) * rowHeightInPixels + (legend.Rows + 1) * myPaddingInPixels

        ' Bitmap initialisieren 
        Dim bmp As Bitmap
        ' Too large or invalid sizes surface as one of these exceptions from the Bitmap
        ' constructor; each maps to Nothing so the caller can try a smaller scale.
        Try
          bmp = New Bitmap(bitmapWidth, bitmapHeight)
        Catch ex As OutOfMemoryException
          bmp = Nothing
        Catch ex As ArgumentException
          bmp = Nothing
        Catch ex As InvalidOperationException
          bmp = Nothing
        End Try
        If bmp Is Nothing Then
          Return Nothing
        End If

        ' On success the caller owns the bitmap; on any drawing exception it is disposed before
        ' rethrowing, so a half-drawn image never escapes.
        Try
          Using gr As Graphics = Graphics.FromImage(bmp)
            gr.CompositingQuality = Drawing2D.CompositingQuality.HighQuality
            gr.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
            gr.SmoothingMode = Drawing2D.SmoothingMode.HighQuality

            ' Starting from opaque white keeps the half-transparent box fills from blending with
            ' an empty background.
            gr.FillRectangle(System.Drawing.Brushes.White, 0, 0, bmp.Width, bmp.Height)

            ' Lines are drawn before boxes so that boxes sit on top of line ends and the arcs
            ' passing through them.
            DrawReferenceLines(gr, rowHeightInPixels)

            DrawNodeRectangles(gr, font, textWidth)

            ' The legend starts one empty row below the last grid row; an empty diagram gets no
            ' legend, though its height is still reserved.
            If Me.mySolution.Nodes.Count > 0 Then
              legend.Draw(gr, myPaddingInPixels, mySpaceForSelfReferencesInPixels + myPaddingInPixels + (Me.Nodes.TotalRows + 1) * rowHeightInPixels, rowHeightInPixels, myPaddingInPixels)
            End If
          End Using
          Return bmp
        Catch
          If bmp IsNot Nothing Then
            bmp.Dispose()
          End If
          Throw
        End Try

      End Using
    End Function

    ''' <summary>
    ''' Bitmap erstellen
    ''' </summary>
    Public Overloads Function ToBitmap() As Bitmap
      ' Tries full size first, then shrinks by 5 percent per attempt while the scale stays at
      ' least 0.2: scales 0.95^0 to 0.95^31, which is 32 attempts, before returning Nothing.
      Dim scaleFactor As Double = 1
      Do
        Dim result As Bitmap = ToBitmap(scaleFactor)
        If result IsNot Nothing Then
          Return result
        End If
        scaleFactor *= 0.95
      Loop While scaleFactor >= 0.2
      Return Nothing
    End Function

    ''' <summary>
    ''' Shorthand with the default bookmark, heading and map name; the image path is fileName inside
    ''' "./content/".
    ''' </summary>
    Public Sub Document(ByVal doc As HtmlDocumenter, ByVal fileName As String)
      Document(doc, "DatabaseDiagram", "Database Diagram", "DatabaseDiagramMap", fileName, "./content/")
    End Sub

    ''' <summary>
    ''' Accepts only single operation values; a combined flag value such as Full reaches Case Else
    ''' and throws.
    ''' </summary>
    Private Function GetOperationText(ByVal op As Operations) As String
      Select Case op
        Case Operations.SelectFromAllTables
          Return "Select"
        Case Operations.InsertIntoFirstTable
          Return "Insert"
        Case Operations.UpdateFirstTable
          Return "Update"
        Case Operations.DeleteFromFirstTable
          Return "Delete"
        Case Operations.ImportIntoFirstTable
          Return "Import"
        Case Else
          Throw New ArgumentException("op must be a single operation")
      End Select
    End Function

    ''' <summary>
    ''' Tooltip counterpart of DrawColorCodedPermissions: the same Full test decides between one
    ''' summary line and one line per granted operation in singleOperations order, with the same
    ''' row-restriction and MaxUIOperations suffixes. It reads myRole directly, so Document only
    ''' calls it when a role is set.
    ''' </summary>
    Private Sub AppendRolePermissionTooltipText(ByVal sb As StringBuilder, ByVal node As TableNode)
      If node.UniquePropertyValue.EditView Is Nothing Then
        sb.Append(Environment.NewLine)
        sb.Append("(No EditView)")
      Else
        Dim rp As RolePermission = node.UniquePropertyValue.EditView.Permissions(myRole)
        If rp Is Nothing Then
          sb.Append(Environment.NewLine)
          sb.Append("No permissions")
        Else
          Dim permission As Operations = rp.PermissionSet.Operations
          ' When exactly one operation is granted the drawing uses a special branch, but here it
          ' simply falls into the loop and produces one line.
          If permission = Operations.Full AndAlso HasRestrictionsUnified(rp) Then
            sb.Append(Environment.NewLine)
            sb.Append("Full")
            If rp.HasRestriction(Operations.SelectFromAllTables) Then
              sb.Append(" with RowRestrictions")
            End If
            If node.UniquePropertyValue.MaxUIOperations <> Operations.Full Then
              sb.Append(" restricted by MaxUIPermissons")
            End If
          Else
            Dim singleOperations() As Operations = {Operations.SelectFromAllTables, Operations.InsertIntoFirstTable, Operations.UpdateFirstTable, Operations.DeleteFromFirstTable, Operations.ImportIntoFirstTable}
            For i As Integer = 0 To singleOperations.Length - 1
              Dim operation As Operations = singleOperations(i)
              If rp.PermissionSet(operation) Then
                sb.Append(Environment.NewLine)
                sb.Append(GetOperationText(operation))
                ' Import is never reported with row restrictions, matching the drawing, which
                ' always passes False for it.
                If operation <> Operations.ImportIntoFirstTable AndAlso rp.HasRestriction(operation) Then
                  sb.Append(" with RowRestrictions")
                End If
                If (node.UniquePropertyValue.MaxUIOperations And operation) = 0 Then
                  sb.Append(" restricted by MaxUIPermissions")
                End If
              End If
            Next
          End If
        End If
      End If
    End Sub

    ''' <summary>
    ''' Writes the heading, the image and a client-side image map for it. Each node becomes a
    ''' rectangle area linking to its table, and each reference to a table in the diagram becomes an
    ''' area around its drawn line or arc. The heading level is raised at the start and lowered at
    ''' the end, so nested documentation keeps its depth.
    ''' </summary>
    Public Sub Document(ByVal doc As HtmlDocumenter, ByVal bookmark As String, ByVal heading As String, ByVal mapName As String, ByVal fileName As String, ByVal folderName As String)
      doc.IncreaseHeadingLevel()
      doc.Bookmark(bookmark)
      doc.Heading(heading)
      doc.ParagraphBegin()
      ' The image and the map are tied together by mapName, so the same name must be passed to
      ' BeginMap.
      doc.Image(folderName & fileName, mapName)

      doc.BeginMap(mapName)

      For Each tableNode As TableNode In Nodes
        Dim tooltip As New StringBuilder
        tooltip.Append(doc.GetNamedObjectText(tableNode.UniquePropertyValue, False, False))
        tooltip.Append(Environment.NewLine)
        If tableNode.UniquePropertyValue.IsSystemTable OrElse tableNode.UniquePropertyValue.IsInfrastructureTable Then
          tooltip.Append("System or Infrastructure Table")
          tooltip.Append(Environment.NewLine)
        End If
        If tableNode.UniquePropertyValue.ManyRowsExpected Then
          tooltip.Append("many")
        Else
          tooltip.Append("few")
        End If
        tooltip.Append(" rows expected")
        tooltip.Append(Environment.NewLine)
        ' The field count uses N0 in the current culture, so large counts get that culture's group
        ' separators.
        tooltip.Append(tableNode.UniquePropertyValue.Fields.Count.ToString("N0", System.Globalization.CultureInfo.CurrentCulture))
        tooltip.Append(" fields")
        If myRole IsNot Nothing Then
          AppendRolePermissionTooltipText(tooltip, tableNode)
        End If

        Dim tableFileName As String
        ' Without a role each box links to the table's own page in folderName; with a role it
        ' links to an in-page anchor built from the role and table names.
        If myRole Is Nothing Then
          tableFileName = folderName & tableNode.UniquePropertyValue.Name & ".html"
        Else
          tableFileName = "#RolePermission_Role_" & myRole.Name & "_Table_" & tableNode.UniquePropertyValue.Name
        End If
        ' Uses the pixel bounds that ToBitmap last stored on the node.
        doc.MapAreaRectangle(tableFileName, tooltip.ToString, tableNode.Left, tableNode.Top, tableNode.Right, tableNode.Bottom)

        ' One area per reference, built from the same master lookup and crossing test as
        ' DrawReferenceLines so that areas lie over what was drawn.
        For Each reference As ReferenceField In tableNode.ParentReferences
          Dim tooltipReference As New StringBuilder
          Select Case reference.Type
            Case ReferenceField.ReferenceType.OneToMany
              tooltipReference.Append("1:n")
            Case ReferenceField.ReferenceType.OneToOne
              tooltipReference.Append("1:1")
          End Select
          tooltipReference.Append(Environment.NewLine)
          tooltipReference.Append(doc.GetNamedObjectText(reference.MasterTable, False, False))
          tooltipReference.Append(" => ")
          tooltipReference.Append(doc.GetNamedObjectText(tableNode.UniquePropertyValue, False, False))
          tooltipReference.Append(Environment.NewLine)
          If Not reference.IsNullable Then
            tooltipReference.Append("not ")
          End If
          tooltipReference.Append("nullable field ")
          tooltipReference.Append(doc.GetNamedObjectText(reference, False, False))
          tooltipReference.Append(Environment.NewLine)
          If Not reference.CascadeDeletes Then
            tooltipReference.Append("no ")
          End If
          tooltipReference.Append("cascading deletes")

          ' Nothing when the master table is not part of this diagram; no area is produced, just
          ' as no line is drawn.
          Dim masterNode As TableNode = Nodes(reference.MasterTable)

          If masterNode IsNot Nothing Then
            ' Links to the field's anchor on the page of the detail table that owns the reference
            ' field.
            Dim referenceFileName As String = folderName & reference.Parent.Name & ".html#Table_" & reference.Parent.Name & "_Field_" & reference.Name
            If reference.Parent Is reference.MasterTable Then
              ' Covers the self-reference strip above the box, between the padded left and right
              ' edges, where the arc is drawn.
              doc.MapAreaRectangle(referenceFileName, tooltipReference.ToString, tableNode.Left + myPaddingInPixels, tableNode.Top - mySpaceForSelfReferencesInPixels, tableNode.Right - myPaddingInPixels, tableNode.Top)
            ElseIf IsHorizontalLineCrossingNodes(masterNode, tableNode, Nodes) Then
              ' Area for an arc that bows around in-between nodes: it spans from 3 pixels below
              ' the row middle down to the bottom edges of both boxes, the region the lower half
              ' ellipse passes through.
              doc.MapAreaPolygon(referenceFileName, tooltipReference.ToString, New Point() _
                                                                                   {New Point(masterNode.Right, masterNode.VerticalMiddle + 3), _
                                                                                    New Point(tableNode.Left, tableNode.VerticalMiddle + 3), _
                                                                                    New Point(tableNode.Left, tableNode.Bottom), _
                                                                                    New Point(masterNode.Right, masterNode.Bottom)})
            Else
              ' A band 6 pixels high centered on the straight line; the 3-pixel offsets are not
              ' scaled with scaleFactor.
              doc.MapAreaPolygon(referenceFileName, tooltipReference.ToString, New Point() _
                                                                                   {New Point(masterNode.Right, masterNode.VerticalMiddle - 3), _
                                                                                    New Point(tableNode.Left, tableNode.VerticalMiddle - 3), _
                                                                                    New Point(tableNode.Left, tableNode.VerticalMiddle + 3), _
                                                                                    New Point(masterNode.Right, masterNode.VerticalMiddle + 3)})
            End If
          End If
        Next
      Next
      doc.EndMap()
      doc.ParagraphEnd()
      doc.DecreaseHeadingLevel()
    End Sub

#Region "Bitmap creation constants"

    ''' <summary>
    ''' Pen widths for reference lines in the legend; DrawReferenceLines uses the same values 2 and
    ''' 4 directly.
    ''' </summary>
    Private Const BitmapOneToManyWidth As Integer = 2
    Private Const BitmapOneToOneWidth As Integer = 4

    ''' <summary>
    ''' Dotted marks nullable references and solid marks required ones, both in the drawing and in
    ''' the legend.
    ''' </summary>
    Private Const BitmapNullableDashStyle As Drawing2D.DashStyle = Drawing2D.DashStyle.Dot
    Private Const BitmapNotNullableDashStyle As Drawing2D.DashStyle = Drawing2D.DashStyle.Solid

    ''' <summary>
    ''' Line colors chosen by ReferenceFieldDeleteCascadeAction; the legend's cascade entries reuse
    ''' these fields.
    ''' </summary>
    Private Shared BitmapCascadeDeletesColor As Color = Color.OrangeRed
    Private Shared BitmapCascadeNullColor As Color = Color.DarkGreen
    Private Shared BitmapNoCascadeDeletesColor As Color = Color.Blue

    Private Shared BitmapSystemTableColor As Color = Color.Gray
    Private Shared BitmapNonSystemTableColor As Color = Color.Black

    ''' <summary>
    ''' The normal background doubles as the empty upper half of a row-restricted permission bar.
    ''' </summary>
    Private Shared BitmapNormalBackground As Color = Color.White
    Private Shared BitmapHighlightedBackground As Color = Color.Yellow

    ''' <summary>
    ''' Operation colors, paired by position with the operation arrays in DrawColorCodedPermissions
    ''' and with the legend's permission entries.
    ''' </summary>
    Private Shared BitmapOperationSelectColor As Color = Color.Green
    Private Shared BitmapOperationInsertColor As Color = Color.Yellow
    Private Shared BitmapOperationUpdateColor As Color = Color.Orange
    Private Shared BitmapOperationDeleteColor As Color = Color.Red
    Private Shared BitmapOperationImportColor As Color = Color.Blue
    Private Shared BitmapOperationFullColor As Color = Color.Magenta

    ''' <summary>
    ''' Border widths for tables marked ManyRowsExpected or not.
    ''' </summary>
    Private Const BitmapManyRowsTableWidth As Integer = 3
    Private Const BitmapFewRowsTableWidth As Integer = 1

    ''' <summary>
    ''' Instance brushes for text and borders; these refer to shared system brushes, not brushes
    ''' owned by this diagram.
    ''' </summary>
    Private BitmapSystemTableBrush As Brush = Brushes.Gray
    Private BitmapNonSystemTableBrush As Brush = Brushes.Black

#End Region

    ''' <summary>
    ''' Key drawn under the diagram. Entries sit on a grid where Y is the legend row and X the
    ''' legend column; the constructor measures the text per column and the total width, and Draw
    ''' places the columns from left to right. ToBitmap reads Width and Rows to size the bitmap
    ''' before drawing.
    ''' </summary>
    Private Class Legend
      Private Const LineLength As Integer = 50
      Private Const LineTextSpacing As Integer = 10
      Private Const ColumnSpacing As Integer = 20
      Private Const MaxRows As Integer = 5

      ''' <summary>
      ''' Base for one legend entry: grid position, pen attributes and label, with subclasses
      ''' deciding the sample graphic. The constructor takes y before x.
      ''' </summary>
      Private MustInherit Class EntryBase
        Protected Sub New(ByVal y As Integer, ByVal x As Integer, ByVal color As System.Drawing.Color, ByVal width As Integer, ByVal dashStyle As System.Drawing.Drawing2D.DashStyle, ByVal text As String)
          ' X and Y later index column widths and compute row offsets, so negatives are rejected;
          ' width is a pen width and must be at least 1; the text is measured and drawn, so it
          ' must not be empty.
          If x < 0 Then
            Throw New ArgumentOutOfRangeException("x")
          End If
          If y < 0 Then
            Throw New ArgumentNullException("y")
          End If
          If width < 1 Then
            Throw New ArgumentOutOfRangeException("width")
          End If
          If String.IsNullOrEmpty(text) Then
            Throw New ArgumentNullException("text")
          End If

          myColor = color
          myWidth = width
          myDashStyle = dashStyle
          myText = text
          myX = x
          myY = y
        End Sub

        Public ReadOnly Property X() As Integer
          Get
            Return myX
          End Get
        End Property
        Public ReadOnly Property Y() As Integer
          Get
            Return myY
          End Get
        End Property
        Public ReadOnly Property Color() As System.Drawing.Color
          Get
            Return myColor
          End Get
        End Property
        Public ReadOnly Property Width() As Integer
          Get
            Return myWidth
          End Get
        End Property
        Public ReadOnly Property DashStyle() As System.Drawing.Drawing2D.DashStyle
          Get
            Return myDashStyle
          End Get
        End Property
        Public ReadOnly Property Text() As String
          Get
            Return myText
          End Get
        End Property
        ''' <summary>
        ''' x and y here are pixel coordinates computed by Legend.Draw, unlike the grid properties X
        ''' and Y.
        ''' </summary>
        Public MustOverride Sub DrawGraphics(ByVal gr As Graphics, ByVal x As Integer, ByVal y As Integer, ByVal rowHeight As Integer)

        Private myX As Integer
        Private myY As Integer
        Private myColor As System.Drawing.Color
        Private myWidth As Integer
        Private myDashStyle As System.Drawing.Drawing2D.DashStyle
        Private myText As String
      End Class

      Private Class LineEntry
        Inherits EntryBase
        Public Sub New(ByVal y As Integer, ByVal x As Integer, ByVal color As System.Drawing.Color, ByVal width As Integer, ByVal dashStyle As System.Drawing.Drawing2D.DashStyle, ByVal text As String)
          MyBase.New(y, x, color, width, dashStyle, text)
        End Sub

        ''' <summary>
        ''' A horizontal sample line LineLength pixels long across the middle of the row.
        ''' </summary>
        Public Overrides Sub DrawGraphics(ByVal gr As System.Drawing.Graphics, ByVal x As Integer, ByVal y As Integer, ByVal rowHeight As Integer)
          Using pen As New Pen(Color, Width)
            pen.DashStyle = DashStyle
            gr.DrawLine(pen, x, y + rowHeight \ 2, x + LineLength, y + rowHeight \ 2)
          End Using
        End Sub
      End Class

      Private Class RectangleEntry
        Inherits EntryBase
        Public Sub New(ByVal y As Integer, ByVal x As Integer, ByVal color As System.Drawing.Color, ByVal width As Integer, ByVal dashStyle As System.Drawing.Drawing2D.DashStyle, ByVal text As String)
          MyBase.New(y, x, color, width, dashStyle, text)
        End Sub

        Public Overrides Sub DrawGraphics(ByVal gr As System.Drawing.Graphics, ByVal x As Integer, ByVal y As Integer, ByVal rowHeight As Integer)
          Using pen As New Pen(Color, Width)
            pen.DashStyle = DashStyle
            ' The rectangle is inset vertically by the pen width. Example: row height 19 and pen
            ' width 3 give a box starting 3 pixels down and 13 pixels high.
            gr.DrawRectangle(pen, x, y + Width, LineLength, rowHeight - 2 * Width)
          End Using
        End Sub

      End Class

      Private Class FilledRectangleEntry
        Inherits EntryBase
        ''' <summary>
        ''' When True only the lower half is filled, matching the look of a row-restricted
        ''' permission bar.
        ''' </summary>
        Private myLowerHalfOnly As Boolean
        ''' <summary>
        ''' Width 1 and a solid style satisfy the base validation; a filled entry only uses its
        ''' color.
        ''' </summary>
        Public Sub New(ByVal y As Integer, ByVal x As Integer, ByVal color As System.Drawing.Color, ByVal text As String)
          MyBase.New(y, x, color, 1, System.Drawing.Drawing2D.DashStyle.Solid, text)
        End Sub
        Public Sub New(ByVal y As Integer, ByVal x As Integer, ByVal color As System.Drawing.Color, ByVal text As String, ByVal lowerHalfOnly As Boolean)
          MyBase.New(y, x, color, 1, System.Drawing.Drawing2D.DashStyle.Solid, text)
          myLowerHalfOnly = lowerHalfOnly
        End Sub

        Public Overrides Sub DrawGraphics(ByVal gr As System.Drawing.Graphics, ByVal x As Integer, ByVal y As Integer, ByVal rowHeight As Integer)
          Using brush As New SolidBrush(Color)
            If myLowerHalfOnly Then
              gr.FillRectangle(brush, x, y + rowHeight \ 2, LineLength, rowHeight \ 2)
            Else
              gr.FillRectangle(brush, x, y, LineLength, rowHeight)
            End If
          End Using
        End Sub

      End Class

      ''' <summary>
      ''' Filled once in the constructor; without a role legend columns 0 to 2 are used, with a role
      ''' columns 3 and 4 are added.
      ''' </summary>
      Private entries As New List(Of EntryBase)
      ''' <summary>
      ''' Widest label per legend column, indexed by entry X.
      ''' </summary>
      Private columnWidths() As Integer
      Private myRows As Integer
      Private myTotalWidth As Integer
      Private myTextHeight As Integer
      Private myFont As Font


      ''' <summary>
      ''' Builds the fixed entries, then derives the row count, per-column text widths and total
      ''' width from them. The font is the same scaled font as the diagram, but LineLength and the
      ''' spacings stay unscaled.
      ''' </summary>
      Public Sub New(ByVal font As Font, ByVal forRole As Boolean)
        With entries
          .Add(New LineEntry(0, 0, System.Drawing.Color.Black, BitmapOneToManyWidth, System.Drawing.Drawing2D.DashStyle.Solid, "1:n"))
          .Add(New LineEntry(0, 1, System.Drawing.Color.Black, BitmapOneToOneWidth, System.Drawing.Drawing2D.DashStyle.Solid, "1:1"))
          .Add(New LineEntry(1, 0, DatabaseDiagram.BitmapNoCascadeDeletesColor, BitmapOneToManyWidth, System.Drawing.Drawing2D.DashStyle.Solid, "no cascading deletes"))
          .Add(New LineEntry(1, 1, DatabaseDiagram.BitmapCascadeDeletesColor, BitmapOneToManyWidth, System.Drawing.Drawing2D.DashStyle.Solid, "cascading deletes"))
          .Add(New LineEntry(1, 2, DatabaseDiagram.BitmapCascadeNullColor, BitmapOneToManyWidth, System.Drawing.Drawing2D.DashStyle.Solid, "cascading null"))
          .Add(New LineEntry(2, 0, System.Drawing.Color.Black, BitmapOneToManyWidth, System.Drawing.Drawing2D.DashStyle.Solid, "not nullable"))
          .Add(New LineEntry(2, 1, System.Drawing.Color.Black, BitmapOneToManyWidth, System.Drawing.Drawing2D.DashStyle.Dot, "nullable"))
          .Add(New RectangleEntry(3, 0, DatabaseDiagram.BitmapNonSystemTableColor, BitmapManyRowsTableWidth, System.Drawing.Drawing2D.DashStyle.Solid, "many rows expected"))
          .Add(New RectangleEntry(3, 1, DatabaseDiagram.BitmapNonSystemTableColor, BitmapFewRowsTableWidth, System.Drawing.Drawing2D.DashStyle.Solid, "few rows expected"))
          .Add(New RectangleEntry(4, 0, DatabaseDiagram.BitmapNonSystemTableColor, BitmapManyRowsTableWidth, System.Drawing.Drawing2D.DashStyle.Solid, "application table"))
          .Add(New RectangleEntry(4, 1, DatabaseDiagram.BitmapSystemTableColor, BitmapManyRowsTableWidth, System.Drawing.Drawing2D.DashStyle.Solid, "system or infrastructure table"))
          If forRole Then
            .Add(New FilledRectangleEntry(0, 3, DatabaseDiagram.BitmapOperationSelectColor, "Select"))
            .Add(New FilledRectangleEntry(1, 3, DatabaseDiagram.BitmapOperationInsertColor, "Insert"))
            .Add(New FilledRectangleEntry(2, 3, DatabaseDiagram.BitmapOperationUpdateColor, "Update"))
            .Add(New FilledRectangleEntry(3, 3, DatabaseDiagram.BitmapOperationDeleteColor, "Delete"))
            .Add(New FilledRectangleEntry(4, 3, DatabaseDiagram.BitmapOperationImportColor, "Import"))
            .Add(New FilledRectangleEntry(0, 4, DatabaseDiagram.BitmapOperationFullColor, "Full"))
            .Add(New FilledRectangleEntry(2, 4, Color.Gray, "Without RowRestriction"))
            .Add(New FilledRectangleEntry(3, 4, Color.Gray, "With RowRestriction", True))
            .Add(New LineEntry(4, 4, Color.Gray, 3, System.Drawing.Drawing2D.DashStyle.Solid, "Restricted by MaxUIPermissons"))
          End If
        End With

        ' Rows is the highest Y plus one, which is 5 with or without the role entries.
        myRows = (From e In entries Select e.Y).Max() + 1
        Using bmp As New Bitmap(1, 1)
          Using gr As Graphics = Graphics.FromImage(bmp)
            ' ReDim takes an upper bound, so the highest X gives an array with one slot per legend
            ' column.
            ReDim columnWidths((From e As EntryBase In entries Select e.X).Max)
            For Each e As EntryBase In entries
              Dim textSize As SizeF = gr.MeasureString(e.Text, font)
              ' Overwritten for each entry; the last measured height is used to center every
              ' label.
              myTextHeight = CInt(textSize.Height)
              Dim width As Integer = CInt(textSize.Width)
              If width > columnWidths(e.X) Then
                columnWidths(e.X) = width
              End If
            Next
          End Using
        End Using
        ' Each column takes the sample length, the label gap, its widest label and the column gap,
        ' minus one trailing gap. Example without role: 3 * (50 + 10 + 20) - 20 = 220 plus the
        ' three label widths.
        myTotalWidth = ((From e As EntryBase In entries Select e.X).Max + 1) * (LineLength + LineTextSpacing + ColumnSpacing) + Enumerable.Sum(columnWidths) - ColumnSpacing
        myFont = font
      End Sub

      Public ReadOnly Property Width() As Integer
        Get
          Return myTotalWidth
        End Get
      End Property
      Public ReadOnly Property Rows() As Integer
        Get
          Return myRows
        End Get
      End Property

      ''' <summary>
      ''' Sorting by X then Y draws column by column; when X increases, x moves right by the sample
      ''' length, label gap, previous column's label width and column gap.
      ''' </summary>
      Public Sub Draw(ByVal gr As Graphics, ByVal startX As Integer, ByVal startY As Integer, ByVal rowHeight As Integer, ByVal rowSpacing As Integer)
        Dim x As Integer = startX
        Dim y As Integer
        Dim currentEntryX As Integer
        For Each e As EntryBase In From entry In entries Order By entry.X, entry.Y
          If e.X > currentEntryX Then
            x += LineLength + LineTextSpacing + columnWidths(currentEntryX) + ColumnSpacing
            currentEntryX = e.X
          End If
          ' Rows are rowHeight plus rowSpacing apart; ToBitmap passes the padding here, matching
          ' the padding it reserves per legend row.
          y = startY + e.Y * (rowHeight + rowSpacing)
          e.DrawGraphics(gr, x, y, rowHeight)
          ' Labels sit to the right of the sample, vertically centered within the row.
          gr.DrawString(e.Text, myFont, Brushes.Black, x + LineLength + LineTextSpacing, y + (rowHeight - myTextHeight) \ 2)
        Next
      End Sub
    End Class

    ''' <summary>
    ''' Eine L&#246;sung l&#228;sst sich durch die Knoten des Nodelist und die Eigenschaft Cost darstellen.
    ''' </summary>
    Private Class Solution
      ''' <summary>
      ''' A layout result: the positioned nodes plus a cost; the constructor takes a precomputed
      ''' cost, which CalculateCost can replace.
      ''' </summary>
      Private myNodes As TableNodeCollection
      Private myCost As Integer

      ''' <summary>
      ''' Erstellt eine neue L&#246;sung
      ''' </summary>
      Public Sub New(ByVal nodes As TableNodeCollection, ByVal cost As Integer)
        If nodes Is Nothing Then
          Throw New ArgumentNullException("nodes")
        End If
        ' A negative cost is refused, so Cost is never below zero.
        If cost < 0 Then
          Throw New ArgumentOutOfRangeException("cost", "cost must not be negative.")
        End If
        myNodes = nodes
        myCost = cost
      End Sub

      Public ReadOnly Property Nodes() As TableNodeCollection
        Get
          Return myNodes
        End Get
      End Property
      ''' <summary>
      ''' Berechnet den Wert f&#252;r Cost
      ''' </summary>
      Public Sub CalculateCost()
        ' For every non-self reference adds the squared column distance times the squared row
        ' distance. Example: two columns and one row apart gives 4*1 = 4; a reference within one
        ' row or one column adds 0.
        myCost = 0
        For Each node As TableNode In myNodes
          For Each parent As TableNode In node.ParentNodes
            ' Self-references are skipped since both ends share one cell and would only add 0.
            If Not parent.UniquePropertyValue Is node.UniquePropertyValue Then
              Dim horizontalDistance As Integer = node.Column - parent.Column
              Dim verticalDistance As Integer = node.Row - parent.Row
              myCost += horizontalDistance * horizontalDistance * verticalDistance * verticalDistance
            End If
          Next
        Next
      End Sub
      ''' <summary>
      ''' Liefert einen Wert f&#252;r den Aufwand an Pfeil&#252;berschneidungen. Je niedriger, desto weniger Pfeil&#252;berschneidungen.
      ''' </summary>
      Public ReadOnly Property Cost() As Integer
        Get
          Return myCost
        End Get
      End Property
    End Class

    ''' <summary>
    ''' Lays out the tables with MSAGL's Sugiyama layout: connected tables become graph nodes and
    ''' edges, layout layers (distinct Y values) become grid columns, and distinct X values become
    ''' rows. Tables without any reference to other tables skip the layout and are packed into free
    ''' cells afterwards.
    ''' </summary>
    Private Class MsaglSolutionFinder
      Implements ISolutionFinder

      Private myTables As IList(Of Table)

      ''' <summary>
      ''' The list is kept, not copied, and is read only when FindSolution runs.
      ''' </summary>
      Public Sub New(ByVal tables As IList(Of Table))
        If tables Is Nothing Then
          Throw New ArgumentNullException("tables")
        End If

        myTables = tables
      End Sub

      ''' <summary>
      ''' Places isolated tables after the layout. While below the grid height captured at entry, it
      ''' walks down currentColumn and uses the first row whose neighbor rows above and below are
      ''' free, then skips two rows. Example: column 0 holds only row 0 and the grid has 4 rows, so
      ''' row 2 is used; the next table starts at row 4, gets one empty row, and lands at row 5.
      ''' Past the grid it fills columns left to right and wraps two rows down. If TotalColumns is
      ''' 0, currentColumn never equals it and all tables go into one row.
      ''' </summary>
      Private Sub SupplementReferencelessTables(ByVal nodes As TableNodeCollection, ByVal tableSet As ObjectSet(Of Table), ByVal referencelessTables As List(Of Table))
        ' Alle Tabellen, die nicht an einen anderen Tabelle referenzieren werden zweispaltig mit fortlaufendem Index hinzugef&#252;gt und erst links in der obersten freien Zeile ab der 2. Spalte dann fortlaufend ab der ersten Spalte aufw&#228;rts. 
        Dim currentColumn As Integer = 0
        Dim currentRow As Integer = 0
        Dim totalRows As Integer = nodes.TotalRows
        Dim totalColumns As Integer = nodes.TotalColumns
        For Each referencelessTable As Table In referencelessTables
          Dim placed As Boolean = False
          Do
            If currentRow < totalRows Then
              If nodes.Where(Function(node As TableNode) _
                             node.Column = currentColumn AndAlso node.Row >= currentRow - 1 AndAlso Not node.Row > currentRow + 1).FirstOrDefault IsNot Nothing Then
                currentRow += 1
              Else
                nodes.Add(New TableNode(referencelessTable, tableSet) _
                                        With {.Column = currentColumn, .Row = currentRow})
                currentRow += 2
                placed = True
              End If
            Else
              If currentRow = totalRows Then
                currentRow += 1
              End If
              nodes.Add(New TableNode(referencelessTable, tableSet) _
                        With {.Column = currentColumn, .Row = currentRow})
              currentColumn += 1
              If currentColumn = totalColumns Then
                currentColumn = 0
                currentRow += 2
              End If
              placed = True
            End If
          Loop Until placed
        Next
      End Sub

      ''' <summary>
      '''   M&#246;gliche L&#246;sung mit ihren Boxen eintragen und ihre Kosten bestimmen
      ''' </summary>
      Public Function FindSolution() As Solution Implements ISolutionFinder.FindSolution
        ' Alle beteiligten Tabellen in einer Menge speichern.
        Dim tableSet As New ObjectSet(Of Table)
        ' The set of chosen tables lets TableNode tell references inside the diagram from those
        ' outside.
        For Each table As Table In myTables
          tableSet.Include(table)
        Next

        Dim nodes As New TableNodeCollection(False)
        Dim referencelessTables As New List(Of Table)

        For Each table As Table In myTables
          ' A table counts as referenceless when none of its fields references another table and
          ' FindDetailReferences(False) finds no detail references to it; a table whose only
          ' reference is to itself counts as referenceless.
          If (From field In table.Fields
             Select reference = TryCast(field, ReferenceField)
             Where reference IsNot Nothing AndAlso reference.MasterTable IsNot table).FirstOrDefault Is Nothing AndAlso _
             table.FindDetailReferences(False).Length = 0 Then
            referencelessTables.Add(table)
          Else
            nodes.Add(New TableNode(table, tableSet))
          End If
        Next

        ' Einen Graph erstellen
        Dim layoutGraph As New GeometryGraph()
        Dim graphTableNodes As New Dictionary(Of String, Node)
        For Each node As TableNode In nodes
          ' Layout nodes are 2x2 rectangles because only their relative centers are used; they are
          ' keyed by table name, so Dictionary.Add throws if two tables share a name.
          Dim layoutNode As Node = New Node(Microsoft.Msagl.Core.Geometry.Curves.CurveFactory.CreateRectangle(2, 2, New Microsoft.Msagl.Core.Geometry.Point(0, 0)), node.UniquePropertyValue.Name)
          graphTableNodes.Add(node.UniquePropertyValue.Name, layoutNode)
          layoutGraph.Nodes.Add(layoutNode)
        Next

        For Each node As TableNode In nodes
          ' RecordReferenceNodes must run before ParentNodes is read; each parent relation becomes
          ' one edge from master to detail.
          node.RecordReferenceNodes(nodes)
          For Each parent As TableNode In node.ParentNodes
            layoutGraph.Edges.Add(New Edge(graphTableNodes(parent.UniquePropertyValue.Name), graphTableNodes(node.UniquePropertyValue.Name)))
          Next
        Next

        ' Sugiyama layout assigns nodes to layers; only the resulting centers are read below.
        LayoutHelpers.CalculateLayout(layoutGraph, New SugiyamaLayoutSettings(), Nothing, Nothing)

        ' Spalten nach den Y-Koordinaten der berechneten Knoten ermitteln (hohe Y-Zahl zuerst)
        Dim currentLayoutedColumn As Integer = -1
        Dim lastLayoutedNodeCenterY As Double = Double.MinValue
        ' Distinct center Y values become columns, highest Y first, compared exactly as Doubles.
        ' Example: Y values 100, 100 and 50 give columns 0, 0 and 1. Row is parked at
        ' Integer.MaxValue so the row collision check below ignores nodes not yet assigned a row.
        For Each layouted In From layoutedNode In nodes _
                             Select Node = layoutedNode, AglNode = graphTableNodes(layoutedNode.UniquePropertyValue.Name) _
                             Order By AglNode.Center.Y Descending
          If layouted.AglNode.Center.Y <> lastLayoutedNodeCenterY Then
            currentLayoutedColumn += 1
            lastLayoutedNodeCenterY = layouted.AglNode.Center.Y
          End If
          layouted.Node.Column = currentLayoutedColumn
          layouted.Node.Row = Integer.MaxValue
        Next

        ' Reihenfolge nach X-Koordinaten auf die Zeilenreihenfolge &#252;bertragen
        Dim currentRow As Integer = -1
        Dim lastLayoutedNodeCenterX As Double = Double.MinValue
        ' Distinct center X values, largest first, become rows, so nodes sharing an X share a row.
        For Each layouted In From layoutedNode In nodes _
                             Select Node = layoutedNode, AglNode = graphTableNodes(layoutedNode.UniquePropertyValue.Name) _
                             Order By AglNode.Center.X Descending
          If layouted.AglNode.Center.X <> lastLayoutedNodeCenterX Then
            currentRow += 1
            lastLayoutedNodeCenterX = layouted.AglNode.Center.X
          End If

          ' If this node's column already holds a node in the row directly above, every node in
          ' currentRow, including others just given this row, moves down one row. Example: A at
          ' column 0, row 0 and B next in column 0 at row 1: B ends up in row 2, leaving an empty
          ' row between them.
          If nodes.Where(Function(n) n.Column = layouted.Node.Column AndAlso n.Row = currentRow - 1).FirstOrDefault() IsNot Nothing Then
            For Each overriddenNode As TableNode In nodes
              If overriddenNode.Row = currentRow Then
                overriddenNode.Row = currentRow + 1
              End If
            Next
            currentRow += 1
          End If

          layouted.Node.Row = currentRow
        Next

        ' Tabellen ohne Beziehung untereinander und nach unten geschichtet mit 2 Spalten, erst in der obersten freien Zeile ab der 2. Spalte wieder links
        SupplementReferencelessTables(nodes, tableSet, referencelessTables)

        ' Created with cost 0 and then recomputed over the final node positions, including the
        ' isolated tables.
        Dim result As New Solution(nodes, 0)
        result.CalculateCost()
        Return result
      End Function

      ''' <summary>
      ''' This finder has no time limit, so it never reports an abort.
      ''' </summary>
      Public ReadOnly Property WasAborted() As Boolean Implements ISolutionFinder.WasAborted
        Get
          Return False
        End Get
      End Property
    End Class

    ''' <summary>
    ''' The layout strategy seen by NewInternal: FindSolution produces the grid, and WasAborted is
    ''' read afterwards to fill TimedOut.
    ''' </summary>
    Private Interface ISolutionFinder
      Function FindSolution() As Solution
      ReadOnly Property WasAborted() As Boolean
    End Interface

  End Class
End Namespace
