' Draws a scrollable, multi-column list control by hand. Rows are rendered into an off-screen
' bitmap (drawnItems) that is copied inside the border. When the rows outnumber the visible lines,
' a scroll bar built from embedded images and gradient fills is drawn down the right edge. Mouse,
' keyboard and focus handlers change the selection or the first visible row (minDispItem, mirrored
' by _SValue), then redraw only the affected rows or slide the cached bitmap rather than repaint
' everything. Holding an arrow or the track starts a background thread that paces repeated steps
' and runs each one on the UI thread through Invoke. The nested ScrollProp keeps the last drawn
' rectangle of each scroll-bar part, so hit tests match the parts as last painted.
Imports System.Drawing.Drawing2D
Imports System.Reflection

Public Class MCListBox
    Inherits ListControl

#Region "Custom Types"

    ''' <summary>
    ''' Holds the rectangles of the up arrow, the down arrow, the thumb and the track above (BackA)
    ''' and below (BackB) the thumb, as last set by the Draw* methods. Each hit test compares a
    ''' client point against these, so a part not yet drawn keeps the value created by New TrueLoc.
    ''' </summary>
    Private Class ScrollProp
        Public UArrow As TrueLoc = New TrueLoc
        Public DArrow As TrueLoc = New TrueLoc
        Public Thumb As TrueLoc = New TrueLoc
        Public BackA As TrueLoc = New TrueLoc
        Public BackB As TrueLoc = New TrueLoc

        ''' <summary>
        ''' Inclusive on all four edges, so a point on an edge shared by two parts can match both.
        ''' Callers test the parts in a fixed order, and the first match wins.
        ''' </summary>
        Public Function InUp(ByVal loc As Point) As Boolean
            Try
                ' Uses the non-short-circuit And, so all four comparisons are evaluated on each
                ' call.
                If loc.X >= UArrow.X1 And loc.X <= UArrow.X2 And loc.Y >= UArrow.Y1 And loc.Y <= UArrow.Y2 Then
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                ' On an exception the message box names the method, and the function falls through
                ' to its default result, False.
                MsgBox("InUp")
            End Try
        End Function
        Public Function InDown(ByVal loc As Point) As Boolean
            Try
                If loc.X >= DArrow.X1 And loc.X <= DArrow.X2 And loc.Y >= DArrow.Y1 And loc.Y <= DArrow.Y2 Then
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                MsgBox("InDown")
            End Try
        End Function
        Public Function InThumb(ByVal loc As Point) As Boolean
            Try
                If loc.X >= Thumb.X1 And loc.X <= Thumb.X2 And loc.Y >= Thumb.Y1 And loc.Y <= Thumb.Y2 Then
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                MsgBox("InThumb")
            End Try
        End Function
        ''' <summary>
        ''' Gives the pointer's offset below the thumb's top edge. MsDown stores it in MeterY so
        ''' that ThumbScroller keeps the same grab point while dragging. For example, a click at y =
        ''' 130 on a thumb whose top is 100 gives 30.
        ''' </summary>
        Public Function ThumbPos(ByVal loc As Point) As Integer
            Try
                ThumbPos = loc.Y - Thumb.Y1
            Catch ex As Exception
                MsgBox("ThumbPos")
            End Try
        End Function
        Public Function InBackA(ByVal loc As Point) As Boolean
            Try
                If loc.X >= BackA.X1 And loc.X <= BackA.X2 And loc.Y >= BackA.Y1 And loc.Y <= BackA.Y2 Then
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                MsgBox("InBackA")
            End Try
        End Function
        Public Function InBackB(ByVal loc As Point) As Boolean
            Try
                If loc.X >= BackB.X1 And loc.X <= BackB.X2 And loc.Y >= BackB.Y1 And loc.Y <= BackB.Y2 Then
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                MsgBox("InBackB")
            End Try
        End Function
        ''' <summary>
        ''' Tests only the horizontal band of the up arrow, so any point in the scroll-bar column
        ''' counts, whatever its height. MsDown relies on this to keep clicks on the bar's column
        ''' from selecting an item.
        ''' </summary>
        Public Function InScroll(ByVal loc As Point) As Boolean
            Try
                If loc.X >= UArrow.X1 And loc.X <= UArrow.X2 Then
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                MsgBox("InScroll")
            End Try
        End Function
    End Class
    ''' <summary>
    ''' Visual state of one scroll-bar part; the arrow and thumb drawing methods pick an embedded
    ''' image per state. Declared inside the class, so within it this name means this enum, not the
    ''' Windows Forms one.
    ''' </summary>
    Private Enum ButtonState
        Normal
        Hover
        Pressed
    End Enum

#End Region

#Region "Delegates & Events"

    ''' <summary>
    ''' SelChange raises both SelectedIndexChanged and SelectedValueChanged. MeasItem raises
    ''' MeasureItem only in OwnerDrawVariable mode, and DrawsItem raises DrawItem in any mode other
    ''' than Normal.
    ''' </summary>
    Public Event SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event MeasureItem(ByVal sender As Object, ByVal e As System.Windows.Forms.MeasureItemEventArgs)
    Public Event SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs)

#End Region

#Region "Members/Properties/Methods"

#Region "Public Properties"

    ''' <summary>
    ''' Declared WithEvents so that its Changed event runs _items_Changed and a full repaint.
    ''' Assigning a new collection through Items moves the handler to the new object.
    ''' </summary>
    Private WithEvents _items As MCListBoxCollection
    ''' <summary>
    ''' Holds Columns - 1 widths: one for each column except the last, which runs to the row's right
    ''' edge. For example, three columns with widths {80, 60} put dividers at 80 and 140 pixels.
    ''' </summary>
    Private _colWidths() As Integer
    Private _numCols As Integer
    ''' <summary>
    ''' -1 means no selection; each Selected* property checks for it before indexing Items.
    ''' </summary>
    Private _selIndex As Integer
    Private _BorderStyle As BorderStyle
    Private _ItemHeight As Integer
    ''' <summary>
    ''' Set by CheckItem and RecFocus, cleared by LosFocus. AddItem and DrawRange add
    ''' DrawItemState.Focus to the selected row only while this is True.
    ''' </summary>
    Private _hasFocus As Boolean
    ''' <summary>
    ''' Off-screen copy of the visible rows, sized to the area inside the border less the scroll-bar
    ''' width when the bar shows. Draw1Item, ScrollItems, ScrollJump and ThumbScroller patch it so
    ''' later partial updates start from what is on screen. DispItems and AddItem replace it.
    ''' </summary>
    Private drawnItems As Bitmap
    ''' <summary>
    ''' Scale factors for the 21-pixel scroll-bar size, taken against 120 DPI rather than 96.
    ''' </summary>
    Private dpiXRatio As Double
    Private dpiYRatio As Double

    ''' <summary>
    ''' Normalises any array to exactly Columns - 1 entries: a short array is padded with 50-pixel
    ''' widths and a long one is cut. For example, with 4 columns {80} becomes {80, 50, 50}. ReDim
    ''' Preserve builds a new array, so the caller's array keeps its length.
    ''' </summary>
    Public Property ColumnWidths() As Integer()
        Get
            ColumnWidths = _colWidths
        End Get
        Set(ByVal value() As Integer)
            Try
                Dim len, idx As Integer
                If value.Length < Columns - 1 Then
                    len = value.Length
                    ' With one column this is ReDim Preserve value(-1), which leaves an empty
                    ' array.
                    ReDim Preserve value(Columns - 2)
                    For idx = len To value.Length - 1
                        value(idx) = 50
                    Next
                Else
                    ReDim Preserve value(Columns - 2)
                End If
                _colWidths = value
                Invalidate()
            Catch ex As System.Exception
                MsgBox("ColumnWidths")
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Values below 1 become 1. _colWidths is resized to value - 1 entries: existing widths are
    ''' kept, new ones get 50 pixels, and one column leaves it empty.
    ''' </summary>
    Public Property Columns() As Integer
        Get
            Columns = _numCols
        End Get
        Set(ByVal value As Integer)
            Try
                Dim len, idx As Integer
                If value < 1 Then value = 1
                len = _colWidths.Length
                ReDim Preserve _colWidths(value - 2)
                For idx = len To _colWidths.Length - 1
                    If idx <> -1 Then
                        _colWidths(idx) = 50
                    End If
                Next
                _numCols = value
                Invalidate()
            Catch ex As System.Exception
                MsgBox("NumColumns")
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Setting goes through SelChange, so both change events fire, then Invalidate repaints the
    ''' whole control to show the new selection. The value is not range-checked here.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> Public Overrides Property SelectedIndex() As Integer
        Get
            SelectedIndex = _selIndex
        End Get
        Set(ByVal value As Integer)
            SelChange(value)
            Invalidate()
        End Set
    End Property
    ''' <summary>
    ''' Joins the selected item's Text and each of its SubItems with the delimiter. For example,
    ''' Text "A" with SubItems {"B", "C"} and the default delimiter gives "A B C". With no selection
    ''' it returns an empty string.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> Public ReadOnly Property SelectedTextRow(Optional ByVal delimiter As String = " ") As String
        Get
            Dim lItem As String
            Dim idx As Integer
            If _selIndex = -1 Then Return ""
            lItem = Items.Item(SelectedIndex).Text
            If Items.Item(SelectedIndex).SubItems IsNot Nothing Then
                For idx = 0 To Items.Item(SelectedIndex).SubItems.Length - 1
                    lItem &= delimiter & Items.Item(SelectedIndex).SubItems(idx)
                Next
            End If
            SelectedTextRow = lItem
        End Get
    End Property
    <System.ComponentModel.Browsable(False)> Public ReadOnly Property SelectedText() As String
        Get
            If _selIndex = -1 Then Return ""
            SelectedText = Items.Item(SelectedIndex).Text
        End Get
    End Property
    <System.ComponentModel.Browsable(False)> Public ReadOnly Property SelectedValue() As String
        Get
            If _selIndex = -1 Then Return ""
            SelectedValue = Items.Item(SelectedIndex).Value
        End Get
    End Property
    ''' <summary>
    ''' With no selection it returns a newly created MCListBoxItem rather than Nothing, so callers
    ''' need no null check.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> Public ReadOnly Property SelectedItem() As MCListBoxItem
        Get
            If _selIndex = -1 Then Return New MCListBoxItem
            SelectedItem = Items.Item(SelectedIndex)
        End Get
    End Property

    ''' <summary>
    ''' A new font changes the row height, so Height is snapped down to a whole number of rows plus
    ''' the border. For example, Height 100 with a 15-pixel font and a Fixed3D border gives
    ''' floor(100 / 15) * 15 + 4 = 94.
    ''' </summary>
    Public Overrides Property Font() As System.Drawing.Font
        Get
            Font = MyBase.Font
        End Get
        Set(ByVal value As System.Drawing.Font)
            Try
                MyBase.Font = value
                _ItemHeight = Font.Height
                Height = Math.Floor(Height / ItemHeight) * ItemHeight + _BorderWidth * 2
                Invalidate()
            Catch ex As Exception
                MsgBox("Font")
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Kept out of designer serialisation. The getter returns Font.Height, so the row height
    ''' follows the font.
    ''' </summary>
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> Public Property ItemHeight() As Integer
        Get
            Return Font.Height
        End Get
        Set(ByVal value As Integer)
            _ItemHeight = _ItemHeight
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Maps the style to a border width of 0, 1 or 2 pixels first. Only on a real change does it
    ''' store the style and re-snap Height to the nearest whole row count plus twice the new width.
    ''' For example, Height 94 with 15-pixel rows changed to FixedSingle gives round(6.27) = 6, so
    ''' 90 + 2 = 92.
    ''' </summary>
    Public Property BorderStyle() As System.Windows.Forms.BorderStyle
        Get
            Return _BorderStyle
        End Get
        Set(ByVal value As System.Windows.Forms.BorderStyle)
            Try
                Select Case value
                    Case System.Windows.Forms.BorderStyle.FixedSingle : BorderWidth = 1
                    Case System.Windows.Forms.BorderStyle.None : BorderWidth = 0
                    Case System.Windows.Forms.BorderStyle.Fixed3D : BorderWidth = 2
                End Select
                If _BorderStyle <> value Then
                    _BorderStyle = value
                    Invalidate()
                    ' Setting Height raises Layout, where MyLayout snaps the height once more.
                    Height = Math.Round(Height / ItemHeight) * ItemHeight + _BorderWidth * 2
                End If
            Catch ex As Exception
                MsgBox("BorderStyle")
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Serialised by content, so the designer writes out the items themselves.
    ''' </summary>
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content)> _
    Public Property Items() As MCListBoxCollection
        Get
            Items = _items
        End Get
        Set(ByVal value As MCListBoxCollection)
            _items = value
            Me.Invalidate()
        End Set
    End Property

#End Region

#Region "Protected Properties"

    ''' <summary>
    ''' Pixel thickness of the border, matched to _BorderStyle by the BorderStyle setter and again
    ''' by DrawBorder on each paint. Row and scroll-bar offsets start from it.
    ''' </summary>
    Private _BorderWidth As Integer = 2

    <System.ComponentModel.Browsable(False)> Private Property BorderWidth() As Integer
        Get
            Return _BorderWidth
        End Get
        Set(ByVal value As Integer)
            _BorderWidth = value
        End Set
    End Property

#End Region

#Region "Hidden Properites"

    Private Sub SelChange(ByVal val As Integer)
        ' With no previous selection, row 0 is redrawn in its place; a row the list no longer
        ' holds is not drawn. Both events are raised on every call, even when the index does
        ' not change.
        Dim prevItem As Integer = 0
        If _selIndex <> -1 Then prevItem = _selIndex
        ' Draw1Item builds bitmaps from the control size, so it is skipped while there is no width
        ' inside the border or no height.
        If Width > _BorderWidth * 2 And Height > 0 And prevItem < Items.Count Then Draw1Item(prevItem, False)
        _selIndex = val
        Items.StartAt = _selIndex
        If Width > _BorderWidth * 2 And Height > 0 And prevItem < Items.Count Then Draw1Item(prevItem, False)
        Dim ls As New EventArgs
        RaiseEvent SelectedIndexChanged(Me, ls)
        RaiseEvent SelectedValueChanged(Me, ls)
    End Sub
    ''' <summary>
    ''' Clears the selection through SelChange, so both change events are raised; no repaint is
    ''' requested here.
    ''' </summary>
    Public Function ClearSelected()
        SelChange(-1)
    End Function

#End Region

#Region "Protected"

    ''' <summary>
    ''' Stops the last scroll thread started by MsDown before the control is released, since that
    ''' thread calls Invoke on this control in a loop.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If Not tdScroll Is Nothing Then
            tdScroll.Abort()
        End If
        MyBase.Dispose(disposing)
    End Sub
    ''' <summary>
    ''' ListControl requires this override; the empty body leaves the base list alone, and items
    ''' come from Items instead.
    ''' </summary>
    Protected Overrides Sub SetItemsCore(ByVal items As System.Collections.IList)
        Try
        Catch ex As Exception
            MsgBox("SetItemsCore")
        End Try
    End Sub
    Protected Overrides Sub RefreshItem(ByVal index As Integer)
        Try
        Catch ex As Exception
            MsgBox("RefreshItem")
        End Try
    End Sub

#End Region

#Region "Private"

    ''' <summary>
    ''' Every field is set before the drawing code can run, because changing Height at the end
    ''' raises Layout. UserPaint hands all drawing to OnPaint, and ResizeRedraw repaints the whole
    ''' control on a resize.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        _items = New MCListBoxCollection
        _colWidths = {50}
        _numCols = 1
        _selIndex = -1
        _BorderStyle = BorderStyle.Fixed3D
        _ItemHeight = 16
        _BorderWidth = 2
        _selVisible = -1
        _UP_State = ButtonState.Normal
        _Down_State = ButtonState.Normal
        _Thumb_State = ButtonState.Normal
        _BackA_State = ButtonState.Normal
        _BackB_State = ButtonState.Normal
        _SMax = 100
        _SValue = 0
        _SMin = 1
        minDispItem = 0
        DownPress = False
        UpPress = False
        ThumbPress = False
        BackAPress = False
        BackBPress = False
        JumpScroll = False
        ThumbVisible = False
        curItemTop = 0
        toTop = 0
        Try
            MyBase.SetStyle(ControlStyles.UserPaint, True)
            ' A temporary ListBox supplies the default list background color.
            Dim li = New ListBox
            BackColor = li.BackColor
            ResizeRedraw = True
            ' At the common 96 DPI both ratios are 0.8, so the 21-pixel scroll-bar size becomes
            ' 16.8, stored as 17 in Integer fields.
            dpiXRatio = Me.CreateGraphics.DpiX / 120.0F
            dpiYRatio = Me.CreateGraphics.DpiY / 120.0F
            _ItemHeight = Font.Height
            sProps = New ScrollProp
            _BorderStyle = BorderStyle.Fixed3D
            _BorderWidth = 2
            _scrollVisible = False
            ' Snaps the starting height to whole rows plus the 2-pixel Fixed3D border. For
            ' example, a height of 150 with 13-pixel rows gives round(11.54) = 12, so 12 * 13 + 4
            ' = 160.
            Height = Math.Round(Height / ItemHeight) * ItemHeight + _BorderWidth * 2
        Catch ex As Exception
            MsgBox("New")
        End Try
    End Sub
    ''' <summary>
    ''' Any change the collection reports triggers a full repaint, which also rechecks whether the
    ''' scroll bar is needed.
    ''' </summary>
    Private Sub _items_Changed() Handles _items.Changed
        Try
            Invalidate()
        Catch ex As System.Exception
            MsgBox("_items_changed()")
        End Try
    End Sub
    ''' <summary>
    ''' Sizes the thumb by the visible share of the list: visible rows divided by item count, times
    ''' the track length between the arrows. For example, 10 rows, 40 items and a 200-pixel track
    ''' give 50 pixels. It also sets _SMax to the largest first row, 30 here. It reads the arrow
    ''' rectangles, so the arrows must be drawn first.
    ''' </summary>
    Private Function GetThumbHeight() As Integer
        Try
            Dim lItems As Integer = Math.Round(Height / ItemHeight)
            Dim lBottom As Integer
            Dim lTop As Integer
            _SMax = _items.Count - lItems
            lBottom = sProps.DArrow.Y1
            lTop = sProps.UArrow.Y2
            Return (lItems / _items.Count) * (lBottom - lTop)
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.TargetSite.Name)
        End Try
    End Function

#End Region

#Region "Paint()"

    ''' <summary>
    ''' Loads a bitmap from the running assembly's manifest resources, with "Control." put before
    ''' the name. A new Bitmap is made on each call, including each scroll-bar redraw.
    ''' </summary>
    Private Function GetEmbeddedImage(ByVal strName As String) As Bitmap
        Dim asm As System.Reflection.Assembly
        Dim strm As System.IO.Stream

        strName = "Control." & strName
        asm = System.Reflection.Assembly.GetExecutingAssembly
        strm = asm.GetManifestResourceStream(strName)
        GetEmbeddedImage = New Bitmap(strm)
    End Function
    ''' <summary>
    ''' Height includes the border, and the Integer result rounds the quotient, so this gives the
    ''' nearest whole number of rows. For example, Height 164 with 16-pixel rows gives round(10.25)
    ''' = 10.
    ''' </summary>
    Private Function NumDispItems() As Integer
        Return Me.Height / ItemHeight
    End Function
    ''' <summary>
    ''' Index of the last row that fits on screen, capped at the last item. For example, minDispItem
    ''' 35, 10 rows and 40 items give 44, capped to 39. An empty list gives -1.
    ''' </summary>
    Private Function MaxDispItem() As Integer
        Dim val As Integer
        val = minDispItem + (NumDispItems() - 1)
        If (val > Items.Count - 1) Then val = Items.Count - 1
        Return val
    End Function
    ''' <summary>
    ''' On a bounds change, re-snaps Height to whole rows plus the border. Setting Height raises
    ''' Layout again; with 16-pixel rows and a 2-pixel border, 164 stays 164 on that second pass.
    ''' </summary>
    Private Sub MyLayout(ByVal sender As Object, ByVal e As LayoutEventArgs) Handles Me.Layout
        Try
            Select Case e.AffectedProperty
                Case "Bounds"
                    Height = Math.Round(Height / ItemHeight) * ItemHeight + _BorderWidth * 2
            End Select
        Catch ex As Exception
            MsgBox("MyLayout")
        End Try
    End Sub

    ''' <summary>
    ''' Full redraw of the visible rows. Each row from minDispItem to MaxDispItem is measured and
    ''' drawn into a fresh bitmap sized to the area inside the border, stacked by its measured
    ''' height. The bitmap is kept as drawnItems and copied to the screen at the border offset. With
    ''' no items it fills the background and, in the designer only, writes the control's Name.
    ''' </summary>
    Private Sub DispItems(ByVal g As Graphics)
        Dim bmp As Bitmap
        Dim lHeight, lWidth, lLeft, lTop As Integer
        Dim gr As Graphics
        Dim rect As Rectangle
        Dim idx As Integer
        Dim state As DrawItemState
        Dim dArgs As DrawItemEventArgs
        Dim mArgs As MeasureItemEventArgs
        Try
            lHeight = Height - (_BorderWidth * 2)
            lWidth = Width - (_BorderWidth * 2)
            ' The scroll-bar column is left out of the rows area, so rows never paint under the
            ' bar.
            If _scrollVisible Then lWidth -= 21 * dpiXRatio
            bmp = New Bitmap(lWidth, lHeight)
            lLeft = 0
            lTop = 0
            If Items.Count = 0 Then
                gr = Graphics.FromImage(bmp)
                gr.FillRectangle(New SolidBrush(BackColor), New RectangleF(0, 0, bmp.Width, bmp.Height))
                If DesignMode Then
                    gr.DrawString(Name, Font, New SolidBrush(ForeColor), lLeft, lTop)
                End If
            Else
                For idx = minDispItem To MaxDispItem()
                    mArgs = New MeasureItemEventArgs(Graphics.FromImage(bmp), idx)
                    MeasItem(mArgs)
                    rect = New Rectangle(lLeft, lTop, bmp.Width, mArgs.ItemHeight)
                    state = DrawItemState.None
                    ' Only the Selected state is set, so a full repaint draws no focus rectangle.
                    If idx = _selIndex Then state = DrawItemState.Selected
                    dArgs = New DrawItemEventArgs(Graphics.FromImage(bmp), Font, rect, idx, state, ForeColor, BackColor)
                    DrawsItem(dArgs)
                    ' Each row gets its own Graphics objects from the bitmap, and both are
                    ' disposed once the row is drawn.
                    mArgs.Graphics.Dispose()
                    dArgs.Graphics.Dispose()
                    lTop += mArgs.ItemHeight
                Next
            End If
            ' The previous buffer is disposed before it is replaced.
            If drawnItems IsNot Nothing Then drawnItems.Dispose()
            drawnItems = bmp
            If _scrollVisible Then
                ' The source rectangle leaves out the scroll-bar width, so the copy stops at the
                ' bar's left edge.
                g.DrawImage(bmp, _BorderWidth, _BorderWidth, New Rectangle(0, 0, Width - _BorderWidth * 2 - 21 * dpiXRatio, Height - _BorderWidth * 2), GraphicsUnit.Pixel)
                Exit Sub
            End If
            g.DrawImage(bmp, _BorderWidth, _BorderWidth, New Rectangle(0, 0, Width - _BorderWidth * 2, Height - _BorderWidth * 2), GraphicsUnit.Pixel)
        Catch ex As Exception
            MsgBox("DispItems")
        End Try
    End Sub
    ''' <summary>
    ''' In OwnerDrawVariable mode the MeasureItem handler sets each row's height; otherwise each row
    ''' uses ItemHeight. Hit testing in CheckItem and the row count in NumDispItems divide by
    ''' ItemHeight whatever the measured heights.
    ''' </summary>
    Private Sub MeasItem(ByVal e As MeasureItemEventArgs)
        If DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable Then
            RaiseEvent MeasureItem(Me, e)
        Else
            e.ItemHeight = ItemHeight
        End If
    End Sub
    ''' <summary>
    ''' In any mode other than Normal the DrawItem handler does all the drawing. In Normal mode it
    ''' paints the background, then the Text in the first column and each SubItem in the next
    ''' column, with vertical divider lines between them, and last a focus rectangle.
    ''' </summary>
    Private Sub DrawsItem(ByVal e As DrawItemEventArgs)
        Dim colLeft As Integer
        Dim gr As Graphics
        Dim linePen As Pen
        Dim lText As String
        Dim lSubItems() As String
        If DrawMode <> System.Windows.Forms.DrawMode.Normal Then
            RaiseEvent DrawItem(Me, e)
        Else
            Dim txtBrush As SolidBrush
            Dim rectF As RectangleF
            Dim sFormat As StringFormat
            Dim idx As Integer
            Try
                gr = e.Graphics
                ' Index -1, which RecFocus and LosFocus use for a list with no matching row, draws
                ' an empty row with no sub-items.
                If e.Index >= 0 Then
                    lText = Items.Item(e.Index).Text
                    lSubItems = Items.Item(e.Index).SubItems
                Else
                    lText = ""
                End If
                ' The selected row gets white text and darker divider lines; other rows use the
                ' foreground color and light grey dividers.
                If e.State = DrawItemState.Selected Then
                    txtBrush = New SolidBrush(Color.White)
                    linePen = New Pen(Color.FromArgb(110, 120, 150))
                Else
                    txtBrush = New SolidBrush(e.ForeColor)
                    linePen = New Pen(Color.FromArgb(192, 192, 192))
                End If
                ' DrawBackground fills with the system highlight color when the state includes
                ' Selected, otherwise with the BackColor passed in.
                e.DrawBackground()
                If Columns > 1 Then
                    sFormat = New StringFormat
                    sFormat.Trimming = StringTrimming.Character
                    ' The first column is clipped to ColumnWidths(0), and the trimming setting
                    ' cuts overflowing text at a character boundary.
                    rectF = New RectangleF(e.Bounds.X, e.Bounds.Y, ColumnWidths(0), e.Bounds.Height)
                    gr.DrawString(lText, e.Font, txtBrush, rectF, sFormat)
                    ' colLeft adds up the widths, so divider idx sits at the sum of the first idx
                    ' + 1 widths. Sub-item idx goes in the column to its right, limited by the
                    ' next width if there is one, and otherwise running to the row's end. For
                    ' example, with widths {80, 60}, sub-item 0 spans 81 to 141 and sub-item 1
                    ' starts at 141.
                    For idx = 0 To Columns - 2
                        colLeft += ColumnWidths(idx)
                        ' A row with fewer sub-items than columns leaves the extra cells empty but
                        ' still gets their divider lines.
                        If lSubItems IsNot Nothing AndAlso lSubItems.Length - 1 >= idx Then
                            If ColumnWidths.Length - 1 >= idx + 1 Then
                                rectF = New RectangleF(colLeft + 1, e.Bounds.Y, ColumnWidths(idx + 1), e.Bounds.Height)
                                gr.DrawString(lSubItems(idx), e.Font, txtBrush, rectF, sFormat)
                            Else
                                gr.DrawString(lSubItems(idx), e.Font, txtBrush, colLeft + 1, e.Bounds.Y)
                            End If
                        End If
                        gr.DrawLine(linePen, colLeft, e.Bounds.Y, colLeft, e.Bounds.Y + e.Bounds.Height)
                    Next
                Else
                    gr.DrawString(lText, e.Font, txtBrush, e.Bounds.X, e.Bounds.Y)
                End If
                ' Draws a rectangle only when the state includes Focus.
                e.DrawFocusRectangle()
            Catch ex As Exception
                MsgBox("DrawsItem")
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Also sets _BorderWidth from the style on each paint, so the drawing that follows in OnPaint
    ''' uses a width that matches the style. Fixed3D draws two dark lines on the top and left and
    ''' two light lines on the bottom and right, for a sunken look.
    ''' </summary>
    Private Sub DrawBorder(ByVal g As Graphics)
        Try
            Select Case _BorderStyle
                Case System.Windows.Forms.BorderStyle.None
                    _BorderWidth = 0
                Case System.Windows.Forms.BorderStyle.FixedSingle
                    _BorderWidth = 1
                    g.DrawLine(Pens.Black, 0, 0, Width, 0)
                    g.DrawLine(Pens.Black, 0, 0, 0, Height)
                    g.DrawLine(Pens.Black, 0, Height - 1, Width, Height - 1)
                    g.DrawLine(Pens.Black, Width - 1, 0, Width - 1, Height)
                Case System.Windows.Forms.BorderStyle.Fixed3D
                    _BorderWidth = 2
                    Dim darkPen As New Pen(Color.FromArgb(172, 168, 153))
                    Dim darkerPen As New Pen(Color.FromArgb(113, 111, 100))
                    Dim whitePen As New Pen(Color.White)
                    Dim lightPen As New Pen(Color.FromArgb(241, 239, 226))
                    g.DrawLine(darkPen, 0, 0, Width - 2, 0)
                    g.DrawLine(darkPen, 0, 0, 0, Height - 2)
                    g.DrawLine(darkerPen, 1, 1, Width - 3, 1)
                    g.DrawLine(darkerPen, 1, 1, 1, Height - 3)
                    g.DrawLine(whitePen, Width - 1, 0, Width - 1, Height)
                    g.DrawLine(whitePen, 0, Height - 1, Width, Height - 1)
                    g.DrawLine(lightPen, Width - 2, 1, Width - 2, Height - 2)
                    g.DrawLine(lightPen, 1, Height - 2, Width - 3, Height - 2)
            End Select
        Catch ex As Exception
            MsgBox("DrawBorder")
        End Try
    End Sub
    ''' <summary>
    ''' Order matters. The border comes first because it sets _BorderWidth. The scroll bar comes
    ''' next so its rectangles in sProps are current. DispItems draws the rows last. _scrollVisible
    ''' is recomputed on each paint: 10 rows and 10 items show no bar, while 11 items do.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        Try
            DrawBorder(e.Graphics)
            _scrollVisible = False
            If Math.Round(Height / ItemHeight) < _items.Count Then
                _scrollVisible = True
                DrawScrollBar(e.Graphics)
            End If
            DispItems(e.Graphics)
        Catch ex As Exception
            MsgBox("OnPaint")
        End Try
    End Sub

#End Region

#Region "Item Focus()"

#Region "Declarations"

    Private _curBounds As Rectangle
    Private _mustExit As Boolean
    Private _selVisible As Integer = -1

#End Region

    ''' <summary>
    ''' Handles a click in the rows area. It takes focus, turns the click's Y into an item index,
    ''' selects that item and redraws its row with focus. A click outside the rows rectangle only
    ''' takes focus.
    ''' </summary>
    Private Sub CheckItem(ByVal loc As Point)
        Dim lTop As Integer = _BorderWidth
        Dim lLeft As Integer = _BorderWidth
        Dim lHeight As Integer = Height - (_BorderWidth * 2)
        Dim lWidth As Integer = Width - (_BorderWidth * 2)
        ' Uses the track width recorded by the last scroll-bar paint.
        If _scrollVisible Then lWidth -= sProps.BackA.Width
        Focus()
        _hasFocus = True
        If loc.X >= lLeft And loc.X <= lLeft + lWidth And loc.Y >= lTop And loc.Y <= lTop + lHeight Then
            Dim rIdx As Integer
            ' Converts a client Y to an item index below the border. For example, y = 20 with
            ' a Fixed3D border, an item height of 16 and minDispItem 0 gives floor(18 / 16) = 1.
            rIdx = Math.Floor((loc.Y - _BorderWidth) / ItemHeight) + minDispItem
            ' A click below the last item, as in a short list, selects nothing.
            If rIdx <= _items.Count - 1 Then
                SelChange(rIdx)
                Draw1Item(rIdx, True)
            End If
        End If
    End Sub

    Private Sub ClearFocus(ByVal g As Graphics, Optional ByVal vIndex As Integer = 0, Optional ByVal useBack As Boolean = False)
        Try
            If vIndex < 0 Then vIndex = 0
            vIndex -= minDispItem
            If vIndex > Math.Round(Height / ItemHeight) Then vIndex = Math.Round(Height / ItemHeight)
            Dim rHeight, rLeft As Integer
            Dim rectPen, linePen As Pen
            If _selIndex = -1 Then
                rectPen = New Pen(BackColor)
                linePen = New Pen(Color.FromArgb(192, 192, 192))
            ElseIf minDispItem > _selIndex Or Math.Round(Height / ItemHeight) + minDispItem < _selIndex Then
                rectPen = New Pen(BackColor)
                linePen = New Pen(Color.FromArgb(192, 192, 192))
            Else
                rectPen = New Pen(Color.FromArgb(46, 106, 197))
                linePen = New Pen(Color.FromArgb(110, 120, 150))
            End If
            rectPen.DashStyle = DashStyle.Solid
            rLeft = _BorderWidth
            Dim rTop As Integer = _BorderWidth
            If vIndex > 0 Then rTop = _BorderWidth + vIndex * ItemHeight
            Dim rWidth As Integer
            If _scrollVisible Then
                rWidth = Width - _BorderWidth * 2 - 1 - 21 * dpiXRatio
            Else
                rWidth = Width - _BorderWidth * 2 - 1
            End If
            rHeight = ItemHeight - 1
            g.DrawRectangle(rectPen, rLeft, rTop, rWidth, rHeight)
            If Columns > 1 Then DrawColLines(g, rTop, linePen)
        Catch ex As Exception
            MsgBox("ClearFocus")
        End Try
    End Sub
    Private Sub DrawFocus(ByVal g As Graphics, Optional ByVal vIndex As Integer = 0)
        Try
            Dim linesFirst As Boolean = False
            If Not _hasFocus Then Exit Sub
            If vIndex < 0 Then vIndex = 0
            vIndex -= minDispItem
            If vIndex > Math.Round(Height / ItemHeight) Then vIndex = Math.Round(Height / ItemHeight)
            Dim rHeight, rLeft As Integer
            Dim rectPen, linePen As Pen
            If _selIndex = -1 Then
                rectPen = New Pen(Color.Black)
                linePen = New Pen(Color.FromArgb(192, 192, 192))
                linesFirst = True
            ElseIf minDispItem > _selIndex Then
                rectPen = New Pen(BackColor)
                linePen = New Pen(Color.FromArgb(192, 192, 192))
                linesFirst = False
            Else
                rectPen = New Pen(Color.FromArgb(206, 149, 58))
                linePen = New Pen(Color.FromArgb(110, 120, 150))
                linesFirst = True
            End If
            rectPen.DashStyle = DashStyle.Dot
            rLeft = _BorderWidth
            Dim rTop As Integer = _BorderWidth
            If vIndex > 0 Then rTop = _BorderWidth + vIndex * ItemHeight
            Dim rWidth As Integer
            If _scrollVisible Then
                rWidth = Width - _BorderWidth * 2 - 1 - 21 * dpiXRatio
            Else
                rWidth = Width - _BorderWidth * 2 - 1
            End If
            rHeight = ItemHeight - 1
            If linesFirst And Columns > 1 Then DrawColLines(g, rTop, linePen)
            g.DrawRectangle(rectPen, rLeft, rTop, rWidth, rHeight)
            If Not linesFirst And Columns > 1 Then DrawColLines(g, rTop, linePen)
        Catch ex As Exception
            MsgBox("DrawFocus")
        End Try
    End Sub
    Private Sub DrawColLines(ByVal g As Graphics, ByVal top As Integer, ByVal pn As Pen)
        Dim colLeft As Integer = _BorderWidth
        If Columns > 1 Then
            Dim idx As Integer
            For idx = 0 To Columns - 2
                colLeft += ColumnWidths(idx)
                g.DrawLine(pn, colLeft, top, colLeft, top + ItemHeight - 1)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Redraws one row in place. The row is measured, then drawn into a one-row bitmap with
    ''' Selected when it is the selected index and with Focus when asked. If the row is on screen
    ''' and a buffer exists, the bitmap is copied to the screen and into drawnItems at the same
    ''' offset, so the buffer matches the screen.
    ''' </summary>
    Private Sub Draw1Item(ByVal index As Integer, ByVal FocusState As Boolean)
        ' This first bitmap only supplies a Graphics for measuring; it is replaced once the row
        ' height is known.
        Dim bmp As New Bitmap(Width, Height)
        Dim lHeight As Integer
        Dim rect As Rectangle
        Dim lWidth, lLeft As Integer
        Dim state As DrawItemState
        Dim lTop As Integer
        Dim dArgs As DrawItemEventArgs
        Dim mArgs As New MeasureItemEventArgs(Graphics.FromImage(bmp), index)
        MeasItem(mArgs)
        lHeight = mArgs.ItemHeight
        lWidth = Width - (_BorderWidth * 2)
        If _scrollVisible Then lWidth -= 21 * dpiXRatio
        bmp = New Bitmap(lWidth, lHeight)
        lLeft = 0
        lTop = 0
        rect = New Rectangle(lLeft, lTop, bmp.Width, mArgs.ItemHeight)
        state = DrawItemState.None
        If _selIndex = index Then state += DrawItemState.Selected
        If FocusState Then state += DrawItemState.Focus
        dArgs = New DrawItemEventArgs(Graphics.FromImage(bmp), Font, rect, index, state, ForeColor, BackColor)
        DrawsItem(dArgs)
        ' A row scrolled out of view is drawn into the temporary bitmap but copied nowhere.
        If index >= minDispItem And index <= MaxDispItem() And drawnItems IsNot Nothing Then
            ' Offset from the first visible row, using this row's height for each row above it.
            ' For example, index 12 with minDispItem 10 and 16-pixel rows gives 32.
            lTop = index * mArgs.ItemHeight - minDispItem * mArgs.ItemHeight
            Dim gBuffer As Graphics
            Dim gScreen As Graphics = CreateGraphics()
            gBuffer = Graphics.FromImage(drawnItems)
            gScreen.DrawImage(bmp, _BorderWidth, lTop + _BorderWidth, bmp.Width, mArgs.ItemHeight)
            gBuffer.DrawImage(bmp, 0, lTop, bmp.Width, mArgs.ItemHeight)
        End If
    End Sub
    ''' <summary>
    ''' Shifts the buffered rows by one row without redrawing them all. For direction -1 it draws
    ''' the new top row and copies the old buffer below it, so the bottom row drops off. For
    ''' direction 1 it copies the old buffer up by one row and draws the new row at the bottom. The
    ''' result becomes drawnItems and is copied to the screen.
    ''' </summary>
    Private Sub AddItem(ByVal index As Integer, ByVal direction As Integer)
        Dim bmp As Bitmap
        Dim lHeight As Integer = Height - (_BorderWidth * 2)
        Dim lWidth As Integer = Width - (_BorderWidth * 2)
        If _scrollVisible Then lWidth -= 21 * dpiXRatio
        bmp = New Bitmap(lWidth, lHeight)
        Dim lLeft As Integer
        Dim gScreen As Graphics
        Dim lTop As Integer
        Dim mArgs As New MeasureItemEventArgs(Graphics.FromImage(bmp), index)
        MeasItem(mArgs)
        lLeft = 0
        lTop = 0
        Dim rect As Rectangle
        Dim gBuffer As Graphics
        Dim state As DrawItemState
        Dim dArgs As DrawItemEventArgs
        If direction = -1 Then
            rect = New Rectangle(lLeft, lTop, bmp.Width, mArgs.ItemHeight)
            state = DrawItemState.None
            If _selIndex = index Then
                state += DrawItemState.Selected
                If _hasFocus Then state += DrawItemState.Focus
            End If
            dArgs = New DrawItemEventArgs(Graphics.FromImage(bmp), Font, rect, index, state, ForeColor, BackColor)
            DrawsItem(dArgs)
            lTop += mArgs.ItemHeight
            gBuffer = Graphics.FromImage(bmp)
            ' Copies the old buffer from its top to one item height down, limited to the area
            ' height less that offset, so the last old row falls off.
            gBuffer.DrawImage(drawnItems, lLeft, lTop, New Rectangle(lLeft, 0, lWidth, lHeight - lTop), GraphicsUnit.Pixel)
        End If
        If direction = 1 Then
            gBuffer = Graphics.FromImage(bmp)
            ' The source starts one row down in the old buffer, so the old top row is dropped.
            gBuffer.DrawImage(drawnItems, lLeft, lTop, New Rectangle(lLeft, mArgs.ItemHeight, lWidth, lHeight - mArgs.ItemHeight), GraphicsUnit.Pixel)
            ' The new row goes at the area height less its own height; for example, a 160-pixel
            ' area with 16-pixel rows puts it at 144.
            lTop += lHeight - mArgs.ItemHeight
            rect = New Rectangle(lLeft, lTop, bmp.Width, mArgs.ItemHeight)
            state = DrawItemState.None
            If _selIndex = index Then
                state += DrawItemState.Selected
                If _hasFocus Then state += DrawItemState.Focus
            End If
            dArgs = New DrawItemEventArgs(Graphics.FromImage(bmp), Font, rect, index, state, ForeColor, BackColor)
            DrawsItem(dArgs)
        End If
        gScreen = CreateGraphics()
        drawnItems = bmp
        gScreen.DrawImage(bmp, _BorderWidth, _BorderWidth)
    End Sub
    ''' <summary>
    ''' Draws rows min through max, inclusive, into a new bitmap as wide as the rows area and
    ''' ItemHeight times the row count tall. The scroll animations use it because they need rows
    ''' outside the visible window. For example, rows 9 through 20 at 16 pixels give a bitmap 192
    ''' pixels tall. Unlike DispItems, it marks the selected row with Focus while the control has
    ''' focus, and on an empty list it writes Name at run time too.
    ''' </summary>
    Private Function DrawRange(ByVal min As Integer, ByVal max As Integer) As Bitmap
        Dim bmp As Bitmap
        Dim lHeight As Integer = (max - min + 1) * ItemHeight
        Dim lWidth As Integer = Width - (_BorderWidth * 2)
        If _scrollVisible Then lWidth -= 21 * dpiXRatio
        bmp = New Bitmap(lWidth, lHeight)
        Dim lLeft As Integer = 0
        Dim lTop As Integer = 0
        Dim gr As Graphics
        Dim rect As Rectangle
        Dim idx As Integer
        Dim state As DrawItemState
        Dim dArgs As DrawItemEventArgs
        Dim mArgs As MeasureItemEventArgs
        If Items.Count = 0 Then
            gr = Graphics.FromImage(bmp)
            gr.FillRectangle(New SolidBrush(BackColor), New RectangleF(0, 0, bmp.Width, bmp.Height))
            gr.DrawString(Name, Font, New SolidBrush(ForeColor), lLeft, lTop)
        Else
            For idx = min To max
                mArgs = New MeasureItemEventArgs(Graphics.FromImage(bmp), idx)
                MeasItem(mArgs)
                rect = New Rectangle(lLeft, lTop, bmp.Width, mArgs.ItemHeight)
                state = DrawItemState.None
                If idx = _selIndex Then
                    state = DrawItemState.Selected
                    If _hasFocus Then state += DrawItemState.Focus
                End If
                dArgs = New DrawItemEventArgs(Graphics.FromImage(bmp), Font, rect, idx, state, ForeColor, BackColor)
                DrawsItem(dArgs)
                lTop += mArgs.ItemHeight
            Next
        End If
        Return bmp
    End Function

#End Region

#Region "Scroll Bar"

#Region "Declarations"

    Private _UP_State As ButtonState
    Private _Down_State As ButtonState
    Private _Thumb_State As ButtonState
    Private _BackA_State As ButtonState
    Private _BackB_State As ButtonState
    ''' <summary>
    ''' Largest first visible row: item count less visible rows. GetThumbHeight and both DrawThumb
    ''' overloads recompute it.
    ''' </summary>
    Private _SMax As Integer
    ''' <summary>
    ''' Scroll position as a first-row index, kept equal to minDispItem by the scroll handlers;
    ''' DrawThumb places the thumb from it.
    ''' </summary>
    Public _SValue As Integer
    Private _SMin As Integer
    ''' <summary>
    ''' The last background thread started by MsDown for repeated scrolling. Each press replaces the
    ''' reference, and Dispose stops the current one.
    ''' </summary>
    Private tdScroll As System.Threading.Thread
    Private sProps As ScrollProp
    Private _scrollVisible As Boolean
    ''' <summary>
    ''' Index of the topmost visible row; row drawing and hit testing are offset from it.
    ''' </summary>
    Private minDispItem As Integer
    ''' <summary>
    ''' Press flags set by MsDown and all cleared by MsUp. Scroller loops while an arrow flag is set
    ''' and ScrollingJump while a track flag is set; ThumbPress turns mouse moves into drags.
    ''' </summary>
    Private DownPress As Boolean
    Private UpPress As Boolean
    Private ThumbPress As Boolean
    Private BackAPress As Boolean
    Private BackBPress As Boolean
    ''' <summary>
    ''' False for the first step of an arrow press, which ScrollItems animates. ScrollItems then
    ''' sets it so later steps of the same press use AddItem's instant one-row shift. Scroller and
    ''' MsUp clear it.
    ''' </summary>
    Private JumpScroll As Boolean
    ''' <summary>
    ''' True only when the last DrawThumb found room for the thumb; the track and thumb branches of
    ''' MsDown require it.
    ''' </summary>
    Private ThumbVisible As Boolean
    ''' <summary>
    ''' Source offset into the animation bitmap and its target, in pixels. The animations move
    ''' curItemTop one pixel at a time until it equals toTop.
    ''' </summary>
    Private curItemTop As Integer
    Private toTop As Integer
    ''' <summary>
    ''' Grab offset inside the thumb, set on mouse down from ThumbPos and read by ThumbScroller.
    ''' </summary>
    Private MeterY As Integer
    Private ThumbSpeed As Integer

#End Region

    ''' <summary>
    ''' The arrows must be drawn before the thumb, because DrawThumb and the track fills read the
    ''' arrow rectangles they record.
    ''' </summary>
    Private Sub DrawScrollBar(ByVal g As Graphics)
        DrawUpArrow(g)
        DrawDownArrow(g)
        DrawThumb(g)
    End Sub
    ''' <summary>
    ''' Picks the image for the current state and places it at the top right inside the border, one
    ''' pixel down, 21 pixels on each side scaled by DPI. It records the rectangle for hit testing.
    ''' The height is capped at half of Height less 4 so the arrows do not overlap on a short
    ''' control; for example, a 30-pixel control caps it at 13.
    ''' </summary>
    Private Sub DrawUpArrow(ByVal g As Graphics)
        Dim img As Bitmap
        Select Case _UP_State
            Case ButtonState.Normal : img = GetEmbeddedImage("up_n.png")
            Case ButtonState.Hover : img = GetEmbeddedImage("up_h.png")
            Case ButtonState.Pressed : img = GetEmbeddedImage("up_p.png")
        End Select
        Dim aHeight, aLeft As Integer
        Dim aTop As Integer = _BorderWidth + 1
        Dim aWidth As Integer = 21 * dpiXRatio
        aLeft = Width - aWidth - _BorderWidth
        aHeight = 21 * dpiYRatio
        If aHeight > (Height - 4) / 2 Then aHeight = (Height - 4) / 2
        sProps.UArrow = New TrueLoc(aLeft, aTop, aWidth, aHeight)
        ' Turns smoothing off on the Graphics passed in; it stays off for any drawing done with it
        ' afterwards.
        g.SmoothingMode = SmoothingMode.None
        g.DrawImage(img, aLeft, aTop, aWidth, aHeight)
    End Sub
    ''' <summary>
    ''' Sits flush with the bottom border, capped at half the inner height less one pixel. For
    ''' example, Height 30 with a 2-pixel border: 17 exceeds 13, so the arrow is 12 pixels tall and
    ''' its top is 30 - 12 - 2 = 16.
    ''' </summary>
    Private Sub DrawDownArrow(ByVal g As Graphics)
        Dim img As Bitmap
        Select Case _Down_State
            Case ButtonState.Normal : img = GetEmbeddedImage("down_n.png")
            Case ButtonState.Hover : img = GetEmbeddedImage("down_h.png")
            Case ButtonState.Pressed : img = GetEmbeddedImage("down_p.png")
        End Select
        Dim aHeight As Integer = 21 * dpiYRatio
        If aHeight > (Height - _BorderWidth * 2) / 2 Then aHeight = (Height - _BorderWidth * 2) / 2 - 1
        Dim aLeft As Integer
        Dim aTop As Integer = Height - aHeight - _BorderWidth
        Dim aWidth As Integer = 21 * dpiXRatio
        aLeft = Width - aWidth - _BorderWidth
        sProps.DArrow = New TrueLoc(aLeft, aTop, aWidth, aHeight)
        g.DrawImage(img, aLeft, aTop, aWidth, aHeight)
    End Sub
    ''' <summary>
    ''' Lays out and paints the thumb from _SValue, then fills the track above and below it. The
    ''' thumb's top moves across the free track length in proportion to _SValue / _SMax. For
    ''' example, a 200-pixel track, a 50-pixel thumb, _SValue 15 and _SMax 30 put the top 75 pixels
    ''' below the up arrow. When the track is shorter than the thumb, it records a zero-height thumb
    ''' at the top and the whole track becomes BackB.
    ''' </summary>
    Private Sub DrawThumb(ByVal g As Graphics, Optional ByVal value As Integer = 0)
        ThumbVisible = False
        Dim imgBot, imgFill As Bitmap
        Dim lBottom As Integer
        Dim imgTop As Bitmap
        Dim tHeight, fHeight, tLeft, tTop As Integer
        Dim tWidth As Integer = 21 * dpiXRatio
        tTop = sProps.UArrow.Y2
        tLeft = Width - tWidth - _BorderWidth
        lBottom = sProps.DArrow.Y1
        tHeight = GetThumbHeight()
        If tHeight < 8 Then tHeight = 8
        If lBottom - tTop < tHeight Then
            sProps.Thumb = New TrueLoc(tLeft, sProps.UArrow.Y2, tWidth, 0)
            DrawScrollBackB(g)
            Exit Sub
        End If
        ThumbVisible = True
        If tTop + tHeight > lBottom Then tHeight = 8
        _SMax = _items.Count - Math.Round(Height / ItemHeight)
        ' _SValue is held at _SMax so the thumb cannot pass the down arrow.
        If _SValue > _SMax Then _SValue = _SMax
        tTop = tTop + (lBottom - tTop - tHeight) * (_SValue / _SMax)
        ' The thumb is a 3-pixel top cap, a stretched filler and a 3-pixel bottom cap. The filler
        ' is the height less both caps, but at least 2.
        fHeight = tHeight - 6
        If fHeight < 2 Then fHeight = 2
        imgTop = GetEmbeddedImage("ThumbTop.png")
        imgBot = GetEmbeddedImage("ThumbBot.png")
        Select Case _Thumb_State
            Case ButtonState.Normal : imgFill = GetEmbeddedImage("ThumbFiller.png")
            Case ButtonState.Hover : imgFill = GetEmbeddedImage("thumb_h.png")
            Case ButtonState.Pressed
                imgTop = GetEmbeddedImage("thumb_top_p.png")
                imgFill = GetEmbeddedImage("thumb_p.png")
        End Select
        g.DrawImage(imgTop, tLeft, tTop, tWidth, 3)
        Dim idx As Integer
        Dim imgGrip As Bitmap
        Dim gTop, gLeft As Integer
        ' The filler is drawn in one-pixel strips; the loop bound is inclusive, so there are
        ' fHeight + 1 of them.
        For idx = 0 To fHeight
            g.DrawImage(imgFill, tLeft, tTop + 3 + idx, tWidth, 1)
        Next
        g.DrawImage(imgBot, tLeft, tTop + fHeight + 3, tWidth, 3)
        ' The 7-by-8 grip appears only on thumbs taller than 16 pixels, roughly centred. For
        ' example, a 50-pixel thumb puts it 50 - 25 - 4 = 21 pixels below the thumb's top.
        If tHeight > 16 Then
            gTop = tHeight - tHeight / 2 - 4
            gLeft = tWidth / 2 - 3.5
            imgGrip = GetEmbeddedImage("ThumbLines.png")
            If _Thumb_State = ButtonState.Pressed Then imgGrip = GetEmbeddedImage("thumb_grips_p.png")
            g.DrawImage(imgGrip, tLeft + gLeft, tTop + gTop, 7, 8)
        End If
        ' InThumb and both track fills read this rectangle, so the fills must come after it.
        sProps.Thumb = New TrueLoc(tLeft, tTop, tWidth, tHeight)
        DrawScrollBackA(g)
        DrawScrollBackB(g)
    End Sub
    ''' <summary>
    ''' Drag variant. It paints the thumb at a given top, kept no higher than the up arrow's bottom
    ''' edge, with the height of the last recorded thumb, instead of deriving the position from
    ''' _SValue. ThumbScroller passes the clamped pointer position; x is not read.
    ''' </summary>
    Private Sub DrawThumb(ByVal g As Graphics, ByVal x As Integer, ByVal y As Integer)
        ThumbVisible = False
        Dim imgBot, imgFill, imgTop As Bitmap
        Dim tHeight, fHeight, tLeft, tTop As Integer
        Dim tWidth As Integer = 21 * dpiXRatio
        If y < sProps.UArrow.Y2 Then y = sProps.UArrow.Y2
        tTop = y
        tLeft = Width - tWidth - _BorderWidth
        tHeight = sProps.Thumb.Height
        ThumbVisible = True
        _SMax = _items.Count - Math.Round(Height / ItemHeight)
        fHeight = tHeight - 6
        If fHeight < 2 Then fHeight = 2
        imgTop = GetEmbeddedImage("ThumbTop.png")
        imgBot = GetEmbeddedImage("ThumbBot.png")
        Select Case _Thumb_State
            Case ButtonState.Normal : imgFill = GetEmbeddedImage("ThumbFiller.png")
            Case ButtonState.Hover : imgFill = GetEmbeddedImage("thumb_h.png")
            Case ButtonState.Pressed
                imgTop = GetEmbeddedImage("thumb_top_p.png")
                imgFill = GetEmbeddedImage("thumb_p.png")
        End Select
        g.DrawImage(imgTop, tLeft, tTop, tWidth, 3)
        Dim idx As Integer
        Dim imgGrip As Bitmap
        Dim gTop, gLeft As Integer
        For idx = 0 To fHeight
            g.DrawImage(imgFill, tLeft, tTop + 3 + idx, tWidth, 1)
        Next
        g.DrawImage(imgBot, tLeft, tTop + fHeight + 3, tWidth, 3)
        If tHeight > 16 Then
            gTop = tHeight - tHeight / 2 - 4
            gLeft = tWidth / 2 - 3.5
            imgGrip = GetEmbeddedImage("ThumbLines.png")
            If _Thumb_State = ButtonState.Pressed Then imgGrip = GetEmbeddedImage("thumb_grips_p.png")
            g.DrawImage(imgGrip, tLeft + gLeft, tTop + gTop, 7, 8)
        End If
        sProps.Thumb = New TrueLoc(tLeft, tTop, tWidth, tHeight)
        DrawScrollBackA(g)
        DrawScrollBackB(g)
    End Sub
    ''' <summary>
    ''' Fills the track between the up arrow and the thumb with a horizontal gradient, darker while
    ''' pressed, and records that area for InBackA. A zero height records the area but paints
    ''' nothing.
    ''' </summary>
    Private Sub DrawScrollBackA(ByVal g As Graphics)
        Dim bHeight, bLeft As Integer
        Dim gradBrush As LinearGradientBrush
        Dim bTop As Integer = sProps.UArrow.Y2
        Dim bWidth As Integer = 21 * dpiXRatio
        bLeft = Width - bWidth - _BorderWidth
        bHeight = sProps.Thumb.Y1 - bTop
        sProps.BackA = New TrueLoc(bLeft, bTop, bWidth, bHeight)
        If bHeight = 0 Then Exit Sub
        If _BackA_State = ButtonState.Pressed Then
            gradBrush = New LinearGradientBrush(New Rectangle(bLeft, bTop, bWidth, bHeight), Color.FromArgb(215, 213, 194), Color.White, LinearGradientMode.Horizontal)
        Else
            gradBrush = New LinearGradientBrush(New Rectangle(bLeft, bTop, bWidth, bHeight), Color.FromArgb(238, 237, 229), Color.White, LinearGradientMode.Horizontal)
        End If
        g.FillRectangle(gradBrush, bLeft, bTop, bWidth, bHeight)
    End Sub
    ''' <summary>
    ''' Fills the track from the thumb's bottom edge to the down arrow in the same way, and records
    ''' it for InBackB.
    ''' </summary>
    Private Sub DrawScrollBackB(ByVal g As Graphics)
        Dim bHeight, bLeft As Integer
        Dim gradBrush As LinearGradientBrush
        Dim bTop As Integer = sProps.Thumb.Y2
        Dim bWidth As Integer = 21 * dpiXRatio
        bLeft = Width - bWidth - _BorderWidth
        bHeight = sProps.DArrow.Y1 - bTop
        sProps.BackB = New TrueLoc(bLeft, bTop, bWidth, bHeight)
        If bHeight = 0 Then Exit Sub
        If _BackB_State = ButtonState.Pressed Then
            gradBrush = New LinearGradientBrush(New Rectangle(bLeft, bTop, bWidth, bHeight), Color.FromArgb(215, 213, 194), Color.White, LinearGradientMode.Horizontal)
        Else
            gradBrush = New LinearGradientBrush(New Rectangle(bLeft, bTop, bWidth, bHeight), Color.FromArgb(238, 237, 229), Color.White, LinearGradientMode.Horizontal)
        End If
        g.FillRectangle(gradBrush, bLeft, bTop, bWidth, bHeight)
    End Sub

    ''' <summary>
    ''' Turns the key code into a character, for example Keys.A (65) into "A". It selects the item
    ''' Items.FindNext returns for it and scrolls that item into view; a key with no match is left
    ''' unhandled.
    ''' </summary>
    Private Sub KyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles MyBase.KeyDown
        Dim lKey As String = ChrW(e.KeyCode)
        Dim idx As Integer = Items.FindNext(lKey)
        If idx = -1 Then Exit Sub
        ScrollToAndSelect(idx)
        e.Handled = True
    End Sub
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean
        Dim idx As Integer = _selIndex
        ' Navigation keys are taken here, before KeyDown. Right and Left act like Down and Up.
        ' Any other key goes to the base method, so the form's shortcut keys still work, and
        ' unless one is taken there it reaches KyDown.
        Select Case keyData
            Case Keys.Right, Keys.Down
                idx += 1
                ' Capped at the last item, so Down on the last row reselects it. On an empty list
                ' the result is -1, which ScrollToAndSelect ignores.
                If idx > Items.Count - 1 Then idx = Items.Count - 1
                ScrollToAndSelect(idx)
                ProcessCmdKey = True
            Case Keys.Left, Keys.Up
                idx -= 1
                ' With no selection, Up gives -2, which is raised to 0 and selects the first item.
                If idx < 0 Then idx = 0
                ScrollToAndSelect(idx)
                ProcessCmdKey = True
            Case Keys.PageDown
                If idx = -1 Then idx = 0
                ' Moves a page less one row; for example, with 10 visible rows, item 3 goes to 12.
                idx += NumDispItems() - 1
                If idx > Items.Count - 1 Then idx = Items.Count - 1
                ScrollToAndSelect(idx)
                ProcessCmdKey = True
            Case Keys.PageUp
                If idx = -1 Then idx = 0
                ' Moves up a page less one row; for example, with 10 visible rows, item 12 goes to
                ' 3.
                idx -= NumDispItems() - 1
                If idx < 0 Then idx = 0
                ScrollToAndSelect(idx)
                ProcessCmdKey = True
            Case Keys.Home
                idx = 0
                ScrollToAndSelect(idx)
                ProcessCmdKey = True
            Case Keys.[End]
                ' On an empty list this is -1, which ScrollToAndSelect ignores.
                idx = Items.Count - 1
                ScrollToAndSelect(idx)
                ProcessCmdKey = True
            Case Else
                ProcessCmdKey = MyBase.ProcessCmdKey(msg, keyData)
        End Select
    End Function
    ''' <summary>
    ''' Hover tracking over the scroll bar. While the thumb is held it only drags. Otherwise it
    ''' finds the part under the pointer and sets it to Hover, or to Pressed if that arrow's press
    ''' flag is still set. It returns the other parts to Normal and redraws the changed parts on one
    ''' Graphics.
    ''' </summary>
    Private Sub ScrollOver(ByVal sender As Object, ByVal e As MouseEventArgs) Handles MyBase.MouseMove
        If Not _scrollVisible Then Exit Sub
        If ThumbPress Then
            ThumbScroller()
            Exit Sub
        End If
        Dim redrawUp As Boolean = False
        Dim redrawDown As Boolean = False
        Dim redrawThumb As Boolean = False
        Dim loc As Point = PointToClient(System.Windows.Forms.Cursor.Position)
        If sProps.InUp(loc) Then
            If Not UpPress Then
                If _UP_State <> ButtonState.Hover Then
                    redrawUp = True
                    _UP_State = ButtonState.Hover
                End If
            ElseIf _UP_State <> ButtonState.Pressed Then
                redrawUp = True
                _UP_State = ButtonState.Pressed
            End If
            _Down_State = ButtonState.Normal
            redrawDown = True
            _Thumb_State = ButtonState.Normal
            redrawThumb = True
        ElseIf sProps.InDown(loc) Then
            If Not DownPress Then
                If _Down_State <> ButtonState.Hover Then
                    redrawDown = True
                    _Down_State = ButtonState.Hover
                End If
            ElseIf _Down_State <> ButtonState.Pressed Then
                redrawDown = True
                _Down_State = ButtonState.Pressed
            End If
            _UP_State = ButtonState.Normal
            redrawUp = True
            _Thumb_State = ButtonState.Normal
            redrawThumb = True
        ElseIf sProps.InThumb(loc) Then
            If _Thumb_State <> ButtonState.Hover Then
                redrawThumb = True
                _Thumb_State = ButtonState.Hover
            End If
            _UP_State = ButtonState.Normal
            redrawUp = True
            _Down_State = ButtonState.Normal
            redrawDown = True
        Else
            If _UP_State <> ButtonState.Normal Then
                redrawUp = True
            ElseIf _Down_State <> ButtonState.Normal Then
                redrawDown = True
            ElseIf _Thumb_State <> ButtonState.Normal Then
                redrawThumb = True
            End If
            _UP_State = ButtonState.Normal
            _Down_State = ButtonState.Normal
            _Thumb_State = ButtonState.Normal
        End If
        Dim g As Graphics = CreateGraphics()
        If redrawUp Then DrawUpArrow(g)
        If redrawDown Then DrawDownArrow(g)
        If redrawThumb Then DrawThumb(g)
        g.Dispose()
    End Sub
    ''' <summary>
    ''' When the pointer leaves the control, the arrows and the thumb return to Normal and are
    ''' repainted.
    ''' </summary>
    Private Sub ScrollOut(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.MouseLeave
        If Not _scrollVisible Then Exit Sub
        _UP_State = ButtonState.Normal
        _Down_State = ButtonState.Normal
        _Thumb_State = ButtonState.Normal
        DrawUpArrow(CreateGraphics())
        DrawDownArrow(CreateGraphics())
        DrawThumb(CreateGraphics())
    End Sub
    ''' <summary>
    ''' Routes a press by where it lands, tested in this order. The up and down arrows start
    ''' Scroller on a background thread. The track above or below a visible thumb starts
    ''' ScrollingJump. The thumb begins a drag by storing the grab offset. Elsewhere in the bar's
    ''' column nothing happens, and any other point goes to CheckItem as an item click.
    ''' </summary>
    Private Sub MsDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles MyBase.MouseDown
        Dim redraw As Boolean = False
        Dim loc As Point = PointToClient(System.Windows.Forms.Cursor.Position)
        If sProps.InUp(loc) And _scrollVisible Then
            If _UP_State <> ButtonState.Pressed Then
                redraw = True
                _UP_State = ButtonState.Pressed
                UpPress = True
            End If
            ' A new thread is started on each arrow press, even when the arrow was already in the
            ' pressed state.
            tdScroll = New System.Threading.Thread(AddressOf Scroller)
            tdScroll.Start()
        ElseIf sProps.InDown(loc) And _scrollVisible Then
            If _Down_State <> ButtonState.Pressed Then
                redraw = True
                _Down_State = ButtonState.Pressed
                DownPress = True
            End If
            tdScroll = New System.Threading.Thread(AddressOf Scroller)
            tdScroll.Start()
        ElseIf sProps.InBackA(loc) And ThumbVisible And _scrollVisible Then
            If _BackA_State <> ButtonState.Pressed Then
                _BackA_State = ButtonState.Pressed
                DrawScrollBackA(CreateGraphics())
                BackAPress = True
                tdScroll = New System.Threading.Thread(AddressOf ScrollingJump)
                tdScroll.Start()
            End If
        ElseIf sProps.InBackB(loc) And ThumbVisible And _scrollVisible Then
            If _BackB_State <> ButtonState.Pressed Then
                _BackB_State = ButtonState.Pressed
                DrawScrollBackB(CreateGraphics())
                BackBPress = True
                tdScroll = New System.Threading.Thread(AddressOf ScrollingJump)
                tdScroll.Start()
            End If
        ElseIf ThumbVisible And _scrollVisible And sProps.InThumb(loc) Then
            If _Thumb_State <> ButtonState.Pressed Then
                _Thumb_State = ButtonState.Pressed
                DrawThumb(CreateGraphics())
                ThumbPress = True
            End If
            ThumbSpeed = 20
            MeterY = sProps.ThumbPos(loc)
        ElseIf _scrollVisible And sProps.InScroll(loc) Then
            If Not _UP_State = ButtonState.Normal Or Not _Down_State = ButtonState.Normal Then redraw = True
            _UP_State = ButtonState.Normal
            _Down_State = ButtonState.Normal
        Else
            If Not _UP_State = ButtonState.Normal Or Not _Down_State = ButtonState.Normal Then redraw = True
            CheckItem(loc)
            _UP_State = ButtonState.Normal
            _Down_State = ButtonState.Normal
        End If
        If redraw Then
            DrawUpArrow(CreateGraphics())
            DrawDownArrow(CreateGraphics())
        End If
    End Sub
    ''' <summary>
    ''' Runs on a background thread while an arrow is held. Every 75 ms it moves the first row by
    ''' one in that arrow's direction, held between 0 and _SMax, as long as the pointer stays over
    ''' the arrow. The first step of a press is animated by ScrollItems; later steps shift the
    ''' buffer through AddItem. The thumb is redrawn each step.
    ''' </summary>
    Private Sub Scroller()
        Dim doScroll As Boolean
        Dim direction As Integer
        Dim loc As Point
        Dim delay As Integer = 75
        JumpScroll = False
        While DownPress Or UpPress
            ' Each step runs on the UI thread, which owns the control, its bitmaps and the
            ' scroll state; this thread only paces the steps. The press is read here, so a
            ' quick click still scrolls once after MsUp has run.
            Dim downPressed As Boolean = DownPress
            Dim upPressed As Boolean = UpPress
            ' Invoke blocks this thread until the step has finished on the UI thread, so steps
            ' never overlap.
            Invoke(Sub()
                loc = PointToClient(System.Windows.Forms.Cursor.Position)
                If downPressed And sProps.InDown(loc) Then
                    _SValue += 1
                    doScroll = True
                    ' At either end doScroll is cleared, so holding the arrow there only redraws
                    ' the thumb.
                    If _SValue > _SMax Then
                        _SValue = _SMax
                        doScroll = False
                    End If
                    minDispItem = _SValue
                    direction = 1
                ElseIf upPressed And sProps.InUp(loc) Then
                    _SValue -= 1
                    doScroll = True
                    If _SValue < 0 Then
                        _SValue = 0
                        doScroll = False
                    End If
                    minDispItem = _SValue
                    direction = -1
                Else
                    doScroll = False
                End If
                DrawThumb(CreateGraphics())
                If JumpScroll And doScroll Then
                    If direction = 1 Then
                        ' Scrolling down adds the new bottom row; scrolling up adds the new top
                        ' row.
                        AddItem(MaxDispItem(), direction)
                    Else
                        AddItem(minDispItem, direction)
                    End If
                ElseIf doScroll Then
                    ScrollItems(20, direction)
                End If
                doScroll = False
            End Sub)
            System.Threading.Thread.Sleep(delay)
        End While
    End Sub
    ''' <summary>
    ''' Animates a one-row scroll. The old and new windows are drawn together in one tall bitmap,
    ''' and the source rectangle slides one pixel per frame, each frame copied to the screen and
    ''' into drawnItems. It sleeps between frames on the calling thread, which is the UI thread when
    ''' Scroller calls it through Invoke.
    ''' </summary>
    Private Sub ScrollItems(ByVal delay As Integer, ByVal direction As Integer)
        Dim bmp As Bitmap
        Dim gScreen As Graphics = CreateGraphics()
        Dim lHeight As Integer
        Dim mArgs As MeasureItemEventArgs
        If direction = 1 Then
            ' minDispItem has already moved down by one, so the range starts at the old top
            ' row. The source window then slides from 0 to one item height, one pixel per
            ' step. With an item height of 16 and a delay of 20 that is 16 frames, about 320
            ' ms.
            bmp = DrawRange(minDispItem - 1, MaxDispItem())
            curItemTop = 0
            mArgs = New MeasureItemEventArgs(Graphics.FromImage(bmp), MaxDispItem() + 1)
            MeasItem(mArgs)
            toTop = mArgs.ItemHeight
            lHeight = mArgs.ItemHeight
        Else
            bmp = DrawRange(minDispItem, MaxDispItem() + 1)
            mArgs = New MeasureItemEventArgs(Graphics.FromImage(bmp), MaxDispItem() + 1)
            MeasItem(mArgs)
            curItemTop = mArgs.ItemHeight
            lHeight = mArgs.ItemHeight
            toTop = 0
        End If
        Dim gBuffer As Graphics
        ' A delay of 0 jumps straight to the final frame; a negative delay animates without
        ' sleeping.
        If delay <> 0 Then
            While curItemTop <> toTop
                curItemTop += direction
                gScreen.DrawImage(bmp, _BorderWidth, _BorderWidth, New Rectangle(0, curItemTop, bmp.Width, bmp.Height - lHeight), GraphicsUnit.Pixel)
                gBuffer = Graphics.FromImage(drawnItems)
                gBuffer.DrawImage(bmp, 0, 0, New Rectangle(0, curItemTop, bmp.Width, bmp.Height - lHeight), GraphicsUnit.Pixel)
                If delay > 0 Then System.Threading.Thread.Sleep(delay)
            End While
        Else
            curItemTop = toTop
            gScreen.DrawImage(drawnItems, _BorderWidth, _BorderWidth, New Rectangle(0, toTop, bmp.Width, bmp.Height - lHeight), GraphicsUnit.Pixel)
            gBuffer = Graphics.FromImage(drawnItems)
            gBuffer.DrawImage(bmp, 0, 0, New Rectangle(0, toTop, bmp.Width, bmp.Height - lHeight), GraphicsUnit.Pixel)
        End If
        ' Marks the first step of this press as done, so Scroller switches to AddItem.
        JumpScroll = True
    End Sub
    ''' <summary>
    ''' Runs on a background thread while the track above or below the thumb is held. It pages by
    ''' one screen less one row per step, held between 0 and _SMax, as long as the pointer stays in
    ''' that part of the track. Each step moves the thumb and so the track rectangles, so paging
    ''' stops once the thumb reaches the pointer. There is no sleep between steps.
    ''' </summary>
    Private Sub ScrollingJump()
        Dim doScroll As Boolean
        Dim direction As Integer
        While BackAPress Or BackBPress
            ' As in Scroller, each step runs on the UI thread with the press read here.
            Dim backAPressed As Boolean = BackAPress
            Dim backBPressed As Boolean = BackBPress
            Invoke(Sub()
                Dim loc As Point = PointToClient(System.Windows.Forms.Cursor.Position)
                If backAPressed And sProps.InBackA(loc) Then
                    doScroll = True
                    If minDispItem = 0 Then
                        doScroll = False
                    ElseIf minDispItem - (NumDispItems() - 1) < 0 Then
                        minDispItem = 0
                    Else
                        minDispItem -= NumDispItems() - 1
                    End If
                    direction = -1
                ElseIf backBPressed And sProps.InBackB(loc) Then
                    doScroll = True
                    If minDispItem = _SMax Then
                        doScroll = False
                    ElseIf minDispItem + (NumDispItems() - 1) > _SMax Then
                        minDispItem = _SMax
                    Else
                        minDispItem += NumDispItems() - 1
                    End If
                    direction = 1
                Else
                    doScroll = False
                End If
                If doScroll Then ScrollJump(direction)
                doScroll = False
            End Sub)
        End While
    End Sub
    ''' <summary>
    ''' Slides the view from the old top row (_SValue) to the new one (minDispItem) in one pass.
    ''' Both windows are drawn into one tall bitmap, and each frame redraws the thumb and is copied
    ''' into drawnItems.
    ''' </summary>
    Private Sub ScrollJump(ByVal direction As Integer)
        Dim bmp As Bitmap
        Dim gScreen As Graphics
        Dim lHeight As Integer
        Dim delay As Integer = 0
        ' minDispItem has already moved by up to a page, clamped at either end, while _SValue
        ' still holds the old top row.
        Dim rows As Integer = Math.Abs(minDispItem - _SValue)
        gScreen = CreateGraphics()
        Dim mArgs As MeasureItemEventArgs
        If direction = 1 Then
            ' The range starts at the old top row. For example, a jump of 5 rows with an item
            ' height of 16 slides the window 80 pixels, one pixel per step, with no delay.
            bmp = DrawRange(minDispItem - rows, MaxDispItem())
            curItemTop = 0
            mArgs = New MeasureItemEventArgs(Graphics.FromImage(bmp), MaxDispItem() + 1)
            MeasItem(mArgs)
            toTop = mArgs.ItemHeight * rows
            lHeight = mArgs.ItemHeight
        Else
            ' Scrolling up: the range runs rows past the new window so the old window is included
            ' below it, and the slide goes from rows item heights down to 0.
            bmp = DrawRange(minDispItem, MaxDispItem() + rows)
            mArgs = New MeasureItemEventArgs(Graphics.FromImage(bmp), MaxDispItem() + 1)
            MeasItem(mArgs)
            curItemTop = mArgs.ItemHeight * rows
            lHeight = mArgs.ItemHeight
            toTop = 0
        End If
        Dim gBuffer As Graphics
        While curItemTop <> toTop
            curItemTop += direction
            ' _SValue takes the target on the first frame, so the thumb jumps while the rows
            ' slide.
            _SValue = minDispItem
            gScreen.DrawImage(bmp, _BorderWidth, _BorderWidth, New Rectangle(0, curItemTop, bmp.Width, bmp.Height - lHeight), GraphicsUnit.Pixel)
            DrawThumb(CreateGraphics())
            gBuffer = Graphics.FromImage(drawnItems)
            gBuffer.DrawImage(bmp, 0, 0, New Rectangle(0, curItemTop, bmp.Width, bmp.Height - lHeight), GraphicsUnit.Pixel)
            If delay > 0 Then System.Threading.Thread.Sleep(delay)
        End While
    End Sub
    ''' <summary>
    ''' Drag step, run on each mouse move while the thumb is held. The new thumb top is the pointer
    ''' Y less the grab offset, kept between the arrows. The view is redrawn from the resulting
    ''' first row at once, without animation, and copied into drawnItems.
    ''' </summary>
    Private Sub ThumbScroller()
        Dim bmp As Bitmap
        Dim gBuffer As Graphics
        Dim loc As Point = PointToClient(System.Windows.Forms.Cursor.Position)
        Dim newTop As Integer = loc.Y - MeterY
        If newTop <= sProps.UArrow.Y2 Then newTop = sProps.UArrow.Y2
        If newTop >= sProps.DArrow.Y1 - sProps.Thumb.Height Then newTop = sProps.DArrow.Y1 - sProps.Thumb.Height
        If newTop <> sProps.Thumb.Y1 AndAlso newTop = loc.Y + (sProps.Thumb.Y1 - MeterY) Then
            MeterY = loc.Y
        End If
        ' The thumb top's share of the free track, scaled to _SMax; the Integer result rounds. For
        ' example, an up-arrow bottom of 20, a down-arrow top of 220, a 50-pixel thumb, newTop 95
        ' and _SMax 30 give 30 * 75 / 150 = 15.
        _SValue = (_SMax * (sProps.UArrow.Y2 - newTop)) / (sProps.UArrow.Y2 - sProps.DArrow.Y1 + sProps.Thumb.Height)
        toTop = _SValue * ItemHeight
        DrawThumb(CreateGraphics(), 0, newTop)
        minDispItem = _SValue
        bmp = DrawRange(minDispItem, MaxDispItem())
        Me.CreateGraphics.DrawImage(bmp, _BorderWidth, _BorderWidth)
        gBuffer = Graphics.FromImage(drawnItems)
        gBuffer.DrawImage(bmp, 0, 0)
        ThumbSpeed = 0
    End Sub
    ''' <summary>
    ''' Selects idx, scrolling only as far as needed. An item already on screen is just reselected;
    ''' one above the window becomes the top row, and one below becomes the bottom row. For example,
    ''' 10 visible rows, minDispItem 0 and idx 14 give minDispItem 5. The view is redrawn from
    ''' DrawRange without animation, and the thumb follows when the bar shows. Indexes outside the
    ''' list are ignored.
    ''' </summary>
    Private Sub ScrollToAndSelect(ByVal idx As Integer)
        If idx < 0 Or idx >= Items.Count Then Exit Sub
        If idx >= minDispItem And idx <= MaxDispItem() Then
            SelChange(idx)
            Draw1Item(idx, True)
            Exit Sub
        End If
        Dim bmp As Bitmap
        Dim direction As Integer
        If idx < minDispItem Then direction = -1
        If idx > MaxDispItem() Then direction = 1
        If direction = -1 Then
            minDispItem = idx
        ElseIf direction = 1 Then
            minDispItem = idx - (NumDispItems() - 1)
        End If
        _SValue = minDispItem
        bmp = DrawRange(minDispItem, MaxDispItem())
        Dim gScreen As Graphics = CreateGraphics()
        gScreen.DrawImage(bmp, _BorderWidth, _BorderWidth)
        If _scrollVisible Then DrawThumb(CreateGraphics())
        SelChange(idx)
        Draw1Item(idx, True)
    End Sub
    ''' <summary>
    ''' Ends any press. Clearing the flags stops the Scroller and ScrollingJump loops at their next
    ''' check and ends a thumb drag; the bar is then repainted in its normal state.
    ''' </summary>
    Private Sub MsUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles MyBase.MouseUp
        DownPress = False
        UpPress = False
        ThumbPress = False
        JumpScroll = False
        BackAPress = False
        BackBPress = False
        ThumbSpeed = 20
        _BackA_State = ButtonState.Normal
        _BackB_State = ButtonState.Normal
        ' The arrows and thumb leave the pressed state too, so the next press sets its flag.
        _UP_State = ButtonState.Normal
        _Down_State = ButtonState.Normal
        _Thumb_State = ButtonState.Normal
        If _scrollVisible Then DrawScrollBar(CreateGraphics())
    End Sub
    ''' <summary>
    ''' Redraws the selected row, or row 0, with focus. A row the list does not hold, as in an
    ''' empty list, redraws index -1.
    ''' </summary>
    Private Sub RecFocus(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.GotFocus
        Try
            _hasFocus = True
            Dim idx As Integer = 0
            If _selIndex <> -1 Then idx = _selIndex
            If idx < Items.Count Then
                Draw1Item(idx, True)
            Else
                Draw1Item(-1, True)
            End If
        Catch ex As Exception
            MsgBox("RecFocus")
        End Try
    End Sub
    ''' <summary>
    ''' Clears _hasFocus first, so later drawing in AddItem and DrawRange leaves out the focus
    ''' state. Then it redraws the selected row, or row 0, without focus; a row the list does not
    ''' hold redraws index -1 with the focus flag.
    ''' </summary>
    Private Sub LosFocus(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.LostFocus
        Try
            _hasFocus = False
            Dim idx As Integer = 0
            If _selIndex <> -1 Then idx = _selIndex
            If idx < Items.Count Then
                Draw1Item(idx, False)
            Else
                Draw1Item(-1, True)
            End If
        Catch ex As Exception
            MsgBox("LosFocus")
        End Try
    End Sub

#End Region

#Region "Border()"

    Private _DrawMode As System.Windows.Forms.DrawMode

    ''' <summary>
    ''' Chooses who draws the rows. Normal uses DrawsItem's own text and column drawing;
    ''' OwnerDrawFixed raises DrawItem; OwnerDrawVariable also raises MeasureItem for each row's
    ''' height. Until set it is Normal, the enum's zero value.
    ''' </summary>
    Public Property DrawMode() As System.Windows.Forms.DrawMode
        Get
            Return _DrawMode
        End Get
        Set(ByVal value As System.Windows.Forms.DrawMode)
            _DrawMode = value
        End Set
    End Property

#End Region

#End Region

End Class
