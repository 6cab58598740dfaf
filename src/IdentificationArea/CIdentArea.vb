' Shows a device identification strip: a device picture, a company picture and three rows, each
' with a caption and a value. Mediator events arrive through UpdateGUI. A device-ident change
' loads the localized texts, row values, images, click URLs and colour configuration, then
' resolves the additional-info parameter that drives row 3. The image and information helper
' objects raise change events, and the handlers below copy those changes onto the picture boxes,
' labels, tooltips and layout panels. Label paint handlers redraw text with ellipsis trimming. A
' one-shot timer undoes the colour flash that marks a changed row-3 value.
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Windows.Forms
Imports System.Drawing

Imports MIDETRA.DTM.GUI.Interface
Imports MIDETRA.DTM.GUI.Interface.Remoting
Imports MIDETRA.DTM.Global.Tracing
Imports MIDETRA.DTM.GUI.Pattern.Mediator
Imports MIDETRA.DTM.GUI.Controls.ApplicationArea

Namespace IdentificationArea
<TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))> _
Partial Public Class CIdentArea
    Inherits CCommonGUIColleague

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Must run after InitializeComponent, because it reads the picture box images that the
        ' designer code assigns.
        PostInitializeComponent()
    End Sub

#Region "Attributes"

    ''' <summary>
    ''' WithEvents lets the ImageChanged and URLChanged handlers below keep the picture box, tooltip
    ''' and cursor in step with this object.
    ''' </summary>
    Private WithEvents m_DeviceImage As CIdentAreaImage = New CIdentAreaImage
    Private WithEvents m_CompanyImage As CIdentAreaImage = New CIdentAreaImage
    ''' <summary>
    ''' Its Margin, row, column and tooltip events are handled below and pushed onto the row labels
    ''' and panels.
    ''' </summary>
    Private WithEvents m_DeviceInformation As CIdentAreaInformation = New CIdentAreaInformation

    ''' <summary>
    ''' Parameter that fills row 3. GetAdditionalInfo resets it on each ident change; while it is
    ''' Nothing, the row-3 and value-icon updates do nothing.
    ''' </summary>
    Private m_InfoLineParameter As IGUIParameter
    ''' <summary>
    ''' Last row-3 text seen while flashing is enabled. Nothing until the first such update, so the
    ''' first value only gets recorded and is never flashed.
    ''' </summary>
    Private m_InfoLineLastValue As String = Nothing
    ''' <summary>
    ''' Value icons keyed by the icon index as a string, for example "3". Filled from
    ''' eGUI_EV_ValueIconIndexDefined events.
    ''' </summary>
    Private m_ValueImageList As Hashtable

    ''' <summary>
    ''' A System.Timers.Timer raises Elapsed on a thread-pool thread, so its handler has to marshal
    ''' back to the UI thread before touching labels.
    ''' </summary>
    Private WithEvents m_AddInfoUpdateFlashTimer As System.Timers.Timer = New System.Timers.Timer
    ''' <summary>
    ''' Colour.Empty (the default) turns colour flashing off. A usable value comes from the
    ''' ADD_INFO_UPDATE_FLASH_FORECOLOR configuration entry.
    ''' </summary>
    Private m_AddInfoUpdateFlashForecolor As Drawing.Color
    ''' <summary>
    ''' Read together with the flash colour to decide whether row-3 value changes are tracked and
    ''' the timer started.
    ''' </summary>
    Private m_AddInfoUpdateFlashShowImage As Boolean

    ''' <summary>
    ''' Environment of the last ident event that carried a data server. While it is Nothing,
    ''' OpenDocument skips the private-dialog check.
    ''' </summary>
    Private m_Environment As IGUIAppEnvironment

    ''' <summary>
    ''' Localized warning loaded by GetDictionaryText and shown by OpenDocument when private dialogs
    ''' are disabled.
    ''' </summary>
    Private m_GuiMsgPrivateDialogNotYetEnable As String

#End Region

#Region "Properties"
    ''' <summary>
    ''' Content serialization makes the designer write out the helper object's own properties
    ''' instead of replacing the read-only reference.
    ''' </summary>
    <DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content)> _
    Public ReadOnly Property DeviceImage() As CIdentAreaImage
        Get
            Return Me.m_DeviceImage
        End Get
    End Property

    <DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content)> _
    Public ReadOnly Property CompanyImage() As CIdentAreaImage
        Get
            Return Me.m_CompanyImage
        End Get
    End Property

    <DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content)> _
    Public ReadOnly Property DeviceInformation() As CIdentAreaInformation
        Get
            Return m_DeviceInformation
        End Get
    End Property
#End Region

#Region "Methods"

    ''' <summary>
    ''' Seeds the helper objects with the pictures set in the designer, so they start out matching
    ''' the picture boxes.
    ''' </summary>
    Private Sub PostInitializeComponent()
        Me.m_DeviceImage.Image = Me.pictDevice.Image
        Me.m_CompanyImage.Image = Me.pictCompany.Image
    End Sub

    ''' <summary>
    ''' Sizes the panel to the image width divided by 0.8, that is 1.25 times the image. For
    ''' example, an 80 px image gives a 100 px panel. A missing image leaves the panel width
    ''' unchanged.
    ''' </summary>
    Private Sub AdjustPanelWidthByImage(ByVal aImage As Image, ByVal aContainerWidth As Integer, ByVal aPanel As Panel)
        If aImage Is Nothing Then Return

        Dim MaxImgeWidth As Integer = aContainerWidth / 3
        Dim MaxImageToMarginRatio As Integer = aContainerWidth / 8
        Const MinImageToMarginRatio As Double = 0.8
        ' The Double quotient is rounded on assignment to Integer. For example, 81 / 0.8 = 101.25
        ' gives 101.
        Dim PnlMargin As Integer = aImage.Width / MinImageToMarginRatio
        aPanel.Width = PnlMargin
    End Sub

    ''' <summary>
    ''' Opens a local file or a web address with the shell. Anything that is neither an existing
    ''' file nor URL-like raises FileNotFoundException, and the click handlers catch it.
    ''' </summary>
    Private Sub OpenDocument(ByVal filename As String)

        ' Checked first, so a disabled private dialog shows the localized message and never
        ' touches the file system.
        If Not m_Environment Is Nothing AndAlso Not m_Environment.PrivateDialogEnabled Then
            m_Environment.DisplayMessage(m_GuiMsgPrivateDialogNotYetEnable, Nothing, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, Nothing, Nothing)
            Exit Sub
        End If

        If filename.IndexOf("/") = -1 And filename.IndexOf("\") = -1 And filename.IndexOf("www.") = -1 And filename.Length > 0 Then
            filename = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location) + "\" + filename
        End If

        If (System.IO.File.Exists(filename)) Or filename.IndexOf("://") >= 0 Or filename.IndexOf("www.") >= 0 Then
            System.Diagnostics.Process.Start(filename)
        Else
            Dim ex As New System.IO.FileNotFoundException(Nothing, filename)
            Throw (ex)
        End If
    End Sub

    ''' <summary>
    ''' Keeps at least three font heights of space for the rows inside the margin. Example: client
    ''' height 60 and font height 13 give MinHeight 39. A margin of 15 leaves 30, which is below 39,
    ''' so the margin becomes (60-39)/2 = 10.5, which rounds to 10 and leaves 40.
    ''' </summary>
    Private Sub ValidateMargin()
        Dim Margin As Integer = Me.DeviceInformation.Margin
        Dim ClientHeight As Integer = Me.pnlLines.ClientSize.Height
        Dim MinHeight As Integer = Me.Font.Height * 3
        If (ClientHeight - (Margin * 2)) < MinHeight Then
            Margin = (ClientHeight - MinHeight) / 2
        End If
        ' When the panel is shorter than MinHeight, the formula above goes negative, so the margin
        ' is clamped to zero.
        If Margin < 0 Then
            Margin = 0
        End If

        ' Only a changed value is written back, so a margin that is already valid triggers no
        ' further margin handling.
        If Not Margin = Me.DeviceInformation.Margin Then
            Me.DeviceInformation.Margin = Margin
        End If
    End Sub

    ''' <summary>
    ''' Insets the margin panel by the margin on all four sides. For example, a 300x60 lines panel
    ''' with margin 10 gives bounds (10, 10, 280, 40).
    ''' </summary>
    Private Sub UpdatePnlLines()
        Dim Margin As Integer = Me.DeviceInformation.Margin
        Dim DoubleMargin As Integer = Margin * 2
        Me.pnlLinesMargin.SetBounds(Margin, Margin, Me.pnlLines.Width - DoubleMargin, Me.pnlLines.Height - DoubleMargin)
    End Sub

    ''' <summary>
    ''' Repaints a label's text with ellipsis trimming and, if it fits, its image. Returns True when
    ''' the text is wider than the space left for it. Disposes the StringFormat it is given, so
    ''' callers must pass a fresh one.
    ''' </summary>
    Private Function ShowStringTrimming(ByVal e As System.Windows.Forms.PaintEventArgs, _
                                        ByVal aText As String, _
                                        ByVal aTextFont As Font, _
                                        ByVal aTextForeColor As Drawing.Color, _
                                        ByVal aTextBackColor As Drawing.Color, _
                                        ByVal aTextRect As Rectangle, _
                                        ByVal aTextFormat As Drawing.StringFormat, _
                                        ByVal aImage As Image, _
                                        Optional ByVal aImageAlignment As ContentAlignment = ContentAlignment.MiddleLeft) As Boolean

        Dim TextBrush As New SolidBrush(aTextForeColor)
        Dim tLoc As New PointF(aTextRect.X, aTextRect.Y)
        Dim tSize As SizeF
        Dim rSize As New SizeF(aTextRect.Width, aTextRect.Height)
        Dim rRect As New RectangleF(tLoc, rSize)
        Dim iLoc As New PointF(0, 0)
        Dim iSize As SizeF
        Dim thereIsImage As Boolean
        Dim showEllipsis As Boolean
        Dim rRectF As RectangleF

        aTextFormat.Trimming = StringTrimming.EllipsisCharacter
        aTextFormat.FormatFlags = Drawing.StringFormatFlags.NoClip

        ' Measuring at a point rather than in a rectangle gives the full single-line width, which
        ' is then compared with the available width.
        tSize = e.Graphics.MeasureString(aText, aTextFont, tLoc, aTextFormat)

        ' The image is used only when the rectangle is wider than it. Its width is taken from the
        ' text area, and it is centred vertically.
        If Not aImage Is Nothing AndAlso aTextRect.Width > aImage.Width Then
            iSize = New SizeF(aImage.Width, aImage.Height)
            rSize.Width = rSize.Width - iSize.Width
            iLoc.Y = (rSize.Height - iSize.Height) / 2

            ' MiddleRight puts the image at the right end of the shortened text area. Any other
            ' alignment puts it at x = 0 and shifts the text right by the image width. Example:
            ' width 200 with a 16x16 image leaves 184 for text, and a right-aligned image is drawn
            ' at x = 184.
            If aImageAlignment = ContentAlignment.MiddleRight Then
                iLoc.X = rSize.Width
            Else
                tLoc = New PointF(rRect.X + iSize.Width, aTextRect.Y)
            End If

            rRectF = New RectangleF(tLoc, rSize)
            rRect = rRectF
            thereIsImage = True
        End If

        ' Fitting text without an image is left as the label painted it. Otherwise the area is
        ' cleared and redrawn, so the ellipsis and the image placement replace the default
        ' drawing.
        If tSize.Width > rSize.Width Or thereIsImage Then
            e.Graphics.Clear(aTextBackColor)
            e.Graphics.DrawString(aText, aTextFont, TextBrush, rRect, aTextFormat)
            If thereIsImage Then e.Graphics.DrawImage(aImage, iLoc)
            ' Compared against the width left after reserving room for the image, so an image can
            ' be what causes truncation.
            showEllipsis = (tSize.Width > rSize.Width)
        End If

        TextBrush.Dispose()
        TextBrush = Nothing
        aTextFormat.Dispose()
        aTextFormat = Nothing

        Return showEllipsis
    End Function

    ''' <summary>
    ''' Maps the label's TextAlign onto the StringFormat. Only the Middle rows set vertical
    ''' centring; Top and Bottom rows keep whatever line alignment the format already had.
    ''' </summary>
    Private Function GetStringFormatAlignment(ByVal aLabel As Label, ByVal aStringFormat As Drawing.StringFormat) As Drawing.StringFormat
        Select Case aLabel.TextAlign
            Case ContentAlignment.MiddleCenter, ContentAlignment.MiddleLeft, ContentAlignment.MiddleRight
                aStringFormat.LineAlignment = Drawing.StringAlignment.Center
        End Select

        Select Case aLabel.TextAlign
            Case ContentAlignment.BottomLeft, ContentAlignment.MiddleLeft, ContentAlignment.TopLeft
                aStringFormat.Alignment = Drawing.StringAlignment.Near

            Case ContentAlignment.BottomCenter, ContentAlignment.MiddleCenter, ContentAlignment.TopCenter
                aStringFormat.Alignment = Drawing.StringAlignment.Center

            Case ContentAlignment.BottomRight, ContentAlignment.MiddleRight, ContentAlignment.TopRight
                aStringFormat.Alignment = Drawing.StringAlignment.Far
        End Select

        Return aStringFormat
    End Function

    ''' <summary>
    ''' Runs on every paint, so the tooltip follows resizes. While truncated, it shows the full
    ''' text, a line break, then the row's tooltip.
    ''' </summary>
    Private Sub ShowLabelStringTrimming(ByVal e As System.Windows.Forms.PaintEventArgs, ByVal aLabel As Label, ByVal aToolTipText As String)
        Dim isShowEllipsis As Boolean

        isShowEllipsis = ShowStringTrimming(e, aLabel.Text, aLabel.Font, aLabel.ForeColor, aLabel.BackColor, aLabel.ClientRectangle, GetStringFormatAlignment(aLabel, New StringFormat), aLabel.Image, aLabel.ImageAlign)

        If isShowEllipsis Then
            Me.ToolTip1.SetToolTip(aLabel, aLabel.Text & System.Environment.NewLine & aToolTipText)
        Else
            Me.ToolTip1.SetToolTip(aLabel, aToolTipText)
        End If
    End Sub

    ''' <summary>
    ''' Fetches every localized text in one call and spreads the results over the three rows and the
    ''' private-dialog message. A Nothing data server leaves all texts as they are.
    ''' </summary>
    Private Sub GetDictionaryText(ByVal aGUIDataServer As IGUIDataServer)
        If aGUIDataServer Is Nothing Then Return
        ' Get the language texts
        Dim ApplHash() As String
        ' The server result is read by the position of each key in this array. A new key needs its
        ' own lookup below, and the server must return one entry per key in the same order.
        Dim userInterfaceTexts() As String = {"GuiIdDevNameLabel", _
                                              "GuiIdDevDescLabel", _
                                              "GuiIdLine3Label", _
                                              "GuiIdLine3Text", _
                                              "GuiIdDevNameToolTip", _
                                              "GuiIdDevDescToolTip", _
                                              "GuiIdLine3ToolTip", _
                                              "GuiMsgPrivateDialogNotYetEnable"}

        ApplHash = aGUIDataServer.GetDictionaryTexts("", userInterfaceTexts)
        ' A missing dictionary is reported to the mediator, and the previous texts stay in place.
        If ApplHash Is Nothing Then
            ChangedGUI(New CGUIControlEventData("No language text defined", System.Reflection.MethodBase.GetCurrentMethod()), Me)
            Exit Sub
        End If


        Me.DeviceInformation.Line1.Label = ApplHash(Array.IndexOf(userInterfaceTexts, "GuiIdDevNameLabel"))
        Me.DeviceInformation.Line2.Label = ApplHash(Array.IndexOf(userInterfaceTexts, "GuiIdDevDescLabel"))
        Me.DeviceInformation.Line3.Label = ApplHash(Array.IndexOf(userInterfaceTexts, "GuiIdLine3Label"))
        ' This default row-3 value can later be replaced by the event's Line3Text or by the
        ' additional-info parameter.
        Me.DeviceInformation.Line3.Text = ApplHash(Array.IndexOf(userInterfaceTexts, "GuiIdLine3Text"))
        Me.DeviceInformation.Line1.ToolTipText = ApplHash(Array.IndexOf(userInterfaceTexts, "GuiIdDevNameToolTip"))
        Me.DeviceInformation.Line2.ToolTipText = ApplHash(Array.IndexOf(userInterfaceTexts, "GuiIdDevDescToolTip"))
        Me.DeviceInformation.Line3.ToolTipText = ApplHash(Array.IndexOf(userInterfaceTexts, "GuiIdLine3ToolTip"))
        m_GuiMsgPrivateDialogNotYetEnable = ApplHash(Array.IndexOf(userInterfaceTexts, "GuiMsgPrivateDialogNotYetEnable"))
    End Sub

    ''' <summary>
    ''' Applies each configuration entry by its key. Values are trimmed before parsing. Any entry
    ''' that is not applied is reported to the mediator.
    ''' </summary>
    Private Sub SetConfiguration(ByVal aConfEntries As Hashtable, ByVal applPath As String)
        Dim property_value As String
        Dim property_name As String
        Dim confItemExist As Boolean
        Dim confTypeExist As Boolean
        Dim confType As String

        For Each entryName As Object In aConfEntries.Keys
            property_name = CType(entryName, String)
            property_value = aConfEntries.Item(property_name).ToString.Trim

            confItemExist = False
            confTypeExist = False

            Select Case property_name
                Case "BACKCOLOR"
                    Dim configBackColor As Drawing.Color = CGUIHelpers.ColorFromConfiguration(property_value)
                    ' An unparsable colour comes back empty and is not applied, so the entry
                    ' counts as not set and gets reported.
                    If Not configBackColor.IsEmpty Then
                        Me.BackColor = configBackColor
                        confItemExist = True
                    End If
                Case "ADD_INFO_UPDATE_FLASH_FORECOLOR"
                    Dim addInfoUpdateFlashForecolor As Drawing.Color = CGUIHelpers.ColorFromConfiguration(property_value)
                    If Not addInfoUpdateFlashForecolor.IsEmpty Then
                        m_AddInfoUpdateFlashForecolor = addInfoUpdateFlashForecolor
                        confItemExist = True
                    End If
                ' Every key other than the two above lands here and is reported as a warning. A
                ' known key with an unusable colour is reported at INFO level instead.
                Case Else
                    confTypeExist = True
            End Select

            ' if it is a known configuration type but unknown configuration item
            ' or it is unknown-configuration type
            If Not confItemExist Then
                ' Every message from this method names the Companies table the entries come from.
                confType = System.Enum.GetName(GetType(TableNames), TableNames.Companies)

                If confTypeExist Then
                    ChangedGUI(New CGUIControlEventData(String.Format(CGUIMessages.Item(CGUIMessages.Keys.UnknownConf), confType, property_name), _
                                                        System.Reflection.MethodBase.GetCurrentMethod, ITracer.RTSeverity.WARNING), Me)
                Else
                    ChangedGUI(New CGUIControlEventData(String.Format(CGUIMessages.Item(CGUIMessages.Keys.UnknownConfType), confType, property_name), _
                                                        System.Reflection.MethodBase.GetCurrentMethod, ITracer.RTSeverity.INFO), Me)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Resolves the parameter that drives row 3. Without a data server it returns before the reset,
    ''' so the previous parameter stays in use.
    ''' </summary>
    Private Sub GetAdditionalInfo(ByVal aIdentAreaEventData As CIdentEventData)
        Dim GUIDataServer As IGUIDataServer
        Dim GUIMirror As IGUIMirror
        Dim InfoParameter As IGUIParameter

        GUIDataServer = aIdentAreaEventData.GUIDataServer
        If GUIDataServer Is Nothing Then Exit Sub

        GUIMirror = GUIDataServer.Mirror

        m_InfoLineParameter = Nothing
        ' The parameter is cleared before the lookup, so a mirror that no longer has it stops the
        ' row-3 updates.
        InfoParameter = GUIMirror.GetParameter("_MAIN.ADDITIONAL_INFO_LINE")

        If InfoParameter Is Nothing Then
            Exit Sub
        End If

        ' A parameter whose Name equals the lookup key is not kept. Only one returned under a
        ' different name drives row 3.
        If Not InfoParameter.Name = "_MAIN.ADDITIONAL_INFO_LINE" Then
            m_InfoLineParameter = InfoParameter
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds row 3 from the parameter. Example: Label "Temperature", ShortName "T1", Value
    ''' "21.5", Unit "°C" gives the caption "Temperature (T1)" and the text "21.5 [°C]". A changed
    ''' value may also flash, and the value icon is then refreshed.
    ''' </summary>
    Private Sub UpdateAdditionalInfoLine()
        If m_InfoLineParameter Is Nothing Then Exit Sub

        Dim infocon As CComponents
        Dim line3 As CIdentAreaLine
        Dim flashAddInfoLine As Boolean

        Me.DeviceInformation.Line3.Label = m_InfoLineParameter.Label
        If m_InfoLineParameter.ShortName.Length > 0 Then
            line3 = Me.DeviceInformation.Line3
            line3.Label &= " (" & m_InfoLineParameter.ShortName & ")"
        End If

        infocon = New CComponents
        ' A new bitmap is built on every update, and the previous one released; the source icon is
        ' drawn at the right end of the label.
        Dim previousImage As Image = Me.lblLine3Label.Image
        ' The copied bitmap belongs to the label. The new one is assigned before the old one is
        ' disposed, so the label never holds a disposed image.
        Me.lblLine3Label.Image = New Bitmap(infocon.GetSourceImage(m_InfoLineParameter.Source))
        If previousImage IsNot Nothing Then previousImage.Dispose()
        Me.lblLine3Label.ImageAlign = ContentAlignment.MiddleRight

        Me.DeviceInformation.Line3.Text = m_InfoLineParameter.Value


        If m_InfoLineParameter.Unit.Length > 0 Then
            line3 = Me.DeviceInformation.Line3
            line3.Text &= " " & "[" & m_InfoLineParameter.Unit & "]"
        End If

        flashAddInfoLine = Not m_AddInfoUpdateFlashForecolor.Equals(Drawing.Color.Empty)
        ' Without a flash colour and without the show-image flag, changes are neither tracked nor
        ' flashed, and the last value is not updated.
        If flashAddInfoLine Or (m_AddInfoUpdateFlashShowImage) Then
            If Not m_InfoLineLastValue Is Nothing Then
                If Not m_InfoLineLastValue = Me.DeviceInformation.Line3.Text Then
                    ' Only parameters from CONFIGURATION flash. Values from other sources are
                    ' recorded without any visual cue.
                    If m_InfoLineParameter.Source = ParameterSource.CONFIGURATION Then

                        If flashAddInfoLine Then
                            Me.lblLine3Label.ForeColor = m_AddInfoUpdateFlashForecolor
                            Me.lblLine3Text.ForeColor = m_AddInfoUpdateFlashForecolor
                        End If

                        ' A one-shot two-second timer. Its Elapsed handler restores the control's
                        ' ForeColor on both row-3 labels.
                        m_AddInfoUpdateFlashTimer.Interval = 2000
                        m_AddInfoUpdateFlashTimer.AutoReset = False
                        m_AddInfoUpdateFlashTimer.Start()
                    End If
                End If
            End If
            m_InfoLineLastValue = Me.DeviceInformation.Line3.Text
        End If

        UpdateAdditionalInfoLineValueIcon()
    End Sub

    ''' <summary>
    ''' Puts the icon for the parameter's ValueIconIndex on the row-3 value label. A negative index,
    ''' a missing table or a missing key keeps the current image; a missing key or a wrong type is
    ''' traced as a warning.
    ''' </summary>
    Private Sub UpdateAdditionalInfoLineValueIcon()
        If m_InfoLineParameter Is Nothing Then Exit Sub
        If m_ValueImageList Is Nothing Then Exit Sub
        If m_InfoLineParameter.ValueIconIndex < 0 Then Exit Sub

        Dim IconImage As Icon
        Dim key As String = m_InfoLineParameter.ValueIconIndex.ToString

        If Not m_ValueImageList.ContainsKey(key) Then
            GUITrace("Value icon index does not exist: index = " & key, System.Reflection.MethodBase.GetCurrentMethod, ITracer.RTSeverity.WARNING)
            Exit Sub
        Else
            ' The exact type must be Icon; GetType.Equals does not accept subclasses.
            If Not m_ValueImageList(key).GetType.Equals(GetType(Icon)) Then
                GUITrace("Wrong type of value icon: index= " & key, System.Reflection.MethodBase.GetCurrentMethod, ITracer.RTSeverity.WARNING)
                Exit Sub
            End If
        End If

        IconImage = CType(m_ValueImageList(key), Icon)

        Dim previousImage As Image = Me.lblLine3Text.Image
        ' The converted bitmap replaces the old one before the old one is disposed, following the
        ' same ownership rule as the caption icon.
        Me.lblLine3Text.Image = IconImage.ToBitmap
        If previousImage IsNot Nothing Then previousImage.Dispose()

    End Sub

    ''' <summary>
    ''' Dispatches mediator events by EventId and always returns OK. Unknown events are ignored.
    ''' </summary>
    Public Overrides Function UpdateGUI(ByVal aEventData As CGUIEventData) As CGUIEventData.eResult

        Dim lResult As CGUIEventData.eResult = CGUIEventData.eResult.OK
        Select Case aEventData.EventId
            'Synchronize Application  (button pressed, etc.)
            Case CGUIEventData.eGUIEventId.eGUI_EV_DeviceIdentChanged
                Dim IdentEvent As CIdentEventData = CType(aEventData, CIdentEventData)
                ' Texts are loaded first so that the event's own row values below can overwrite
                ' the dictionary defaults.
                GetDictionaryText(IdentEvent.GUIDataServer)
                Me.DeviceInformation.Line1.Text = IdentEvent.Line1Text
                Me.DeviceInformation.Line2.Text = IdentEvent.Line2Text
                ' An empty Line3Text keeps the dictionary or earlier row-3 text.
                If Not IdentEvent.Line3Text = "" Then Me.DeviceInformation.Line3.Text = IdentEvent.Line3Text

                ' Both picture boxes become visible even when their image is cleared to Nothing.
                Me.pictCompany.Visible = True
                If Not IdentEvent.CompanyImagePath.Equals(String.Empty) Then
                    ' Loading from the path throws if the file cannot be read, and GDI+ keeps the
                    ' file open while the bitmap is alive.
                    Me.CompanyImage.Image = New Bitmap(IdentEvent.CompanyImagePath)
                Else
                    Me.CompanyImage.Image = Nothing
                End If

                Me.pictDevice.Visible = True
                If Not IdentEvent.DeviceImagePath.Equals(String.Empty) Then
                    Me.DeviceImage.Image = New Bitmap(IdentEvent.DeviceImagePath)
                Else
                    Me.DeviceImage.Image = Nothing
                End If

                ' Setting the URLs triggers the URLChanged handlers, which update the tooltip and
                ' the hand cursor.
                CompanyImage.URL = IdentEvent.CompanyImageUrlPath
                DeviceImage.URL = IdentEvent.DeviceImageUrlPath

                ' Configuration is applied only when entries exist. This path reads the data
                ' server's mirror, so such events must carry a data server.
                If Not IdentEvent.ConfigurationEntries Is Nothing AndAlso IdentEvent.ConfigurationEntries.Count > 0 Then
                    Dim GUIMirror As IGUIMirror = IdentEvent.GUIDataServer.Mirror
                    SetConfiguration(IdentEvent.ConfigurationEntries, GUIMirror.Environment.ApplicationPath)
                End If

                ' GetAdditionalInfo has to run first, because UpdateAdditionalInfoLine reads the
                ' parameter it stores.
                GetAdditionalInfo(IdentEvent)
                UpdateAdditionalInfoLine()

                ' Stored after the lookups; from here on OpenDocument applies the private-dialog
                ' check. An event without a data server keeps the previous environment.
                If Not IdentEvent.GUIDataServer Is Nothing Then m_Environment = IdentEvent.GUIDataServer.Mirror.Environment

            Case CGUIEventData.eGUIEventId.eGUI_EV_R_ToolBarButtonChanged
                Dim toolBarData As Controls.ToolBar.CToolBarEventData = CType(aEventData, Controls.ToolBar.CToolBarEventData)
                Select Case toolBarData.Button.Key
                    Case ToolBar.ToolBarButtons.ShowIdentArea.ToString
                        ' A pushed ShowIdentArea button hides the area. The VisibleChanged handler
                        ' then reports the new state.
                        Me.Visible = Not toolBarData.Button.Pushed
                End Select

            Case CGUIEventData.eGUIEventId.eGUI_EV_HelpSettingChanged
                Dim controlEventData As CGUIControlEventData = CType(aEventData, CGUIControlEventData)
                ' A help setting change reloads only the localized texts and tooltips.
                GetDictionaryText(controlEventData.GUIDataServer)

            Case CGUIEventData.eGUIEventId.eGUI_EV_UpdateAdditionalInfoLine
                UpdateAdditionalInfoLine()

            Case CGUIEventData.eGUIEventId.eGUI_EV_ValueIconIndexDefined
                Dim applAreaEventData As CApplAreaEventData = CType(aEventData, CApplAreaEventData)
                ' The icon table is replaced and then reapplied at once, so an icon index that was
                ' already set shows its icon straight away.
                CGUIHelpers.CopyHashTable(applAreaEventData.ValueImageList, m_ValueImageList)
                UpdateAdditionalInfoLineValueIcon()

            Case Else
                'do nothing
        End Select

        Return lResult

    End Function
#End Region

#Region "Event Handlers"
    Private Sub CIdentArea_ShowToolTipsChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ShowToolTipsChanged
        ' The tooltip component follows the control's ShowToolTips setting.
        Me.ToolTip1.Active = CType(sender, CIdentArea).ShowToolTips
    End Sub

    Private Sub CIdentArea_FontChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.FontChanged
        ' The minimum row height depends on the font, so the margin is checked again.
        ValidateMargin()
    End Sub

    Private Sub CIdentArea_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
        ' Tells the mediator whether the area is now shown. The reply is not acted on.
        Dim identEvent As New CIdentEventData(CGUIEventData.eGUIEventId.eGUI_EV_R_IdentAreaStatusChanged)
        With CType(sender, CIdentArea)
            identEvent.Visible = .Visible
        End With

        Select Case ChangedGUI(identEvent, Me)
            Case CGUIEventData.eResult.OK
        End Select

    End Sub

    Private Sub CIdentArea_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        Me.ChangedGUI(New CGUIControlEventData("", System.Reflection.MethodBase.GetCurrentMethod), Me)
    End Sub

    Private Sub CIdentArea_Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles Me.Layout
        ' Both side panels are resized on every layout pass, from their current pictures.
        Me.AdjustPanelWidthByImage(Me.pictDevice.Image, Me.Width, Me.pnlDevice)
        Me.AdjustPanelWidthByImage(Me.pictCompany.Image, Me.Width, Me.pnlCompany)
    End Sub

    Private Sub ToolTipReactivateOnClick()
        ' Enforce showing at new position close the existing tooltip
        Me.ToolTip1.Active = False
        Me.ToolTip1.Active = True
    End Sub
    ''' <summary>
    ''' Failures from OpenDocument, such as a missing file or a shell error, go to the mediator
    ''' instead of escaping the click. The tooltip is reset either way.
    ''' </summary>
    Private Sub pictDevice_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles pictDevice.Click
        Try
            If Not m_DeviceImage.URL = "" Then OpenDocument(m_DeviceImage.URL)
        Catch ex As Exception
            Me.ChangedGUI(New CGUIControlEventData(ex, System.Reflection.MethodBase.GetCurrentMethod), Me)
        Finally
            ToolTipReactivateOnClick()
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as the device picture, using the company URL.
    ''' </summary>
    Private Sub pictCompany_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles pictCompany.Click
        Try
            If Not m_CompanyImage.URL = "" Then OpenDocument(m_CompanyImage.URL)
        Catch ex As Exception
            Me.ChangedGUI(New CGUIControlEventData(ex, System.Reflection.MethodBase.GetCurrentMethod), Me)
        Finally
            ToolTipReactivateOnClick()
        End Try
    End Sub

    Private Sub pnlLines_BackColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles pnlLines.BackColorChanged
        ' The inset panel copies the background so the margin area looks seamless.
        Me.pnlLinesMargin.BackColor = Me.pnlLines.BackColor
    End Sub

    Private Sub pnlLines_Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles pnlLines.Layout
        ' Each layout of the lines panel reapplies the inset for the current margin.
        UpdatePnlLines()
    End Sub

    Private Sub pnlLinesMargin_Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles pnlLinesMargin.Layout
        ' Rows 1 and 2 each get a third of the inset height; row 3 is not sized here. For example,
        ' a height of 40 gives 40/3 = 13.33, rounded to 13.
        Dim lineHeight As Integer = Me.pnlLinesMargin.Height / 3
        Me.pnlLine1.Height = lineHeight
        Me.pnlLine2.Height = lineHeight
    End Sub

    ''' <summary>
    ''' Direct edits to a label are written back into DeviceInformation, the reverse direction of
    ''' the DeviceInformation handlers further down.
    ''' </summary>
    Private Sub lblLine1Text_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblLine1Text.TextChanged
        Me.DeviceInformation.Line1.Text = Me.lblLine1Text.Text
    End Sub

    Private Sub lblLine2Text_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblLine2Text.TextChanged
        Me.DeviceInformation.Line2.Text = Me.lblLine2Text.Text
    End Sub

    Private Sub lblLine3Text_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblLine3Text.TextChanged
        Me.DeviceInformation.Line3.Text = Me.lblLine3Text.Text
    End Sub

    Private Sub lblLine1Label_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblLine1Label.TextChanged
        Me.DeviceInformation.Line1.Label = Me.lblLine1Label.Text
    End Sub

    Private Sub lblLine2Label_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblLine2Label.TextChanged
        Me.DeviceInformation.Line2.Label = Me.lblLine2Label.Text
    End Sub

    Private Sub lblLine3Label_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblLine3Label.TextChanged
        Me.DeviceInformation.Line3.Label = Me.lblLine3Label.Text
    End Sub

    ''' <summary>
    ''' Caption and value share the row's tooltip. Each paint can extend it with the full text when
    ''' trimmed.
    ''' </summary>
    Private Sub lblLine1Label_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles lblLine1Label.Paint
        ShowLabelStringTrimming(e, Me.lblLine1Label, Me.DeviceInformation.Line1.ToolTipText)
    End Sub

    Private Sub lblLine2Label_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles lblLine2Label.Paint
        ShowLabelStringTrimming(e, Me.lblLine2Label, Me.DeviceInformation.Line2.ToolTipText)
    End Sub

    Private Sub lblLine3Label_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles lblLine3Label.Paint
        ShowLabelStringTrimming(e, Me.lblLine3Label, Me.DeviceInformation.Line3.ToolTipText)
    End Sub

    Private Sub lblLine1Text_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles lblLine1Text.Paint
        ShowLabelStringTrimming(e, Me.lblLine1Text, Me.DeviceInformation.Line1.ToolTipText)
    End Sub

    Private Sub lblLine2Text_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles lblLine2Text.Paint
        ShowLabelStringTrimming(e, Me.lblLine2Text, Me.DeviceInformation.Line2.ToolTipText)
    End Sub

    Private Sub lblLine3Text_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles lblLine3Text.Paint
        ShowLabelStringTrimming(e, Me.lblLine3Text, Me.DeviceInformation.Line3.ToolTipText)
    End Sub

    Private Sub m_DeviceImage_ImageChanged() Handles m_DeviceImage.ImageChanged
        ' The panel is resized immediately instead of waiting for the next layout pass.
        Me.pictDevice.Image = Me.m_DeviceImage.Image
        AdjustPanelWidthByImage(Me.pictDevice.Image, Me.Width, Me.pnlDevice)
    End Sub

    Private Sub m_DeviceImage_URLChanged() Handles m_DeviceImage.URLChanged
        ' The URL doubles as the tooltip. A hand cursor marks the picture as clickable, and the
        ' click handlers ignore an empty URL.
        Me.ToolTip1.SetToolTip(Me.pictDevice, Me.m_DeviceImage.URL)
        If Me.m_DeviceImage.URL = "" Then
            Me.pictDevice.Cursor = System.Windows.Forms.Cursors.Default
        Else
            Me.pictDevice.Cursor = System.Windows.Forms.Cursors.Hand
        End If
    End Sub

    Private Sub m_CompanyImage_ImageChanged() Handles m_CompanyImage.ImageChanged
        Me.pictCompany.Image = Me.m_CompanyImage.Image
        AdjustPanelWidthByImage(Me.pictCompany.Image, Me.Width, Me.pnlCompany)
    End Sub

    Private Sub m_CompanyImage_URLChanged() Handles m_CompanyImage.URLChanged
        Me.ToolTip1.SetToolTip(Me.pictCompany, Me.m_CompanyImage.URL)
        If Me.m_CompanyImage.URL = "" Then
            Me.pictCompany.Cursor = System.Windows.Forms.Cursors.Default
        Else
            Me.pictCompany.Cursor = System.Windows.Forms.Cursors.Hand
        End If
    End Sub

    Private Sub m_DeviceInformation_MarginChanged() Handles m_DeviceInformation.MarginChanged
        ' Validating first means the inset is applied with the clamped margin.
        Me.ValidateMargin()
        Me.UpdatePnlLines()
    End Sub

    Private Sub m_DeviceInformation_LabelChanged(ByVal lineIndex As Integer) Handles m_DeviceInformation.LabelChanged
        ' Row indexes 1 to 3 are handled; any other value is ignored.
        Select Case lineIndex
            Case 1
                Me.lblLine1Label.Text = Me.DeviceInformation.Line1.Label

            Case 2
                Me.lblLine2Label.Text = Me.DeviceInformation.Line2.Label

            Case 3
                Me.lblLine3Label.Text = Me.DeviceInformation.Line3.Label
        End Select
    End Sub

    Private Sub m_DeviceInformation_TextChanged(ByVal lineIndex As Integer) Handles m_DeviceInformation.TextChanged
        Select Case lineIndex
            Case 1
                Me.lblLine1Text.Text = Me.DeviceInformation.Line1.Text

            Case 2
                Me.lblLine2Text.Text = Me.DeviceInformation.Line2.Text

            Case 3
                Me.lblLine3Text.Text = Me.DeviceInformation.Line3.Text
        End Select
    End Sub

    ''' <summary>
    ''' A row's caption and value get the same tooltip. ShowLabelStringTrimming may later replace it
    ''' while the text is trimmed.
    ''' </summary>
    Private Sub m_DeviceInformation_ToolTipTextChanged(ByVal lineIndex As Integer) Handles m_DeviceInformation.ToolTipTextChanged
        Select Case lineIndex
            Case 1
                ToolTip1.SetToolTip(Me.lblLine1Text, Me.DeviceInformation.Line1.ToolTipText)
                ToolTip1.SetToolTip(Me.lblLine1Label, Me.DeviceInformation.Line1.ToolTipText)

            Case 2
                ToolTip1.SetToolTip(Me.lblLine2Text, Me.DeviceInformation.Line2.ToolTipText)
                ToolTip1.SetToolTip(Me.lblLine2Label, Me.DeviceInformation.Line2.ToolTipText)

            Case 3
                ToolTip1.SetToolTip(Me.lblLine3Text, Me.DeviceInformation.Line3.ToolTipText)
                ToolTip1.SetToolTip(Me.lblLine3Label, Me.DeviceInformation.Line3.ToolTipText)
        End Select
    End Sub
    ''' <summary>
    ''' Only column 1, the caption column, is handled. Its alignment goes to all three caption
    ''' labels and feeds the StringFormat used when they repaint.
    ''' </summary>
    Private Sub m_DeviceInformation_ColumnTextAlignChanged(ByVal columnIndex As Integer) Handles m_DeviceInformation.ColumnTextAlignChanged
        Dim align As System.Drawing.ContentAlignment
        Select Case columnIndex
            Case 1
                align = Me.DeviceInformation.Column1.TextAlign
                Me.lblLine1Label.TextAlign = align
                Me.lblLine2Label.TextAlign = align
                Me.lblLine3Label.TextAlign = align
        End Select
    End Sub

    ''' <summary>
    ''' Applies the caption column width to all three caption labels; other column indexes are
    ''' ignored.
    ''' </summary>
    Private Sub m_DeviceInformation_ColumnWidthChanged(ByVal columnIndex As Integer) Handles m_DeviceInformation.ColumnWidthChanged
        Dim width As Integer = Me.DeviceInformation.Column1.Width
        Select Case columnIndex
            Case 1
                Me.lblLine1Label.Width = width
                Me.lblLine2Label.Width = width
                Me.lblLine3Label.Width = width
        End Select
    End Sub

    Private Sub m_AddInfoUpdateFlashTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles m_AddInfoUpdateFlashTimer.Elapsed
        ' Called off the UI thread, the handler re-invokes itself synchronously on the UI thread
        ' with the same arguments. It then restores the control's ForeColor, not the labels'
        ' previous colour.
        If Me.lblLine3Label.InvokeRequired Then
            Me.Invoke(New m_AddInfoUpdateFlashTimer_ElapsedDelegate(AddressOf m_AddInfoUpdateFlashTimer_Elapsed), New Object() {sender, e})
        Else
            Me.lblLine3Label.ForeColor = Me.ForeColor
            Me.lblLine3Text.ForeColor = Me.ForeColor
        End If

    End Sub

    ''' <summary>
    ''' Matches the Elapsed handler's signature so the handler can pass itself to Invoke.
    ''' </summary>
    Private Delegate Sub m_AddInfoUpdateFlashTimer_ElapsedDelegate(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)

#End Region

End Class
End Namespace
