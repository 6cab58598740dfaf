Option Strict On
Option Explicit On 

Imports MIDETRA.DTM.GUI.Pattern.Mediator
Imports namIf = MIDETRA.DTM.GUI.Interface
Imports MIDETRA.DTM.GUI.Interface.Remoting
Imports MIDETRA.DTM.Global.Tracing
Imports namStatist = MIDETRA.DTM.GUI.Controls.StatusBar
Imports namCompId = MIDETRA.DTM.GUI.Controls.IdentificationArea
Imports namNavArea = MIDETRA.DTM.GUI.Controls.NavigationArea
Imports namAppArea = MIDETRA.DTM.GUI.Controls.ApplicationArea
Imports namActionArea = MIDETRA.DTM.GUI.Controls.ActionArea
Imports namMenu = MIDETRA.DTM.GUI.Controls.MenuBar
Imports namToolb = MIDETRA.DTM.GUI.Controls.ToolBar

Imports MIDETRA.DTM.GUI.Controls.IdentificationArea
Imports MIDETRA.DTM.GUI.Controls.NavigationArea
Imports MIDETRA.DTM.GUI.Controls.ApplicationArea
Imports MIDETRA.DTM.GUI.Controls.ActionArea
Imports MIDETRA.DTM.GUI.Controls.ToolBar
Imports MIDETRA.DTM.GUI.Controls.StatusBar
Imports MIDETRA.DTM.GUI.Controls.MenuBar


''' <include file='DtmGuiControls.xml' path='doc/CLASSES/CLASS[@name="CGUIControl"]/*' />
Partial Public Class CGUIControl

    Inherits CGUIMediator
    Implements namIf.IGUIControl

    ''' <summary>
    ''' Used only as the divisor in InitializeNavigationArea.
    ''' </summary>
    Private Const cNavigationAreaMinHeight As Integer = 100

    ''' <summary>
    ''' Started by ReStartCyclicRefresh and stopped again in its own Elapsed handler, so each
    ''' start fires once. DeregisterAndDispose disposes it.
    ''' </summary>
    Private WithEvents m_ReStartCyclicRefreshTimer As New System.Timers.Timer

    Private Sub InitializeMenuBar()

        If Me.MenuBar Is Nothing Then
            Exit Sub
        End If


        ' The menu bar is always hidden at start; nothing in this class shows it again.
        Me.MenuBar.Visible = False

    End Sub

    Private Sub InitializeToolBar()
        Dim toolBarControl As CToolBar = Me.ToolBar
        If toolBarControl Is Nothing Then
            Exit Sub
        End If

    End Sub


    Private Sub InitializeSplitter()
    End Sub


    Private Sub InitializeIdentArea()
        Dim identArea As CIdentArea = Me.IdentificationArea

        If identArea Is Nothing Then
            Exit Sub
        End If

        ' Line 1
        identArea.DeviceInformation.Line1.Label = "Device:"
        identArea.DeviceInformation.Line1.Text = "Hart-Transmitter"
        identArea.DeviceInformation.Line1.ToolTipText = "ToolTipText of Device"

        ' Line 2
        identArea.DeviceInformation.Line2.Label = "Description:"
        identArea.DeviceInformation.Line2.Text = "Hart Device"
        identArea.DeviceInformation.Line2.ToolTipText = "ToolTipText of Description"

        ' Line 3
        identArea.DeviceInformation.Line3.Label = "Device specific:"
        identArea.DeviceInformation.Line3.Text = ""
        identArea.DeviceInformation.Line3.ToolTipText = "ToolTipText of device specific"
    End Sub


    Private Sub InitializeNavigationArea()
        Dim navArea As CNavigationArea = Me.NavigationArea

        If navArea Is Nothing Then
            Exit Sub
        End If

        ' With cNavigationAreaMinHeight at 100, the navigation area gets 20 percent of the
        ' control width, rounded down by integer division: a width of 952 gives 190. At this
        ' point the control still has its designer size.
        navArea.Width = (Me.Width * 20) \ cNavigationAreaMinHeight
    End Sub


    Private Sub InitializeStatusBar()
    End Sub


    Private Sub InitializeAreas()
        Me.InitializeIdentArea()
        Me.InitializeMenuBar()
        Me.InitializeToolBar()
        Me.InitializeNavigationArea()
        Me.InitializeStatusBar()
        Me.InitializeSplitter()
    End Sub

    ''' <summary>
    ''' Registers all controls of the passed collection which derive from CGUIColleague with their mediator
    ''' </summary>
    ''' <param name="aControls">Collection of controls to be registered</param>
    ''' <remarks>
    ''' Afterwards the mediator is called <b>Mediator</b>
    ''' </remarks>
    Private Sub RegisterColleagues(ByVal aControls As System.Windows.Forms.Control.ControlCollection)
        For Each childControl As Windows.Forms.Control In aControls
            ' IsSubclassOf is False for CGUIColleague itself, so only types derived from it
            ' are registered.
            If childControl.GetType().IsSubclassOf(GetType(MIDETRA.DTM.GUI.Pattern.Mediator.CGUIColleague)) Then
                Dim colleague As MIDETRA.DTM.GUI.Pattern.Mediator.CGUIColleague = CType( _
                    childControl, _
                    MIDETRA.DTM.GUI.Pattern.Mediator.CGUIColleague)
                If Not (colleague Is Nothing) Then
                    colleague.Mediator = Me
                End If
            End If
            ' Children are visited whether or not the parent is a colleague, so areas nested
            ' in panels are found.
            If childControl.HasChildren Then
                RegisterColleagues(childControl.Controls)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Deregisters the colleagues of a collection of controls
    ''' </summary>
    ''' <param name="aControls">collection of controls with colleagues</param>
    ''' <remarks>Method simply calls the Deregister method of the base class</remarks>
    Private Sub DeregisterColleagues(ByVal aControls As System.Windows.Forms.Control.ControlCollection)
        ' Walks the same tree as RegisterColleagues and must stay in step with it, otherwise a
        ' colleague keeps this mediator after teardown.
        For Each childControl As Windows.Forms.Control In aControls
            If childControl.GetType().IsSubclassOf(GetType(MIDETRA.DTM.GUI.Pattern.Mediator.CGUIColleague)) Then
                Dim colleague As MIDETRA.DTM.GUI.Pattern.Mediator.CGUIColleague = CType( _
                    childControl, _
                    MIDETRA.DTM.GUI.Pattern.Mediator.CGUIColleague)
                If Not (colleague Is Nothing) Then
                    Deregister(colleague)
                End If
            End If
            If childControl.HasChildren Then
                DeregisterColleagues(childControl.Controls)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Calls the register method for a mediator and its colleagues
    ''' </summary>
    ''' <remarks>
    ''' Afterwards the mediator is called <b>Mediator</b>
    ''' </remarks>
    Private Sub InitializePattern()

        Me.RegisterColleagues(Me.Controls)

    End Sub

    Private Sub PostInitializeComponent()

        ' Hidden control returned by SynchronizeInvoke. Calls made through it run on the
        ' thread that creates it here.
        m_SyncInvoke = New System.Windows.Forms.Control
        m_SyncInvoke.CreateControl()
        ' Visible is set to False only after CreateControl, because CreateControl creates no
        ' handle for a control that is not visible.
        m_SyncInvoke.Visible = False
        m_SyncInvoke.Enabled = False
        ' Colleagues get their mediator before the areas are initialised.
        Me.InitializePattern()
        Me.InitializeAreas()

    End Sub

    ''' <summary>
    ''' Guard for DisposeAreas, which can run twice: from CloseGUIControls through
    ''' DeregisterAndDispose, and again from Dispose.
    ''' </summary>
    Private m_AreasDisposed As Boolean = False

    Public Sub DisposeAreas()

        If m_AreasDisposed Then
            Exit Sub
        End If
        ' Set before disposing, so a re-entrant call returns at once. It is reset to False
        ' below when a control is still not disposed after Dispose, so a later call tries
        ' again.
        m_AreasDisposed = True

        Dim cComponent As System.Windows.Forms.Control

        cComponent = Me.IdentificationArea
        If Not (cComponent Is Nothing) Then
            If Not cComponent.IsDisposed Then
                cComponent.Dispose()
                If Not cComponent.IsDisposed Then
                    m_AreasDisposed = False
                End If
            End If
        End If

        cComponent = Me.MenuBar
        If Not (cComponent Is Nothing) Then
            If Not cComponent.IsDisposed Then
                cComponent.Dispose()
                If Not cComponent.IsDisposed Then
                    m_AreasDisposed = False
                End If
            End If
        End If

        cComponent = Me.ToolBar
        If Not (cComponent Is Nothing) Then
            If Not cComponent.IsDisposed Then
                cComponent.Dispose()
                If Not cComponent.IsDisposed Then
                    m_AreasDisposed = False
                End If
            End If
        End If

        cComponent = Me.NavigationArea
        If Not (cComponent Is Nothing) Then
            If Not cComponent.IsDisposed Then
                cComponent.Dispose()
                If Not cComponent.IsDisposed Then
                    m_AreasDisposed = False
                End If
            End If
        End If

        cComponent = Me.ApplicationArea
        If Not (cComponent Is Nothing) Then
            If Not cComponent.IsDisposed Then
                cComponent.Dispose()
                If Not cComponent.IsDisposed Then
                    m_AreasDisposed = False
                End If
            End If
        End If

        cComponent = Me.ActionArea

        If Not (cComponent Is Nothing) Then
            If Not cComponent.IsDisposed Then
                cComponent.Dispose()
                If Not cComponent.IsDisposed Then
                    m_AreasDisposed = False
                End If
            End If
        End If

        cComponent = Me.StatusBar

        If Not (cComponent Is Nothing) Then
            If Not cComponent.IsDisposed Then
                cComponent.Dispose()
                If Not cComponent.IsDisposed Then
                    m_AreasDisposed = False
                End If
            End If
        End If

        cComponent = Me.Splitter

        If Not (cComponent Is Nothing) Then
            If Not cComponent.IsDisposed Then
                cComponent.Dispose()
                If Not cComponent.IsDisposed Then
                    m_AreasDisposed = False
                End If
            End If
        End If

        ' The panels follow the areas. GuiControlPanel, the outer container of all of them,
        ' comes last.
        Dim cPanel As System.Windows.Forms.Panel

        cPanel = Me.ActionAreaTopBorder
        If Not (cPanel Is Nothing) Then
            If Not cPanel.IsDisposed Then
                cPanel.Dispose()
                If Not cPanel.IsDisposed Then
                    m_AreasDisposed = False
                End If
            End If
        End If

        cPanel = Me.IdentificationAreaBottomBorder
        If Not (cPanel Is Nothing) Then
            If Not cPanel.IsDisposed Then
                cPanel.Dispose()
                If Not cPanel.IsDisposed Then
                    m_AreasDisposed = False
                End If
            End If
        End If

        cPanel = Me.MiddleAreasPanel
        If Not (cPanel Is Nothing) Then
            If Not cPanel.IsDisposed Then
                cPanel.Dispose()
                If Not cPanel.IsDisposed Then
                    m_AreasDisposed = False
                End If
            End If
        End If

        cPanel = Me.GuiControlPanel
        If Not (cPanel Is Nothing) Then
            If Not cPanel.IsDisposed Then
                cPanel.Dispose()
                If Not cPanel.IsDisposed Then
                    m_AreasDisposed = False
                End If
            End If
        End If


    End Sub

    Private Sub DeregisterAndDispose()

        ' Colleagues are deregistered while the control tree still exists. Disposed controls
        ' leave their parent's Controls collection, so walking it afterwards would miss them.
        Me.DeregisterColleagues(Me.Controls)

        Me.DisposeAreas()

        If Not (Me.m_ReStartCyclicRefreshTimer Is Nothing) Then
            Me.m_ReStartCyclicRefreshTimer.Dispose()
        End If
        ' Assigning Nothing to the WithEvents field also detaches the Elapsed handler. On a
        ' repeated call, the check above skips the Dispose.
        Me.m_ReStartCyclicRefreshTimer = Nothing

        ' From here on the public SetGUI* setters return False, SetGUILanguage returns True
        ' without doing anything, and GetGUIDataSetState reports NoCacheInMemoryMirror.
        Me.m_GUIMirror = Nothing
        Me.m_GUIDataServer = Nothing
        Me.m_NavigationRootNode = Nothing
        Me.m_DataSetRootNode = Nothing
        Me.m_SelectedNavigationNode = Nothing
    End Sub


    Private Function GetAssemblyTitle(ByVal aAssembly As Reflection.Assembly) As String

        Try
            ' Without an AssemblyTitleAttribute, GetCustomAttribute returns Nothing and
            ' reading Title throws, so the catch falls back to the assembly's simple name.
            Return CType(Attribute.GetCustomAttribute(aAssembly, GetType(Reflection.AssemblyTitleAttribute)), Reflection.AssemblyTitleAttribute).Title
        Catch ex As Exception
            Return aAssembly.GetName.Name
        End Try

    End Function

    Private Function GetMyAssemblyTitle() As String

        Try
            Return CType(Attribute.GetCustomAttribute(Reflection.Assembly.GetExecutingAssembly(), GetType(Reflection.AssemblyTitleAttribute)), Reflection.AssemblyTitleAttribute).Title
        Catch ex As Exception
            Return Me.GetType.Assembly.GetName.Name
        End Try

    End Function


    ''' <summary>
    ''' Applies the entries of the Configuration table. An unlisted key is traced as a warning.
    ''' A listed key whose value cannot be used is traced as an error. A failing entry does not
    ''' stop the loop.
    ''' </summary>
    Private Sub SetConfiguration(ByVal aConfEntries As Collections.Hashtable, ByVal applPath As String)

        Dim nBottom As Integer
        Dim nTop As Integer

        Dim nAll As Integer
        Dim nLeft As Integer
        Dim nRight As Integer

        ' Hashtable order is not defined, so no entry may depend on another being applied
        ' first.
        For Each config As String In aConfEntries.Keys
            Dim bDone As Boolean = False
            Dim bDefault As Boolean = False
            Select Case config
                Case "BACKCOLOR"
                    Dim configColor As System.Drawing.Color = namIf.CGUIHelpers.ColorFromConfiguration(aConfEntries.Item(config).ToString)
                    ' An empty color leaves BackColor unchanged, and the entry counts as
                    ' failed.
                    If Not configColor.IsEmpty Then
                        ' Setting BackColor also recolors the border panels and the splitter
                        ' through CGUIControl_BackColorChanged.
                        Me.BackColor = configColor
                        bDone = True
                    End If
                Case "FRAME_WIDTH"
                    Try
                        ' A value that Integer.Parse rejects leaves the padding unchanged.
                        nAll = Integer.Parse(aConfEntries.Item(config).ToString)
                        Me.DockPadding.All = nAll
                        bDone = True
                    Catch ex As Exception
                    End Try
                ' Expects comma-separated integers in the order top, left, right, bottom. One
                ' value applies to all four sides; with two or three values, the sides not
                ' given stay 0. Example: "6" gives 6, 6, 6, 6, and "6,2" gives top 6, left 2,
                ' right 0, bottom 0.
                Case "HOR_AREA_SPACE"
                    ' Top
                    ' Left
                    ' Right
                    ' Bottom

                    Dim parts As String() _
                        = (aConfEntries.Item(config).ToString).Split(CType(",", Char()))
                    ' Split always returns at least one element, so the check below never
                    ' skips parsing.
                    Dim nLength As Integer = parts.Length
                    If nLength >= 1 Then
                        Try
                            ' at minimum one integer is specified in the string

                            ' nTop is the first integer
                            nTop = Integer.Parse(parts.GetValue(0).ToString)

                            If nLength = 1 Then
                                ' Only one integer is given -> apply the same value
                                ' for each side
                                nBottom = nTop
                                nLeft = nTop
                                nRight = nTop
                            ElseIf nLength > 1 Then
                                ' At least two integers are given
                                ' -> the second is nLeft
                                nLeft = Integer.Parse(parts.GetValue(1).ToString)
                            End If

                            If nLength > 2 Then
                                ' There's also a third -> nRight
                                nRight = Integer.Parse(parts.GetValue(2).ToString)
                            End If

                            If nLength > 3 Then
                                ' There's also the 4th -> nBottom
                                nBottom = Integer.Parse(parts.GetValue(3).ToString)
                            End If

                            bDone = True
                        Catch ex As Exception
                            ' if we have an unexpected content
                            ' use the default values.
                        End Try
                    End If

                    ' These assignments run even after a parse failure. Values parsed before
                    ' the bad one are applied and the rest stay 0, e.g. "6,x" gives top 6 and
                    ' 0 elsewhere.
                    Me.pnlIdentBottomBorder.Height = nTop
                    ' A border panel is shown only when its height is above 0.
                    Me.pnlIdentBottomBorder.Visible = (0 < nTop)
                    Me.pnlActionTopBorder.Height = nBottom
                    Me.pnlActionTopBorder.Visible = (0 < nBottom)
                    ' The second and third values become the top and bottom padding of
                    ' pnlMiddle.
                    Me.pnlMiddle.DockPadding.Top = nLeft
                    Me.pnlMiddle.DockPadding.Bottom = nRight

                Case "SPLITTER_WIDTH"
                    Try
                        Me.Splitter1.Width = Integer.Parse(aConfEntries.Item(config).ToString)
                        bDone = True
                    Catch ex As Exception
                    End Try

                Case "OLD_CYCLIC_REFRESH"
                    Try
                        ' Boolean.Parse accepts only "True" or "False" in any case. Any other
                        ' value leaves the scheme flag unchanged and is traced as an error.
                        Me.m_Old_Cyclic_Refresh = Boolean.Parse(aConfEntries.Item(config).ToString)
                        bDone = True
                    Catch ex As Exception
                    End Try

                Case Else
                    ' An unlisted key sets bDefault, which selects the warning below.
                    bDefault = True
            End Select
            If Not bDone Then
                Dim cTableName As String = System.Enum.GetName(GetType(namIf.TableNames), namIf.TableNames.Configuration)
                If bDefault Then
                    Me.TraceMessage(String.Format(namIf.CGUIMessages.Item(namIf.CGUIMessages.Keys.DefaultValueUsed), cTableName, config), Reflection.MethodBase.GetCurrentMethod(), ITracer.RTSeverity.cstrWARNING)
                Else
                    Me.TraceMessage(String.Format(namIf.CGUIMessages.Item(namIf.CGUIMessages.Keys.UnknownConfig), cTableName, config), Reflection.MethodBase.GetCurrentMethod(), ITracer.RTSeverity.cstrERROR)
                End If
            End If
        Next

    End Sub

    Private Sub SetGUIConfiguration(ByVal aDataServer As IGUIDataServer)

        ' The table is looked up by the enum member's name, so renaming
        ' TableNames.Configuration changes which table is read. A missing or empty table keeps
        ' all designer defaults and is not traced.
        Dim cConfEntries As Collections.Hashtable = aDataServer.GetTableEntries(System.Enum.GetName(GetType(namIf.TableNames), namIf.TableNames.Configuration))

        If cConfEntries Is Nothing OrElse cConfEntries.Count <= 0 Then
            Exit Sub
        End If

        Dim cMirror As IGUIMirror = aDataServer.Mirror

        SetConfiguration(cConfEntries, cMirror.Environment.ApplicationPath)

    End Sub


    ''' <summary>
    ''' Only KEEP_CYCLING is read from the main table. A value other than "True" or "False" in
    ''' any case is ignored without a trace, and m_KeepCycling keeps its value.
    ''' </summary>
    Private Sub SetMainConfiguration(ByVal aDataServer As IGUIDataServer)

        Dim cConfEntries As Collections.Hashtable = aDataServer.GetMainTableEntries()

        If cConfEntries Is Nothing Then
            Exit Sub
        End If

        If cConfEntries.Count < 1 Then
            Exit Sub
        End If

        '#########################################
        '## KEEP_CYCLING
        If Not cConfEntries.ContainsKey("KEEP_CYCLING") Then
            Exit Sub
        End If

        Dim strKeepCycling As String = cConfEntries.Item("KEEP_CYCLING").ToString
        If [String].Compare(strKeepCycling, Boolean.FalseString, True) = 0 Or _
           [String].Compare(strKeepCycling, Boolean.TrueString, True) = 0 Then
            m_KeepCycling = CBool(strKeepCycling)
        End If

    End Sub


    Private Function AfterGUISelectedNode(ByVal aSelectedNodeKey As String) As Boolean
        Dim cGUINavCtrlEvdat As CNavigationAreaEventData _
            = New CNavigationAreaEventData(ChangeEvents.NavigationSelectedNodeInfo, m_GUIDataServer)

        ' The selection is stored before the event is sent, so it stays changed even when the
        ' event is not handled.
        m_SelectedNavigationNode = Me.m_GUIMirror.GetGroup(aSelectedNodeKey)
        cGUINavCtrlEvdat.NavigationNode = m_SelectedNavigationNode

        If Me.DataExchange(cGUINavCtrlEvdat, Nothing) = CGUIEventData.eResult.HANDLED Then
            Return True
        End If

        Return False

    End Function

    Private Function SelectNode(ByVal aSelectedNode As IGUINavigationNode) As Boolean

        Dim cGUINavCtrlEvdat As CNavigationAreaEventData _
            = New CNavigationAreaEventData(ChangeEvents.NavigationSelectNode, m_GUIDataServer)

        cGUINavCtrlEvdat.NavigationNode = aSelectedNode

        If Me.DataExchange(cGUINavCtrlEvdat, Nothing) = CGUIEventData.eResult.HANDLED Then
            Return True
        End If

        Return False

    End Function


    Private Function ChangedGUIUpdateNodeStates() As Boolean
        '  - message to applicationarea
        '    -> rebuild of the grid according to the selected node
        ' For the update of the parameter state within the GUI,
        ' the child nodes are controlled via the attributes
        ' - PreState and State of the navigation node

        Dim cGUINavCtrlEvdat As CNavigationAreaEventData _
            = New CNavigationAreaEventData(ChangeEvents.NavigationUpdateNodeStates)

        If Me.DataExchange(cGUINavCtrlEvdat, Nothing) = CGUIEventData.eResult.HANDLED Then
            Return True
        End If

        Return False

    End Function


    ''' <summary>
    ''' Node states are recomputed before NavigationUpdateNodeStates is sent, so the GUI reads the
    ''' new states. A Nothing node returns False and sends no event.
    ''' </summary>
    Private Function UpdateNodeStates(ByVal aNode As IGUINavigationNode) As Boolean

        If aNode Is Nothing Then
            Return False
        End If

        'Update the node state as well as the state of the child nodes
        aNode.UpdateNodeState()

        ' Update the GUI
        Return ChangedGUIUpdateNodeStates()

    End Function


    '********************************************
    '* Update the GUI
    '********************************************

    Private Function UpdateParameterStates(ByVal aCyclicUpdate As Boolean) As Boolean


        Dim cGUICtrlEvdat As CGUIControlEventData = New CGUIControlEventData(ChangeEvents.ApplicationUpdateParameterStates)
        cGUICtrlEvdat.CyclicUpdate = aCyclicUpdate

        If Me.DataExchange(cGUICtrlEvdat, Nothing) = CGUIEventData.eResult.HANDLED Then
            Return True
        End If

        Return False

    End Function

    Private Function UpdateParameterActionDone() As Boolean

        Dim cAppAreaEvdat As CApplAreaEventData _
            = New CApplAreaEventData(ChangeEvents.ApplicationButtonParameterActionDone)
        Dim bSucceeded As Boolean = (Me.DataExchange(cAppAreaEvdat, Nothing) = CGUIEventData.eResult.HANDLED)

        Return bSucceeded

    End Function


    Private Sub SetIdentificationData(ByVal aDataServer As IGUIDataServer)

        Dim cGUIIdentificationDat As IGUIIdentificationData = aDataServer.IdentificationData

        Dim cIdentAreaEvdat As CIdentEventData _
            = New CIdentEventData(ChangeEvents.IdentificationUpdate, aDataServer)

        Dim cConfEntries As Collections.Hashtable = aDataServer.GetTableEntries(System.Enum.GetName(GetType(namIf.TableNames), namIf.TableNames.Companies))
        cIdentAreaEvdat.ConfigurationEntries = cConfEntries
        If Me.DataExchange(cIdentAreaEvdat, Nothing) = CGUIEventData.eResult.HANDLED Then
        End If
    End Sub


    Private Sub SetToolbarData(ByVal aDataServer As IGUIDataServer)

        Dim cMirror As IGUIMirror = aDataServer.Mirror
        Dim bIsPrintable As Boolean = cMirror.IsFunctionPrintable(Me.FunctionCall)

        Dim cToolEvdat As CToolBarEventData = New CToolBarEventData(ChangeEvents.ToolbarUpdate, aDataServer, bIsPrintable)

        Dim cConfEntries As Collections.Hashtable = aDataServer.GetTableEntries(System.Enum.GetName(GetType(namIf.TableNames), namIf.TableNames.DeviceCommands))
        cToolEvdat.ConfigurationEntries = cConfEntries
        If Me.DataExchange(cToolEvdat, Nothing) = CGUIEventData.eResult.HANDLED Then
        End If
    End Sub

    Private Sub SetNavigationData(ByVal aDataServer As IGUIDataServer, ByVal aNavigationRootNode As IGUINavigationNode)
        If Not aNavigationRootNode Is Nothing Then
            Dim cNavigationEvdat As CNavigationAreaEventData = New CNavigationAreaEventData(ChangeEvents.NavigationSetTreeViewStructure, aDataServer)
            Dim cConfEntries As Collections.Hashtable = aDataServer.GetTableEntries(System.Enum.GetName(GetType(namIf.TableNames), namIf.TableNames.DeviceCommandGroupUsages))
            cNavigationEvdat.ConfigurationEntries = cConfEntries
            cNavigationEvdat.NavigationNode = aNavigationRootNode
            If Me.DataExchange(cNavigationEvdat, Nothing) = CGUIEventData.eResult.HANDLED Then
            End If
        Else
            ' Without a navigation root no navigation event is sent; the missing root is
            ' logged and traced as information.
            aDataServer.Mirror.Environment.LogErrorMessage("No navigation nodes!")
            Me.TraceMessage("No navigation nodes!", Reflection.MethodBase.GetCurrentMethod(), ITracer.RTSeverity.cstrINFO)
        End If
    End Sub


    Private Sub SetApplicationData(ByVal aDataServer As IGUIDataServer)

        Dim cGUICmpDat As IGUIApplicationArea = aDataServer.ApplicationData

        Dim cAppAreaEvdat As CApplAreaEventData = New CApplAreaEventData(ChangeEvents.ApplicationUpdate, cGUICmpDat)

        Dim cConfEntries As Collections.Hashtable = aDataServer.GetTableEntries(System.Enum.GetName(GetType(namIf.TableNames), namIf.TableNames.DeviceCommandContents))
        cAppAreaEvdat.ConfigurationEntries = cConfEntries
        If Me.DataExchange(cAppAreaEvdat, Nothing) = CGUIEventData.eResult.HANDLED Then
        End If

    End Sub

    Private Sub SetActionAreaData(ByVal aDataServer As IGUIDataServer)

        Dim cActionAreaEvdat As CActionAreaEventData = New CActionAreaEventData(ChangeEvents.ActionAreaUpdate, aDataServer)

        Dim cConfEntries As Collections.Hashtable = aDataServer.GetTableEntries(System.Enum.GetName(GetType(namIf.TableNames), namIf.TableNames.ActionAreaButtons))
        cActionAreaEvdat.ConfigurationEntries = cConfEntries
        If Me.DataExchange(cActionAreaEvdat, Nothing) = CGUIEventData.eResult.HANDLED Then
        End If

    End Sub


    Private Sub SetStatusBarData(ByVal aDataServer As IGUIDataServer)
        If Not Me.StatusBar Is Nothing Then
            Dim cStatusBarEvdat As CStatusBarEventData = New CStatusBarEventData(ChangeEvents.StatusBarUpdate, Me.StatusBar.Panels)
            ' GetStatusBarData fills the event before the table entries are attached.
            GetStatusBarData(cStatusBarEvdat)
            Dim cConfEntries As Collections.Hashtable = aDataServer.GetTableEntries(System.Enum.GetName(GetType(namIf.TableNames), namIf.TableNames.StatusBarButtons))
            cStatusBarEvdat.ConfigurationEntries = cConfEntries
            If Me.DataExchange(cStatusBarEvdat, Nothing) = CGUIEventData.eResult.HANDLED Then
            End If
        End If
    End Sub


    Private Function SetStatusBarLanguage(ByVal aDataServer As IGUIDataServer) As Boolean

        Dim cStatusBarEvdat As CStatusBarEventData
        ' Without a status bar the function returns False, its default value.
        If Not Me.StatusBar Is Nothing Then
            cStatusBarEvdat = New CStatusBarEventData(ChangeEvents.StatusBarSetLanguage, Me.StatusBar.Panels)
            GetStatusBarData(cStatusBarEvdat)
            Return (Me.DataExchange(cStatusBarEvdat, Nothing) = CGUIEventData.eResult.HANDLED)
        End If

    End Function


    Private Function SetCommonLanguage(ByVal aDataServer As IGUIDataServer, ByVal aLanguageId As Integer) As Boolean

        Dim cGUICtrlEvdat As CGUIControlEventData
        cGUICtrlEvdat = New CGUIControlEventData(ChangeEvents.SetLanguage, aDataServer)
        cGUICtrlEvdat.LanguageId = aLanguageId
        Return (Me.DataExchange(cGUICtrlEvdat, Nothing) = CGUIEventData.eResult.HANDLED)

    End Function


    Private Function SetUserLevel(ByVal aUserLevel As Integer) As Boolean

        Dim cGUICtrlEvdat As CGUIControlEventData
        cGUICtrlEvdat = New CGUIControlEventData(ChangeEvents.SetUserLevel, aUserLevel)
        Return (Me.DataExchange(cGUICtrlEvdat, Nothing) = CGUIEventData.eResult.HANDLED)

    End Function

    Private Function SetFDTUserRole(ByVal aFDTUserRole As namIf.UserRoleStates) As Boolean

        Dim cGUICtrlEvdat As CGUIControlEventData
        cGUICtrlEvdat = New CGUIControlEventData(ChangeEvents.SetFDTUserRole, aFDTUserRole)
        Return (Me.DataExchange(cGUICtrlEvdat, Nothing) = CGUIEventData.eResult.HANDLED)

    End Function

    ''' <summary>
    ''' Going offline does four things before SetCommunication is sent. It closes a pending read or
    ''' write as done, stops the cyclic refresh of the active scheme, and clears the progress
    ''' display with -1. Going online sends SetCommunication alone.
    ''' </summary>
    Public Function SetCommunication(ByVal aSetCommunication As Boolean) As Boolean

        Dim cGUICtrlEvdat As CGUIControlEventData
        cGUICtrlEvdat = New CGUIControlEventData(ChangeEvents.SetCommunication, aSetCommunication)

        If aSetCommunication = False Then
            ' Without a selected node, a pushed Read or Write button is left as it is.
            If Not Me.m_SelectedNavigationNode Is Nothing Then
                If Me.ToolBar.Buttons(namToolb.ToolBarButtons.ReadParameter.ToString).Pushed Then
                    Me.SetReadWriteActionDone(True, Me.InvokeId)
                End If
                If Me.ToolBar.Buttons(namToolb.ToolBarButtons.WriteParameter.ToString).Pushed Then
                    Me.SetReadWriteActionDone(False, Me.InvokeId)
                End If
            End If
            If m_Old_Cyclic_Refresh Then
                If Not Me.m_CyclicRefreshId = String.Empty Then
                    Me.StopCyclicRefresh()
                End If
            ElseIf Me.m_CyclicRefreshIds.Count > 0 Then
                Me.StopCyclicRefresh()
            End If
            'Hint: don't check the possible current value of communication in progress: call allways!
            Me.SetProcessProgress(Me.InvokeId, -1, False)
        End If

        Return (Me.DataExchange(cGUICtrlEvdat, Nothing) = CGUIEventData.eResult.HANDLED)

    End Function

    Private Function SetConnectionState(ByVal aConnectionState As namIf.Remoting.ConnectionStates) As Boolean

        Dim cGUICtrlEvdat As CGUIControlEventData
        cGUICtrlEvdat = New CGUIControlEventData(ChangeEvents.SetConnectionState, aConnectionState)

        Return (Me.DataExchange(cGUICtrlEvdat, Nothing) = CGUIEventData.eResult.HANDLED)

    End Function

    Private Function SetCommunicationInProgressState(ByVal aCommunicationInProgressState As namIf.Remoting.CommunicationInProgressStates) As Boolean

        Dim cGUICtrlEvdat As CGUIControlEventData
        cGUICtrlEvdat = New CGUIControlEventData(ChangeEvents.SetCommunicationInProgressState, aCommunicationInProgressState)

        Return (Me.DataExchange(cGUICtrlEvdat, Nothing) = CGUIEventData.eResult.HANDLED)

    End Function

    Private Function SetDataSourceState(ByVal aDataSourceState As namIf.Remoting.DataSourceStates) As Boolean

        Dim cGUICtrlEvdat As CGUIControlEventData
        cGUICtrlEvdat = New CGUIControlEventData(ChangeEvents.SetDataSourceState, aDataSourceState)

        ' A state the children did not handle returns False before any locking.
        If Me.DataExchange(cGUICtrlEvdat, Nothing) = CGUIEventData.eResult.NOT_HANDLED Then
            Return False
        End If

        ' The four device connection states lock the GUI once. Repeated reports do not stack
        ' because of the m_nLocked check, and nothing in this method unlocks again. Other
        ' states leave the lock as it is.
        Select Case aDataSourceState
            ' GuiLock as follows for DEVICE states and RE-INIT:
            Case namIf.Remoting.DataSourceStates.CONNECTED_TO_DEVICE, _
                 namIf.Remoting.DataSourceStates.DISCONNECTED_FROM_DEVICE, _
                 namIf.Remoting.DataSourceStates.REDRIVE_CONNECTED_TO_DEVICE, _
                 namIf.Remoting.DataSourceStates.REDRIVE_DISCONNECTED_FROM_DEVICE
                ' one of the states above
                If Me.m_nLocked = 0 Then
                    ' not yet locked -> lock now
                    Me.GuiLock()
                Else
                    ' already locked
                End If
            Case Else
                ' no others are handled 
                ' (no others yet defined)
                ' In case of additional states being defined you can simply alter the select case
        End Select

        Return True

    End Function

    Private Function SetInstanceDataSetState(ByVal aInstanceDataSetState As namIf.Remoting.InstanceDataSetStates) As Boolean

        Dim cGUICtrlEvdat As CGUIControlEventData
        cGUICtrlEvdat = New CGUIControlEventData(ChangeEvents.SetInstanceDataSetState, aInstanceDataSetState)

        Return (Me.DataExchange(cGUICtrlEvdat, Nothing) = CGUIEventData.eResult.HANDLED)

    End Function

    Private Function SetProcessProgress(ByVal aCommInvokeId As String, ByVal aPercent As Short, ByVal aIsCyclic As Boolean) As Boolean
        ' Progress from cyclic transfers is dropped and reported as success, so the progress
        ' display follows single transfers only.
        If aIsCyclic Then
            Return True
        End If

        Dim cGUICtrlEvdat As CGUIControlEventData
        cGUICtrlEvdat = New CGUIControlEventData(ChangeEvents.SetProcessProgress, aPercent)
        Return (Me.DataExchange(cGUICtrlEvdat, Nothing) = CGUIEventData.eResult.HANDLED)

    End Function

    Private Function UpdateParameterAndNodeStates(ByVal aCyclicUpdate As Boolean) As Boolean

        Dim bParameterStatesUpdateDone As Boolean = Me.UpdateParameterStates(aCyclicUpdate)

        Dim bNodeStatesDone As Boolean = Me.UpdateNodeStates(Me.m_DataSetRootNode)

        ' Both updates have already run; the result is True only when both succeeded.
        Return (bParameterStatesUpdateDone And bNodeStatesDone)

    End Function


    '********************************************
    '* Action Handling
    '********************************************

    Private Function GetGuiNodeId(ByVal aGuiId As String, ByVal aNode As IGUINavigationNode) As String
        Dim cNodeId As String = ""

        If Not (aNode Is Nothing) Then
            cNodeId = aNode.Key
        End If

        Return (aGuiId & "." & cNodeId)

    End Function


    Private Function GetGuiNodeParameterId(ByVal aGuiId As String, ByVal aNode As IGUINavigationNode, ByVal aParameter As IGUIParameter) As String
        Dim cParamId As String = GetGuiNodeId(aGuiId, aNode)
        Dim cParamName As String = ""

        If Not (aParameter Is Nothing) Then
            cParamName = aParameter.Name
        End If

        ' Appends the parameter name, e.g. "A.G1.P1". Without a parameter the id ends with a
        ' dot.
        Return (cParamId & "." & cParamName)

    End Function

    ''' <summary>
    ''' Only when the mirror accepts the action is the GUI disabled and the id and parameter
    ''' remembered. SetParameterActionDone with the same id undoes both.
    ''' </summary>
    Private Function DoParameterAction(ByVal aParameter As IGUIParameter) As Boolean

        Dim strParameterActionId As String = Me.GetGuiNodeParameterId(Me.InvokeId, Me.m_SelectedNavigationNode, aParameter)
        If (Me.m_GUIMirror.DoParameterAction(strParameterActionId, aParameter)) Then

            ' Disable the parameter action related gui controls
            Me.GuiDisable()

            ' save the action id
            m_ParameterActionId = strParameterActionId

            m_ParameterInAction = aParameter

            Return True
        End If

        Return False

    End Function

    ''' <summary>
    ''' An empty id, or one that differs from the stored action, only makes the application area
    ''' leave edit mode. In that case the GUI stays disabled and the stored action stays
    ''' pending. Only the matching id enables the GUI again.
    ''' </summary>
    Private Function SetParameterActionDone(ByVal astrParameterActionId As String) As Boolean
        Dim bSucceeded As Boolean

        If astrParameterActionId = String.Empty OrElse _
            m_ParameterActionId <> astrParameterActionId Then
            ' Inform the application area that the action id is finished
            ' -> leave edit mode
            bSucceeded = Me.UpdateParameterActionDone()
        Else
            ' m_ParameterInAction is set together with m_ParameterActionId in
            ' DoParameterAction, and an empty id never reaches this branch, so the parameter
            ' is not Nothing here.
            ResetParametersProtectedByEdit(m_ParameterInAction)

            ' Enable the parameter action related gui controls
            Me.GuiEnable()

            ' clear the action memory
            m_ParameterActionId = String.Empty

            m_ParameterInAction = Nothing

            ' The result is False if either the state update or ApplicationButtonParameterActionDone
            ' fails; both always run.
            bSucceeded = Me.UpdateParameterAndNodeStates(False)

            ' Inform the application area that the action id is finished
            ' -> leave edit mode
            If Not (Me.UpdateParameterActionDone()) Then
                bSucceeded = False
            End If

            Me.CheckExitGUIControlsAfterCommFinished()
        End If

        Return bSucceeded

    End Function

    Private Function SetDoParameterAction() As Boolean

        Dim cGUIEvData As New CApplAreaEventData(ChangeEvents.ApplicationButtonParameterActionStart)

        Return (Me.DataExchange(cGUIEvData, Nothing) = CGUIEventData.eResult.HANDLED)

    End Function

    ''' <summary>
    ''' Sends a group read or write. It returns False for a missing node or when the mirror
    ''' refuses. In both cases the node is not marked and the GUI is not disabled, so no
    ''' GuiEnable is owed. On success the GUI stays disabled until SetReadWriteActionDone.
    ''' </summary>
    Private Function ReadWriteGroupParameter(ByVal aToolbarButton As namToolb.CToolBarButton, _
                                             ByVal aReadRequest As Boolean, _
                                             ByVal aNode As IGUINavigationNode, _
                                             ByVal astrAspect As String, _
                                             ByVal aWithChilds As Boolean) As Boolean

        If aNode Is Nothing Then Return False

        'Get selected group
        Dim astrGroupID As String = aNode.Key

        'Do group parameter read
        Dim cGuiId As String = Me.GetGuiNodeId(Me.InvokeId, aNode)
        ' The request id gets a trailing "*" when children are included, e.g. "A.G1" becomes
        ' "A.G1*".
        If aWithChilds Then
            cGuiId = cGuiId & "*"
        End If
        ' On a read, edit protections are dropped only after the mirror accepted the request.
        ' On a write they are kept until SetReadWriteActionDone.
        If aReadRequest Then
            If Not Me.m_GUIMirror.ReadGroupParameter(cGuiId, astrGroupID, astrAspect, aWithChilds) Then
                Return False
            End If
            'Reset the protected by edit attributes
            Me.ResetParametersProtectedByEdit()
        Else
            If Not m_GUIMirror.WriteGroupParameter(cGuiId, astrGroupID, astrAspect, aWithChilds) Then
                Return False
            End If
        End If

        ' sign this node as node which is in communication
        ' -> change background colour
        aNode.CommRequestedByGuiId = cGuiId

        Me.GuiDisable()

        Return True
    End Function

    ''' <summary>
    ''' Ends a group read or write. The write path drops edit protections, then the GUI is
    ''' enabled once and button, parameter and node states are updated. Returns True only when
    ''' the event and the state update both succeed.
    ''' </summary>
    Private Function SetReadWriteActionDone(ByVal aReadRequest As Boolean, ByVal astrCommRequestedByGuiId As String) As Boolean
        Dim cToolbarButton As namToolb.CToolBarButton
        If aReadRequest Then
            cToolbarButton = Me.ToolBar.Buttons(namToolb.ToolBarButtons.ReadParameter.ToString)
        Else
            cToolbarButton = Me.ToolBar.Buttons(namToolb.ToolBarButtons.WriteParameter.ToString)
            'Reset / Clear the protected by edit attributes and the list
            Me.ResetParametersProtectedByEdit()

        End If

        Dim cToolbarButtonEventData As CToolBarEventData = New CToolBarEventData(ChangeEvents.ToolButtonActionDone, cToolbarButton)

        ' Enable the GUI
        Me.GuiEnable()

        ' Update GUI
        Dim bUnpushToolBarButtonSucceeded As Boolean = (Me.DataExchange(cToolbarButtonEventData, Nothing) = CGUIEventData.eResult.HANDLED)
        Dim bUpdateParameterAndNodeStatesSucceeded As Boolean = Me.UpdateParameterAndNodeStates(False)

        Me.CheckExitGUIControlsAfterCommFinished()

        ' return 
        Return (bUnpushToolBarButtonSucceeded And bUpdateParameterAndNodeStatesSucceeded)
    End Function

    ''' <summary>
    ''' Linear search over all running refreshes of the per-group scheme. Returns String.Empty
    ''' when the group has no entry.
    ''' </summary>
    Private Function GetCyclicRefreshIdOfDir(ByVal aNodeId As String) As String
        If m_CyclicRefreshIds.Count > 0 Then
            For Each cyclicRefreshId As String In m_CyclicRefreshIds.Keys
                Dim refreshInfo As CyclicRefreshInfo = CType(m_CyclicRefreshIds.Item(cyclicRefreshId), CyclicRefreshInfo)
                If refreshInfo.NodeId = aNodeId Then
                    Return cyclicRefreshId
                End If
            Next
        End If
        Return String.Empty
    End Function


    ''' <summary>
    ''' Starts the cyclic refresh of a group when nMilliseconds is above zero, and stops it when
    ''' it is zero. Two bookkeeping schemes exist. With m_Old_Cyclic_Refresh, one id for the
    ''' whole control is held in m_CyclicRefreshId. Otherwise m_CyclicRefreshIds keeps one
    ''' CyclicRefreshInfo per group id. False is returned only when the mirror rejects a start;
    ''' a stop never returns False.
    ''' </summary>
    Private Function ToggleCyclicRefresh(ByVal nMilliseconds As Integer, _
                                         ByVal astrGroupId As String, _
                                         ByVal astrAspect As String, _
                                         ByVal aReadChilds As Boolean) As Boolean


        'Wenn aReadChilds = True ist, werden Änderungen z.B. an der
        'Navigations - Ansicht nicht berücksichtigt!!
        'In der StandardGUI wird aReadChilds momentan nur mit False aufgerufen!
        aReadChilds = False

        ' Old scheme. A start while an id is already held reuses that id, so the request goes
        ' to the mirror under the same id instead of a newly generated one.
        If Me.m_Old_Cyclic_Refresh Then
            Dim bNewCyclic As Boolean = (Me.m_CyclicRefreshId = String.Empty)
            ' A stop request while no id is held ends here with True and never reaches the
            ' mirror.
            If bNewCyclic Then
                If nMilliseconds > 0 Then
                    m_CyclicRefreshId = Guid.NewGuid.ToString
                Else
                    'do nothing, as there is no current cyclic refresh
                    Return True
                End If
            End If
            'jetzt kann die Anforderung übermittelt werden....
            If Me.m_GUIMirror.CyclicRefreshGroupParameter(nMilliseconds, _
                                                          Me.m_CyclicRefreshId, _
                                                          astrGroupId, _
                                                          astrAspect, _
                                                          aReadChilds) Then

                ' m_StoppedCyclicRefreshId keeps the id valid for IsValidCyclicRefreshId.
                ' Without it, the done report for this stop would be rejected once
                ' m_CyclicRefreshId is cleared below.
                If nMilliseconds = 0 Then
                    'Achtung: für die Verwendung der Id im Handshake muss sie hier geichert werden
                    'sonst mergt die HandshakeInstanz noch im selben Durchlauf, dass sie abzumelden ist.
                    m_StoppedCyclicRefreshId = m_CyclicRefreshId
                    ' the cyclic refresh was successfully stopped
                    ' -> the current cyclic refresh id is invalidated
                    m_CyclicRefreshId = String.Empty

                End If


            Else 'cyclic refresh not requested successfully
                ' A rejected start clears only an id generated in this call, so the next start
                ' gets a fresh one; an id that existed before stays. A rejected stop is
                ' handled through SetCyclicRefreshStopped as a stop that already happened, and
                ' returns True.
                If nMilliseconds > 0 Then
                    If bNewCyclic Then
                        m_CyclicRefreshId = String.Empty
                    End If
                    Return False
                Else
                    Me.SetCyclicRefreshStopped()
                    Return True
                End If
            End If
        Else
            Dim bNewCyclic As Boolean
            Dim cyclicRefreshId As String = String.Empty

            ' Does a CyclicRefreshInfo exist for the current directory (dir tree must be read) ?
            ' -> determines whether new cyclicRefreshId must be added to cyclicRefreshIds of the GUIControl
            cyclicRefreshId = Me.GetCyclicRefreshIdOfDir(astrGroupId)
            ' At most one entry exists per group id, because a new entry is added only when
            ' GetCyclicRefreshIdOfDir finds none for astrGroupId.
            bNewCyclic = (cyclicRefreshId = String.Empty)

            If bNewCyclic Then
                'new cyclic refresh has to be started
                If nMilliseconds > 0 Then

                    'create an id for this refresh in order to be able to address it later on
                    cyclicRefreshId = Guid.NewGuid.ToString()

                    ' CyclicRefreshInfo is a structure: ToBeStopped and DirectoryChanged start
                    ' as False, and the Hashtable receives a boxed copy of it.
                    Dim refreshInfo As CyclicRefreshInfo

                    refreshInfo.NodeId = astrGroupId

                    m_CyclicRefreshIds.Add(cyclicRefreshId, refreshInfo)
                Else
                    'do nothing, as there is no current cyclic refresh
                    Return True
                End If
            End If

            ' send the request to the DataModel
            ' its cyclicRefresh or cyclicRefreshReadChilds (read tree also) respectively
            ' will be triggered by the CommandHandshakeInstance in the DataModel 
            If Not Me.m_GUIMirror.CyclicRefreshGroupParameter(nMilliseconds, _
                                                              cyclicRefreshId, _
                                                              astrGroupId, _
                                                              astrAspect, _
                                                              aReadChilds) Then

                ' A rejected start removes only an entry added in this call, and the entry of
                ' an already running refresh is kept. A rejected stop removes the entry at
                ' once through SetCyclicRefreshStopped.
                If nMilliseconds > 0 Then
                    If bNewCyclic AndAlso m_CyclicRefreshIds.ContainsKey(cyclicRefreshId) Then
                        ' The request for a cyclic refresh (start) was rejected.
                        ' remove the id of the new CyclicRefreshInfo from the map to keep the data consistent
                        m_CyclicRefreshIds.Remove(cyclicRefreshId)
                        TraceMessage("Cyclic Refresh was rejected to start; generated CyclicRefreshId removed: " & cyclicRefreshId & "; CyclicRefreshIds.Count = " & m_CyclicRefreshIds.Count, Reflection.MethodBase.GetCurrentMethod(), ITracer.RTSeverity.cstrDEBUG)
                    End If
                    Return False
                Else
                    Me.SetCyclicRefreshStopped(cyclicRefreshId)
                    Return True
                End If

            Else
                ' the request was successfully handed over to the DataModel
                If nMilliseconds = 0 Then
                    ' the cyclic refresh was successfully requested to be stopped
                    ' -> we only set a flag that it should be stopped in the authority of the GUI
                    Dim refreshInfo As CyclicRefreshInfo

                    ' The entry exists here, because a stop for a group without an entry
                    ' already returned True above. Reading the structure out of the Hashtable
                    ' yields a copy, so the change must be stored back on the line below,
                    ' otherwise ToBeStopped stays False in the map.
                    refreshInfo = CType(m_CyclicRefreshIds.Item(cyclicRefreshId), CyclicRefreshInfo)
                    ' the cyclic refresh was successfully stopped
                    refreshInfo.ToBeStopped = True
                    m_CyclicRefreshIds.Item(cyclicRefreshId) = refreshInfo

                    TraceMessage("Cyclic Refresh requested to stop; CyclicRefreshId = " & _
                                 cyclicRefreshId & _
                                 "; CyclicRefreshIds.Count = " & _
                                 m_CyclicRefreshIds.Count, _
                                 Reflection.MethodBase.GetCurrentMethod(), _
                                 ITracer.RTSeverity.cstrDEBUG)
                Else
                    ' the request for a cyclic refresh (start) was successfully handed over to the DataModel
                    TraceMessage("Cyclic Refresh started; CyclicRefreshId = " & _
                                 cyclicRefreshId & _
                                 "; CyclicRefreshIds.Count = " & _
                                 m_CyclicRefreshIds.Count, _
                                 Reflection.MethodBase.GetCurrentMethod(), _
                                 ITracer.RTSeverity.cstrDEBUG)
                End If
            End If

        End If

        Return True

    End Function

    ''' <summary>
    ''' Stops the refresh of the currently selected node only. With no node selected nothing is
    ''' stopped. In the per-group scheme the lookup uses this node's key, so a refresh of
    ''' another group is not touched here.
    ''' </summary>
    Private Sub StopCyclicRefresh()

        ' did the ReStart of the cyclic refresh work
        If m_SelectedNavigationNode Is Nothing Then
            ' if no - ignore the rest 
            ' because without node selection no refreshment can take place
            Exit Sub
        End If

        ' stop the curyclic refresh
        Me.ToggleCyclicRefresh(0, Me.m_SelectedNavigationNode.Key, "", False)

    End Sub


    ''' <summary>
    ''' The restart is deferred. The timer fires once after 1000 ms, because its handler stops
    ''' it, and then restarts against the node selected at that moment.
    ''' </summary>
    Private Sub ReStartCyclicRefresh()

        'set after state set by GUIDBModel
        m_ReStartCyclicRefreshTimer.Interval = 1000
        ' Elapsed must run on the UI thread, where the tool bar and the mirror are used.
        m_ReStartCyclicRefreshTimer.SynchronizingObject = m_SyncInvoke
        m_ReStartCyclicRefreshTimer.Start()

    End Sub

    ''' <summary>
    ''' Old-scheme stop outside the done callback. If the stopped id is the one saved at a
    ''' navigation change and KEEP_CYCLING is set, the button stays pushed and m_CyclicRefreshId
    ''' is kept. In every other case the button is unpushed, edit protections are dropped, the
    ''' id is cleared and states are refreshed.
    ''' </summary>
    Private Sub SetCyclicRefreshStopped()
        ' m_CyclicRefreshDirChangeId is cleared on this path in both outcomes, so it takes
        ' effect only once.
        If m_CyclicRefreshDirChangeId = m_CyclicRefreshId Then
            m_CyclicRefreshDirChangeId = String.Empty
            If m_KeepCycling Then
                ' do not unpush the CyclicRefresh button when the cycle shall be continued
                Exit Sub
            End If
        End If

        Me.ToolBar.Buttons(namToolb.ToolBarButtons.CyclicRefresh.ToString).Pushed = False
        'Reset / Clear the protected by edit attributes and the list
        Me.ResetParametersProtectedByEdit()

        Me.m_CyclicRefreshId = String.Empty

        Dim bUpdateParameterAndNodeStatesSucceeded As Boolean = Me.UpdateParameterAndNodeStates(False)
    End Sub


    ''' <summary>
    ''' Per-group counterpart of the method above; an unknown id is ignored. An entry marked
    ''' DirectoryChanged is removed at once. With KEEP_CYCLING set, the method then returns
    ''' without unpushing the button or updating states.
    ''' </summary>
    Private Sub SetCyclicRefreshStopped(ByVal aCyclicRefreshId As String)
        If Me.m_CyclicRefreshIds.ContainsKey(aCyclicRefreshId) Then

            Dim refreshInfo As CyclicRefreshInfo
            refreshInfo = CType(Me.m_CyclicRefreshIds.Item(aCyclicRefreshId), CyclicRefreshInfo)

            If refreshInfo.DirectoryChanged Then
                Me.m_CyclicRefreshIds.Remove(aCyclicRefreshId)
                Me.TraceMessage("Cyclic Refresh stopped immediately: / directory changed ; aCyclicRefreshId = " _
                                & aCyclicRefreshId & _
                                "; CyclicRefreshIds.Count = " & _
                                m_CyclicRefreshIds.Count, _
                                Reflection.MethodBase.GetCurrentMethod(), _
                                ITracer.RTSeverity.cstrDEBUG)

                If m_KeepCycling Then
                    ' do not unpush the CyclicRefresh button when the cycle shall be continued
                    Exit Sub
                End If
            Else
                Me.TraceMessage("Cyclic Refresh stopped immediately: / NO directory changed ; aCyclicRefreshId = " & aCyclicRefreshId _
                                & "; CyclicRefreshIds.Count = " & _
                                m_CyclicRefreshIds.Count, _
                                Reflection.MethodBase.GetCurrentMethod(), _
                                ITracer.RTSeverity.cstrDEBUG)

            End If

            Me.ToolBar.Buttons(namToolb.ToolBarButtons.CyclicRefresh.ToString).Pushed = False
            'Reset / Clear the protected by edit attributes and the list
            Me.ResetParametersProtectedByEdit()
            ' Hashtable.Remove ignores a missing key, so repeating the removal after the
            ' DirectoryChanged path has no effect.
            Me.m_CyclicRefreshIds.Remove(aCyclicRefreshId)


            Dim bUpdateParameterAndNodeStatesSucceeded As Boolean = Me.UpdateParameterAndNodeStates(False)

        End If
    End Sub

    ''' <summary>
    ''' Done report for a cyclic refresh. An id that IsValidCyclicRefreshId rejects returns
    ''' False without touching the GUI. When aCyclicRefreshContinued is True, only the states
    ''' are refreshed, passed on as a cyclic update. The button and the bookkeeping change only
    ''' when the refresh has ended.
    ''' </summary>
    Private Function SetCyclicRefreshDone(ByVal aCyclicRefreshContinued As Boolean, _
                                          ByVal aCyclicRefreshId As String) As Boolean

        If Me.m_Old_Cyclic_Refresh Then

            If Not Me.IsValidCyclicRefreshId(aCyclicRefreshId) Then
                Return False
            End If

            ' Inform the application area that the action id is finished if the CyclicRefreshRefresmentId 
            ' is not the id of the new refresh -> leave edit mode
            If Not aCyclicRefreshContinued Then
                Dim cyclicRefreshState As String = aCyclicRefreshId
                Select Case cyclicRefreshState
                    ' Report for an id stopped through ToggleCyclicRefresh. An empty
                    ' m_CyclicRefreshId means nothing was started since. Otherwise a newer
                    ' refresh already holds an id, and unless KEEP_CYCLING is set, that id is
                    ' cleared as well and the button unpushed.
                    Case m_StoppedCyclicRefreshId

                        If Me.m_CyclicRefreshId = String.Empty Then
                            ' Cyclic Refresh was stopped.
                            ' no continuous refreshment should take place.
                            If m_CyclicRefreshDirChangeId <> String.Empty AndAlso m_KeepCycling Then
                                ' do not unpush the CyclicRefresh button when the cycle shall be continued
                            Else
                                Me.ToolBar.Buttons(namToolb.ToolBarButtons.CyclicRefresh.ToString).Pushed = False
                                'Reset / Clear the protected by edit attributes and the list
                                Me.ResetParametersProtectedByEdit()
                            End If

                            Me.m_StoppedCyclicRefreshId = String.Empty
                            Me.m_CyclicRefreshDirChangeId = String.Empty
                        Else
                            ' Cyclic Refresh will be changed to a new Cyclic Refresh.
                            ' continous refreshment should will go on.
                            Me.m_StoppedCyclicRefreshId = String.Empty
                            Me.m_CyclicRefreshDirChangeId = String.Empty

                            If Not m_KeepCycling Then
                                Me.ToolBar.Buttons(namToolb.ToolBarButtons.CyclicRefresh.ToString).Pushed = False
                                'Reset / Clear the protected by edit attributes and the list
                                Me.ResetParametersProtectedByEdit()
                                Me.m_CyclicRefreshId = String.Empty
                            End If
                        End If

                    ' The current refresh ended without a stop request from this control, so
                    ' the button is unpushed regardless of KEEP_CYCLING.
                    Case m_CyclicRefreshId
                        Me.ToolBar.Buttons(namToolb.ToolBarButtons.CyclicRefresh.ToString).Pushed = False
                        'Reset / Clear the protected by edit attributes and the list
                        Me.ResetParametersProtectedByEdit()
                        Me.m_CyclicRefreshId = String.Empty
                End Select
            End If

            ' The continued flag is handed on as the cyclic-update flag of the parameter state
            ' update.
            Dim bSucceeded As Boolean = Me.UpdateParameterAndNodeStates(aCyclicRefreshContinued)

            Return bSucceeded
        Else


            If Not Me.IsValidCyclicRefreshId(aCyclicRefreshId) Then
                Return False
            End If

            ' Inform the application area that the action id is finished if the cyclic refresh 
            ' will not be continued -> leave edit mode
            If Not aCyclicRefreshContinued Then
                ' Is the cyclic refresh to be stopped?
                If Me.m_CyclicRefreshIds.ContainsKey(aCyclicRefreshId) Then
                    ' Per-group scheme. The entry is removed in both branches below, so a
                    ' second done report for the same id fails IsValidCyclicRefreshId.
                    Dim refreshInfo As CyclicRefreshInfo = CType(Me.m_CyclicRefreshIds.Item(aCyclicRefreshId), CyclicRefreshInfo)
                    Dim bToBeStopped As Boolean = refreshInfo.ToBeStopped

                    ' ToBeStopped is set only by ToggleCyclicRefresh after an accepted stop
                    ' request. Without it, the end did not come from this control and the
                    ' button is unpushed even when KEEP_CYCLING is set.
                    If bToBeStopped Then
                        ' Cyclic Refresh was stopped by GUI.
                        ' no continuous refreshment should take place.
                        If m_KeepCycling Then
                            ' do not unpush the CyclicRefresh button when the cycle shall be continued
                        Else
                            Me.ToolBar.Buttons(namToolb.ToolBarButtons.CyclicRefresh.ToString).Pushed = False
                            'Reset / Clear the protected by edit attributes and the list
                            Me.ResetParametersProtectedByEdit()
                        End If

                        Me.m_CyclicRefreshIds.Remove(aCyclicRefreshId)

                        Me.TraceMessage("Cyclic Refresh stopped by GUI; aCyclicRefreshId = " & _
                                        aCyclicRefreshId & _
                                        "; CyclicRefreshIds.Count = " & _
                                        m_CyclicRefreshIds.Count, _
                                        Reflection.MethodBase.GetCurrentMethod(), _
                                        ITracer.RTSeverity.cstrDEBUG)

                    Else
                        ' Cyclic Refresh was stopped by the system 
                        ' -> (was changed to a new Cyclic Refresh).
                        ' first button is unpushed to trigger new start of refreshment
                        ' by the exit of the method
                        ' (continous refreshment shall be started)
                        Me.ToolBar.Buttons(namToolb.ToolBarButtons.CyclicRefresh.ToString).Pushed = False
                        'Reset / Clear the protected by edit attributes and the list
                        Me.ResetParametersProtectedByEdit()

                        Me.m_CyclicRefreshIds.Remove(aCyclicRefreshId)

                        Me.TraceMessage("Cyclic Refresh stopped by DataModel; aCyclicRefreshId = " & _
                                        aCyclicRefreshId & _
                                        "; CyclicRefreshIds.Count = " & _
                                        m_CyclicRefreshIds.Count, _
                                        Reflection.MethodBase.GetCurrentMethod(), _
                                        ITracer.RTSeverity.cstrDEBUG)

                    End If
                Else
                    Me.TraceMessage("Cyclic Refresh unknown CyclicRefreshId = " & aCyclicRefreshId & _
                                    "; CyclicRefreshIds.Count = " & _
                                    m_CyclicRefreshIds.Count, _
                                    Reflection.MethodBase.GetCurrentMethod(), _
                                    ITracer.RTSeverity.cstrWARNING)

                End If

            End If

            ' Update GUI
            Dim bSucceeded As Boolean = Me.UpdateParameterAndNodeStates(aCyclicRefreshContinued)

            Return bSucceeded

        End If

    End Function


    Private Sub ResetParametersProtectedByEdit()

        Dim cParam As IGUIParameter
        For Each cParam In Me.m_ParametersProtectedByEdit
            cParam.ProtectedByEdit = False
        Next

        Me.m_ParametersProtectedByEdit.Clear()
    End Sub

    ''' <summary>
    ''' aParameterInAction must not be Nothing. Only its own mark and list entry are removed.
    ''' </summary>
    Private Sub ResetParametersProtectedByEdit(ByVal aParameterInAction As IGUIParameter)
        If aParameterInAction.ProtectedByEdit Then
            aParameterInAction.ProtectedByEdit = False
        End If

        If Me.m_ParametersProtectedByEdit.Contains(aParameterInAction) Then
            Me.m_ParametersProtectedByEdit.Remove(aParameterInAction)
        End If
    End Sub

    Private Sub CheckExitGUIControlsAfterCommFinished()
    End Sub

    ''' <summary>
    ''' The pushed Read or Write button is the record of a pending group transfer. UpdateGUI
    ''' CommunicationRequest pushes it only after the mirror accepted the request.
    ''' </summary>
    Private Function ReadOrWriteOrActionIsActive() As Boolean
        If Me.ToolBar.Buttons(namToolb.ToolBarButtons.ReadParameter.ToString).Pushed _
        Or Me.ToolBar.Buttons(namToolb.ToolBarButtons.WriteParameter.ToString).Pushed _
        Or Not m_ParameterActionId = String.Empty Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' A local data server asks the user first. Answering No keeps the communication and the
    ''' GUI open, and any other answer tries to cancel. A failed cancel is reported and also
    ''' keeps the GUI open. A remote data server gets the cancel without asking, its result is
    ''' not checked, and True is returned.
    ''' </summary>
    Private Function IsCanceledActiveCommunication() As Boolean
        If Me.m_GUIDataServer.IsRemote = False Then
            Dim intRet As System.Windows.Forms.DialogResult _
                        = Me.m_GUIMirror.Environment.DisplayMessage( _
                                 Me.m_GUIDataServer.GetLanguageText("GuiMsgCancelCommAtClose")) ' DTM 0.991 localisation
            If intRet = System.Windows.Forms.DialogResult.No Then
                Return False
            End If

            If Not Me.m_GUIMirror.CancelReadWriteParameter(Me.InvokeId) Then
                Me.m_GUIMirror.Environment.DisplayMessage(Me.m_GUIDataServer.GetLanguageText("GuiMsgCancelCommAtCloseFailed")) ' DTM 0.991 localisation
                Return False
            End If
        Else
            Me.m_GUIMirror.CancelReadWriteParameter(Me.InvokeId)
        End If

        Return True
    End Function

    ''' <summary>
    ''' Returns False and leaves everything running in two cases: the user keeps an active read,
    ''' write or parameter action, or a child refuses to exit. Only after every child has agreed
    ''' is the cyclic refresh stopped and the control torn down.
    ''' </summary>
    Private Function CloseGUIControls() As Boolean

        If ReadOrWriteOrActionIsActive() Then
            If Not IsCanceledActiveCommunication() Then
                Return False
            End If
        End If

        ' CloseGUIControlsForced replaces CloseGUIControls once AllowFinalPrepareToRelease has been called.
        Dim selectedEventId As Int32 = ChangeEvents.CloseGUIControls
        If Me.m_AllowFinalPrepareToRelease Then
            'Allow the control to terminate now.
            selectedEventId = ChangeEvents.CloseGUIControlsForced
        End If

        ' Check Exit of all control units
        Dim cGUICtrlEvdat As CGUIControlEventData = New CGUIControlEventData(selectedEventId)
        Dim bTerminationSucceeded As Boolean = (Me.DataExchange(cGUICtrlEvdat, Nothing) = CGUIEventData.eResult.HANDLED)

        ' StopCyclicRefresh must run before DeregisterAndDispose, which clears the selected
        ' node and the mirror that StopCyclicRefresh uses.
        If Not bTerminationSucceeded Then
            Return False
        End If

        'try to get a stable state again.
        StopCyclicRefresh()

        'Deregister the pattern and remove the GUI from memory.
        Me.DeregisterAndDispose()

        Return True

    End Function


#Region "GUIControl - specific Methods and Attributes: virtuals and access to contained bars"

    ''' <summary>
    ''' call method of DataExchange for resizing
    ''' </summary>
    ''' <param name="aEventData">(sub)type must be CGUIEventData</param>
    ''' <returns></returns>
    Public Overrides Function UpdateGUI(ByVal aEventData As CGUIEventData) As CGUIEventData.eResult
        'Control distribution of data received from other gui members via 
        'mediator.Exchange : to be overloaded in derived classes
        Dim result As CGUIEventData.eResult = CGUIEventData.eResult.HANDLED
        ' Event ids not listed below are reported as HANDLED.
        Select Case aEventData.EventId
            Case ChangeEvents.NavigationAfterTreeViewSelected
                Dim cNavEvData As CNavigationAreaEventData = CType(aEventData, CNavigationAreaEventData)

                ' Get the CyclicRefreshTimer state
                Dim bCyclicRefreshPushed As Boolean = Me.ToolBar.Buttons(namToolb.ToolBarButtons.CyclicRefresh.ToString).Pushed
                ' This value was read before StopCyclicRefresh, which may unpush the button.
                ' The restart further down depends on the state from before the stop.
                If bCyclicRefreshPushed Then
                    ' Marks the coming stop as caused by the node change.
                    ' SetCyclicRefreshStopped and SetCyclicRefreshDone then keep the button
                    ' pushed when KEEP_CYCLING is set.
                    If Me.m_Old_Cyclic_Refresh Then
                        ' The current refresh should be stopped -> Set the directory change id
                        Me.m_CyclicRefreshDirChangeId = Me.m_CyclicRefreshId
                    Else
                        ' m_SelectedNavigationNode is still the node being left; the selection
                        ' changes only in AfterGUISelectedNode below.
                        Dim currentCyclicRefreshId As String = Me.GetCyclicRefreshIdOfDir(Me.m_SelectedNavigationNode.Key)
                        If Me.m_CyclicRefreshIds.ContainsKey(currentCyclicRefreshId) Then
                            Dim refreshInfo As CyclicRefreshInfo = CType(Me.m_CyclicRefreshIds.Item(currentCyclicRefreshId), CyclicRefreshInfo)
                            ' The structure copy is stored back on the next line, otherwise
                            ' the flag is lost.
                            refreshInfo.DirectoryChanged = True
                            Me.m_CyclicRefreshIds.Item(currentCyclicRefreshId) = refreshInfo
                        End If
                    End If
                    ' The stop must go out before the selection changes, because
                    ' StopCyclicRefresh addresses the selected node.
                    Me.StopCyclicRefresh()
                End If

                ' On failure the cyclic refresh stays stopped and no restart is scheduled.
                If Not Me.AfterGUISelectedNode(cNavEvData.SelectedNodeKey) Then

                    ' Selection of a new node failed
                    ' -> leave method immeadiatly
                    result = CGUIEventData.eResult.NOT_HANDLED

                Else

                    RaiseEvent NavigationAreaAfterSelected(cNavEvData.SelectedNodeIndex)

                    ' Start recording into a new group 
                    m_GUIMirror.StartRecording(Me.GetGuiNodeId(Me.InvokeId, Me.m_SelectedNavigationNode))
                    ' The restart goes through the one-shot timer of ReStartCyclicRefresh
                    ' instead of starting here.
                    If bCyclicRefreshPushed Then
                        ' restart the cyclic refresh by pushing the CyclicRefresh button of the toolbar
                        Me.ReStartCyclicRefresh()
                    End If

                    ' After the navigation node selection success
                    ' refresh the parameter state and node state machines
                    If Not Me.UpdateNodeStates(Me.m_DataSetRootNode) Then
                        result = CGUIEventData.eResult.NOT_HANDLED
                    End If

                End If

            Case ChangeEvents.NavigationChanged
                Dim cNavEvData As CNavigationAreaEventData = CType(aEventData, CNavigationAreaEventData)
                If cNavEvData.Hidden Then
                    Me.Splitter1.Visible = False
                Else
                    Me.Splitter1.Visible = True
                End If

            Case ChangeEvents.ActionAreaButtonClicked
                Dim cActionAreaEvData As CActionAreaEventData = CType(aEventData, CActionAreaEventData)
                ActionUpdateGUI(cActionAreaEvData.Button)

            Case ChangeEvents.CreateExternalControl
                ' With the base CreateExternalControl, the event carries Nothing.
                Dim cGUICtrlEvdat As CGUIControlEventData = CType(aEventData, CGUIControlEventData)
                ' Create and return a control
                ' Caller has to delete.
                cGUICtrlEvdat.IGUIDataControl = Me.CreateExternalControl(cGUICtrlEvdat.IExternalControl)

                'Toolbar handling
            Case ChangeEvents.ToolButtonClicked, ChangeEvents.ToolButtonDropDownMenuClicked

                ' Without a selected node every toolbar action is refused, including the view
                ' toggles below.
                If Me.m_SelectedNavigationNode Is Nothing Then
                    'No node selected : no actions to be started !!!
                    Return (CGUIEventData.eResult.NOT_HANDLED)
                End If

                Dim strSelectedNode As String = Me.m_SelectedNavigationNode.Key
                Dim strAspect As String = ""

                Dim cToolEvdat As CToolBarEventData = CType(aEventData, CToolBarEventData)
                Dim cToolButton As namToolb.CToolBarButton = cToolEvdat.Button
                Dim cMenuItem As System.Windows.Forms.MenuItem = cToolEvdat.MenuItem

                ' bWithSubGroups is used only for printing.
                Dim bWithSubGroups As Boolean = False
                ' cmd pop-up menu item for read/write sub levels
                If Not (cMenuItem Is Nothing) Then
                    If cMenuItem.Index = 1 Then
                        '0=child levels, 1=sub levels
                        bWithSubGroups = True
                    End If
                End If

                ' Buttons not listed here leave the result HANDLED.
                Select Case cToolButton.Key

                    ' A pushed button starts the refresh with the toolbar interval; a released
                    ' button sends 0, which stops it.
                    Case namToolb.ToolBarButtons.CyclicRefresh.ToString
                        ' The result becomes HANDLED only when ToggleCyclicRefresh succeeds.
                        result = CGUIEventData.eResult.NOT_HANDLED

                        ' Verify input controls before cyclic communication is started
                        Me.ValidateGUIControl()

                        ' Get the cycle time
                        Dim nMilliSeconds As Integer = 0
                        If cToolButton.Pushed Then
                            nMilliSeconds = Me.ToolBar.GetCyclicRefreshInterval()
                        End If

                        If Me.ToggleCyclicRefresh(nMilliSeconds, strSelectedNode, strAspect, False) Then
                            result = CGUIEventData.eResult.HANDLED
                        End If

                    Case namToolb.ToolBarButtons.PrintParameter.ToString

                        ' Verify input controls before print is started
                        Me.ValidateGUIControl()

                        ' Print
                        If Not Me.m_GUIMirror.PrintGroupParameter(Me.FunctionCall, strSelectedNode, bWithSubGroups) Then
                            result = CGUIEventData.eResult.NOT_HANDLED
                        End If

                    ' Only the splitter is hidden or shown here; this method does not change
                    ' the navigation area itself.
                    Case namToolb.ToolBarButtons.ShowNavigationArea.ToString
                        ' Toolbar Toggle Event
                        If cToolButton.Pushed Then
                            Me.Splitter1.Visible = False
                        Else
                            Me.Splitter1.Visible = True
                        End If

                    ' Only the border panel below the identification area is toggled here.
                    Case namToolb.ToolBarButtons.ShowIdentArea.ToString
                        ' Toolbar Toggle Event
                        If cToolButton.Pushed Then
                            Me.pnlIdentBottomBorder.Visible = False
                        Else
                            Me.pnlIdentBottomBorder.Visible = True
                        End If

                End Select

                'should go to applappllication level, but is executed here in order to keep code small.
            Case ChangeEvents.ApplicationButtonParameterClicked
                Dim cApplAreaEvDat As CApplAreaEventData = CType(aEventData, CApplAreaEventData)
                If Not Me.DoParameterAction(cApplAreaEvDat.Parameter) Then
                    result = CGUIEventData.eResult.NOT_HANDLED
                End If

            Case ChangeEvents.ApplicationDoGlobalValidate
                Dim cApplAreaEvDat As CApplAreaEventData = CType(aEventData, CApplAreaEventData)
                ' Parameter wert was set
                ' inform GUIMirror about new data
                ' so we could avoid griddata update in applicationarea

                'Update  during state Locked,Writing (IdleLoadedLockedWaitForCycle in GUIData old)
                GuiUpdateAll(cApplAreaEvDat.DoGlobalValidate)

            ' While any cyclic refresh runs, the edited parameter is marked ProtectedByEdit
            ' and added to m_ParametersProtectedByEdit once. The marks are removed by
            ' ResetParametersProtectedByEdit when a refresh, a read, a write or an action
            ' ends.
            Case ChangeEvents.ApplicationSetParameterValue
                Dim cApplAreaEvDat As CApplAreaEventData = CType(aEventData, CApplAreaEventData)
                If Me.m_Old_Cyclic_Refresh Then
                    If Not Me.m_CyclicRefreshId = String.Empty Then
                        ' Protect the cycled parameter from update during edit
                        cApplAreaEvDat.Parameter.ProtectedByEdit = True
                        If Not Me.m_ParametersProtectedByEdit.Contains(cApplAreaEvDat.Parameter) Then
                            Me.m_ParametersProtectedByEdit.Add(cApplAreaEvDat.Parameter)
                        End If
                    End If
                ElseIf Me.m_CyclicRefreshIds.Count > 0 Then
                    ' Protect the cycled parameter from update during edit
                    cApplAreaEvDat.Parameter.ProtectedByEdit = True
                    If Not Me.m_ParametersProtectedByEdit.Contains(cApplAreaEvDat.Parameter) Then
                        Me.m_ParametersProtectedByEdit.Add(cApplAreaEvDat.Parameter)
                    End If
                End If

                If Not Me.m_GUIMirror.SetParameterValue(cApplAreaEvDat.Parameter, Me.m_GUIMirror.UserLevel, cApplAreaEvDat.NewValue) Then
                    result = CGUIEventData.eResult.NOT_HANDLED
                End If

            Case ChangeEvents.ExceptionThrown
                Dim cGUICtrlEvdat As CGUIControlEventData = CType(aEventData, CGUIControlEventData)
                Me.TraceException(cGUICtrlEvdat.Exception, cGUICtrlEvdat.Method)

            Case ChangeEvents.Trace
                Dim cGUICtrlEvdat As CGUIControlEventData = CType(aEventData, CGUIControlEventData)
                Me.TraceMessage(cGUICtrlEvdat.Message, cGUICtrlEvdat.Method, cGUICtrlEvdat.Severity)

                'Communication related
            Case ChangeEvents.CommunicationRequest
                result = CGUIEventData.eResult.NOT_HANDLED

                Dim cGUICtrlEvdat As CGUIControlEventData = CType(aEventData, CGUIControlEventData)
                Dim eGuiCommunicationRequest As GuiCommunicationRequest = cGUICtrlEvdat.GuiCommunicationRequest
                Dim cRequestNode As IGUINavigationNode = cGUICtrlEvdat.IGUINavigationNode

                Dim bRecurse As Boolean = False
                Dim bReadRequest As Boolean = False

                ' ReadAll and WriteAll replace the passed node with the data set root. A
                ' request value not listed leaves bReadRequest and bRecurse False, which means
                ' a write of the passed node only.
                Select Case eGuiCommunicationRequest
                    Case GuiCommunicationRequest.ReadAll
                        bReadRequest = True
                        bRecurse = True
                        cRequestNode = Me.m_DataSetRootNode
                    Case GuiCommunicationRequest.ReadNodeChilds
                        bReadRequest = True
                        bRecurse = True
                    Case GuiCommunicationRequest.ReadNodeOnly
                        bReadRequest = True
                    Case GuiCommunicationRequest.WriteAll
                        bReadRequest = False
                        bRecurse = True
                        cRequestNode = Me.m_DataSetRootNode
                    Case GuiCommunicationRequest.WriteNodeChilds
                        bReadRequest = False
                        bRecurse = True
                    Case GuiCommunicationRequest.WriteNodeOnly
                        bReadRequest = False
                End Select

                Dim cToolbarButton As namToolb.CToolBarButton
                If bReadRequest Then
                    cToolbarButton = Me.ToolBar.Buttons(namToolb.ToolBarButtons.ReadParameter.ToString)
                Else
                    cToolbarButton = Me.ToolBar.Buttons(namToolb.ToolBarButtons.WriteParameter.ToString)
                End If

                Dim cSelectedNodePath As String = ""
                'Reset error message buffer
                Me.ValidateGUIControl()

                ' cSelectedNodePath is always empty here and is passed as the aspect.
                If Me.ReadWriteGroupParameter(cToolbarButton, bReadRequest, cRequestNode, cSelectedNodePath, bRecurse) Then
                    result = CGUIEventData.eResult.HANDLED

                    ' The button is pushed only after the mirror accepted the request.
                    ' ReadOrWriteOrActionIsActive and SetCommunication rely on that state.
                    If Not cToolbarButton Is Nothing Then
                        ' push the Toolbar Read or Write Parameter Button 
                        ' -> does not Navigate This message
                        cToolbarButton.Pushed = True
                    End If
                End If

        End Select
        Return result

    End Function


    ''' <summary>
    ''' inits the GUI control after basic generic construction
    ''' </summary>
    ''' <param name="aGUIDataServer">access to interfaces of GUIDBModel</param>
    ''' <returns>success</returns>
    ''' <remarks></remarks>
    Public Function InitGUIControl(ByVal aGUIDataServer As namIf.Remoting.IGUIDataServer) As Boolean Implements namIf.IGUIControl.Init

        Me.TraceMessage("", Reflection.MethodBase.GetCurrentMethod(), ITracer.RTSeverity.cstrINFO)

        Me.m_GUIDataServer = aGUIDataServer

        ' m_GUIDataServer is stored before this check, so a failed Init leaves it set while
        ' m_GUIMirror is Nothing.
        Me.m_GUIMirror = aGUIDataServer.Mirror
        If Me.m_GUIMirror Is Nothing Then Return False

        ' Configuration comes first, so OLD_CYCLIC_REFRESH, KEEP_CYCLING and the colors are in
        ' effect before any area receives data or a node is selected.
        Me.SetGUIConfiguration(Me.m_GUIDataServer)
        Me.SetMainConfiguration(Me.m_GUIDataServer)

        Me.SetUserLevel(Me.m_GUIMirror.UserLevel)
        Me.SetIdentificationData(Me.m_GUIDataServer)

        Me.SetToolbarData(Me.m_GUIDataServer)

        ' The root fetched with Nothing is used for node state updates; the root fetched with
        ' FunctionId is the one shown in the navigation area.
        Me.m_DataSetRootNode = Me.m_GUIMirror.GetRootGroupOfFunction(Nothing)
        Me.m_NavigationRootNode = Me.m_GUIMirror.GetRootGroupOfFunction(Me.FunctionId)

        Me.SetNavigationData(Me.m_GUIDataServer, Me.m_NavigationRootNode)

        Me.SetApplicationData(Me.m_GUIDataServer)

        Me.SetActionAreaData(Me.m_GUIDataServer)

        Me.SetStatusBarData(Me.m_GUIDataServer)

        ' Only the first node selection decides Init's result; the results of the Set*Data
        ' calls above are not checked.
        If Not Me.SelectNode(Me.m_NavigationRootNode) Then Return False

        Return True

    End Function

    ''' <summary>
    ''' Closes and terminates the GUI
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>
    ''' This is in case of remoting: the UI may be closed before
    ''' the server is terminated!!!!
    ''' ---> The cash in the UI must be updated only in case TerminateGUI is called
    ''' </remarks>
    Public Function ExitGUIControl() As Boolean

        ' If closing is refused the GUI stays open; m_GUIDataServer is read only to choose the
        ' trace text.
        If Not CloseGUIControls() Then
            If Not Me.m_GUIDataServer.IsRemote Then
                Me.TraceMessage("GUI will not be closed", Reflection.MethodBase.GetCurrentMethod(), ITracer.RTSeverity.cstrINFO)
            Else
                Me.TraceMessage("GUI will not be closed yet, but with delay", Reflection.MethodBase.GetCurrentMethod(), ITracer.RTSeverity.cstrINFO)
            End If
            Return False
        End If

        ' TerminateGUI runs after DeregisterAndDispose, so an override finds m_GUIMirror,
        ' m_GUIDataServer and the node fields already cleared.
        Me.TraceMessage("GUI will be closed; call TerminateGUI", Reflection.MethodBase.GetCurrentMethod(), ITracer.RTSeverity.cstrINFO)
        ' To assure gui release the caches are updated before TerminateGUI is called
        Me.TerminateGUI()

        Return True

    End Function

    ''' <summary>
    ''' Sets language id for all possibly conatined text information.
    ''' </summary>
    ''' <param name="LanguageId">language id, implementation specific. Usually fdt conforming</param>
    ''' <returns>boolean indicating success situation</returns>
    Public Function SetGUILanguage(ByVal LanguageId As Integer) As Boolean Implements namIf.IGUIControl.SetLanguage

        ' Unlike the setters, this returns True when not initialised. The results of the three
        ' updates below are ignored.
        If Me.m_GUIMirror Is Nothing Then
            Return True
        End If


        Me.SetIdentificationData(Me.m_GUIDataServer)
        Me.SetStatusBarLanguage(Me.m_GUIDataServer)
        Me.SetCommonLanguage(Me.m_GUIDataServer, LanguageId)

        Return True

    End Function

    ''' <summary>
    ''' Continue of Gui update after lock.
    ''' Means that toolbarbuttons are reset,r/w parameter and top node state is changed. Node and parameter states are not updated here
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ValidateGUIControl() Implements namIf.IGUIControl.Validate

        'Prevent any pending global error message after completion of parameter exchange or before any new communication
        'request which should not be influenced by pending errors from previous (close) exchanges.
        Dim cGUICtrlEvdat As CGUIControlEventData = New CGUIControlEventData(ChangeEvents.Validate)
        If Me.DataExchange(cGUICtrlEvdat, Nothing) = CGUIEventData.eResult.HANDLED Then
        End If

    End Sub

    ''' <summary>
    ''' Updates either complete or only sub gui states
    ''' </summary>
    ''' <param name="bUpdateState">Indicates wheter or not the management state shall be updated too</param>
    ''' <remarks></remarks>
    Public Sub UpdateGUIControl(ByVal bUpdateState As Boolean) Implements namIf.IGUIControl.UpdateState

        ' Order: the overridable state update, then the reset of the global error message
        ' buffers with InvokedDataModelUpdate, then the node states of the data set root.
        If bUpdateState Then
            ' Update main states
            Me.UpdateGUIStates()
        End If

        'Reset buffers of global error message.
        Dim cGUICtrlEvdat As CGUIControlEventData = New CGUIControlEventData(ChangeEvents.InvokedDataModelUpdate)
        If Me.DataExchange(cGUICtrlEvdat, Nothing) = CGUIEventData.eResult.HANDLED Then
        End If


        Me.UpdateNodeStates(Me.m_DataSetRootNode)

    End Sub


    ''' <summary>
    ''' Nesting depth of GuiDisable calls. Only the steps from 0 to 1 and from 1 to 0 reach the
    ''' child controls.
    ''' </summary>
    Private m_nDisable As Int32
    ''' <summary>
    ''' Holds only 0 or 1, because GuiLock increments it only from 0.
    ''' </summary>
    Private m_nLocked As Int32

    ''' <summary>
    ''' The GUI will prevent user access to any control. This is required during initialisation and communicating phases
    ''' as long as required to prevent different overlapping threads and try to improve user guidance by centralisation
    ''' of such (redundant redundant) frontier conditions
    ''' handling.
    ''' The method is implemented following the same management solution as locking. The first occurance will actually
    ''' disable the GUI, subsequent calls will only increment the management attribute without producing any sideaffects.
    ''' </summary>
    ''' <returns>true in case the disable is acive, false in case no disable was active before</returns>
    Public Function GuiDisable() As Boolean Implements namIf.IGUIControl.Disable

        ' Each GuiDisable must be matched by one GuiEnable. Example: two GuiDisable calls and
        ' one GuiEnable leave the counter at 1 and the GUI disabled; the second GuiEnable
        ' sends the enable event.
        If Me.m_nDisable = 0 Then
            ' update gui only if disabled is not active
            ' (else the update counter will simply be incremented)

            ' Inform the GUI
            Dim cGUIControlyEvData As CGUIControlEventData
            cGUIControlyEvData = New CGUIControlEventData(ChangeEvents.ControlsDisable)

            ' If the children do not handle the first disable, the counter stays 0 and False
            ' is returned, so the next call sends the event again.
            If Me.DataExchange(cGUIControlyEvData, Nothing) = CGUIEventData.eResult.HANDLED Then
                Me.m_nDisable = Me.m_nDisable + 1
            End If
        Else
            Me.m_nDisable = Me.m_nDisable + 1
        End If

        Return (Me.m_nDisable > 0)

    End Function

    ''' <summary>
    ''' The GUI will allow user access to contained controls. This is allowed during idle, off-line or
    ''' on-line phases to improve user guidance by centralising such (redundant redundant) frontier conditions
    ''' handling.
    ''' The method is implemented following the same management solution as locking and disabling. The last occurence of
    ''' enable call which will reduce the internal already active Disable management counter  to 0 will enable the GUI 
    ''' controls, subsequent calls will only increment the management attribute without producing any sideaffects.
    ''' </summary>
    ''' <returns>false in case last call of enable (the one which actually enables) in case disable was active before. True otherwiese as access to guicontrol is not allowed.</returns>
    Public Function GuiEnable() As Boolean Implements namIf.IGUIControl.Enable

        ' At counter 0 the call does nothing and returns True, so an enable without a
        ' preceding disable cannot drive the counter below 0.
        If Me.m_nDisable > 0 Then
            ' Only if the disable was active the enable call can be processed
            If Me.m_nDisable = 1 Then
                ' update gui only if enable is in fact met
                ' (else the update counter will simply be decremented)

                ' Inform the GUI
                Dim cGUIControlyEvData As CGUIControlEventData
                cGUIControlyEvData = New CGUIControlEventData(ChangeEvents.ControlsEnable)

                ' The counter is decremented below even when the enable event was not handled.
                If Me.DataExchange(cGUIControlyEvData, Nothing) = CGUIEventData.eResult.HANDLED Then
                End If
            End If

            ' update disable management counter only if disable was active. 
            Me.m_nDisable = Me.m_nDisable - 1
        End If

        ' return true in case first call of disable, false in case disable was already active when 
        ' disable was called
        Return (Me.m_nDisable = 0)

    End Function


    ''' <summary>
    ''' The GUI will prevent user access to any control. This is required during initialisation and communicating phases
    ''' as long as required to prevent different overlapping threads and try to improve user guidance by centralisation
    ''' of such (redundant redundant) frontier conditions
    ''' handling.
    ''' The method is implemented following the same management solution as disabling. The first occurance will actually
    ''' lock the GUI, subsequent calls will only increment the management attribute without producing any sideaffects.
    ''' </summary>
    ''' <returns>false if triggered when already locked, true if it did lock the gui.</returns>
    ''' <remarks></remarks>
    Public Function GuiLock() As Boolean Implements namIf.IGUIControl.lock

        ' Unlike GuiDisable, a second lock is not counted. Two GuiLock calls followed by one
        ' GuiUnLock leave the GUI unlocked.
        If Me.m_nLocked = 0 Then
            ' lock only if this is the first lock call
            Dim cGUIControlyEvData As CGUIControlEventData
            cGUIControlyEvData = New CGUIControlEventData(ChangeEvents.ControlsLock)
            If Me.DataExchange(cGUIControlyEvData, Nothing) = CGUIEventData.eResult.HANDLED Then
                Me.m_nLocked = Me.m_nLocked + 1
                ' After a successful lock the states are refreshed, which also runs the
                ' UpdateGUIStates hook.
                Me.UpdateGUIControl(True)
            End If
        End If
        Return (Me.m_nLocked > 0)

    End Function

    ''' <summary>
    ''' The GUI will allow user access to contained controls. This is allowed during idle, off-line or
    ''' on-line phases to improve user guidance by centralising such (redundant redundant) frontier conditions
    ''' handling.
    ''' The method is implemented following the same management solution as disabling. The last occurence of
    ''' unlock call which will reduce the internal already active locked management counter  to 0 will unlock the GUI 
    ''' controls, subsequent calls will only increment the management attribute without producing any sideaffects.
    ''' </summary>
    ''' <returns> false in case last call of unlock (the one which actually enables) in case when enable was already active. True otherwiese as access to guicontrol is not allowed.</returns>
    ''' <remarks></remarks>
    Public Function GuiUnLock() As Boolean Implements namIf.IGUIControl.UnLock

        If Me.m_nLocked > 0 Then
            ' only unlock if a lock preceeded

            If Me.m_nLocked = 1 Then
                ' unlock only if the last lock is removed not in case of nesting.
                Dim cGUIControlyEvData As CGUIControlEventData
                cGUIControlyEvData = New CGUIControlEventData(ChangeEvents.ControlsUnLock)

                ' The counter returns to 0 even when the unlock event is not handled; the
                ' state refresh runs only when it was handled.
                If Me.DataExchange(cGUIControlyEvData, Nothing) = CGUIEventData.eResult.HANDLED Then
                    Me.UpdateGUIControl(True)
                End If
            End If

            ' Decrement locked management counter only if locked was active before. 
            Me.m_nLocked = Me.m_nLocked - 1
        End If
        Return (Me.m_nLocked = 0)
    End Function


    ''' <summary>
    ''' Sets the GUI to on- or off-line representation
    ''' </summary>
    ''' <param name="aSetCommunication">set to true in case of on-line / comm on, else false for offline</param>
    ''' <returns>success-boolean</returns>
    Public Function SetGUICommunication(ByVal aSetCommunication As Boolean) As Boolean Implements namIf.IGUIControl.SetCommunication

        ' These setters return False before InitGUIControl has set the mirror and again after
        ' teardown.
        If Me.m_GUIMirror Is Nothing Then
            Return False
        End If

        Return Me.SetCommunication(aSetCommunication)

    End Function

    ''' <summary>
    ''' Sets the GUI to online or offline enabled representation
    ''' </summary>
    ''' <param name="aConnectionState">Boolean-value representing OnLine (true) or OffLine (false)</param>
    ''' <returns>success-boolean</returns>
    ''' <remarks></remarks>
    Public Function SetGUIConnenctionState(ByVal aConnectionState As namIf.Remoting.ConnectionStates) As Boolean Implements namIf.IGUIControl.SetConnectionState

        If Me.m_GUIMirror Is Nothing Then
            Return False
        End If

        Return Me.SetConnectionState(aConnectionState)

    End Function

    ''' <summary>
    ''' Sets the GUI to indicate averall data exchange with the device is ongoing or idle
    ''' </summary>
    ''' <param name="aCommunicationInProgressState">Boolean-value representing in case of true currently communication is in progress, otherwise idle (false aka.)</param>
    ''' <returns>success-boolean, false in case gui was not ready to go </returns>
    ''' <remarks></remarks>
    Public Function SetGUICommunicationInProgressState(ByVal aCommunicationInProgressState As namIf.Remoting.CommunicationInProgressStates) As Boolean Implements namIf.IGUIControl.SetCommunicationInProgressState

        If Me.m_GUIMirror Is Nothing Then
            Return False
        End If

        Return Me.SetCommunicationInProgressState(aCommunicationInProgressState)

    End Function

    ''' <summary>
    ''' Sets the GUI to the relevant state according to the data source state
    ''' </summary>
    ''' <param name="aDataSourceState">enumeration datasource stateset for the state to be displayed</param>
    ''' <returns>success-boolean   false in case gui was not ready to go </returns>
    Public Function SetGUIDataSourceState(ByVal aDataSourceState As namIf.Remoting.DataSourceStates) As Boolean Implements namIf.IGUIControl.SetDataSourceState

        If Me.m_GUIMirror Is Nothing Then
            Return False
        End If

        Return Me.SetDataSourceState(aDataSourceState)

    End Function

    ''' <summary>
    ''' Sets the GUI to the relevant state according to the datamodel instance state
    ''' </summary>
    ''' <param name="aInstanceDataSetState">enumeration datamodel instance dataset stateset for the state to be displayed</param>
    ''' <returns>success-boolean   false in case gui was not ready to go </returns>
    Public Function SetGUIInstanceDataSetState(ByVal aInstanceDataSetState As namIf.Remoting.InstanceDataSetStates) As Boolean Implements namIf.IGUIControl.SetInstanceDataSetState

        If Me.m_GUIMirror Is Nothing Then
            Return False
        End If

        Return Me.SetInstanceDataSetState(aInstanceDataSetState)

    End Function

    ''' <summary>
    ''' Sets the GUI to the relevant user level 
    ''' </summary>
    ''' <param name="aFDTUserRole">Current FDT Userrole identifier</param>
    ''' <param name="aUserLevel">Identifier indicating whether or not not read only for current user level</param>
    ''' <returns>success-boolean false in case gui was not ready to go </returns>
    ''' <remarks>support new user level</remarks>
    Public Function SetGUIUserLevel(ByVal aFDTUserRole As namIf.UserRoleStates, ByVal aUserLevel As Integer) As Boolean Implements namIf.IGUIControl.SetUserLevel

        If Me.m_GUIMirror Is Nothing Then
            Return False
        End If

        ' And evaluates both calls, so the user role is sent even when the user level event
        ' fails.
        Return Me.SetUserLevel(aUserLevel) And Me.SetFDTUserRole(aFDTUserRole)

    End Function

    ''' <summary>
    ''' Sets the GUI to indicate th current presence or absence of communication with the device and its progress
    ''' </summary>
    ''' <param name="aCommInvokeId">datamodel assigned identifier communication task for which the progress is reported</param>
    ''' <param name="aPercent">Percentage of progress, -1 to indicate absence and +1 for initializing purpose</param>
    ''' <param name="aIsCyclic">identifies cyclic genereated progress calls</param>
    ''' <returns>success-boolean false in case gui was not ready to go </returns>
    ''' <remarks></remarks>
    Public Function SetGUIProcessProgress(ByVal aCommInvokeId As String, ByVal aPercent As Short, ByVal aIsCyclic As Boolean) As Boolean Implements namIf.IGUIControl.SetProcessProgress

        If Me.m_GUIMirror Is Nothing Then
            Return False
        End If

        Return Me.SetProcessProgress(aCommInvokeId, aPercent, aIsCyclic)

    End Function

    ''' <summary>
    ''' Sets the GUI transaction done for the reading of a node
    ''' </summary>
    ''' <param name="astrCommRequestedByGuiId">identifier</param>
    ''' <returns>success-boolean false in case gui was not ready to go </returns>
    ''' <remarks></remarks>
    Public Function SetGUIDoneReadNodeParameter(ByVal astrCommRequestedByGuiId As String) As Boolean Implements namIf.IGUIControl.SetDoneReadParameter

        Return Me.SetReadWriteActionDone(True, astrCommRequestedByGuiId)

    End Function

    ''' <summary>
    ''' Sets the GUI transaction done for the writing of a node
    ''' </summary>
    ''' <param name="astrCommRequestedByGuiId">identifier</param>
    ''' <returns>success-boolean false in case gui was not ready to go </returns>
    ''' <remarks></remarks>
    Public Function SetGUIDoneWriteNodeParameter(ByVal astrCommRequestedByGuiId As String) As Boolean Implements namIf.IGUIControl.SetDoneWriteParameter

        Return Me.SetReadWriteActionDone(False, astrCommRequestedByGuiId)

    End Function

    ''' <summary>
    ''' Sets the GUI write-application-areaaction transaction done for the of a node
    ''' </summary>
    ''' <param name="astrParameterActionId">identifier</param>
    ''' <returns>success-boolean false in case gui was not ready to go </returns>
    Public Function SetGUIDoneWriteParameter(ByVal astrParameterActionId As String) As Boolean Implements namIf.IGUIControl.SetDoneWriteAction

        Return Me.SetParameterActionDone(astrParameterActionId)

    End Function


    ''' <summary>
    ''' Indicates the GUI that a write transaction has ben trigered and needs to be pushed for result
    ''' </summary>
    ''' <returns>success-boolean false in case gui was not ready to go </returns>
    Public Function SetGUIDoWriteParameter() As Boolean Implements namIf.IGUIControl.SetDoWriteAction

        Return Me.SetDoParameterAction()

    End Function

    ''' <summary>
    ''' Informs the GUI that a new cyclic refresh has been finished or is started. A completely new value for a cycle
    ''' transfer is assigned by the GUIDBModel
    ''' </summary>
    ''' <param name="aCyclicRefreshContinued">Boolean specifying that the cyclic refresh is continued</param>
    ''' <param name="aCyclicRefreshId">Identifier specifying which cyclicrefresh has been terminated</param>
    ''' <remarks></remarks>
    Public Sub GuiCyclicRefresh(ByVal aCyclicRefreshContinued As Boolean, ByVal aCyclicRefreshId As String) Implements namIf.IGUIControl.SetCyclicRefreshStopped

        SetCyclicRefreshDone(aCyclicRefreshContinued, aCyclicRefreshId)

    End Sub

    ''' <summary>
    ''' stock attr. : allows that final deregister and descrution call is performed before the environments is rescued by the handshake, normally the case
    ''' when Terminate GUI is called. The property is used to initially vet the control for final release.
    ''' </summary>
    ''' <remarks></remarks>
    Private m_AllowFinalPrepareToRelease As Boolean

    ''' <summary>
    ''' Only switches the exit event of CloseGUIControls to CloseGUIControlsForced; the flag is never
    ''' reset.
    ''' </summary>
    Public Sub AllowFinalPrepareToRelease() Implements namIf.IGUIControl.AllowFinalPrepareToRelease

        Me.m_AllowFinalPrepareToRelease = True

    End Sub

    Public Function GetGuiNodeId() As String

        Return Me.GetGuiNodeId(Me.InvokeId, Me.m_SelectedNavigationNode)

    End Function

    ''' <summary>
    ''' Old scheme: an id is valid only while it equals the current id or the last stopped id.
    ''' Per-group scheme: an id is valid only while it is a key of m_CyclicRefreshIds, and
    ''' entries leave the map in SetCyclicRefreshDone and SetCyclicRefreshStopped. An empty id
    ''' is never valid.
    ''' </summary>
    Public Function IsValidCyclicRefreshId(ByVal aCyclicRefreshId As String) As Boolean

        If Me.m_Old_Cyclic_Refresh Then
            If aCyclicRefreshId = "" OrElse _
                (aCyclicRefreshId <> Me.m_CyclicRefreshId AndAlso aCyclicRefreshId <> m_StoppedCyclicRefreshId) Then
                Return False
            End If

            Return True
        Else
            If aCyclicRefreshId = "" Then
                Return False
            End If

            Dim bExists As Boolean = Me.m_CyclicRefreshIds.ContainsKey(aCyclicRefreshId)

            Return bExists

        End If

    End Function


    ''' <summary>
    ''' Describes an event where the user made a selection 
    ''' </summary>
    ''' <remarks>
    ''' The index of the selected navigation tree node is raised with this event
    ''' </remarks>
    Private Event NavigationAreaAfterSelected(ByVal aSelectedTreeNodeIndex As Integer)

    Public Overridable ReadOnly Property SynchronizeInvoke() As System.ComponentModel.ISynchronizeInvoke Implements namIf.IGUIControl.SynchronizeInvoke
        Get
            SynchronizeInvoke = m_SyncInvoke
        End Get
    End Property
    Private m_SyncInvoke As System.Windows.Forms.Control = Nothing

    Public Overridable Sub TraceMessage(ByVal aMessage As String, ByVal aMethod As Reflection.MethodBase, Optional ByVal aSeverity As MIDETRA.DTM.Global.Tracing.ITracer.RTSeverity = MIDETRA.DTM.Global.Tracing.ITracer.RTSeverity.cstrINFO) Implements namIf.IGUIControl.TraceMessage
        Dim declaringType As Type = aMethod.DeclaringType
        Dim nameModule As String = ""
        If Not declaringType Is Nothing Then
            nameModule = GetAssemblyTitle(declaringType.Assembly)

        End If
        ' Written to the System.Diagnostics.Trace listeners as "<title> <method>:<message>".
        ' The title part stays empty when the method has no declaring type.
        Trace.WriteLine(nameModule & " " & aMethod.Name & ":" & aMessage)
    End Sub

    Public Overridable Sub TraceException(ByVal aEx As System.Exception, ByVal aMethod As Reflection.MethodBase) Implements namIf.IGUIControl.TraceException
        Dim declaringType As Type = aMethod.DeclaringType
        Dim nameModule As String = ""
        If Not declaringType Is Nothing Then
            nameModule = GetAssemblyTitle(declaringType.Assembly)

        End If
        Trace.WriteLine(nameModule & " " & aEx.ToString())
    End Sub


    ''' <summary>
    ''' Hook for ApplicationDoGlobalValidate; the base does nothing.
    ''' </summary>
    Protected Overridable Sub GuiUpdateAll(ByVal aDoGlobalValidate As Boolean)

    End Sub


    ''' <summary>
    ''' Hook run by UpdateGUIControl(True), which is also called after each successful lock and
    ''' unlock.
    ''' </summary>
    Protected Overridable Sub UpdateGUIStates()
    End Sub

    ''' <summary>
    ''' Hook run by ExitGUIControl after teardown.
    ''' </summary>
    Protected Overridable Sub TerminateGUI()
    End Sub


    Protected Overridable Sub ActionUpdateGUI(ByVal aActionAreaButton As namIf.ActionAreaButton)
    End Sub

    ''' <summary>
    ''' Hook that fills the status bar event data before the event is sent; used for both the
    ''' data event and the language event.
    ''' </summary>
    Protected Overridable Sub GetStatusBarData(ByVal aStatusBar As namIf.IGUIStatusBar)
    End Sub

    ''' <summary>
    ''' The returned control goes out with CreateExternalControl; the base returns Nothing.
    ''' </summary>
    Protected Overridable Function CreateExternalControl(ByVal aIExternalControl As namIf.Remoting.IGUIExternalControl) As namIf.IGUIDataControl
        Return Nothing
    End Function

    '*************************************************
    'definition of default behaviour for some attributes / properties
    '*************************************************

    ''' <summary>
    ''' The assoziaeted deviceapplication or GUI deriving from or a unique functionality 
    ''' for an application delivered by the vendor specific DLL
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    Protected Overridable ReadOnly Property FunctionCall() As String
        Get
            ' Decides printability in SetToolbarData and is passed to PrintGroupParameter.
            Return String.Empty
        End Get
    End Property

    ''' <summary>
    ''' the parent item in the function tree, identifies the dlls as well as the UI, but not the handshake
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    Protected Overridable ReadOnly Property FunctionId() As String
        Get
            ' Selects the navigation root in InitGUIControl.
            Return String.Empty
        End Get
    End Property

    ''' <summary>
    ''' Overloaded by GUICommController copying the namIf.communication ID from the primary initialised
    ''' handshake instance.
    ''' 
    ''' NOTE: accessour means to a unique id for cyclic refresh transactions
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    Protected Overridable ReadOnly Property InvokeId() As String
        Get

            ' Prefix of every id built by GetGuiNodeId, and therefore of the read, write,
            ' action and recording ids.
            Return String.Empty

        End Get

    End Property

    ''' <summary>
    ''' External close handler for the guicontrol, defined by all GUI (MEE,IDI,Device), but in read only mode
    ''' so far the FDT side does not allow deleting of the gui, 
    ''' vendors may implement it on their own site, not offering the handshake the control may be hilled from the 
    ''' primary gate.
    ''' </summary>
    ''' <value>dummy for property notation</value>
    ''' <returns>boolean value, requested by dtm, ignored, because the FDT other than  PACTware  does not provide this facility.</returns>
    ''' <remarks>request and ignore is kept in order to facilitate backward compatibility and code enhancements for fdt2.0 or vendor
    ''' specific sdk, or for attempts to achieve some management, trying to kill the mee form (deactivate).</remarks>
    Protected Overridable Property CloseRequestedByActionArea() As Boolean
        Get
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property


    ''' <summary>
    ''' Acces to the GUI transaction statemachine, derived from the root group of the devicetype.
    ''' </summary>
    ''' <value></value>
    ''' <returns>return the state of the group parameter node associated to the guiroot</returns>
    Protected Overridable ReadOnly Property GetGUIDataSetState() As namIf.ParameterState
        Get
            ' Before Init and after teardown no root exists, and NoCacheInMemoryMirror is
            ' reported.
            If Me.m_NavigationRootNode Is Nothing Then
                Return namIf.ParameterState.NoCacheInMemoryMirror
            End If

            Return Me.m_NavigationRootNode.State

        End Get
    End Property


    'the GUI implements a set of general but 
    ' optional controls with a standardised interface.
    ' This methodes allow for convenient access to those UI defined elements

    ''' <summary>
    ''' The UI may contain an identification area
    ''' </summary>
    ''' <value></value>
    ''' <returns>reference to this control or nothing in case not implemented </returns>
    <System.ComponentModel.DesignerSerializationVisibility( _
    System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property IdentificationArea() As CIdentArea
        Get
            Return CIdentArea1
        End Get
    End Property


    ''' <summary>
    ''' The UI may contain a menubar
    ''' </summary>
    ''' <value></value>
    ''' <returns>reference to this control or nothing in case not implemented </returns>
    <System.ComponentModel.DesignerSerializationVisibility( _
            System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property MenuBar() As CMenuBar
        Get
            Return CMenuBar1
        End Get
    End Property

    ''' <summary>
    ''' The UI may contain a toolbar
    ''' </summary>
    ''' <value></value>
    ''' <returns>reference to this control or nothing in case not implemented </returns>
    <System.ComponentModel.DesignerSerializationVisibility( _
    System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property ToolBar() As CToolBar
        Get
            Return CToolBar1
        End Get
    End Property

    ''' <summary>
    ''' The UI may contain a navigation area
    ''' </summary>
    ''' <value></value>
    ''' <returns>reference to this control or nothing in case not implemented </returns>
    <System.ComponentModel.DesignerSerializationVisibility( _
    System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property NavigationArea() As CNavigationArea
        Get
            Return CNavigationArea1
        End Get
    End Property

    ''' <summary>
    ''' The UI may contain an application area
    ''' </summary>
    ''' <value></value>
    ''' <returns>reference to this control or nothing in case not implemented </returns>
    <System.ComponentModel.DesignerSerializationVisibility( _
    System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property ApplicationArea() As CApplicationArea
        Get
            Return CApplicationArea1
        End Get
    End Property

    ''' <summary>
    ''' The UI may contain an action area, typical for the gui with a management function
    ''' </summary>
    ''' <value></value>
    ''' <returns>reference to this control or nothing in case not implemented </returns>
    <System.ComponentModel.DesignerSerializationVisibility( _
    System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property ActionArea() As CActionArea
        Get
            Return CActionArea1
        End Get
    End Property


    ''' <summary>
    ''' The UI may contain a status bar
    ''' </summary>
    ''' <value></value>
    ''' <returns>reference to this control or nothing in case not implemented </returns>
    <System.ComponentModel.DesignerSerializationVisibility( _
    System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property StatusBar() As CStatusBar
        Get
            Return CStatusBar1
        End Get

    End Property


    ''' <summary>
    ''' The UI may contain a splitter (between application and navigation area)
    ''' </summary>
    ''' <value></value>
    ''' <returns>reference to this control or nothing in case not implemented </returns>
    <System.ComponentModel.DesignerSerializationVisibility( _
    System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Splitter() As System.Windows.Forms.Splitter
        Get
            Return Splitter1
        End Get

    End Property

    ''' <summary>
    ''' The UI may contain a panel. The middles areas panel is intended to supply a bar within which a middle areas splitter
    ''' may be created and added as auto hide control.
    ''' </summary>
    ''' <value></value>
    ''' <returns>reference to the control</returns>
    <System.ComponentModel.DesignerSerializationVisibility( _
        System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property PanelMiddle() As System.Windows.Forms.Panel
        Get
            Return Me.pnlMiddle
        End Get
    End Property

    ''' <summary>
    ''' The UI may contain a panel. The middles areas  bottom border is coloured relevant to the 
    ''' background and shall not obscure a related splitter. The splitter shall be docked to the 
    ''' application area when ever the navigation area becomes invisible.
    ''' </summary>
    ''' <value></value>
    ''' <returns>reference to the control</returns>
    <System.ComponentModel.DesignerSerializationVisibility( _
    System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property ActionAreaTopBorder() As System.Windows.Forms.Panel
        Get
            Return Me.pnlActionTopBorder
        End Get
    End Property


    ''' <summary>
    ''' The UI may contain a panel. The middles areas  bottom border is coloured relevant to the 
    ''' background and shall not obscure a related splitter. The splitter shall be docked to the 
    ''' application area when ever the navigation area becomes invisible.
    ''' </summary>
    ''' <value></value>
    ''' <returns>reference to the control</returns>
    <System.ComponentModel.DesignerSerializationVisibility( _
    System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property IdentificationAreaBottomBorder() As System.Windows.Forms.Panel
        Get
            Return Me.pnlIdentBottomBorder
        End Get

    End Property


    Public ReadOnly Property MiddleAreasPanel() As System.Windows.Forms.Panel Implements namIf.IGUIControl.MiddleAreasPanel
        Get
            Return pnlMiddle
        End Get
    End Property

    Public ReadOnly Property GuiControlPanel() As System.Windows.Forms.Panel Implements namIf.IGUIControl.GuiControlPanel
        Get
            Return pnlGUIControl
        End Get
    End Property


    ''' <summary>
    ''' Due to conflicts with this property declared private in base class,
    ''' it has to be redeclared as public browsable.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    <System.ComponentModel.BrowsableAttribute(False)> _
    Overrides Property BackColor() As System.Drawing.Color
        Get
            Return MyBase.BackColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            MyBase.BackColor = Value
        End Set
    End Property

    ''' <summary>
    ''' Due to conflicts with this property declared private in base class,
    ''' it has to be redeclared as public browsable.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    <System.ComponentModel.BrowsableAttribute(False)> _
    Overrides Property BackgroundImage() As System.Drawing.Image
        Get
            Return MyBase.BackgroundImage
        End Get
        Set(ByVal Value As System.Drawing.Image)
            MyBase.BackgroundImage = Value
        End Set
    End Property

    ''' <summary>
    ''' Due to conflicts with this property declared private in base class,
    ''' it has to be redeclared as public browsable.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    <System.ComponentModel.BrowsableAttribute(False)> _
    Overrides Property ContextMenu() As System.Windows.Forms.ContextMenu
        Get
            Return MyBase.ContextMenu
        End Get
        Set(ByVal Value As System.Windows.Forms.ContextMenu)
            MyBase.ContextMenu = Value
        End Set
    End Property


    ''' <summary>
    ''' Due to conflicts with this property declared private in base class,
    ''' it has to be redeclared as public browsable.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    <System.ComponentModel.BrowsableAttribute(False)> _
    Overrides Property Cursor() As System.Windows.Forms.Cursor
        Get
            Return MyBase.Cursor
        End Get
        Set(ByVal Value As System.Windows.Forms.Cursor)
            MyBase.Cursor = Value
        End Set
    End Property


    ''' <summary>
    ''' Due to conflicts with this property declared private in base class,
    ''' it has to be redeclared as public browsable.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    <System.ComponentModel.BrowsableAttribute(False)> _
    Overloads Property ImeMode() As System.Windows.Forms.ImeMode
        Get
            Return MyBase.ImeMode
        End Get
        Set(ByVal Value As System.Windows.Forms.ImeMode)
            MyBase.ImeMode = Value
        End Set
    End Property

    ''' <summary>
    ''' Due to conflicts with this property declared private in base class,
    ''' it has to be redeclared as public browsable.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    <System.ComponentModel.BrowsableAttribute(False)> _
    Overloads Property Tag() As Object
        Get
            Return MyBase.Tag
        End Get
        Set(ByVal Value As Object)
            MyBase.Tag = Value
        End Set
    End Property

#End Region 'GUIControl specific methods and own properties

    '***************CLIENT EVENT CONTROL****************
    Private Sub CGUIControl_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        TraceMessage("", Reflection.MethodBase.GetCurrentMethod(), ITracer.RTSeverity.cstrINFO)
    End Sub


    ''' <summary>
    ''' Keeps the two border panels and the splitter in the control's color, so a BACKCOLOR from
    ''' the configuration reaches them too.
    ''' </summary>
    Private Sub CGUIControl_BackColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.BackColorChanged

        Me.pnlActionTopBorder.BackColor = Me.BackColor
        Me.pnlIdentBottomBorder.BackColor = Me.BackColor
        Me.Splitter1.BackColor = Me.BackColor

    End Sub


    '0.9.8 b-no.004 changed handling of cyclic refresh/write parameter after navigation selection event and user level change
    Private Sub m_ReStartCyclicRefreshTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles m_ReStartCyclicRefreshTimer.Elapsed

        ' A restart posted to the UI thread before the control was closed finds the timer released.
        If m_ReStartCyclicRefreshTimer Is Nothing Then Exit Sub
        ' Stopping first makes each ReStartCyclicRefresh produce a single restart.
        m_ReStartCyclicRefreshTimer.Stop()

        ' Without KEEP_CYCLING nothing is restarted; the button is released instead. Nor is a
        ' refresh the user stopped (or going offline released) meanwhile.
        If m_KeepCycling AndAlso Me.ToolBar.Buttons(namToolb.ToolBarButtons.CyclicRefresh.ToString).Pushed Then
            Dim nMilliSeconds As Integer
            nMilliSeconds = Me.ToolBar.GetCyclicRefreshInterval()

            ' Restarts on the node selected when the timer fires, using the toolbar's current
            ' interval.
            Me.ToggleCyclicRefresh(nMilliSeconds, Me.m_SelectedNavigationNode.Key, "", False)
        Else
            ' Unpush the Cyclic Refresh Toolbar Button
            Me.ToolBar.Buttons(namToolb.ToolBarButtons.CyclicRefresh.ToString).Pushed = False
        End If

    End Sub

    Protected Overrides Sub OnLayout(ByVal levent As System.Windows.Forms.LayoutEventArgs)

        If Not Me.StatusBar Is Nothing Then
            ' The status bar's layout is held while the base lays out the children, and
            ' ResumeLayout(True) then runs it once.
            Me.StatusBar.SuspendLayout()
        End If

        MyBase.OnLayout(levent)

        If Not Me.StatusBar Is Nothing Then
            Me.StatusBar.ResumeLayout(True)
        End If

    End Sub

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)

        ' Base handling comes first. The recording start below runs on every paint message, so
        ' StartRecording can be called many times with the same node id.
        MyBase.WndProc(m)

        ' WM_PAINT
        ' The WM_PAINT message is sent when the system or another 
        ' application makes a request to paint a portion of an 
        ' application's window. The message is sent when the UpdateWindow 
        ' or RedrawWindow function is called, or by the DispatchMessage 
        ' function when the application obtains a WM_PAINT message by 
        ' using the GetMessage or PeekMessage function.
        If m.Msg = 15 Then
            ' call UpdateParameterV because the messages in the message pending state
            ' (when edit ctrl lose focus after kill focus code is performed)
            ' denies the processing of messages stimulated by ValidateGUIaControl which 
            ' is called by UpdateParameterStates    
            If Not Me.m_GUIMirror Is Nothing And Not Me.m_SelectedNavigationNode Is Nothing Then
                ' Start recording into a new group 
                m_GUIMirror.StartRecording(Me.GetGuiNodeId(Me.InvokeId, Me.m_SelectedNavigationNode))
            End If
        End If
    End Sub


    ''' <summary>
    ''' Chooses the cyclic refresh bookkeeping and is set only from OLD_CYCLIC_REFRESH. The old
    ''' scheme uses m_CyclicRefreshId and m_StoppedCyclicRefreshId; the other scheme uses
    ''' m_CyclicRefreshIds. Changing the flag while a refresh runs leaves its id in fields that
    ''' are no longer read.
    ''' </summary>
    Private m_Old_Cyclic_Refresh As Boolean = False
    Private m_CyclicRefreshId As String = String.Empty
    ''' <summary>
    ''' Per-group scheme: key is the refresh id, value a boxed CyclicRefreshInfo, with at most
    ''' one entry per NodeId.
    ''' </summary>
    Private m_CyclicRefreshIds As System.Collections.Hashtable = New Collections.Hashtable
    ''' <summary>
    ''' Value type: an item read from m_CyclicRefreshIds is a copy and must be stored back after
    ''' a change.
    ''' </summary>
    Private Structure CyclicRefreshInfo
        Public NodeId As String
        Public ToBeStopped As Boolean
        Public DirectoryChanged As Boolean
    End Structure
    ''' <summary>
    ''' Old scheme: id of the last accepted stop, kept until its done report arrives.
    ''' </summary>
    Private m_StoppedCyclicRefreshId As String = String.Empty

    ''' <summary>
    ''' Old scheme: id of a refresh stopped because the selected node changed. With KEEP_CYCLING
    ''' set, it keeps the button pushed.
    ''' </summary>
    Private m_CyclicRefreshDirChangeId As String = String.Empty

    ''' <summary>
    ''' Set only from KEEP_CYCLING in the main table.
    ''' </summary>
    Private m_KeepCycling As Boolean = False

    Private m_RestartCycleAfterNodeChange As Boolean

    ''' <summary>
    ''' Non-empty while a parameter action runs, which also makes ReadOrWriteOrActionIsActive
    ''' return True.
    ''' </summary>
    Private m_ParameterActionId As String = String.Empty
    Private m_ParameterInAction As IGUIParameter
    ''' <summary>
    ''' Parameters marked ProtectedByEdit, each listed once. ResetParametersProtectedByEdit
    ''' clears the marks and the list together.
    ''' </summary>
    Private m_ParametersProtectedByEdit As Collections.ArrayList = New Collections.ArrayList

    Private m_GUIDataServer As IGUIDataServer = Nothing
    ''' <summary>
    ''' Nothing before InitGUIControl and after DeregisterAndDispose; the public setters test
    ''' it.
    ''' </summary>
    Private m_GUIMirror As IGUIMirror = Nothing

    Private m_NavigationRootNode As IGUINavigationNode
    Private m_DataSetRootNode As IGUINavigationNode
    Private m_SelectedNavigationNode As IGUINavigationNode

#Region " PostInitializeComponent "
    '*   NOTES
    '*   ###########################################################################################
    '*
    '*   PostInitializeComponent() is a user defined method, which must be called at the END of the
    '*   default, automatically generated constructor : InitializeComponent() .
    '*   When you use VS.NET to development this object's code, the code inside the default constructor
    '*   CANNOT be modified because it should be compatible to the autogenerated code of the VS.NET
    '   IDE. However, when developing through VS.NET, you WILL be adding code to various constructors.
    '    In order to make sure that all custom-code gets called properly, put it in
    '    PostInitializeComponent and call PostInitializeComponent() right after InitializeComponent(). 
    '   ALWAYS make sure that you properly DISPOSE of any resources in the Dispose method.
    '   ###########################################################################################
#End Region 'PostInitializeComponent

    Public Sub New()
        MyBase.New()

        Me.InitializeComponent()
        ' Must follow InitializeComponent, because the registration walks the controls created
        ' there.
        Me.PostInitializeComponent()

    End Sub


End Class
