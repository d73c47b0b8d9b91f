Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Runtime.InteropServices

''' <summary>
''' An empty component that holds only a designer container and draws nothing itself.
''' </summary>
Class theme
    Inherits System.ComponentModel.Component

#Region " Component Designer generated code "

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        ' Chains to the parameterless constructor so InitializeComponent runs before the component
        ' joins the container.
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        If (Not container Is Nothing) Then
            ' Joining the container lets the container dispose this component along with the host
            ' that owns it.
            container.Add(Me)
        End If

    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

    End Sub

    'Component overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes base cleanup run even if disposing the child components throws.
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

#End Region

End Class

'The borderless window's skin: a header that shows Text and moves the form, over BaseColor.
Public Class FormSkin
    Inherits ContainerControl

    ''' <summary>
    ''' Height in pixels of the header strip. Dragging, double-clicking and painting all use it, so
    ''' changing it moves all three together.
    ''' </summary>
    Private Const HeaderHeight As Integer = 50
    ''' <summary>
    ''' Press position, in this control's coordinates, where a header drag began; it is Nothing
    ''' while no drag is active.
    ''' </summary>
    Private DragFrom As Point? = Nothing

    Public Property BaseColor As Color = Color.FromArgb(60, 70, 73)
    Public Property BorderColor As Color = Color.FromArgb(53, 58, 60)
    Public Property FlatColor As Color = Color.FromArgb(35, 168, 109)
    Public Property HeaderColor As Color = Color.FromArgb(45, 47, 49)
    ''' <summary>
    ''' When False, double-clicking the header does nothing.
    ''' </summary>
    Public Property HeaderMaximize As Boolean = False

    Sub New()
        ' Double buffering and repainting on resize avoid flicker and stale edges while the form
        ' is moved or sized.
        DoubleBuffered = True
        ResizeRedraw = True
    End Sub

    Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
        MyBase.OnMouseDown(e)
        ' Only a left press inside the header starts a drag; presses on the body leave DragFrom
        ' unset.
        If e.Button = MouseButtons.Left AndAlso e.Y < HeaderHeight Then DragFrom = e.Location
    End Sub

    Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
        MyBase.OnMouseMove(e)
        If DragFrom.HasValue AndAlso ParentForm IsNot Nothing Then
            ' e is relative to this control, which moves with the form, so the offset from the
            ' press point is the distance to shift. For example, a press at (100,20) and a pointer
            ' now at (110,25) move the form by (10,5), which puts the press point back under the
            ' pointer.
            ParentForm.Location += New Size(e.X - DragFrom.Value.X, e.Y - DragFrom.Value.Y)
        End If
    End Sub

    Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
        MyBase.OnMouseUp(e)
        ' Any button release ends the drag.
        DragFrom = Nothing
    End Sub

    Protected Overrides Sub OnMouseDoubleClick(e As MouseEventArgs)
        MyBase.OnMouseDoubleClick(e)
        If HeaderMaximize AndAlso e.Y < HeaderHeight AndAlso ParentForm IsNot Nothing Then
            ' Maximized becomes Normal, and every other state, Minimized included, becomes
            ' Maximized.
            ParentForm.WindowState = If(ParentForm.WindowState = FormWindowState.Maximized, FormWindowState.Normal, FormWindowState.Maximized)
        End If
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        Dim G As Graphics = e.Graphics
        G.Clear(BaseColor)
        Using Header As New SolidBrush(HeaderColor), Flat As New SolidBrush(FlatColor), Border As New Pen(BorderColor)
            G.FillRectangle(Header, 0, 0, Width, HeaderHeight)
            ' The accent bar starts 16 pixels down and is HeaderHeight-32 tall. With a 50-pixel
            ' header that gives a 4 by 18 bar, centred vertically.
            G.FillRectangle(Flat, 8, 16, 4, HeaderHeight - 32)
            ' Width-1 and Height-1 keep the one-pixel outline inside the control's client area.
            G.DrawRectangle(Border, 0, 0, Width - 1, Height - 1)
        End Using
        ' The title starts at x=20, to the right of the accent bar, and is centred vertically
        ' within the header only.
        TextRenderer.DrawText(G, Text, Font, New Rectangle(20, 0, Width - 20, HeaderHeight), Color.White, TextFormatFlags.VerticalCenter)
    End Sub
End Class

'A status bar: Text in TextColor beside a RectColor mark, with the time and date when ShowTimeDate.
Public Class FlatStatusBar
    Inherits Control

    Public Property BaseColor As Color = Color.FromArgb(45, 47, 49)
    Public Property RectColor As Color = Color.FromArgb(35, 168, 109)
    Public Property TextColor As Color = Color.White
    Public Property ShowTimeDate As Boolean = False

    Sub New()
        DoubleBuffered = True
        ResizeRedraw = True
    End Sub

    Protected Overrides Sub OnTextChanged(e As EventArgs)
        MyBase.OnTextChanged(e)
        ' Repaints on every text change so a new status shows at once. Changing the color
        ' properties does not repaint by itself.
        Invalidate()
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        Dim G As Graphics = e.Graphics
        G.Clear(BaseColor)
        Using Rect As New SolidBrush(RectColor)
            ' A 4-pixel strip in RectColor runs down the left edge.
            G.FillRectangle(Rect, 0, 0, 4, Height)
        End Using
        ' Text is offset 10 pixels to clear the strip.
        TextRenderer.DrawText(G, Text, Font, New Rectangle(10, 0, Width - 10, Height), TextColor, TextFormatFlags.VerticalCenter)
        If ShowTimeDate Then
            ' The time is read only while painting, so it changes only when something else causes
            ' a repaint. It is right-aligned 6 pixels from the edge and shares the row with the
            ' status text.
            TextRenderer.DrawText(G, Now.ToString("dd/MM/yyyy HH:mm"), Font, New Rectangle(0, 0, Width - 6, Height), TextColor, TextFormatFlags.VerticalCenter Or TextFormatFlags.Right)
        End If
    End Sub
End Class

'The form's label, transparent over the skin.
Public Class FlatLabel
    Inherits Label

    Sub New()
        ' The transparent back color lets the parent's painted background show behind the text.
        BackColor = Color.Transparent
    End Sub
End Class

'Fills the share Value of Maximum in ProgressColor, hatched with DarkerProgress, over BackColor.
Public Class FlatProgressBar
    Inherits Control

    ''' <summary>
    ''' Backing field for Value. It is not clamped, so callers must keep it within 0 to Maximum.
    ''' </summary>
    Private _Value As Integer = 0
    Public Property Maximum As Integer = 100
    Public Property ProgressColor As Color = Color.FromArgb(35, 168, 109)
    Public Property DarkerProgress As Color = Color.FromArgb(23, 148, 92)

    Public Property Value As Integer
        Get
            Return _Value
        End Get
        Set(value As Integer)
            _Value = value
            ' Each assignment repaints at once, which is what animates the bar during a download.
            Invalidate()
        End Set
    End Property

    Sub New()
        DoubleBuffered = True
        ResizeRedraw = True
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        e.Graphics.Clear(BackColor)
        ' The plaid hatch draws DarkerProgress lines over a ProgressColor background.
        Using Fill As New HatchBrush(HatchStyle.Plaid, DarkerProgress, ProgressColor)
            ' CLng widens the value before multiplying, so Width*Value cannot overflow Integer,
            ' and \ divides as integers. For example, Width 300, Value 42 and Maximum 100 give
            ' 12600\100 = 126 filled pixels. A Maximum of zero throws.
            e.Graphics.FillRectangle(Fill, 0, 0, CInt(Width * CLng(Value) \ Maximum), Height)
        End Using
    End Sub
End Class

'A small close button: a cross in TextColor on BaseColor; a click raises Click.
Public Class FlatClose
    Inherits Control

    Public Property BaseColor As Color = Color.FromArgb(168, 35, 35)
    Public Property TextColor As Color = Color.FromArgb(243, 243, 243)

    Sub New()
        DoubleBuffered = True
        ' The hand cursor marks the control as clickable; clicks come through the inherited Click
        ' event.
        Cursor = Cursors.Hand
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        Dim G As Graphics = e.Graphics
        G.Clear(BaseColor)
        ' Antialiasing smooths the diagonal strokes of the cross.
        G.SmoothingMode = SmoothingMode.AntiAlias
        Using Cross As New Pen(TextColor, 2)
            ' Each stroke runs from 5 pixels inside one corner to 5 pixels inside the opposite
            ' one. Width-6 is used because the last pixel index is Width-1, which keeps the cross
            ' symmetric.
            G.DrawLine(Cross, 5, 5, Width - 6, Height - 6)
            G.DrawLine(Cross, Width - 6, 5, 5, Height - 6)
        End Using
    End Sub
End Class
