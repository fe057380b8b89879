' Stand-in for the reporting product's API (DataDynamics.ActiveReports.Viewer): the viewer control,
' drawing the document's pages with System.Drawing under a toolbar of tools.
Imports TbButton = DataDynamics.ActiveReports.Toolbar.Button
Imports TbStyle = DataDynamics.ActiveReports.Toolbar.ButtonStyle

Namespace DataDynamics.ActiveReports.Viewer

    ''' <summary>
    ''' A Windows Forms user control that shows a Document's pages in a scrolling panel, with a
    ''' page-list pane on the left and a tool strip on top. The constructor fills Toolbar.Tools from
    ''' the caption table, and every change to that collection rebuilds the strip, so a standard
    ''' tool's Id is its position plus one. A tool click raises ToolClick first and then acts on the
    ''' tool's Id. Keys, wheel and paint reach the viewer through the focusable PageCanvas. Every
    ''' ReportViewer setter stores or clamps its value and calls subRefresh, which resizes and
    ''' invalidates the canvas so subPaint draws one page or a grid of pages.
    ''' </summary>
    Public Enum ViewType
        Normal
        Multipage
    End Enum

    ''' <summary>Shows a document: one page (Normal) or MultiplePageCols x MultiplePageRows pages
    ''' (Multipage). Keys pressed on it raise KeyDown first; then PageUp/PageDown/Home/End turn
    ''' pages and +/- zoom.</summary>
    Public Class Viewer
        Inherits UserControl

        '標準ツール（Id = 位置 + 1、空欄は区切り）
        Private Shared ReadOnly mstrTools() As String = {"目次", "印刷", "", "1頁", "複数頁", "", "縮小", "拡大", "",
            "先頭頁", "前頁", "次頁", "最終頁", "", "25%", "50%", "75%", "100%", "150%", "200%", "幅に合わせる", "頁全体"}

        Public ReadOnly Property ReportViewer As ReportViewer
        Public ReadOnly Property TableOfContents As TableOfContents
        Public ReadOnly Property Toolbar As Toolbar
        Public Event ToolClick(ByVal sender As Object, ByVal e As DataDynamics.ActiveReports.Toolbar.ToolClickEventArgs)

        Friend ReadOnly mTool As New ToolStrip With {.Dock = DockStyle.Top}
        Friend ReadOnly mToc As New Panel With {.Dock = DockStyle.Left, .Visible = False}
        Friend ReadOnly mlblToc As New Label With {.Dock = DockStyle.Top}
        Private ReadOnly mlstToc As New ListBox With {.Dock = DockStyle.Fill}
        Private ReadOnly mPanel As New Panel With {.Dock = DockStyle.Fill, .AutoScroll = True, .BackColor = Color.DimGray}
        Private ReadOnly mCanvas As New PageCanvas(Me)
        Private ReadOnly mlbl頁 As New ToolStripLabel
        Private mDoc As Document

        Public Sub New()
            ReportViewer = New ReportViewer(Me)
            TableOfContents = New TableOfContents(Me)
            Toolbar = New Toolbar(Me)
            mPanel.Controls.Add(mCanvas)
            mToc.Controls.Add(mlstToc)
            mToc.Controls.Add(mlblToc)
            Controls.Add(mPanel)
            Controls.Add(mToc)
            Controls.Add(mTool)
            AddHandler mlstToc.SelectedIndexChanged, Sub() If mlstToc.SelectedIndex >= 0 Then ReportViewer.CurrentPage = mlstToc.SelectedIndex
            AddHandler mPanel.Resize, Sub() subRefresh()
            AddHandler mlstToc.KeyDown, Sub(s As Object, e As KeyEventArgs) OnKeyDown(e)
            For i As Integer = 0 To mstrTools.Length - 1
                Toolbar.Tools.Add(New TbButton With {.Caption = mstrTools(i), .Id = i + 1, .ToolTip = mstrTools(i),
                    .ButtonStyle = If(mstrTools(i) = "", TbStyle.Separator, If(i = 0, TbStyle.ToggleButton, TbStyle.PushButton))})
            Next
        End Sub

        Public Property Document As Document
            Get
                Return mDoc
            End Get
            Set(ByVal value As Document)
                If mDoc IsNot Nothing Then RemoveHandler mDoc.Changed, AddressOf subDocChanged
                mDoc = value
                If mDoc IsNot Nothing Then AddHandler mDoc.Changed, AddressOf subDocChanged
                subDocChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Friend ReadOnly Property PageCount As Integer
            Get
                Return If(mDoc Is Nothing, 0, mDoc.Pages.Count)
            End Get
        End Property

        Private Sub subDocChanged(ByVal sender As Object, ByVal e As EventArgs)
            mlstToc.Items.Clear()
            For i As Integer = 1 To PageCount
                mlstToc.Items.Add(i & "頁")
            Next
            ReportViewer.CurrentPage = 0
        End Sub

        ''' <summary>Rebuilds the tool strip from Toolbar.Tools.</summary>
        Friend Sub subToolsChanged()
            mTool.Items.Clear()
            For Each b As TbButton In Toolbar.Tools
                If b.ButtonStyle = TbStyle.Separator Then
                    mTool.Items.Add(New ToolStripSeparator)
                Else
                    Dim tb As New ToolStripButton(b.Caption) With {.ToolTipText = b.ToolTip, .CheckOnClick = (b.ButtonStyle = TbStyle.ToggleButton)}
                    Dim bb As TbButton = b
                    AddHandler tb.Click, Sub() subToolClick(bb)
                    mTool.Items.Add(tb)
                End If
            Next
            mTool.Items.Add(mlbl頁)
        End Sub

        Private Sub subToolClick(ByVal b As TbButton)
            RaiseEvent ToolClick(Me, New DataDynamics.ActiveReports.Toolbar.ToolClickEventArgs With {.Tool = b})
            If IsDisposed Then Exit Sub
            With ReportViewer
                Select Case b.Id
                    Case 1 : mToc.Visible = Not mToc.Visible
                    Case 2 : If mDoc IsNot Nothing Then mDoc.Print(True, True, False)
                    Case 4 : .ViewType = ViewType.Normal
                    Case 5 : .ViewType = ViewType.Multipage
                    Case 7 : .Zoom = Math.Max(0.1F, .Zoom / 1.25F)
                    Case 8 : .Zoom = Math.Min(8.0F, .Zoom * 1.25F)
                    Case 10 : .CurrentPage = 0
                    Case 11 : .CurrentPage -= 1
                    Case 12 : .CurrentPage += 1
                    Case 13 : .CurrentPage = PageCount - 1
                    Case 15 To 20 : .Zoom = CSng(Val(mstrTools(b.Id - 1)) / 100)
                    Case 21, 22
                        If PageCount > 0 Then
                            Dim pg As Page = mDoc.Pages(.CurrentPage)
                            Dim z As Single = (mPanel.ClientSize.Width - 40) / (pg.Width * DpiScale)
                            If b.Id = 22 Then z = Math.Min(z, (mPanel.ClientSize.Height - 20) / (pg.Height * DpiScale))
                            .Zoom = z
                        End If
                End Select
            End With
            mCanvas.Focus()
        End Sub

        ''' <summary>Pixels per point at zoom 1 (96 dpi screen).</summary>
        Friend Const DpiScale As Single = 96.0F / 72.0F

        ''' <summary>Sizes the canvas for the current page and zoom and redraws.</summary>
        Friend Sub subRefresh()
            mlbl頁.Text = If(PageCount = 0, "", (ReportViewer.CurrentPage + 1) & " / " & PageCount)
            Dim sz As Size = mPanel.ClientSize
            If PageCount > 0 AndAlso ReportViewer.ViewType = ViewType.Normal Then
                Dim pg As Page = mDoc.Pages(ReportViewer.CurrentPage)
                Dim s As Single = ReportViewer.Zoom * DpiScale
                sz = New Size(Math.Max(sz.Width, CInt(pg.Width * s) + 20), Math.Max(sz.Height, CInt(pg.Height * s) + 20))
            End If
            mCanvas.Size = sz
            mCanvas.Invalidate()
        End Sub

        Friend Sub subPaint(ByVal g As Graphics)
            g.Clear(mPanel.BackColor)
            If PageCount = 0 Then Exit Sub
            With ReportViewer
                If .ViewType = ViewType.Normal Then
                    Dim pg As Page = mDoc.Pages(.CurrentPage)
                    Dim s As Single = .Zoom * DpiScale
                    subDrawPage(g, pg, (mCanvas.Width - pg.Width * s) / 2, 10, s)
                Else
                    Dim intCols As Integer = Math.Max(1, .MultiplePageCols)
                    Dim intRows As Integer = Math.Max(1, .MultiplePageRows)
                    Dim w As Single = mCanvas.Width / intCols
                    Dim h As Single = mCanvas.Height / intRows
                    For i As Integer = 0 To intCols * intRows - 1
                        If .CurrentPage + i >= PageCount Then Exit For
                        Dim pg As Page = mDoc.Pages(.CurrentPage + i)
                        Dim s As Single = Math.Min((w - 10) / pg.Width, (h - 10) / pg.Height)
                        subDrawPage(g, pg, (i Mod intCols) * w + (w - pg.Width * s) / 2, (i \ intCols) * h + (h - pg.Height * s) / 2, s)
                    Next
                End If
            End With
        End Sub

        Private Sub subDrawPage(ByVal g As Graphics, ByVal pg As Page, ByVal x As Single, ByVal y As Single, ByVal s As Single)
            Dim st As Drawing2D.GraphicsState = g.Save()
            g.TranslateTransform(x, y)
            g.ScaleTransform(s, s)
            pg.Draw(g)
            g.Restore(st)
        End Sub

        ''' <summary>Keys from the page area: the viewer's KeyDown first, then paging and zoom.</summary>
        Friend Sub subKeyDown(ByVal e As KeyEventArgs)
            OnKeyDown(e)
            If e.Handled OrElse IsDisposed Then Exit Sub
            With ReportViewer
                Select Case e.KeyCode
                    Case Keys.PageDown : .CurrentPage += If(.ViewType = ViewType.Normal, 1, .MultiplePageCols * .MultiplePageRows)
                    Case Keys.PageUp : .CurrentPage -= If(.ViewType = ViewType.Normal, 1, .MultiplePageCols * .MultiplePageRows)
                    Case Keys.Home : .CurrentPage = 0
                    Case Keys.End : .CurrentPage = PageCount - 1
                    Case Keys.Add, Keys.Oemplus : .Zoom = Math.Min(8.0F, .Zoom * 1.25F)
                    Case Keys.Subtract, Keys.OemMinus : .Zoom = Math.Max(0.1F, .Zoom / 1.25F)
                    Case Keys.Down, Keys.Up
                        Dim p As Point = mPanel.AutoScrollPosition
                        mPanel.AutoScrollPosition = New Point(-p.X, -p.Y + If(e.KeyCode = Keys.Down, 40, -40))
                End Select
            End With
        End Sub

        Friend Sub subWheel(ByVal e As MouseEventArgs)
            Dim p As Point = mPanel.AutoScrollPosition
            mPanel.AutoScrollPosition = New Point(-p.X, -p.Y - e.Delta \ 3)
        End Sub

        Protected Overrides Sub OnEnter(ByVal e As EventArgs)
            MyBase.OnEnter(e)
            mCanvas.Focus()
        End Sub
    End Class

    ''' <summary>The focusable drawing surface inside the scrolling panel.</summary>
    Friend Class PageCanvas
        Inherits Control
        Private ReadOnly mViewer As Viewer

        Public Sub New(ByVal v As Viewer)
            mViewer = v
            SetStyle(ControlStyles.Selectable Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.UserPaint, True)
            TabStop = True
        End Sub

        Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
            Return True
        End Function

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            mViewer.subPaint(e.Graphics)
        End Sub

        Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
            mViewer.subKeyDown(e)
        End Sub

        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            Focus()
        End Sub

        Protected Overrides Sub OnMouseWheel(ByVal e As MouseEventArgs)
            mViewer.subWheel(e)
        End Sub
    End Class

    Public Class ReportViewer
        Private ReadOnly mViewer As Viewer
        Private mintPage As Integer
        Private msngZoom As Single = 1
        Private mintCols As Integer = 1
        Private mintRows As Integer = 1
        Private mViewType As ViewType = ViewType.Normal

        Friend Sub New(ByVal v As Viewer)
            mViewer = v
        End Sub

        ''' <summary>The page shown first, 0 based.</summary>
        Public Property CurrentPage As Integer
            Get
                Return mintPage
            End Get
            Set(ByVal value As Integer)
                mintPage = Math.Max(0, Math.Min(value, mViewer.PageCount - 1))
                mViewer.subRefresh()
            End Set
        End Property

        Public Property MultiplePageCols As Integer
            Get
                Return mintCols
            End Get
            Set(ByVal value As Integer)
                mintCols = value
                mViewer.subRefresh()
            End Set
        End Property

        Public Property MultiplePageRows As Integer
            Get
                Return mintRows
            End Get
            Set(ByVal value As Integer)
                mintRows = value
                mViewer.subRefresh()
            End Set
        End Property

        Public Property ViewType As ViewType
            Get
                Return mViewType
            End Get
            Set(ByVal value As ViewType)
                mViewType = value
                mViewer.subRefresh()
            End Set
        End Property

        ''' <summary>1 = actual size.</summary>
        Public Property Zoom As Single
            Get
                Return msngZoom
            End Get
            Set(ByVal value As Single)
                msngZoom = value
                mViewer.subRefresh()
            End Set
        End Property
    End Class

    ''' <summary>The page list pane, shown by the 目次 tool.</summary>
    Public Class TableOfContents
        Private ReadOnly mViewer As Viewer

        Friend Sub New(ByVal v As Viewer)
            mViewer = v
        End Sub

        Public Property Text As String
            Get
                Return mViewer.mlblToc.Text
            End Get
            Set(ByVal value As String)
                mViewer.mlblToc.Text = value
            End Set
        End Property

        Public Property Width As Integer
            Get
                Return mViewer.mToc.Width
            End Get
            Set(ByVal value As Integer)
                mViewer.mToc.Width = value
            End Set
        End Property
    End Class

    Public Class Toolbar
        Private ReadOnly mViewer As Viewer
        Public ReadOnly Property Tools As ToolsCollection

        Friend Sub New(ByVal v As Viewer)
            mViewer = v
            Tools = New ToolsCollection(v)
        End Sub

        Public Property Font As Font
            Get
                Return mViewer.mTool.Font
            End Get
            Set(ByVal value As Font)
                mViewer.mTool.Font = value
            End Set
        End Property
    End Class

    ''' <summary>The toolbar's tools; every change rebuilds the tool strip.</summary>
    Public Class ToolsCollection
        Inherits System.Collections.ObjectModel.Collection(Of TbButton)
        Private ReadOnly mViewer As Viewer

        Friend Sub New(ByVal v As Viewer)
            mViewer = v
        End Sub

        Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As TbButton)
            MyBase.InsertItem(index, item)
            mViewer.subToolsChanged()
        End Sub

        Protected Overrides Sub RemoveItem(ByVal index As Integer)
            MyBase.RemoveItem(index)
            mViewer.subToolsChanged()
        End Sub

        Protected Overrides Sub SetItem(ByVal index As Integer, ByVal item As TbButton)
            MyBase.SetItem(index, item)
            mViewer.subToolsChanged()
        End Sub

        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            mViewer.subToolsChanged()
        End Sub
    End Class

End Namespace

Namespace DataDynamics.ActiveReports.Toolbar

    Public Enum ButtonStyle
        PushButton
        ToggleButton
        Separator
    End Enum

    Public Class Button
        Public Property Caption As String = ""
        Public Property ToolTip As String = ""
        Public Property ImageIndex As Integer = -1
        Public Property ButtonStyle As ButtonStyle
        Public Property Id As Integer
    End Class

    Public Class ToolClickEventArgs
        Inherits EventArgs
        Public Property Tool As Button
    End Class

End Namespace
