' Hosts the panels shown for the selected navigation node and keeps them in step with events from
' the mediator. UpdateGUI dispatches each event. ItemSelected builds a parameter-grid panel when
' the node has items visible at the current user level, an external-control panel when the node is
' a control, and a top-docked splitter when both exist. Close events check the nodes' post- and
' pre-edit, ask the CApplPanel children to close in turn, then deregister from the mirror and
' dispose the panels. Lock, communication, user level, language, font, colour, border and enabled
' changes are pushed to every CApplPanel child, and each panel's Disposed handler re-docks, drops
' the splitter and recomputes the layout.
Imports System.IO

Imports MIDETRA.DTM.GUI.Pattern.Mediator
Imports MIDETRA.DTM.GUI.Interface
Imports MIDETRA.DTM.GUI.Interface.Remoting
Imports MIDETRA.DTM.GUI.Controls.NavigationArea
Imports MIDETRA.DTM.GUI.Controls.ActionArea
Imports MIDETRA.DTM.GUI.Controls.ApplicationArea

Imports MIDETRA.DTM.Global.Tracing


Namespace ApplicationArea
'''<summary>
''' GUI application area
''' </summary>
Partial Public Class CApplicationArea

    Inherits CCommonGUIColleague

    Implements IGUINotification


#Region " Attributes "


    ''' <summary>
    ''' Grid panel for the selected node's visible items. Its own Disposed handler resets this field
    ''' to Nothing, so every use checks it first.
    ''' </summary>
    Friend WithEvents m_PanelParameterGrid As CApplPanel
    ''' <summary>
    ''' Exists only while both panels exist. Docked Top, so its Height is the splitter thickness
    ''' taken from SplitterWidth.
    ''' </summary>
    Friend WithEvents m_Splitter As System.Windows.Forms.Splitter
    ''' <summary>
    ''' Panel around the node's external control. It is created even when the control could not be
    ''' obtained, and then only shows an error text.
    ''' </summary>
    Friend WithEvents m_PanelExternControl As CApplPanel

    ''' <summary>
    ''' Node whose panels are shown. It is set by InitializeClientControls and cleared by
    ''' DeregisterClientControls, and it must be set whenever a parameter value arrives through
    ''' IsGUINotification_SetParameterValue.
    ''' </summary>
    Private m_SelTreeNode As Remoting.IGUINavigationNode

    ''' <summary>
    ''' Level against which node item visibility is judged and which new grid views receive; kept
    ''' current by UpdateUserLevel.
    ''' </summary>
    Private m_UserLevel As Integer

    ''' <summary>
    ''' Lock and communication states are stored so that panels created on a later selection start
    ''' with the same values as existing ones.
    ''' </summary>
    Private m_Locked As Boolean
    Private m_CommunicationSet As Boolean

    ''' <summary>
    ''' True once the selected node's group is registered with the mirror. It stops the grid and the
    ''' external control from registering the same group twice, and it tells
    ''' DeregisterParametersControl whether there is anything to deregister.
    ''' </summary>
    Private m_ParametersControlRegistered As Boolean
    Private m_ExtCtlInParamsCtlRegistered As Boolean

    ''' <summary>
    ''' Icons keyed as in the configuration event and loaded from file paths. A path whose file does
    ''' not exist is stored as Nothing.
    ''' </summary>
    Private m_ValueImageList As Collections.Hashtable
    Private m_ParameterImageList As Collections.Hashtable

    ''' <summary>
    ''' Copied into each grid view created afterwards.
    ''' </summary>
    Private m_ShowInvisibleParameter As Boolean

    Private m_BorderStyle As System.Windows.Forms.BorderStyle

    ''' <summary>
    ''' Entries kept from the last non-empty configuration event and handed to each new grid view,
    ''' which handles the grid-specific keys.
    ''' </summary>
    Private m_ConfigurationEntries As Collections.Hashtable

    ''' <summary>
    ''' Set only by the IGNORE_DISABLING configuration entry. When True, UpdateEnabled acts only
    ''' while a parameter action is running.
    ''' </summary>
    Private m_IgnoreDisabling As Boolean

    ''' <summary>
    ''' Set between ActionStarts and ActionEnds. It lets UpdateEnabled through even when disabling
    ''' is ignored.
    ''' </summary>
    Private m_ParameterActionActive As Boolean
    ''' <summary>
    ''' Set by Disable_Requested. It keeps ActionEnds from re-enabling the panels until
    ''' Enable_Requested clears it.
    ''' </summary>
    Private m_DisableRequested As Boolean

    ''' <summary>
    ''' True while the user drags the splitter. The Layout handler skips recalculation during the
    ''' drag so it does not fight the splitter.
    ''' </summary>
    Private m_SplitterMoving As Boolean = False
    Private m_SplitterBackcolor As Color
    Private m_SplitterWidth As Integer
    ''' <summary>
    ''' Minimum height in pixels for each side of the splitter. It becomes the splitter's MinSize
    ''' and MinExtra and the start value of the preferred external-control height.
    ''' </summary>
    Private m_MinSplittedPanelHeight As Integer = 80

    ''' <summary>
    ''' Field initializers run in declaration order, so this starts at 80. It is then replaced by
    ''' the external control's own height or by the height left after a splitter drag.
    ''' </summary>
    Private m_PreferredExternControlHight As Integer = m_MinSplittedPanelHeight

    ''' <summary>
    ''' Server and mirror captured on ItemSelected. DeregisterClientControls clears the mirror but
    ''' keeps the server.
    ''' </summary>
    Private m_GUIDataServer As Remoting.IGUIDataServer
    Private m_GUIMirror As Remoting.IGUIMirror

    ''' <summary>
    ''' Supplies the status and source image tables passed to each grid view.
    ''' </summary>
    Private m_ImageListComps As CComponents = New CComponents()

#End Region


#Region " IGUINotification implementation "


    ''' <summary>
    ''' reports exceptions to frame
    ''' </summary>
    ''' <param name="aException">occured exception</param>
    ''' <param name="aMethod">current MethodBase</param>
    ''' <remarks>if message form is open: handled as trace message (won't force message to be dispatched)</remarks>
    Private Sub IsGUINotification_Exception(ByVal aException As System.Exception, ByVal aMethod As System.Reflection.MethodBase) Implements MIDETRA.DTM.GUI.Interface.IGUINotification.Exception
        ' Wraps the exception and calling method in event data and routes it through the mediator
        ' with this area as sender.
        ChangedGUI(New CGUIControlEventData(aException, aMethod), Me)
    End Sub

    ''' <summary>
    ''' shows Windows message box at frame
    ''' </summary>
    ''' <param name="aMethod">current MethodBase</param>
    ''' <param name="aMessage">message as string</param>
    ''' <param name="aTitle">title string or null (for default application title)</param>
    ''' <param name="aButtons">flag integer for MsgBox style (constant vbXxxx)</param>
    ''' <param name="aIcon">flag integer for MsgBox icon type (constant vbXxxxIcon)</param>
    ''' <param name="aDefButton">flag integer for MsgBox default button (constant vbDefaultButtonN)</param>
    ''' <param name="aHelpFile">help file path and name as string</param>
    ''' <param name="aHelpContext">help keyword as string</param>
    ''' <returns>flag integer of the pressed MsgBox button (constant vbXxxx)</returns>
    Private Function IsGUINotification_Message(ByVal aMethod As System.Reflection.MethodBase, ByVal aMessage As String, _
                     Optional ByVal aTitle As String = Nothing, _
                     Optional ByVal aButtons As System.Windows.Forms.MessageBoxButtons = Nothing, _
                     Optional ByVal aIcon As System.Windows.Forms.MessageBoxIcon = System.Windows.Forms.MessageBoxIcon.Exclamation, _
                     Optional ByVal aDefButton As System.Windows.Forms.MessageBoxDefaultButton = Nothing, _
                     Optional ByVal aHelpFile As String = Nothing, _
                     Optional ByVal aHelpContext As String = Nothing) As System.Windows.Forms.DialogResult Implements MIDETRA.DTM.GUI.Interface.IGUINotification.Message
        ' Delegates the dialog to the mirror's environment, so the mirror must have been captured
        ' by an ItemSelected event before this is called.
        Return m_GUIMirror.Environment.DisplayMessage(aMessage, aTitle, aButtons, aIcon, aDefButton, aHelpFile, aHelpContext)
    End Function

    ''' <summary>
    ''' reports messages to output destination
    ''' </summary>
    ''' <param name="aMessage">message text</param>
    ''' <param name="aMethod">current MethodBase</param>
    ''' <param name="aSeverity">message severity</param>
    Private Sub IsGUINotification_Trace(ByVal aMessage As String, ByVal aMethod As System.Reflection.MethodBase, Optional ByVal aSeverity As ITracer.RTSeverity = ITracer.RTSeverity.Information) Implements MIDETRA.DTM.GUI.Interface.IGUINotification.Trace
        ' Routes the trace text, method and severity through the mediator like an exception
        ' report.
        ChangedGUI(New CGUIControlEventData(aMessage, aMethod, aSeverity), Me)
    End Sub

#Region "not supported IGUINotification-Methods"

    ''' <summary>
    ''' gets dictionary data
    ''' </summary>
    ''' <param name="aDictionary">dictionary id (name)</param>
    ''' <param name="aKeys">list of keys to request texts for or <b>Nothing</b> for all keys</param>
    ''' <returns>ordered list of dictionary texts for given keys or <b>Nothing</b> if failed</returns>
    Private Function IsGUINotification_GetDictionaryTexts(ByVal aDictionary As String, ByVal aKeys() As String) As String() Implements MIDETRA.DTM.GUI.Interface.IGUINotification.GetDictionaryTexts
        ' Returns Nothing until an ItemSelected event has supplied a data server.
        If m_GUIDataServer Is Nothing Then
            Return Nothing
        End If
        Return m_GUIDataServer.GetDictionaryTexts(aDictionary, aKeys)
    End Function

#End Region

    ''' <summary>
    ''' sets new parameter value at GUI core
    ''' </summary>
    ''' <param name="aParameter">GUI parameter</param>
    ''' <param name="aValue">new value as string</param>
    Private Sub IsGUINotification_SetParameterValue(ByVal aParameter As MIDETRA.DTM.GUI.Interface.Remoting.IGUIParameter, ByVal aValue As String) Implements MIDETRA.DTM.GUI.Interface.IGUINotification.SetParameterValue
        ' Does nothing when no mirror is set, that is before the first selection or after the
        ' controls were deregistered.
        If m_GUIMirror IsNot Nothing Then
            ' Sends SetParameterValue through the mediator. The flag is False only when a
            ' colleague answered User_Error.
            Dim _CalculatedByRules As Boolean = ChangedGUISetParameterValue(aParameter, aValue)
            ' Ends the parameter's edit, then asks all colleagues to update their parameters with
            ' global validation enabled.
            aParameter.DoPostEdit()
            ChangedGUIParameterUpdateAll(True)

            ' In direct mode each accepted value change also acts like a click on the Simulate
            ' button in the action area.
            If m_SelTreeNode.IsDirectMode Then
                ChangedGUISimulateButtonClicked(ActionAreaButton.Simulate)
            End If

            If _CalculatedByRules Then

            End If
        End If
    End Sub

    ''' <summary>
    ''' executes button action for parameter
    ''' </summary>
    ''' <param name="aParameter">IGUIParameter-object</param>
    Private Function IsGUINotification_DoParameterAction(ByVal aParameter As MIDETRA.DTM.GUI.Interface.Remoting.IGUIParameter) As Boolean Implements MIDETRA.DTM.GUI.Interface.IGUINotification.DoParameterAction
        ' True unless a colleague answered the ParameterAction event with User_Error.
        Return ChangedGUIParameterButtonClicked(aParameter)
    End Function

    ''' <summary>
    ''' Returns the IGUIDataControl held by the event data after ChangedGUI has dispatched it to the
    ''' colleagues. GetExternGUIControl calls this while the wait cursor is shown.
    ''' </summary>
    Public Function CreateExternalControl(ByVal aIExternalControl As Remoting.IGUIExternalControl) As IGUIDataControl

        Dim _CurrGUIEventData As New CGUIControlEventData(aIExternalControl)

        ChangedGUI(_CurrGUIEventData, Me)

        Return _CurrGUIEventData.IGUIDataControl

    End Function

    ''' <summary>
    ''' Only a real change is applied. It reaches every CApplPanel child and pnlApplArea.
    ''' </summary>
    Public Property BorderStyle() As System.Windows.Forms.BorderStyle
        Get
            Return m_BorderStyle
        End Get
        Set(ByVal Value As System.Windows.Forms.BorderStyle)
            If m_BorderStyle <> Value Then
                m_BorderStyle = Value
                UpdateBorderStyle(m_BorderStyle)
            End If
        End Set
    End Property
    ''' <summary>
    ''' The colour is stored even while no splitter exists, and InitializeSplitter applies it when
    ''' it creates one.
    ''' </summary>
    Public Property SplitterBackcolor() As Color
        Get
            Return m_SplitterBackcolor
        End Get
        Set(ByVal Value As Color)
            If Not Me.m_SplitterBackcolor.Equals(Value) Then
                m_SplitterBackcolor = Value

                If m_Splitter IsNot Nothing Then
                    m_Splitter.BackColor = m_SplitterBackcolor
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Written to the splitter's Height because the splitter is always docked Top here, so its
    ''' height is its thickness.
    ''' </summary>
    Public Property SplitterWidth() As Integer
        Get
            Return m_SplitterWidth
        End Get
        Set(ByVal Value As Integer)
            If m_SplitterWidth <> Value Then
                m_SplitterWidth = Value

                If m_Splitter IsNot Nothing Then
                    m_Splitter.Height = m_SplitterWidth
                End If
            End If
        End Set
    End Property

#End Region


#Region " Init/Termination (private) "


    Public Sub New()
        MyBase.New()

        InitializeComponent()

        ' Runs after the designer code so the designer-created pnlApplArea already exists.
        PostInitializeComponent()
    End Sub

    Private Sub PostInitializeComponent()

    End Sub

    ''' <summary>
    ''' Releases references, empties the tables and disposes the components and panels. Disposing a
    ''' panel raises its Disposed handler, which already nulls the field and, once a panel is gone,
    ''' disposes the splitter. The later checks then find Nothing, and the explicit assignments
    ''' cover the cases where no handler ran.
    ''' </summary>
    Private Sub DisposeMyObjects()

        m_SelTreeNode = Nothing
        m_GUIDataServer = Nothing
        m_GUIMirror = Nothing

        If m_ValueImageList IsNot Nothing Then
            m_ValueImageList.Clear()
            m_ValueImageList = Nothing
        End If

        If m_ParameterImageList IsNot Nothing Then
            m_ParameterImageList.Clear()
            m_ParameterImageList = Nothing
        End If

        If m_ConfigurationEntries IsNot Nothing Then
            m_ConfigurationEntries.Clear()
            m_ConfigurationEntries = Nothing
        End If

        If m_ImageListComps IsNot Nothing Then
            m_ImageListComps.Dispose()
            m_ImageListComps = Nothing
        End If

        If m_PanelParameterGrid IsNot Nothing AndAlso Not m_PanelParameterGrid.IsDisposed Then
            m_PanelParameterGrid.Dispose()
        End If
        m_PanelParameterGrid = Nothing

        If m_PanelExternControl IsNot Nothing AndAlso Not m_PanelExternControl.IsDisposed Then
            m_PanelExternControl.Dispose()
        End If
        m_PanelExternControl = Nothing

        If m_Splitter IsNot Nothing AndAlso Not m_Splitter.IsDisposed Then
            m_Splitter.Dispose()
        End If
        m_Splitter = Nothing


    End Sub

    ''' <summary>
    ''' Returns False without a mirror or node. Otherwise it registers this area with the mirror for
    ''' the group keyed by the node's key, using that key for both group arguments.
    ''' </summary>
    Private Function RegisterParametersControl(ByVal aGUIMirror As Remoting.IGUIMirror, ByVal aSelTreeNode As Remoting.IGUINavigationNode) As Boolean


        If aGUIMirror Is Nothing Then Return False

        If aSelTreeNode Is Nothing Then Return False

        Return aGUIMirror.RegisterGroup(aSelTreeNode.Key, aSelTreeNode.Key, Me, True)

    End Function
    ''' <summary>
    ''' Returns False without a mirror or node. A function that ends without a Return yields False,
    ''' so it also returns False when nothing was registered.
    ''' </summary>
    Private Function DeregisterParametersControl(ByVal aGUIMirror As Remoting.IGUIMirror, ByVal aSelTreeNode As Remoting.IGUINavigationNode, ByVal aParametersControlRegistered As Boolean) As Boolean


        If aGUIMirror Is Nothing Then Return False

        If aSelTreeNode Is Nothing Then Return False

        If aParametersControlRegistered Then

            Return aGUIMirror.DeregisterGroup(aSelTreeNode.Key, aSelTreeNode.Key, Me, True)
        End If

    End Function

    Private Sub DeregisterClientControls()

        ' The flag is cleared only when the mirror confirmed the deregistration.
        If DeregisterParametersControl(m_GUIMirror, m_SelTreeNode, m_ParametersControlRegistered) Then
            m_ParametersControlRegistered = False
        End If

        If m_PanelExternControl IsNot Nothing Then
            Dim _IGUIDataControl As IGUIDataControl = m_PanelExternControl.IGUIDataControl
        End If

        ' After this, parameter value changes are ignored until the next ItemSelected supplies a
        ' node and mirror.
        m_SelTreeNode = Nothing
        m_GUIMirror = Nothing

    End Sub

    ''' <summary>
    ''' True as soon as one non-Nothing item is visible at m_UserLevel. For example, with three
    ''' items where only the third is visible, the loop returns True at i = 2. An empty list gives
    ''' False.
    ''' </summary>
    Private Function HasVisibleNodeItems(ByVal aNodeItems As Collections.ArrayList) As Boolean
        Dim _NodeItem As IGUINodeItem
        Dim i As Integer

        For i = 0 To aNodeItems.Count - 1
            _NodeItem = aNodeItems(i)
            If _NodeItem IsNot Nothing AndAlso _NodeItem.IsVisible(m_UserLevel) Then
                Return True
            End If
        Next

        Return False

    End Function

    Private Function InitializeClientControls(ByVal aNewNode As Remoting.IGUINavigationNode, _
                                              ByVal aGUIDataServer As IGUIDataServer) As Boolean

        ' The node and server are stored before the Nothing check, so a Nothing node still
        ' replaces the previous selection and data server.
        m_SelTreeNode = aNewNode

        m_GUIDataServer = aGUIDataServer
        ' The server must not be Nothing, because its mirror is read right away.
        m_GUIMirror = aGUIDataServer.Mirror


        If m_SelTreeNode Is Nothing Then Return False


        Dim _NodeItems As Collections.ArrayList = m_SelTreeNode.GetNodeItems
        Dim _HasVisible As Boolean = HasVisibleNodeItems(_NodeItems)
        Dim _IsControl As Boolean = m_SelTreeNode.IsControl

        ' Panel choice: visible items plus a control node gives grid, splitter and external
        ' control; visible items only gives the grid; a control node only gives the external
        ' control; neither leaves just pnlApplArea.
        If _HasVisible Then
            InitializeParametersControl(m_SelTreeNode, _NodeItems)
        End If

        If _HasVisible And _IsControl Then
            InitializeSplitter(DockStyle.Top)
        End If

        If _IsControl Then
            InitializeExternControl(m_SelTreeNode)
        End If


        ' Windows Forms docks controls starting from the back of the z-order. After these
        ' BringToFront calls the grid is furthest back and docks first at the top, the splitter
        ' sits below it, and the external control fills what is left.
        Me.SuspendLayout()

        If m_PanelParameterGrid IsNot Nothing Then
            m_PanelParameterGrid.BringToFront()
        End If
        If m_Splitter IsNot Nothing Then
            m_Splitter.BringToFront()
        End If
        If m_PanelExternControl IsNot Nothing Then
            m_PanelExternControl.BringToFront()
        End If

        ' Clears any error text left from the previous selection.
        If Me.pnlApplArea.MessageLabel IsNot Nothing Then
            Me.pnlApplArea.MessageLabel.DeleteErrorMessage()
        End If
        Me.pnlApplArea.BringToFront()

        Me.ResumeLayout(True)

        ' Panels created above get the area's current tab stop, border, colour and font, then the
        ' grid height is computed.
        Me.UpdateTabStop()
        Me.UpdateBorderStyle(m_BorderStyle)
        Me.UpdateBackColor(Me.BackColor)
        Me.UpdateFont(Me.Font)
        Me.UpdateDockStyle()

        Me.UpdateLayout()

        ' pnlApplArea goes behind the panels. It is sized by UpdateLayout only when no panels
        ' exist.
        Me.pnlApplArea.SendToBack()


        ' True even when no panel was created; only a Nothing node yields False.
        Return True

    End Function

    Private Function TerminateClientControls(ByVal aNewSelectedNode As Remoting.IGUINavigationNode, ByVal aForcedClose As Boolean) As Boolean

        Dim _ClosePanelsOK As Boolean
        Dim _PreEditHasChanges As Boolean = False


        If m_SelTreeNode IsNot Nothing Then
            ' A False post-edit counts as pending changes on the node being left.
            _PreEditHasChanges = Not m_SelTreeNode.DoPostEdit()
        End If

        ' The new node's pre-edit is consulted only when the old node's post-edit succeeded.
        If Not _PreEditHasChanges AndAlso aNewSelectedNode IsNot Nothing Then
            _PreEditHasChanges = Not aNewSelectedNode.DoPreEdit()
        End If

        ' A forced close ignores refused edits and refused panel closes alike.
        If Not aForcedClose Then
            If _PreEditHasChanges Then
                Return False
            End If
        End If

        ' ClosePanels still runs on a forced close, but its result only matters when the close is
        ' not forced.
        _ClosePanelsOK = ClosePanels()

        ' For example, a non-forced close where one panel refuses returns False and leaves all
        ' panels and registrations in place; UpdateGUI then answers User_Error.
        If _ClosePanelsOK Or aForcedClose Then

            DeregisterClientControls()

            TerminatePanels()
        End If

        Return _ClosePanelsOK Or aForcedClose

    End Function

#End Region

#Region "Parameters/Extern Control init-handling"


    Private Sub InitializeParametersControl(ByVal aSelTreeNode As Remoting.IGUINavigationNode, _
                                            ByVal aNodeItems As Collections.ArrayList)

        If aSelTreeNode Is Nothing Then Exit Sub

        Dim _CurrView As ICS.DTM.GUI.ParameterGrid.CSimpleParametersView

        ' Status and source images come from the components on each call; value images and
        ' configuration come from the last configuration event.
        Dim _StatusImageList As Collections.Hashtable = m_ImageListComps.GetStatusImageList()
        Dim _SourceImageList As Collections.Hashtable = m_ImageListComps.GetSourceImageList()

        ' The view receives this area as its notification target, so its value edits and button
        ' actions come back through the IGUINotification members.
        _CurrView = New ICS.DTM.GUI.ParameterGrid.CSimpleParametersView(Me, aSelTreeNode, m_UserLevel, _StatusImageList, _SourceImageList, m_ValueImageList, m_ConfigurationEntries)

        If _CurrView IsNot Nothing Then
            _CurrView.Locked = m_Locked
            _CurrView.CommunicationSet = m_CommunicationSet
            _CurrView.ShowInvisibleParameter = m_ShowInvisibleParameter

            ' Items are set on the view before it is wrapped in a panel, and lock and
            ' communication states are applied to both view and panel.
            _CurrView.SetNodeItems(aNodeItems)
            m_PanelParameterGrid = New CApplPanel(_CurrView, m_BorderStyle)
            m_PanelParameterGrid.Name = "pnlParameterGrid"
            Me.Controls.Add(m_PanelParameterGrid)
            m_PanelParameterGrid.Locked = m_Locked
            m_PanelParameterGrid.CommunicationSet = m_CommunicationSet

            ' Registration happens once per selection, whether the grid or the external control
            ' comes first.
            If Not m_ParametersControlRegistered Then
                m_ParametersControlRegistered = RegisterParametersControl(m_GUIMirror, aSelTreeNode)
            End If

        End If

    End Sub

    ''' <summary>
    ''' The wait cursor is restored in Finally on every path. Any exception is traced, shown in
    ''' pnlApplArea's message label and turned into a Nothing result.
    ''' </summary>
    Private Function GetExternGUIControl(ByVal aSelTreeNode As IGUINavigationNode) As IGUIDataControl
        Dim _SaveCursor As Cursor = Cursor.Current
        Cursor.Current = Cursors.WaitCursor
        Try

            Return CreateExternalControl(aSelTreeNode.GetExternalControl)

        Catch ex As Exception
            Dim CurrentMethod As System.Reflection.MethodBase = System.Reflection.MethodBase.GetCurrentMethod
            Me.GUITrace(ex.Message, CurrentMethod, ITracer.RTSeverity.Information)
            If Me.pnlApplArea.MessageLabel IsNot Nothing Then
                Me.pnlApplArea.MessageLabel.ShowErrorMessage("Cannot access extern control !" + Environment.NewLine _
                                  + ex.Message _
                                  + Environment.NewLine + Environment.NewLine _
                                  + "Check location of private function assemblies !")
            End If
            Return Nothing
        Finally
            Cursor.Current = _SaveCursor
        End Try

    End Function

    Private Sub InitializeExternControl(ByVal aSelTreeNode As IGUINavigationNode)

        Dim _ExternCtlDataControl As IGUIDataControl = GetExternGUIControl(aSelTreeNode)

        ' Control-only nodes also register their group, so the mirror still reaches this area when
        ' there is no grid.
        If Not m_ParametersControlRegistered Then
            m_ParametersControlRegistered = RegisterParametersControl(m_GUIMirror, aSelTreeNode)
        End If

        ' Default size is the current client width by the preferred height, which is 80 on first
        ' use.
        Dim _ExternCtlSize As New Size(Me.ClientSize.Width, m_PreferredExternControlHight)

        ' A real form control's size wins and is remembered. For example, a 300 pixel high control
        ' sets the preferred height to 300, which UpdateLayout then subtracts from the client
        ' height.
        If _ExternCtlDataControl IsNot Nothing AndAlso _ExternCtlDataControl.FormControl IsNot Nothing Then
            _ExternCtlSize = _ExternCtlDataControl.FormControl.Size
            m_PreferredExternControlHight = _ExternCtlSize.Height
        End If

        ' The panel is built even around a Nothing control, so the error text below has a place to
        ' appear.
        m_PanelExternControl = New CApplPanel(_ExternCtlDataControl, m_BorderStyle)
        m_PanelExternControl.ClientSize = _ExternCtlSize
        m_PanelExternControl.Locked = m_Locked
        m_PanelExternControl.CommunicationSet = m_CommunicationSet
        Me.Controls.Add(m_PanelExternControl)
        m_PanelExternControl.Name = "pnlExternControl"


        ' The two texts distinguish a missing data control from a data control that has no form
        ' control.
        If _ExternCtlDataControl Is Nothing Then
            If m_PanelExternControl IsNot Nothing AndAlso m_PanelExternControl.MessageLabel IsNot Nothing Then
                m_PanelExternControl.MessageLabel.ShowErrorMessage("Cannot access extern control !" + Environment.NewLine _
                                  + "IGUIDataControl is Nothing !")
            End If

        ElseIf _ExternCtlDataControl.FormControl Is Nothing Then
            If m_PanelExternControl IsNot Nothing AndAlso m_PanelExternControl.MessageLabel IsNot Nothing Then
                m_PanelExternControl.MessageLabel.ShowErrorMessage("Cannot access extern control !" + Environment.NewLine _
                                  + "IGUIDataControl.FormControl is Nothing !")
            End If
        End If


    End Sub

    Private Sub InitializeSplitter(ByVal aDockStyle As DockStyle)
        ' DockStyle.None means no splitter is created.
        Dim _MustHaveSplitter As Boolean = aDockStyle <> DockStyle.None

        If Not _MustHaveSplitter Then Exit Sub

        m_Splitter = New Splitter
        Me.Controls.Add(m_Splitter)
        m_Splitter.Dock = aDockStyle
        ' With Top docking, Height is the splitter thickness.
        m_Splitter.Height = m_SplitterWidth
        m_Splitter.BackColor = m_SplitterBackcolor

        ' MinSize keeps the grid above the splitter at least 80 pixels high and MinExtra keeps at
        ' least 80 pixels for the external control below.
        m_Splitter.MinSize = m_MinSplittedPanelHeight
        m_Splitter.MinExtra = m_MinSplittedPanelHeight

    End Sub

    Private Sub TerminatePanels()
        Dim i As Integer
        Dim _CurrControl As Control

        Me.SuspendLayout()
        ' The loop runs backwards because disposing a child removes it from Controls. The i <
        ' Count check covers Disposed handlers that remove more children, such as the splitter.
        For i = Me.Controls.Count - 1 To 0 Step -1
            If i < Me.Controls.Count Then
                _CurrControl = Me.Controls(i)
                If _CurrControl IsNot Nothing Then
                    If _CurrControl.Name <> "pnlApplArea" Then
                        ' An exact type test, so subclasses of CApplPanel are skipped. The
                        ' splitter goes through the panels' Disposed handlers.
                        If _CurrControl.GetType.Equals(GetType(CApplPanel)) Then
                            Dim _CurrApplPanel As CApplPanel = _CurrControl
                            If Not _CurrApplPanel.IsDisposed Then
                                _CurrApplPanel.Dispose()
                            End If
                        End If
                    End If
                End If
            End If
        Next
        Me.ResumeLayout()
    End Sub

    Private Sub TerminateSplitter()
        ' Once either panel is missing or disposed, a splitter has nothing to separate. Its
        ' Disposed handler then clears the field.
        If m_Splitter Is Nothing Then Exit Sub

        If m_PanelParameterGrid Is Nothing OrElse m_PanelParameterGrid.IsDisposed OrElse _
           m_PanelExternControl Is Nothing OrElse m_PanelExternControl.IsDisposed Then
            m_Splitter.Dispose()
        End If

    End Sub

    '''<summary>
    ''' Close all panels. Every (closeable) child control sends the event CApplPanel.Closing,
    ''' at this we will consider that this control can be closed. Not closeable control
    ''' (for example the ApplicationArea panel) is ignored. If the meadiator returns
    ''' false, then that means the user will not close this control. We to this, because
    ''' successive controls may depend on their predecessors. For example, the ParametersControl
    ''' only can work with a selected item of the NavigationsTree.
    ''' </summary>
    '''<returns>Boolean : false if we must disable the child control.</returns>
    Private Function ClosePanels() As Boolean
        Dim i As Integer

        ' Panels are asked from the back of Controls to the front, and the first refusal stops the
        ' loop, so panels later in this order are never asked.
        For i = Me.Controls.Count - 1 To 0 Step -1
            If i < Me.Controls.Count Then
                Dim _CurrControl As Control = Me.Controls(i)
                If _CurrControl IsNot Nothing Then
                    If _CurrControl.Name <> "pnlApplArea" Then
                        If _CurrControl.GetType.Equals(GetType(CApplPanel)) Then
                            Dim _CurrApplPanel As CApplPanel = _CurrControl
                            If Not _CurrApplPanel.Close Then
                                Return False
                            End If
                        End If
                    End If
                End If
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Every panel is updated even after one fails. The result is True only when all succeed; for
    ''' example, grid True and external False gives False. Without a selected node it returns False.
    ''' </summary>
    Private Function UpdateParameters() As Boolean
        If m_SelTreeNode Is Nothing Then Return False

        Dim _UpdateAll As Boolean = True
        Dim _CurrentUpdate As Boolean = False
        Dim _CurrControl As Control

        For Each _CurrControl In Me.Controls
            If _CurrControl.GetType.Equals(GetType(CApplPanel)) Then
                Dim _CurrApplPanel As CApplPanel = _CurrControl
                _CurrentUpdate = _CurrApplPanel.UpdateNodeItems()
                If _UpdateAll Then _UpdateAll = _CurrentUpdate
            End If
        Next

        Return _UpdateAll
    End Function
    ''' <summary>
    ''' Same aggregation as UpdateParameters, with the cyclic flag passed to each panel.
    ''' </summary>
    Private Function UpdateNodeItemStates(ByVal aCyclicUpdate As Boolean) As Boolean
        If m_SelTreeNode Is Nothing Then Return False

        Dim _UpdateAll As Boolean = True
        Dim _CurrentUpdate As Boolean = False
        Dim _CurrControl As Control

        For Each _CurrControl In Me.Controls
            If _CurrControl.GetType.Equals(GetType(CApplPanel)) Then
                Dim _CurrApplPanel As CApplPanel = _CurrControl
                _CurrentUpdate = _CurrApplPanel.UpdateNodeItemStates(aCyclicUpdate)
                If _UpdateAll Then _UpdateAll = _CurrentUpdate
            End If
        Next

        Return _UpdateAll
    End Function

    ''' <summary>
    ''' Unlike the update methods this has no node check. With no panels it returns True.
    ''' </summary>
    Private Function ValidateParameters() As Boolean
        Dim _ValidateAll As Boolean = True
        Dim _CurrentValidate As Boolean = False
        Dim _CurrControl As Control

        For Each _CurrControl In Me.Controls
            If _CurrControl.GetType.Equals(GetType(CApplPanel)) Then
                Dim _CurrApplPanel As CApplPanel = _CurrControl
                _CurrentValidate = _CurrApplPanel.ValidateParameters()
                If _ValidateAll Then _ValidateAll = _CurrentValidate
            End If
        Next

        Return _ValidateAll
    End Function

#End Region


#Region "UpdateGUI-handling"


    Private Sub UpdateParameterActionDone()
        Dim _CurrControl As Control

        For Each _CurrControl In Me.Controls
            If _CurrControl.GetType.Equals(GetType(CApplPanel)) Then
                Dim _CurrApplPanel As CApplPanel = _CurrControl
                _CurrApplPanel.UpdateParameterActionDone()
            End If
        Next
    End Sub

#Region "change property"


    ''' <summary>
    ''' The area is a tab stop when at least one panel is.
    ''' </summary>
    Private Sub UpdateTabStop()
        Dim _CurrControl As Control

        For Each _CurrControl In Me.Controls
            If _CurrControl.GetType.Equals(GetType(CApplPanel)) Then
                Dim _CurrApplPanel As CApplPanel = _CurrControl
                If _CurrApplPanel.TabStop Then
                    Me.TabStop = True
                    Exit Sub
                End If
            End If
        Next
        Me.TabStop = False

    End Sub

    Private Sub UpdateBackColor(ByVal aBackcolor As Color)
        Dim _CurrControl As Control

        For Each _CurrControl In Me.Controls
            If _CurrControl.GetType.Equals(GetType(CApplPanel)) Then
                Dim _CurrApplPanel As CApplPanel = _CurrControl
                _CurrApplPanel.BackColor = aBackcolor
            End If
        Next

    End Sub
    Private Sub UpdateFont(ByVal aFont As Font)
        Dim _CurrControl As Control

        For Each _CurrControl In Me.Controls
            If _CurrControl.GetType.Equals(GetType(CApplPanel)) Then
                Dim _CurrApplPanel As CApplPanel = _CurrControl
                _CurrApplPanel.Font = aFont
            End If
        Next

    End Sub
    ''' <summary>
    ''' pnlApplArea takes the stored m_BorderStyle, which is the same value as the argument in every
    ''' call made here.
    ''' </summary>
    Private Sub UpdateBorderStyle(ByVal aBorderStyle As BorderStyle)
        Dim _CurrControl As Control

        For Each _CurrControl In Me.Controls
            If _CurrControl.GetType.Equals(GetType(CApplPanel)) Then
                Dim _CurrApplPanel As CApplPanel = _CurrControl
                _CurrApplPanel.BorderStyle = aBorderStyle
            End If
        Next

        Me.pnlApplArea.BorderStyle = m_BorderStyle
    End Sub
    Private Sub UpdateCommunicationSet(ByVal aCommunicationSet As Boolean)
        Dim _CurrControl As Control
        ' Stored so panels created later start with the same communication state.
        m_CommunicationSet = aCommunicationSet

        For Each _CurrControl In Me.Controls
            If _CurrControl.GetType.Equals(GetType(CApplPanel)) Then
                Dim _CurrApplPanel As CApplPanel = _CurrControl
                _CurrApplPanel.CommunicationSet = aCommunicationSet
            End If
        Next
    End Sub
    ''' <summary>
    ''' The language is not stored; only panels existing now receive it.
    ''' </summary>
    Private Sub UpdateLanguage(ByVal aLanguage As Integer)
        Dim _CurrControl As Control

        For Each _CurrControl In Me.Controls
            If _CurrControl.GetType.Equals(GetType(CApplPanel)) Then
                Dim _CurrApplPanel As CApplPanel = _CurrControl
                _CurrApplPanel.Language = aLanguage
            End If
        Next
    End Sub
    Private Sub UpdateLocked(ByVal aLocked As Boolean)
        Dim _CurrControl As Control
        ' Stored so later grid views and panels start locked or unlocked accordingly.
        m_Locked = aLocked

        For Each _CurrControl In Me.Controls
            If _CurrControl.GetType.Equals(GetType(CApplPanel)) Then
                Dim _CurrApplPanel As CApplPanel = _CurrControl
                _CurrApplPanel.Locked = aLocked
            End If
        Next
    End Sub
    Private Sub UpdateEnabled(ByVal aEnabled As Boolean)
        ' Normally every call applies. With IGNORE_DISABLING set, calls apply only while a
        ' parameter action runs, which is why ActionStarts sets the flag before disabling and
        ' ActionEnds enables before clearing it.
        If m_IgnoreDisabling And Not m_ParameterActionActive Then Exit Sub
        Dim _CurrControl As Control

        For Each _CurrControl In Me.Controls
            If _CurrControl.GetType.Equals(GetType(CApplPanel)) Then
                Dim _CurrApplPanel As CApplPanel = _CurrControl
                _CurrApplPanel.Enabled = aEnabled
            End If
        Next
    End Sub
    Private Sub UpdateUserLevel(ByVal aUserLevel As Integer)
        Dim _CurrControl As Control
        ' Stored for visibility checks and views created on later selections.
        m_UserLevel = aUserLevel

        For Each _CurrControl In Me.Controls
            If _CurrControl.GetType.Equals(GetType(CApplPanel)) Then
                Dim _CurrApplPanel As CApplPanel = _CurrControl
                _CurrApplPanel.UserLevel = aUserLevel
            End If
        Next
    End Sub

    Private Sub UpdateLayout()
        ' Without a splitter, docking sizes any panels. Only when no panel exists does pnlApplArea
        ' take the whole client area.
        If m_Splitter Is Nothing Then
            If m_PanelParameterGrid Is Nothing And m_PanelExternControl Is Nothing Then
                'call not indented for this control or controls not created 
                pnlApplArea.Bounds = Me.ClientRectangle
                Exit Sub
            End If

        Else
            'NOTE: splitter is not under this layout-level handling !
            Dim m_GridHeight As Integer
            Dim _ClientHeight As Integer = Me.ClientSize.Height
            ' For example, a client height of 500, a preferred external height of 200 and a
            ' splitter 4 pixels high give a grid height of 296. The external panel fills the rest.
            m_GridHeight = _ClientHeight - m_PreferredExternControlHight - m_Splitter.Height

            ' When the client area is too small for the preferred external height, the current
            ' heights are kept.
            If m_GridHeight <= 0 Then Exit Sub


            If m_PanelParameterGrid Is Nothing Then Exit Sub

            If m_PanelParameterGrid.Height <> m_GridHeight Then
                ' Clamped to the splitter limits. With 500 pixels and limits of 80, the grid stays
                ' between 80 and 420.
                If m_GridHeight < m_Splitter.MinSize Then m_GridHeight = m_Splitter.MinSize
                If m_GridHeight > (_ClientHeight - m_Splitter.MinExtra) Then m_GridHeight = (_ClientHeight - m_Splitter.MinExtra)

                m_PanelParameterGrid.Height = m_GridHeight
            End If


        End If
    End Sub
    Private Sub UpdateDockStyle()
        ' The grid fills the area alone and docks Top only while a visible external panel shares
        ' the area. A visible external panel always fills.
        If m_PanelParameterGrid Is Nothing And m_PanelExternControl Is Nothing Then Exit Sub

        Dim m_ParameterGridDockStyle As DockStyle = DockStyle.Fill

        If m_PanelParameterGrid IsNot Nothing Then
            If m_PanelExternControl IsNot Nothing AndAlso m_PanelExternControl.Visible Then m_ParameterGridDockStyle = DockStyle.Top
            m_PanelParameterGrid.Dock = m_ParameterGridDockStyle
        End If

        If m_PanelExternControl IsNot Nothing AndAlso m_PanelExternControl.Visible Then
            m_PanelExternControl.Dock = DockStyle.Fill
        End If
    End Sub

    Private Function GetTableIconByPath(ByVal aPath As String) As Icon
        ' A missing file, including a Nothing path for which File.Exists returns False, yields
        ' Nothing instead of an exception.
        If Not IO.File.Exists(aPath) Then Return Nothing

        Return New Icon(aPath)
    End Function

    Private Sub SetConfiguration(ByVal aConfEntries As Collections.Hashtable, ByVal applPath As String)

        Dim _IsNotHandled As Boolean
        Dim _IsUnknown As Boolean
        Dim _EntryName As String

        ' Keys are matched upper-cased, so "BackColor" and "BACKCOLOR" are treated alike. Entries
        ' where _IsNotHandled stays False are reported afterwards.
        For Each _EntryName In aConfEntries.Keys

            _IsNotHandled = False
            _IsUnknown = False

            Select Case _EntryName.ToUpper
                Case "BACKCOLOR"
                    ' A value that does not parse to a colour comes back Empty, is not applied and
                    ' is reported at Information severity.
                    Dim _CurrBackcolor As Color = CGUIHelpers.ColorFromConfiguration(aConfEntries.Item(_EntryName).ToString)
                    If Not _CurrBackcolor.IsEmpty Then
                        Me.BackColor = _CurrBackcolor
                        _IsNotHandled = True
                    End If

                Case "SPLITTER_BACKCOLOR"
                    Dim _CurrBackcolor As Color = CGUIHelpers.ColorFromConfiguration(aConfEntries.Item(_EntryName).ToString)
                    If Not _CurrBackcolor.IsEmpty Then
                        Me.SplitterBackcolor = _CurrBackcolor
                        _IsNotHandled = True
                    End If

                Case "3D_VIEW"
                    Dim _3dView As String = aConfEntries.Item(_EntryName).ToString.Trim
                    ' Only True or False in any letter case, after trimming, is accepted. For
                    ' example, " true " gives Fixed3D, while "yes" is reported as unhandled.
                    If String.Compare(_3dView, Boolean.FalseString, True) = 0 Or String.Compare(_3dView, Boolean.TrueString, True) = 0 Then
                        If CType(_3dView, Boolean) Then
                            Me.BorderStyle = BorderStyle.Fixed3D
                        Else
                            Me.BorderStyle = BorderStyle.None
                        End If
                        _IsNotHandled = True
                    End If
                ' These reach the grid through m_ConfigurationEntries, which each new grid view
                ' receives.
                Case "SEPARATOR_BACKCOLOR", "SEPARATOR_FORECOLOR", "COLUMN_ORDER", "COLUMN_VISIBLE", "GRIDHEADER_BACKCOLOR", "GRIDHEADER_FORECOLOR", "DISPLAY_CYCLIC_REFRESH_ICON"
                    'handled by grid-control !
                    _IsNotHandled = True

                Case "IGNORE_DISABLING"
                    Dim _IgnoreDisabling As String = aConfEntries.Item(_EntryName).ToString.Trim
                    If String.Compare(_IgnoreDisabling, Boolean.FalseString, True) = 0 Or String.Compare(_IgnoreDisabling, Boolean.TrueString, True) = 0 Then
                        ' Uses the same True/False check as 3D_VIEW; other values leave the
                        ' previous setting.
                        m_IgnoreDisabling = CType(_IgnoreDisabling, Boolean)
                        _IsNotHandled = True
                    End If

                Case Else
                    ' Unknown keys are reported as errors, while known keys with unusable values
                    ' are reported only as information.
                    _IsUnknown = True
            End Select

            If Not _IsNotHandled Then
                ' The entries come from the DeviceCommandContents table (ApplicationUpdate).
                Dim _TableName As String = [Enum].GetName(GetType(TableNames), TableNames.DeviceCommandContents)
                If _IsUnknown Then
                    ' The message names the source table and the entry.
                    ChangedGUI(New CGUIControlEventData(String.Format(CGUIMessages.Item(CGUIMessages.Keys.UnknownEntry01), _TableName, _EntryName), _
                                                        System.Reflection.MethodBase.GetCurrentMethod, ITracer.RTSeverity.Error), Me)
                Else
                    ChangedGUI(New CGUIControlEventData(String.Format(CGUIMessages.Item(CGUIMessages.Keys.UnhandledEntry01), _TableName, _EntryName), _
                                                        System.Reflection.MethodBase.GetCurrentMethod, ITracer.RTSeverity.Information), Me)
                End If
            End If
        Next

    End Sub

#End Region

#End Region


#Region " CGUIEventData-based handling (public) "


    ''' <summary>
    ''' These wrappers send one mediator event each. They return False only for User_Error, so other
    ''' error results count as success.
    ''' </summary>
    Private Function ChangedGUIParameterButtonClicked(ByVal aParameter As Remoting.IGUIParameter) As Boolean
        Dim _CurrentIEventData As New CApplAreaEventData(CApplAreaEventData.Action.ParameterAction, aParameter)

        If ChangedGUI(_CurrentIEventData, Me) = CGUIEventData.eResult.User_Error Then
            Return False
        End If

        Return True
    End Function

    Private Function ChangedGUIParameterUpdateAll(ByVal aDoGlobalValidate As Boolean) As Boolean
        Dim _CurrentIEventData As New CApplAreaEventData(CApplAreaEventData.Action.ParameterUpdateAll, aDoGlobalValidate)

        If ChangedGUI(_CurrentIEventData, Me) = CGUIEventData.eResult.User_Error Then
            Return False
        End If

        Return True
    End Function

    Private Function ChangedGUISimulateButtonClicked(ByVal aButtonID As Global.MIDETRA.DTM.GUI.Interface.ActionAreaButton) As Boolean
        Dim _CurrentIEventData As New CActionAreaEventData(CActionAreaEventData.Action.ButtonClicked, aButtonID)

        If ChangedGUI(_CurrentIEventData, Me) = CGUIEventData.eResult.User_Error Then
            Return False
        End If

        Return True
    End Function

    Private Function ChangedGUISetParameterValue(ByVal aParameter As Remoting.IGUIParameter, ByVal aValue As String) As Boolean
        Dim _CurrentIEventData As New CApplAreaEventData(CApplAreaEventData.Action.SetParameterValue, aParameter, aValue)

        ' Its result is what IsGUINotification_SetParameterValue receives as _CalculatedByRules.
        If ChangedGUI(_CurrentIEventData, Me) = CGUIEventData.eResult.User_Error Then Return False

        Return True
    End Function


#End Region


#Region " IGUIColleague implementation "


    Public Overrides Function UpdateGUI(ByVal aEventData As CGUIEventData) As CGUIEventData.eResult
        ' Apart from the explicit early returns, every event ends with OK.
        Dim Result As CGUIEventData.eResult = CGUIEventData.eResult.OK

        Select Case aEventData.EventId
            ' Only the user level is taken from this event.
            Case UIEvents.Language_Changed
                Dim _CurrentEventData As CGUIControlEventData = CType(aEventData, CGUIControlEventData)
                If _CurrentEventData IsNot Nothing Then
                    Me.UpdateUserLevel(_CurrentEventData.UserLevel)
                End If


            Case UIEvents.CommunicationSet_Changed
                Dim _CurrentEventData As CGUIControlEventData = CType(aEventData, CGUIControlEventData)
                If _CurrentEventData IsNot Nothing Then
                    UpdateCommunicationSet(_CurrentEventData.CommunicationIsSet)
                End If


            ' The image tables are rebuilt from the event's file paths, and the visibility flag
            ' and configuration are stored. The stored values reach grid views created on later
            ' selections.
            Case UIEvents.ConfigurationEntry_Available
                Dim _CurrentEventData As CApplAreaEventData = CType(aEventData, CApplAreaEventData)

                If m_ValueImageList IsNot Nothing Then m_ValueImageList.Clear()
                If m_ParameterImageList IsNot Nothing Then m_ParameterImageList.Clear()

                m_ValueImageList = New Collections.Hashtable
                m_ParameterImageList = New Collections.Hashtable

                Dim _ValueImageListKey As String
                Dim _ParameterImageListKey As String
                Dim _CurrValuePath As String
                Dim _CurrParameterPath As String

                For Each _ValueImageListKey In _CurrentEventData.ValueImageList.Keys
                    _CurrValuePath = CType(_CurrentEventData.ValueImageList(_ValueImageListKey), String)
                    m_ValueImageList.Add(_ValueImageListKey, GetTableIconByPath(_CurrValuePath))
                Next
                For Each _ParameterImageListKey In _CurrentEventData.ParameterImageList.Keys
                    _CurrParameterPath = CType(_CurrentEventData.ParameterImageList(_ParameterImageListKey), String)
                    m_ParameterImageList.Add(_ParameterImageListKey, GetTableIconByPath(_CurrParameterPath))
                Next

                m_ShowInvisibleParameter = _CurrentEventData.ShowInvisibleParameter

                ' Configuration is kept and applied only when the event carries at least one
                ' entry, so an empty set leaves the previous one.
                If _CurrentEventData.ConfigurationEntries IsNot Nothing AndAlso _CurrentEventData.ConfigurationEntries.Count > 0 Then
                    m_ConfigurationEntries = _CurrentEventData.ConfigurationEntries
                    SetConfiguration(_CurrentEventData.ConfigurationEntries, Nothing)
                End If

            Case UIEvents.ParameterUpdate_Occured
                Dim _CurrentEventData As CGUIControlEventData = CType(aEventData, CGUIControlEventData)
                If _CurrentEventData IsNot Nothing Then
                    ' Cyclic and one-off updates both go to every panel; the combined result is
                    ' not used.
                    Dim _IsUpdateAll As Boolean = UpdateNodeItemStates(_CurrentEventData.CyclicUpdate)
                End If

            Case UIEvents.ActionStarts
                ' The flag is set first so UpdateEnabled is not blocked when disabling is ignored.
                m_ParameterActionActive = True
                UpdateEnabled(False)

            Case UIEvents.ActionEnds
                ' ActionEnds also follows a done call with another id, which leaves the GUI disabled
                ' (ControlsDisable).
                If Not m_DisableRequested Then
                    UpdateEnabled(True)
                    m_ParameterActionActive = False
                End If
                ' Runs whether or not the panels were re-enabled.
                UpdateParameterActionDone()

            Case UIEvents.GlobalClose 'sent from NavigationsArea
                Dim _CurrentEventData As CNavigationAreaEventData = CType(aEventData, CNavigationAreaEventData)
                If _CurrentEventData Is Nothing Then Return CGUIEventData.eResult.Internal_Error
                ' The node found by the event's key is the one whose pre-edit
                ' TerminateClientControls checks, after the current node's post-edit.
                Dim _OldSelectedNode As Remoting.IGUINavigationNode = Nothing
                If _CurrentEventData.GUIDataServer IsNot Nothing AndAlso _CurrentEventData.GUIDataServer.Mirror IsNot Nothing Then
                    _OldSelectedNode = _CurrentEventData.GUIDataServer.Mirror.GetGroup(_CurrentEventData.SelectedNodeKey)
                End If
                If Not TerminateClientControls(_OldSelectedNode, False) Then Return CGUIEventData.eResult.User_Error ' do not continue the process !

            Case UIEvents.ItemSelected 'sent from NavigationsArea
                Dim _CurrentEventData As CNavigationAreaEventData = CType(aEventData, CNavigationAreaEventData)
                If _CurrentEventData IsNot Nothing Then
                    ' A Nothing node makes InitializeClientControls return False, so the mediator
                    ' gets User_Error.
                    If Not InitializeClientControls(_CurrentEventData.NavigationNode, _CurrentEventData.GUIDataServer) Then Return CGUIEventData.eResult.User_Error
                End If

            Case UIEvents.UILanguage_Changed
                Dim _CurrentEventData As CGUIControlEventData = CType(aEventData, CGUIControlEventData)
                If _CurrentEventData IsNot Nothing Then UpdateLanguage(_CurrentEventData.LanguageId)

            Case UIEvents.ParameterData_Read
                Dim _CurrentEventData As CGUIControlEventData = CType(aEventData, CGUIControlEventData)
                If _CurrentEventData IsNot Nothing Then
                    Dim _UpdateSuccess As Boolean = UpdateParameters()
                    UpdateTabStop()
                End If

            Case UIEvents.Refresh_Requested
                ' Validation runs on every panel; the result is not used.
                Dim _ReadNewData As Boolean = ValidateParameters()

            Case UIEvents.Close_Requested

                ' A refused close yields User_Error so the sender can stop its process; the forced
                ' variant below always proceeds.
                If Not TerminateClientControls(Nothing, False) Then Return CGUIEventData.eResult.User_Error

            Case UIEvents.ForcedClose_Requested 'sent from NavigationsTree

                If Not TerminateClientControls(Nothing, True) Then Return CGUIEventData.eResult.User_Error

            Case UIEvents.Lock_Set
                UpdateLocked(True)

            Case UIEvents.Lock_Cleared
                UpdateLocked(False)

            Case UIEvents.Disable_Requested
                ' The flag keeps a later ActionEnds from re-enabling the panels.
                m_DisableRequested = True
                UpdateEnabled(False)

            Case UIEvents.Enable_Requested
                ' Clearing the flag lets ActionEnds re-enable again. UpdateEnabled's
                ' IGNORE_DISABLING check can still block this call.
                m_DisableRequested = False
                UpdateEnabled(True)

        End Select

        Return CGUIEventData.eResult.OK
    End Function


    Protected Overrides Function CommonGUIRelease() As Integer
        If m_SelTreeNode IsNot Nothing Then
        End If

    End Function


#End Region


#Region " Event handling "


    ''' <summary>
    ''' Keeps every panel's colour and font matching the area's.
    ''' </summary>
    Private Sub CApplicationArea_BackColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.BackColorChanged
        UpdateBackColor(Me.BackColor)
    End Sub

    Private Sub CApplicationArea_FontChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.FontChanged
        UpdateFont(Me.Font)
    End Sub

    Private Sub CApplicationArea_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        ' Reports the disposal as a trace event with empty text naming this handler.
        ChangedGUI(New CGUIControlEventData("", System.Reflection.MethodBase.GetCurrentMethod), Me)
    End Sub
    Private Sub CApplicationArea_Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles MyBase.Layout
        'Recalc the layout:
        If Not m_SplitterMoving Then
            ' Recomputes the grid height on each layout except during a splitter drag.
            UpdateLayout()
        End If
    End Sub


    Private Sub m_Splitter_SplitterMoved(ByVal sender As Object, ByVal e As System.Windows.Forms.SplitterEventArgs) Handles m_Splitter.SplitterMoved
        ' The splitter exists only while both panels do, so the external panel can be read here.
        ' Its new height becomes the preferred height. For example, dragging until it is 150
        ' pixels high in a 500 pixel area with a 4 pixel splitter gives a grid height of 346.
        If m_SplitterMoving Then
            m_SplitterMoving = False
            m_PreferredExternControlHight = m_PanelExternControl.Height
            UpdateLayout()
        End If
    End Sub
    Private Sub m_Splitter_SplitterMoving(ByVal sender As Object, ByVal e As System.Windows.Forms.SplitterEventArgs) Handles m_Splitter.SplitterMoving
        m_SplitterMoving = True
    End Sub

    Private Sub m_PanelParameterGrid_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_PanelParameterGrid.Disposed
        ' Clearing the field first makes UpdateDockStyle and TerminateSplitter see the panel as
        ' gone, so the external panel fills the area and the splitter is disposed.
        m_PanelParameterGrid = Nothing
        UpdateDockStyle()
        TerminateSplitter()
        UpdateLayout()
    End Sub
    Private Sub m_PanelExternControl_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_PanelExternControl.Disposed
        ' Same cascade as for the grid: the grid fills the area alone and the splitter goes away.
        m_PanelExternControl = Nothing
        UpdateDockStyle()
        TerminateSplitter()
        UpdateLayout()
    End Sub
    Private Sub m_Splitter_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_Splitter.Disposed
        ' Lets the disposal checks and UpdateLayout treat the area as having no splitter.
        m_Splitter = Nothing
    End Sub

#End Region


End Class
End Namespace
