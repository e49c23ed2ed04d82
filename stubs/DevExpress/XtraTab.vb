' Stand-in for the DevExpress WinForms controls: XtraTabControl and XtraTabPage. It does only what
' the UnitMaster forms call: pages are added, the selected page fills the control and the others
' are hidden. No tab header is drawn (the forms set ShowTabHeader False), no border.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports DevExpress.Utils

Namespace DevExpress.XtraTab

    ''' <summary>Page appearances; only the page client area is used.</summary>
    Public Class PageAppearance
        Public ReadOnly Property PageClient As New AppearanceObject()
    End Class

    Public Class XtraTabPage
        Inherits Panel

        Public ReadOnly Property Appearance As New PageAppearance()

        Public Sub New()
            Dock = DockStyle.Fill
            Visible = False
            AddHandler Appearance.PageClient.Changed, Sub() ApplyBackColor()
        End Sub

        ''' <summary>
        ''' Mapped onto the panel's AutoScroll, so turning it on adds scroll bars here, whereas in
        ''' DevExpress it only enables touch scrolling of the page.
        ''' </summary>
        Public Property AllowTouchScroll As Boolean
            Get
                Return AutoScroll
            End Get
            Set(value As Boolean)
                AutoScroll = value
            End Set
        End Property

        Public ReadOnly Property TabControl As XtraTabControl
            Get
                Return TryCast(Parent, XtraTabControl)
            End Get
        End Property

        ''' <summary>The page's own PageClient colour, else the control's AppearancePage.PageClient.</summary>
        Friend Sub ApplyBackColor()
            Dim own = Appearance.PageClient
            If own.Options.UseBackColor Then
                BackColor = own.BackColor
            ElseIf TabControl IsNot Nothing AndAlso TabControl.AppearancePage.PageClient.Options.UseBackColor Then
                BackColor = TabControl.AppearancePage.PageClient.BackColor
            End If
        End Sub
    End Class

    Public Class XtraTabPageCollection
        Inherits Collection(Of XtraTabPage)
        Private ReadOnly _owner As XtraTabControl

        Friend Sub New(owner As XtraTabControl)
            _owner = owner
        End Sub

        Public Sub AddRange(pages As XtraTabPage())
            For Each p In pages
                Add(p)
            Next
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As XtraTabPage)
            MyBase.InsertItem(index, item)
            _owner.Controls.Add(item)
            _owner.PagesChanged()
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            Dim p = Me(index)
            MyBase.RemoveItem(index)
            If _owner.SelectedTabPage Is p Then _owner.SelectedTabPage = Nothing
            _owner.Controls.Remove(p)
            _owner.PagesChanged()
        End Sub

        Protected Overrides Sub ClearItems()
            For Each p In Me.ToList()
                _owner.Controls.Remove(p)
            Next
            MyBase.ClearItems()
            _owner.SelectedTabPage = Nothing
            _owner.PagesChanged()
        End Sub

        Protected Overrides Sub SetItem(index As Integer, item As XtraTabPage)
            Dim old = Me(index)
            _owner.Controls.Remove(old)
            MyBase.SetItem(index, item)
            If _owner.SelectedTabPage Is old Then _owner.SelectedTabPage = Nothing
            _owner.Controls.Add(item)
            _owner.PagesChanged()
        End Sub
    End Class

    Public Class XtraTabControl
        Inherits Control
        Implements ISupportInitialize

        Private _selected As XtraTabPage

        Public ReadOnly Property Appearance As New AppearanceObject()
        Public ReadOnly Property AppearancePage As New PageAppearance()
        Public ReadOnly Property LookAndFeel As New LookAndFeel.UserLookAndFeel()
        Public ReadOnly Property TabPages As XtraTabPageCollection
        ''' <summary>
        ''' BorderStyle, BorderStylePage and ShowTabHeader are stored only: no border or tab header
        ''' is ever drawn, whereas DevExpress draws them unless they are turned off.
        ''' </summary>
        Public Property BorderStyle As XtraEditors.Controls.BorderStyles
        Public Property BorderStylePage As XtraEditors.Controls.BorderStyles
        Public Property ShowTabHeader As DefaultBoolean = DefaultBoolean.Default

        Public Sub New()
            TabPages = New XtraTabPageCollection(Me)
            AddHandler Appearance.Changed, Sub() If Appearance.Options.UseBackColor Then BackColor = Appearance.BackColor
            AddHandler AppearancePage.PageClient.Changed, Sub() PagesChanged()
        End Sub

        ''' <summary>The shown page. Set before the page is added (as the designers do), it is shown once added.</summary>
        Public Property SelectedTabPage As XtraTabPage
            Get
                Return _selected
            End Get
            Set(value As XtraTabPage)
                _selected = value
                PagesChanged()
            End Set
        End Property

        Friend Sub PagesChanged()
            If _selected Is Nothing AndAlso TabPages.Count > 0 Then _selected = TabPages(0)
            For Each p In TabPages
                p.ApplyBackColor()
                p.Visible = p Is _selected
            Next
            _selected?.BringToFront()
        End Sub

        ''' <summary>
        ''' Empty, unlike DevExpress, which holds page layout until EndInit: here each page added
        ''' during initialisation updates the visibility of the pages at once.
        ''' </summary>
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            PagesChanged()
        End Sub
    End Class
End Namespace
