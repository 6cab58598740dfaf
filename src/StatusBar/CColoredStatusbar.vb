#Region " Imports "

Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports MIDETRA.DTM.GUI.Interface
#End Region

Namespace StatusBar
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' 	Statusbar with settable backcolor and PanelBackColor
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    ''' 
    Public Class CColoredStatusbar

        ''' <summary>
        ''' Reading Handle creates the native window here, so the theme check sees the real window.
        ''' A zero theme handle, or a system older than XP, leaves visual styles off and selects the
        ''' owner-draw paths.
        ''' </summary>
        Public Sub New()
            MyBase.New()

            'This call is required by the Windows Form Designer.
            InitializeComponent()

            'Add any initialization after the InitializeComponent() call
            Dim hTheme As IntPtr
            If MIDETRA.DTM.GUI.Interface.CGUIHelpers.IsWinXpOrGreater() Then
                hTheme = MIDETRA.DTM.GUI.Interface.CGUIHelpers.GetWindowThemeByHandle(Me.Handle)
                Me.m_VisualStyles = (Not hTheme.Equals(IntPtr.Zero))
            Else
                Me.m_VisualStyles = False
            End If
            ' Set on the base because the shadowing SizingGrip below ignores writes and always
            ' reports False.
            MyBase.SizingGrip = False
        End Sub

#Region "Constants & State"
        ''' <summary>
        ''' These are the border widths that need no owner drawing. Any other top or gap width turns
        ''' owner drawing on when visual styles are off.
        ''' </summary>
        Private Const m_DefaultPanelBorderTopWidth As Integer = 2
        Private Const m_DefaultPanelBorderGapWidth As Integer = 2
#End Region

#Region "Own Methods"
        Private Function GetStatusbarPanelBounds(ByVal aItem As Integer) As Rectangle
            Dim sbrect As MIDETRA.DTM.GUI.Interface.CGUIHelpers.RECT = New MIDETRA.DTM.GUI.Interface.CGUIHelpers.RECT()
            Dim retval As Integer
            Dim StatusPanelRect As Rectangle

            ' SB_GETRECT fills the panel rectangle in client coordinates. A zero result yields
            ' Rectangle.Empty, which DrawPanel skips.
            retval = MIDETRA.DTM.GUI.Interface.CGUIHelpers.SendMessage(Me.Handle, MIDETRA.DTM.GUI.Interface.CGUIHelpers.SB_GETRECT, aItem, sbrect)
            If retval = 0 Then
                Return Rectangle.Empty
            End If
            StatusPanelRect = New Rectangle(sbrect.left, sbrect.top, sbrect.right - sbrect.left, sbrect.bottom - sbrect.top)
            Return StatusPanelRect
        End Function  'GetStatusbarPanelBounds

        Private Function GetStatusbarBorders() As Integer()
            Dim aBorderWidths() As Integer = New Integer(2) {}
            Dim retval As Integer
            ' SB_GETBORDERS fills all three elements. On a zero result Nothing is returned instead
            ' of an array.
            retval = MIDETRA.DTM.GUI.Interface.CGUIHelpers.SendMessage(Me.Handle, 1031, 0, aBorderWidths) ' SB_GETBORDERS
            If retval = 0 Then
                Return Nothing
            End If

            Return aBorderWidths
        End Function  'GetStatusbarBorders

        Private Function SetStatusbarBackcolor(ByVal aColor As Color) As Boolean
            Dim colorref As Integer
            Dim retval As Integer
            ' ToWin32 gives a COLORREF with red in the low byte, so Color.Red becomes 255 and
            ' Color.Blue 16711680.
            colorref = Drawing.ColorTranslator.ToWin32(aColor)
            ' SB_SETBKCOLOR answers with the previous colour, 0 for black, so there is no failure to
            ' report.
            retval = MIDETRA.DTM.GUI.Interface.CGUIHelpers.SendMessage(Me.Handle, 8193, 0, colorref) ' SB_SETBKCOLOR

            Return True
        End Function  'SetStatusbarBackcolor
#End Region

#Region "Properties"
        Private m_VisualStyles As Boolean = False
        Private m_BackColor As Color = SystemColors.Control
        Private m_PanelBackColor As Color = SystemColors.Control
        Private m_PanelOwnerDraw As Boolean = False
        Private m_PanelBorderStyle As StatusBarPanelBorderStyle = StatusBarPanelBorderStyle.None
        Private m_PanelBorderTopWidth As Integer = m_DefaultPanelBorderTopWidth
        Private m_PanelBorderGapWidth As Integer = m_DefaultPanelBorderGapWidth
        Private m_GradientBackcolor As Boolean = False

        ''' <summary>
        ''' Blend needs Factors and Positions of equal length, here 22 each, with positions rising
        ''' from 0 to 1. Changing one array means changing the other.
        ''' </summary>
        Private vsXpBlendFactors() As Single = {0.0F, 0.23809524F, 0.47619048F, 0.7619048F, 0.9047619F, 1.0F, 1.0F, 1.0F, 1.0F, 1.0F, 1.0F, 1.0F, 1.0F, 1.0F, 1.0F, 1.0F, 0.95238096F, 0.9047619F, 0.8095238F, 0.6666667F, 0.8095238F, 0.8095238F}
        Private vsXpBlendPositions() As Single = {0.0F, 0.04761905F, 0.0952381F, 0.14285715F, 0.1904762F, 0.23809524F, 0.2857143F, 0.33333334F, 0.3809524F, 0.42857143F, 0.47619048F, 0.52380955F, 0.5714286F, 0.61904764F, 0.6666667F, 0.71428573F, 0.7619048F, 0.8095238F, 0.85714287F, 0.9047619F, 0.95238096F, 1.0F}

        ''' <summary>
        '''     Changes in OwnerDrawn may have repercussions.
        ''' </summary>
        ''' <remarks>
        ''' </remarks>
        Private Sub OnPanelOwnerDrawChanged()
            Dim aPanel As StatusBarPanel

            ' Only panels present now are switched. Panels added later keep their own style until
            ' the next update.
            For Each aPanel In Me.Panels
                If (Me.m_PanelOwnerDraw) Then
                    aPanel.Style = StatusBarPanelStyle.OwnerDraw
                Else
                    ' Turning owner drawing off resets every panel to Text, including panels set
                    ' to another style elsewhere.
                    aPanel.Style = StatusBarPanelStyle.Text
                End If
            Next aPanel
        End Sub

        ''' <summary>
        '''     Changes in OwnerDrawn may have repercussions.
        ''' </summary>
        ''' <remarks>
        ''' </remarks>
        Private Property PanelOwnerDraw() As Boolean
            Get
                Return m_PanelOwnerDraw
            End Get
            Set(ByVal Value As Boolean)
                m_PanelOwnerDraw = Value
                OnPanelOwnerDrawChanged()
            End Set
        End Property  'PanelOwnerDraw

        ''' <summary>
        '''     Helper Function
        ''' </summary>
        ''' <remarks>
        ''' </remarks>
        Private Function GetPanelClientRectangle(ByVal aPanel As StatusBarPanel, ByVal aBorderTopWidth As Integer, ByVal aBorderRightWidth As Integer) As Rectangle
            Dim PanelIndex As Integer = Panels.IndexOf(aPanel)
            Dim new_rect As Rectangle = GetStatusbarPanelBounds(PanelIndex)
            Dim aBorderWidths() As Integer = GetStatusbarBorders()
            Dim BorderLeft As Integer = aBorderWidths(1)
            Dim BorderRight As Integer = aBorderWidths(2)
            ' For every panel but the last, the width shrinks by the requested gap minus element 2
            ' of the border array. With both at 2 the width is unchanged.
            If (Panels.IndexOf(aPanel) < (Panels.Count - 1)) Then
                new_rect.Width -= (aBorderRightWidth - BorderRight)
            End If
            ' The top moves down by the requested top width minus element 1 of the border array,
            ' and the height shrinks by the same, so the bottom edge stays put. A top width of 4
            ' against 2 gives Y + 2 and Height - 2.
            new_rect.Y = new_rect.Y + (aBorderTopWidth - BorderLeft)
            new_rect.Height = new_rect.Height - (aBorderTopWidth - BorderLeft)

            Return new_rect
        End Function  'GetPanelClientRectangle

        ''' <summary>
        '''     Draws Text / Bitmap
        ''' </summary>
        ''' <remarks>
        ''' </remarks>
        Private Sub DrawPanel(ByVal sbdevent As StatusBarDrawItemEventArgs)
            ' Panels whose rectangle could not be read arrive with empty bounds and are left
            ' unpainted.
            If sbdevent.Bounds.IsEmpty Then
                Return
            End If
            ' Get the bitmap to be drawn. Bitmap variables must be valid until drawing is done, 
            ' so treat with caution if you're getting it from a resource.
            Dim panelIcon As Icon = sbdevent.Panel.Icon
            ' Get the x, y coordinates at which to draw the bitmap (and subsequent RECT).
            Dim new_dest As Point = sbdevent.Bounds.Location
            ' Set up the bitmap destination RECT, in client coordinates.
            Dim RectBitmap As Rectangle = New Rectangle(new_dest, sbdevent.Bounds.Size)
            ' Recalculate the icon's destination rect so that the
            ' icon is centered vertically and doesn't overlap the side panel border.
            Dim RectIcon As Rectangle = New Rectangle(0, 0, 0, 0)
            If (panelIcon IsNot Nothing) Then
                ' Integer division truncates toward zero. An icon at least as tall as the panel
                ' keeps the full rectangle. A 16-pixel icon in a 20-pixel panel gives -2, so the
                ' rectangle shrinks by 2 at top and bottom and the icon is centred.
                Dim dwLeft As Integer = (panelIcon.Height - RectBitmap.Height) \ 2
                If (dwLeft >= 0) Then
                    RectIcon = New Rectangle(RectBitmap.Location, RectBitmap.Size)
                Else
                    ' Center vertically.
                    RectIcon = Rectangle.Inflate(RectBitmap, 0, dwLeft)
                End If
                ' Set the icon width.
                RectIcon.Width = panelIcon.Width
                ' Move the icon away from the left border.
                RectIcon.X += 1
                ' DrawImageUnscaled draws at the image's own size from the rectangle's top-left
                ' corner.
                Using iconBitmap As Bitmap = panelIcon.ToBitmap()
                    sbdevent.Graphics.DrawImageUnscaled(iconBitmap, RectIcon)
                End Using
            End If

            If (sbdevent.Panel.Text <> String.Empty) Then
                Dim rect As Rectangle
                If (sbdevent.Font IsNot Nothing) Then
                    ' This uses the same centring as the icon, based on the event font height. A
                    ' font taller than the bounds grows the rectangle instead.
                    Dim dwLeft As Integer = (sbdevent.Font.Height - RectBitmap.Height) \ 2
                    ' The adjusted text RECT.
                    rect = Rectangle.Inflate(RectBitmap, 0, dwLeft)
                Else
                    rect = New Rectangle(RectBitmap.Location, RectBitmap.Size)
                End If  ' (sbdevent.Font IsNot Nothing)

                ' Adjust the RECT X coordinate for text drawing. It shouldn't overlap
                ' the icon.
                If (Not RectIcon.IsEmpty) Then
                    ' Text starts after the icon plus border-array element 2 and runs to the right
                    ' edge of the bounds.
                    Dim Border As Integer() = GetStatusbarBorders()
                    Dim BorderRightWidth As Integer = Border(2)
                    rect.X = RectIcon.Right + BorderRightWidth
                    rect.Width = (RectBitmap.Right - rect.X)
                End If

                Dim rectfText As RectangleF
                rectfText = New RectangleF(rect.X, rect.Y, rect.Width, rect.Height)
                ' At last, draw the text.
                Using textBrush As New SolidBrush(Me.ForeColor)
                    sbdevent.Graphics.DrawString(sbdevent.Panel.Text, Me.Font, textBrush, rectfText)
                End Using
            End If  'sbdevent.Panel.Text <> String.Empty
        End Sub  'DrawPanel

        ''' <summary>
        ''' Sets up statusbar for appearance in VS .NET IDE. Only affects XP and higher. Comctl disregards this setting on pre-XP.
        ''' </summary>
        ''' <remarks>
        ''' Visual styles are turned off for control and all controls on it.
        ''' </remarks>
        Public Function SetNoVisualStyles() As Boolean
            ' Turn off visual styles.
            Dim result As Boolean = CGUIHelpers.SetNoWindowTheme(Me.Handle)
            If result Then
                ' Re-read after removing the theme, and before the two updates below, because both
                ' depend on m_VisualStyles.
                Me.m_VisualStyles = CGUIHelpers.IsWinXpOrGreater() AndAlso Not CGUIHelpers.GetWindowThemeByHandle(Me.Handle).Equals(IntPtr.Zero)
                ' So border style should be set up again.
                UpdateBorderStyle()
                UpdatePanelOwnerDraw()
            End If  ' result

            Return result
        End Function  'SetNoVisualStyles

        Public ReadOnly Property VisualStyles() As Boolean
            Get
                Return (m_VisualStyles)
            End Get
        End Property  'VisualStyles

        ''' <summary>
        ''' Without visual styles the native panel border is switched off for all panels. OnDrawItem
        ''' then draws a sunken border itself whenever PanelBorderStyle is not None.
        ''' </summary>
        Private Sub UpdateBorderStyle()
            Dim aBorderStyle As StatusBarPanelBorderStyle
            Dim aPanel As StatusBarPanel
            aBorderStyle = m_PanelBorderStyle
            If (Not (Me.m_VisualStyles)) Then
                aBorderStyle = StatusBarPanelBorderStyle.None
            End If

            For Each aPanel In Panels
                aPanel.BorderStyle = aBorderStyle
            Next aPanel
        End Sub  'UpdateBorderStyle

        ''' <summary>
        ''' Changes in BorderStyle may have repercussions.
        ''' </summary>
        ''' <remarks>
        ''' </remarks>
        Public Property PanelBorderStyle() As System.Windows.Forms.StatusBarPanelBorderStyle
            Get
                Return (m_PanelBorderStyle)
            End Get
            Set(ByVal Value As System.Windows.Forms.StatusBarPanelBorderStyle)
                m_PanelBorderStyle = Value
                UpdateBorderStyle()
                UpdatePanelOwnerDraw()
            End Set
        End Property  'PanelBorderStyle

        ''' <summary>
        '''     Updates values in call
        ''' </summary>
        ''' <remarks>
        ''' </remarks>
        Private Sub UpdatePanelOwnerDraw()
            ' With no panels, or with ShowPanels off, nothing changes. Owner drawing is on when
            ' panel and bar colours differ, for example White panels on a Control-coloured bar.
            ' Without visual styles it is also on when the border style or either width departs
            ' from the defaults.
            If ((Me.Panels.Count > 0) AndAlso (Me.ShowPanels = True)) Then
                Me.PanelOwnerDraw = (m_PanelBackColor.ToArgb <> m_BackColor.ToArgb) Or ((Not (Me.m_VisualStyles)) And ((m_PanelBorderStyle <> StatusBarPanelBorderStyle.None) Or (m_PanelBorderTopWidth <> m_DefaultPanelBorderTopWidth) Or (m_PanelBorderGapWidth <> m_DefaultPanelBorderGapWidth)))
            End If
        End Sub  'UpdatePanelOwnerDraw

        ''' <summary>
        '''     Updates values in call.
        ''' </summary>
        ''' <remarks>
        ''' </remarks>
        Private Sub UpdateGradientColor()
            ' Only evaluated while visual styles are on; otherwise the flag keeps its last value.
            ' The gradient is used whenever the bar colour is not SystemColors.Control or the
            ' panel colour differs from it.
            If (Me.m_VisualStyles) Then
                Me.m_GradientBackcolor = (m_BackColor.ToArgb <> SystemColors.Control.ToArgb) Or (m_PanelBackColor.ToArgb <> m_BackColor.ToArgb)
            End If
        End Sub  ' UpdateGradientColor

        Public Property PanelBackColor() As System.Drawing.Color
            Get
                Return (m_PanelBackColor)
            End Get
            Set(ByVal Value As System.Drawing.Color)
                ' Colours are compared by ARGB value, so Color.Red and Color.FromArgb(255, 0, 0)
                ' count as equal and trigger no update.
                If (m_PanelBackColor.ToArgb <> Value.ToArgb) Then
                    m_PanelBackColor = Value
                    UpdatePanelOwnerDraw()
                    UpdateGradientColor()
                End If
            End Set
        End Property  'PanelBackColor

        Public Property PanelBorderTopWidth() As Integer
            Get
                Return (m_PanelBorderTopWidth)
            End Get
            Set(ByVal Value As Integer)
                If (m_PanelBorderTopWidth <> Value) Then
                    m_PanelBorderTopWidth = Value
                    UpdatePanelOwnerDraw()
                End If
            End Set
        End Property  'PanelBorderTopWidth

        Public Property PanelBorderGapWidth() As Integer
            Get
                Return (m_PanelBorderGapWidth)
            End Get
            Set(ByVal Value As Integer)
                If (m_PanelBorderGapWidth <> Value) Then
                    m_PanelBorderGapWidth = Value
                    UpdatePanelOwnerDraw()
                End If
            End Set
        End Property

        Public Function GetPanelClientRectangle(ByVal aPanel As StatusBarPanel) As Rectangle
            ' Use Helper function and supply the panel properties to get the client's rectangle
            Dim BorderTopWidth As Integer = Me.m_PanelBorderTopWidth
            Dim BorderRightWidth As Integer = Me.m_PanelBorderGapWidth
            ' Without visual styles, a border style of None means no extra inset. Any other style
            ' insets the rectangle by 1 on each side to stay inside the 1-pixel sunken border, so
            ' 100 x 20 becomes 98 x 18 at X + 1, Y + 1.
            Dim BorderStyle3D As Boolean = (Me.m_PanelBorderStyle = StatusBarPanelBorderStyle.None)
            ' With visual styles the configured widths are ignored and fixed widths of 2 are used
            ' with no inset.
            If (Me.m_VisualStyles) Then
                BorderTopWidth = 2
                BorderRightWidth = 2
                BorderStyle3D = True
            End If

            Dim Rc As Rectangle = GetPanelClientRectangle(aPanel, BorderTopWidth, BorderRightWidth)

            If (Not (BorderStyle3D)) Then
                Rc = Rectangle.Inflate(Rc, -1, -1)
            End If

            Return Rc
        End Function  'GetPanelClientRectangle

        ''' <summary>
        ''' Always returns False and ignores writes. The grip is switched off on the base in the
        ''' constructor.
        ''' </summary>
        Public Shadows Property SizingGrip() As Boolean
            Get
                Return False
            End Get
            Set(ByVal Value As Boolean)
            End Set
        End Property  'SizingGrip

        ''' <summary>
        ''' Shadows the inherited BackColor, so code holding the control as Control or StatusBar
        ''' reaches the base property instead.
        ''' </summary>
        <BrowsableAttribute(True), DefaultValue(GetType(Color), "Control"), AmbientValue(GetType(Color), "Empty")> Public Shadows Property BackColor() As Color
            Get
                Return (m_BackColor)
            End Get
            Set(ByVal Value As Color)
                If (m_BackColor.ToArgb <> Value.ToArgb) Then
                    ' The stored colour changes together with the native control's.
                    If SetStatusbarBackcolor(Value) Then
                        m_BackColor = Value
                        UpdatePanelOwnerDraw()
                        UpdateGradientColor()
                    End If
                End If
            End Set
        End Property  'BackColor
#End Region

#Region "Own eventhandlers"

        ''' <summary>
        '''     Paints the gradient background, or clears the area around the owner-drawn panels.
        ''' </summary>
        ''' <param name="e"></param>
        ''' <remarks>
        '''     Erasing background of client area.  This is used in WM_PAINT.
        ''' </remarks>
        Protected Overloads Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
            ' Paint gradients if applicable.
            If (Me.m_VisualStyles) AndAlso (Me.m_GradientBackcolor) Then
                Dim BackColor1 As Color = m_BackColor
                Dim BackColor2 As Color = m_PanelBackColor

                ' LinearGradientBrush throws for a rectangle with zero width or height, so empty
                ' clips are skipped.
                If ((e.ClipRectangle.Height > 0) And (e.ClipRectangle.Width > 0)) Then
                    ' The gradient runs top to bottom from BackColor to PanelBackColor, shaped by
                    ' the blend tables.
                    Dim brush As LinearGradientBrush = New LinearGradientBrush(e.ClipRectangle, BackColor1, BackColor2, LinearGradientMode.Vertical)
                    Dim blend As Blend = New Blend()
                    blend.Factors = vsXpBlendFactors
                    blend.Positions = vsXpBlendPositions
                    brush.Blend = blend
                    e.Graphics.FillRectangle(brush, e.ClipRectangle)
                    brush.Dispose()
                End If  ' ((e.ClipRectangle.Height > 0) And (e.ClipRectangle.Width > 0))
            ElseIf (Me.m_PanelOwnerDraw) Then
                Dim new_panel As StatusBarPanel
                Dim rectClientPanel As Rectangle
                Dim new_rect As Rectangle

                ' Exclude all panels from erase.
                For Each new_panel In Me.Panels
                    ' Each panel's area is excluded so Clear below paints only the gaps between
                    ' panels. The panel interiors are left to OnDrawItem.
                    rectClientPanel = Me.GetPanelClientRectangle(new_panel, m_PanelBorderTopWidth, m_PanelBorderGapWidth)

                    ' The border ring is excluded too: under Mono OnDrawItem has drawn it before.
                    new_rect = rectClientPanel

                    e.Graphics.ExcludeClip(new_rect)
                Next new_panel
                e.Graphics.Clear(Me.BackColor)
            End If
        End Sub  '  OnPaint


        ''' <summary>
        '''     Draws the background and border of an owner-drawn panel.
        ''' </summary>
        ''' <remarks>
        ''' </remarks>
        Protected Overloads Overrides Sub OnDrawItem(ByVal sbdievent As System.Windows.Forms.StatusBarDrawItemEventArgs)
            ' Do this if we're on XP as winforms will paint the background:
            If (Me.m_VisualStyles) Then
                ' Under visual styles the base raises DrawItem with the original bounds and no
                ' extra fill or border.
                MyBase.OnDrawItem(sbdievent)
                Return
            End If


            ' Draws through the event's Graphics (a CreateGraphics drawing is painted over under
            ' Mono). Its clip is reset in Finally after the DrawItem handlers return.
            Dim grfx As Graphics = sbdievent.Graphics
            Try
                Dim RcClientPanel As Rectangle = Me.GetPanelClientRectangle(sbdievent.Panel, m_PanelBorderTopWidth, m_PanelBorderGapWidth)

                Dim new_rect As Rectangle = RcClientPanel
                ' Control border still drawn between panels even if border is set to none.
                If (m_PanelBorderStyle <> StatusBarPanelBorderStyle.None) Then
                    new_rect = Rectangle.Inflate(RcClientPanel, -1, -1)
                End If

                If (Not (grfx) Is Nothing) Then
                    ' Fill the drawing region with the ownerdraw backcolor.
                    Dim aBrush As Brush = New SolidBrush(m_PanelBackColor)
                    grfx.FillRectangle(aBrush, new_rect)
                    aBrush.Dispose()

                    ' The border goes on the uninset rectangle, just outside the filled area.
                    If (m_PanelBorderStyle <> StatusBarPanelBorderStyle.None) Then
                        ' ControlPaint handles the vertical drawing code.
                        ControlPaint.DrawBorder3D(grfx, RcClientPanel, Border3DStyle.SunkenOuter)
                    End If
                End If  ' (grfx is nothing == false)

                ' Set the clip to the actual rectangle.
                grfx.SetClip(new_rect)
                ' Set the new clip region for the panel.
                Dim new_sbdie As System.Windows.Forms.StatusBarDrawItemEventArgs = New StatusBarDrawItemEventArgs(grfx, sbdievent.Font, new_rect, sbdievent.Index, sbdievent.State, sbdievent.Panel)
                sbdievent = new_sbdie
                MyBase.OnDrawItem(sbdievent)
            Finally
                If (Not (grfx) Is Nothing) Then
                    grfx.ResetClip()
                End If
            End Try
        End Sub  'OnDrawItem


        ''' <summary>
        '''     Paints gradient backcolor or owner-drawn panels itself.
        ''' </summary>
        ''' <param name="m"></param>
        ''' <remarks>
        ''' </remarks>
        Protected Overloads Overrides Sub WndProc(ByRef m As Message)
            ' Handle ourselves.
            If (Me.m_PanelOwnerDraw Or ((Me.m_VisualStyles) And (Me.m_GradientBackcolor))) Then
                ' Handled only while owner drawing or the gradient is active. Otherwise every
                ' message goes straight to the base.
                Select Case (m.Msg)
                    Case 15 ' WM_PAINT
                        ' Double buffering and painting in WM_PAINT are on only while this message
                        ' is handled and are turned off again below.
                        Me.SetStyle(ControlStyles.DoubleBuffer, True)
                        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
                        Dim grfx As Graphics = Graphics.FromHwnd(m.HWnd)
                        ' The rectangle passed in covers the whole control, so OnPaint fills or
                        ' clears everything. The message then still reaches the base call at the
                        ' end, which paints the panels.
                        Me.OnPaint(New PaintEventArgs(grfx, New Rectangle(0, 0, Me.Width, Me.Height)))
                        grfx.Dispose()
                        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, False)
                        Me.SetStyle(ControlStyles.DoubleBuffer, False)
                        Me.Invalidate(True)

                    Case 20, 133 ' WM_ERASEBKGND, WM_NCPAINT
                        Me.SetStyle(ControlStyles.DoubleBuffer, True)
                        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
                        MyBase.WndProc(m)
                        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, False)
                        Me.SetStyle(ControlStyles.DoubleBuffer, False)
                        ' Returns so the message is not passed to the base a second time.
                        Return

                    Case 1039
                        ' The message still reaches the base call below, only with LParam cleared.
                        If (Not (Me.m_VisualStyles)) Then
                            ' Buggy  workaround - force values from not visible statusbar with panels to false.
                            m.LParam = IntPtr.Zero
                        End If
                End Select
            End If  ' Me.m_PanelOwnerDraw or (Me.m_VisualStyles and Me.m_GradientBackcolor)
            MyBase.WndProc(m)
        End Sub  'WndProc

        Private Sub CColoredStatusbar_DrawItem(ByVal sender As Object, ByVal sbdevent As StatusBarDrawItemEventArgs) Handles MyBase.DrawItem
            ' Every DrawItem ends here, including the one OnDrawItem raises with inset bounds.
            DrawPanel(sbdevent)
        End Sub  'CColoredStatusbar_DrawItem
#End Region

    End Class  'CColoredStatusbar
End Namespace  'MIDETRA.DTM.GUI.Controls.StatusBar
