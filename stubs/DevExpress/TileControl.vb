' Stand-in for the DevExpress WinForms controls: TileControl, TileGroup, TileItem, TileItemElement
' and TileItemEventArgs. It does only what the UnitMaster forms call: the items of the groups are
' laid out in a plain grid (fixed size per ItemSize, wrapping to the next row), each tile is painted
' with its colour and its elements' texts, a click on a tile or TileItem.PerformItemClick raises
' the control's ItemClick. No animation, dragging, selection or designer support.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports DevExpress.Utils

Namespace DevExpress.XtraEditors

    Public Enum TileItemSize
        [Default]
        Small
        Medium
        Wide
        Large
    End Enum

    Public Enum TileItemContentAlignment
        [Default]
        TopLeft
        TopCenter
        TopRight
        MiddleLeft
        MiddleCenter
        MiddleRight
        BottomLeft
        BottomCenter
        BottomRight
        Manual
    End Enum

    Public Class TileItemEventArgs
        Inherits EventArgs
        Public Sub New(item As TileItem)
            Me.Item = item
        End Sub
        Public ReadOnly Property Item As TileItem
    End Class

    Public Delegate Sub TileItemClickEventHandler(sender As Object, e As TileItemEventArgs)

    ''' <summary>Appearances of a tile; only the Normal state is used.</summary>
    Public Class TileItemAppearances
        Public ReadOnly Property Normal As New AppearanceObject()
    End Class

    ''' <summary>A collection that calls back its owner whenever it changes.</summary>
    Public Class OwnedCollection(Of T)
        Inherits Collection(Of T)
        Private ReadOnly _attach As Action(Of T, Boolean)
        Private ReadOnly _changed As Action

        Friend Sub New(attach As Action(Of T, Boolean), changed As Action)
            _attach = attach : _changed = changed
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As T)
            MyBase.InsertItem(index, item) : _attach(item, True) : _changed()
        End Sub
        Protected Overrides Sub SetItem(index As Integer, item As T)
            _attach(Me(index), False) : MyBase.SetItem(index, item) : _attach(item, True) : _changed()
        End Sub
        Protected Overrides Sub RemoveItem(index As Integer)
            _attach(Me(index), False) : MyBase.RemoveItem(index) : _changed()
        End Sub
        Protected Overrides Sub ClearItems()
            For Each x In Me : _attach(x, False) : Next
            MyBase.ClearItems() : _changed()
        End Sub
    End Class

    Public Class TileItemElement
        Private _text As String = ""
        Private _align As TileItemContentAlignment
        Friend Item As TileItem

        Public Property Text As String
            Get
                Return _text
            End Get
            Set(value As String)
                _text = If(value, "") : Item?.OnChanged()
            End Set
        End Property

        Public Property TextAlignment As TileItemContentAlignment
            Get
                Return _align
            End Get
            Set(value As TileItemContentAlignment)
                _align = value : Item?.OnChanged()
            End Set
        End Property
    End Class

    Public Class TileItem
        Private _size As TileItemSize
        Private _checked As Boolean

        Public ReadOnly Property Elements As OwnedCollection(Of TileItemElement)
        Public ReadOnly Property AppearanceItem As New TileItemAppearances()
        Public ReadOnly Property Group As TileGroup
        Public Property Tag As Object

        Public Sub New()
            Elements = New OwnedCollection(Of TileItemElement)(Sub(e, add) e.Item = If(add, Me, Nothing), AddressOf OnChanged)
            AddHandler AppearanceItem.Normal.Changed, Sub() OnChanged()
        End Sub

        Public ReadOnly Property Control As TileControl
            Get
                Return Group?.Control
            End Get
        End Property

        Public Property ItemSize As TileItemSize
            Get
                Return _size
            End Get
            Set(value As TileItemSize)
                _size = value : OnChanged()
            End Set
        End Property

        Public Property Checked As Boolean
            Get
                Return _checked
            End Get
            Set(value As Boolean)
                _checked = value : OnChanged()
            End Set
        End Property

        ''' <summary>The text of the first element (one is made when there is none).</summary>
        Public Property Text As String
            Get
                Return If(Elements.Count > 0, Elements(0).Text, "")
            End Get
            Set(value As String)
                If Elements.Count = 0 Then Elements.Add(New TileItemElement())
                Elements(0).Text = value
            End Set
        End Property

        ''' <summary>Raises the owning TileControl's ItemClick for this item (nothing when not in a control).</summary>
        Public Sub PerformItemClick()
            Control?.RaiseItemClick(Me)
        End Sub

        Friend Sub SetGroup(g As TileGroup)
            _Group = g
        End Sub

        Friend Sub OnChanged()
            Control?.ItemsChanged()
        End Sub
    End Class

    Public Class TileGroup
        Public Property Name As String
        Public Property Text As String
        Public ReadOnly Property Items As OwnedCollection(Of TileItem)
        Public ReadOnly Property Control As TileControl

        Public Sub New()
            Items = New OwnedCollection(Of TileItem)(Sub(i, add) i.SetGroup(If(add, Me, Nothing)), Sub() _Control?.ItemsChanged())
        End Sub

        Friend Sub SetControl(c As TileControl)
            _Control = c
        End Sub
    End Class

    Public Class TileControl
        Inherits ScrollableControl
        Implements ISupportInitialize

        Private Const BaseSize As Integer = 120, Indent As Integer = 8
        Private ReadOnly _bounds As New List(Of KeyValuePair(Of TileItem, Rectangle))

        Public ReadOnly Property Groups As OwnedCollection(Of TileGroup)
        Public ReadOnly Property AppearanceItem As New TileItemAppearances()
        ''' <summary>
        ''' Stored only: whatever these three hold, tiles cannot be dragged or selected here,
        ''' whereas DevExpress lets the user drag tiles and keep a selected tile when they are on.
        ''' </summary>
        Public Property AllowDrag As Boolean = True
        Public Property AllowDragTilesBetweenGroups As Boolean = True
        Public Property AllowSelectedItem As Boolean
        ''' <summary>
        ''' Both stored only: LayoutTiles always starts at the top left, whereas DevExpress places
        ''' the groups inside the control by these alignments.
        ''' </summary>
        Public Property HorizontalContentAlignment As HorzAlignment
        Public Property VerticalContentAlignment As VertAlignment
        Public Property ItemPadding As New Padding(12, 8, 12, 8)
        Public Property MaxId As Integer

        Public Event ItemClick As TileItemClickEventHandler

        Public Sub New()
            Groups = New OwnedCollection(Of TileGroup)(Sub(g, add) g.SetControl(If(add, Me, Nothing)), AddressOf ItemsChanged)
            AddHandler AppearanceItem.Normal.Changed, Sub() Invalidate()
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw Or ControlStyles.UserPaint, True)
            AutoScroll = True
        End Sub

        Friend Sub RaiseItemClick(item As TileItem)
            RaiseEvent ItemClick(Me, New TileItemEventArgs(item))
        End Sub

        Friend Sub ItemsChanged()
            LayoutTiles()
            Invalidate()
        End Sub

        Private Shared Function TileSize(s As TileItemSize) As Size
            Select Case s
                Case TileItemSize.Small : Return New Size((BaseSize - Indent) \ 2, (BaseSize - Indent) \ 2)
                Case TileItemSize.Wide : Return New Size(BaseSize * 2 + Indent, BaseSize)
                Case TileItemSize.Large : Return New Size(BaseSize * 2 + Indent, BaseSize * 2 + Indent)
                Case Else : Return New Size(BaseSize, BaseSize)
            End Select
        End Function

        ''' <summary>Rows from the top left; a group starts on a new row; a tile that does not fit wraps.</summary>
        Private Sub LayoutTiles()
            _bounds.Clear()
            Dim x = Padding.Left, y = Padding.Top, rowH = 0
            Dim right = Math.Max(ClientSize.Width - Padding.Right, Padding.Left + 1)
            For Each g In Groups
                If rowH > 0 Then x = Padding.Left : y += rowH + Indent : rowH = 0
                For Each it In g.Items
                    Dim sz = TileSize(it.ItemSize)
                    If x > Padding.Left AndAlso x + sz.Width > right Then x = Padding.Left : y += rowH + Indent : rowH = 0
                    _bounds.Add(New KeyValuePair(Of TileItem, Rectangle)(it, New Rectangle(New Point(x, y), sz)))
                    x += sz.Width + Indent : rowH = Math.Max(rowH, sz.Height)
                Next
            Next
            AutoScrollMinSize = New Size(0, y + rowH + Padding.Bottom)
        End Sub

        Protected Overrides Sub OnResize(e As EventArgs)
            MyBase.OnResize(e)
            LayoutTiles()
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim g = e.Graphics
            g.TranslateTransform(AutoScrollPosition.X, AutoScrollPosition.Y)
            For Each kv In _bounds
                PaintTile(g, kv.Key, kv.Value)
            Next
        End Sub

        Private Sub PaintTile(g As Graphics, it As TileItem, r As Rectangle)
            Dim own = it.AppearanceItem.Normal, def = AppearanceItem.Normal
            ' When neither the tile nor the control sets a value, this falls back to a fixed blue,
            ' white text and the control's Font, whereas DevExpress takes these defaults from the
            ' active skin.
            Dim back = If(own.Options.UseBackColor, own.BackColor, If(def.Options.UseBackColor, def.BackColor, Color.FromArgb(0, 114, 198)))
            Dim fore = If(own.Options.UseForeColor, own.ForeColor, If(def.Options.UseForeColor, def.ForeColor, Color.White))
            Dim fnt = If(own.Options.UseFont, own.Font, If(def.Options.UseFont, def.Font, Font))
            Using b As New SolidBrush(back)
                g.FillRectangle(b, r)
            End Using
            If it.Checked Then
                Using p As New Pen(Color.White, 3)
                    g.DrawRectangle(p, r.X + 2, r.Y + 2, r.Width - 5, r.Height - 5)
                End Using
            End If
            Dim area = New Rectangle(r.X + ItemPadding.Left, r.Y + ItemPadding.Top,
                                     r.Width - ItemPadding.Horizontal, r.Height - ItemPadding.Vertical)
            Using fb As New SolidBrush(fore)
                For Each el In it.Elements
                    Using sf = AlignmentFormat(el.TextAlignment)
                        g.DrawString(el.Text, fnt, fb, area, sf)
                    End Using
                Next
            End Using
        End Sub

        Private Shared Function AlignmentFormat(a As TileItemContentAlignment) As StringFormat
            Dim sf As New StringFormat() With {.Trimming = StringTrimming.EllipsisCharacter}
            ' Default and Manual both come out top left, so an element location for manual
            ' placement, as DevExpress uses, has no effect. The other values map row by row onto a
            ' 3×3 grid: MiddleRight is 6, so n = 5, LineAlignment = al(1) = Center and Alignment =
            ' al(2) = Far.
            Dim n = If(a = TileItemContentAlignment.Default OrElse a = TileItemContentAlignment.Manual, 0, CInt(a) - 1)
            Dim al() = {StringAlignment.Near, StringAlignment.Center, StringAlignment.Far}
            sf.LineAlignment = al(n \ 3)
            sf.Alignment = al(n Mod 3)
            Return sf
        End Function

        Protected Overrides Sub OnMouseClick(e As MouseEventArgs)
            MyBase.OnMouseClick(e)
            If e.Button <> MouseButtons.Left Then Return
            Dim pt = New Point(e.X - AutoScrollPosition.X, e.Y - AutoScrollPosition.Y)
            For Each kv In _bounds.ToList()
                If kv.Value.Contains(pt) Then RaiseItemClick(kv.Key) : Return
            Next
        End Sub

        ''' <summary>
        ''' Empty, so nothing is suspended: each item added during designer initialisation lays out
        ''' and repaints at once, and EndInit lays out once more, whereas DevExpress holds the
        ''' layout until EndInit.
        ''' </summary>
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            ItemsChanged()
        End Sub
    End Class
End Namespace
