Imports MIDETRA.DTM.GUI.Interface
Imports System.IO
Imports System.Reflection
Imports MIDETRA.DTM.GUI.Pattern.Mediator
Imports MIDETRA.DTM.[Global].Tracing.ITracer
Imports MIDETRA.DTM.GUI.Controls.IdentificationArea
Imports MIDETRA.DTM.GUI.Controls.NavigationArea
Imports MIDETRA.DTM.GUI.Interface.Remoting
Imports MIDETRA.DTM.GUI.Interface.CGUIHelpers

Namespace ToolBar

Public Class CToolBar
    Inherits CCommonGUIColleague

#Region "Private Fields"
    Private WithEvents m_ToolBarButtons As New CToolBarButtonCollection
    ''' <summary>
    ''' True from Windows XP (version 5.1) on: 5.0 fails the second test, and every 6.x passes the
    ''' first test whatever its minor number.
    ''' </summary>
    Private m_IsWinXpOrGreater As Boolean = System.Environment.OSVersion.Version.Major >= 6 OrElse _
        (System.Environment.OSVersion.Version.Major >= 5 AndAlso System.Environment.OSVersion.Version.Minor >= 1)
    Private m_Locked As Boolean
    Private m_Disabled As Boolean
    Private m_CommunicationIsSet As Boolean
    Private m_CurrDropDownButton As CToolBarButton
    Private m_SelTreeNode As IGUINavigationNode
    Private m_UserLevel As Integer
    Private m_HelpNameFilePairs As New Hashtable
    Private m_DictKeys() As String
    Private m_DictLangTexts() As String
    Private m_IgnoreDisabling As Boolean
    Private m_GUIMirror As IGUIMirror
    Private m_DtmFunctionPrintable As Boolean
    Private m_CyclicRefreshSecDefault As Double = 2.0 ' Default interval for automatic refresh in sec.
    Private m_Disposed As Boolean = False
#End Region

#Region "Private Enumerations"
    Private Enum ParameterSubset As Integer
        AllParameter = 0
        NodeParameter = 1
        NodeAndChildParameter = 2
    End Enum

    Private Enum PrintDropDownMenuItems As Integer
        NodeParameter = 0
        NodeAndChildParameter = 1
    End Enum
#End Region

#Region "API"
    <System.Runtime.InteropServices.DllImport("user32.dll", EntryPoint:="DestroyIcon")> _
    Private Shared Function DestroyIcon(ByVal handle As IntPtr) As Boolean
    End Function
#End Region

#Region "Constructor/Destructor"
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        PostInitializeComponent()
    End Sub
#End Region

#Region "Protected Methods"
    Protected Overrides Sub OnPaintBackground(ByVal pevent As PaintEventArgs)
        If m_IsWinXpOrGreater Then
            ' Unter Windows XP kann der Hintergrund der Toolbar mit einem Gradient eingestellt werden.
            MyBase.OnPaintBackground(pevent)
        Else
            ' Unter Windows <= 2000 hat die Toolbar keinen Hintergrund.
            Me.ToolBar1.Invalidate(pevent.ClipRectangle)
        End If
    End Sub
#End Region

#Region "Control Properties"

    Public ReadOnly Property Buttons() As CToolBarButtonCollection
        Get
            Return m_ToolBarButtons
        End Get
    End Property

    ' Returns the icon of the given toolbar button. Therefore the image list contained
    ' in the ToolBarComp control is needed.
    Private Function GetIcon(ByVal aIconIndex As Integer, ByVal aImage As Image) As Icon
        ' A missing image gives a button without an icon; SetToolBarButtonIcon then leaves it out
        ' of the image list.
        If aImage Is Nothing Then
            Return Nothing
        End If

        ' Create a new icon from an icon handle.
        Dim tempHIcon As IntPtr

        ' GetHicon creates an unmanaged icon handle that Icon.FromHandle does not own. The icon is
        ' therefore copied into a managed Icon, and the temporary handle is released right after.
        Dim tempBitmap As Bitmap = New Bitmap(aImage)

        tempHIcon = tempBitmap.GetHicon
        Dim tempNewIcon As Icon = Icon.FromHandle(tempHIcon)

        ' The icon must be released by DestroyIcon
        Dim tempIcon As Icon = Nothing

        If Not tempNewIcon Is Nothing Then
            tempIcon = New Icon(tempNewIcon, tempNewIcon.Size)
            DestroyIcon(tempNewIcon.Handle)
        End If
        tempBitmap.Dispose()

        Return tempIcon

    End Function
#End Region

#Region "Private Methods"

    Private Sub PostInitializeComponent()
        Dim tempDropDownMenu As ContextMenu
        Dim tempMenuItem As MenuItem
        Dim tempToolBarButton As CToolBarButton

        ' Images are take from the global component container.
        Dim tempImageList As ImageList = (New CComponents).ImageListToolBar
        ' Tool bar buttons must be created in function of the order of the tool bar and matching
        ' to a corresponding entry in the configuration file (because the tool bar is initialized
        ' by using the configuration file).

        ' ShowIdentArea
        tempToolBarButton = New CToolBarButton(m_ToolBarButtons)
        ' Add raises ButtonAdded, which appends the matching system button. The position in
        ' m_ToolBarButtons therefore equals the position in ToolBar1.Buttons, and the click
        ' handlers rely on that to map one to the other.
        m_ToolBarButtons.Add(tempToolBarButton)
        tempToolBarButton.Icon = GetIcon(0, tempImageList.Images.Item(0))
        tempToolBarButton.Key = ToolBarButtons.ShowIdentArea.ToString
        tempToolBarButton.ToolTipText = "Show or hide identification area"

        ' ShowNavigationArea
        tempToolBarButton = New CToolBarButton(m_ToolBarButtons)
        m_ToolBarButtons.Add(tempToolBarButton)
        tempToolBarButton.Icon = GetIcon(0, tempImageList.Images.Item(1))
        tempToolBarButton.Key = ToolBarButtons.ShowNavigationArea.ToString
        tempToolBarButton.ToolTipText = "Show or hide navigation area"
        tempToolBarButton.Pushed = False

        ' Separator1
        tempToolBarButton = New CToolBarButton(m_ToolBarButtons)
        m_ToolBarButtons.Add(tempToolBarButton)
        tempToolBarButton.Style = ToolBarButtonStyle.Separator
        tempToolBarButton.Key = ToolBarButtons.Separator1.ToString

        ' ReadParameter
        tempToolBarButton = New CToolBarButton(m_ToolBarButtons)
        m_ToolBarButtons.Add(tempToolBarButton)
        tempToolBarButton.Icon = GetIcon(0, tempImageList.Images.Item(2))
        tempToolBarButton.Key = ToolBarButtons.ReadParameter.ToString
        tempToolBarButton.ToolTipText = "Read parameters"
        tempToolBarButton.Enabled = False
        ' By the change of ToolBarButtonStyle to DropDownButton, immediately the addition
        ' of the DropDownMenu brings up a (too early) Invalvidate() of the ToolBarButtons
        ' (StyleChanged). Therefore the style must be set as last change operation.
        tempToolBarButton.Style = ToolBarButtonStyle.DropDownButton

        ' DropDownMenu for ReadParameters (Note: Menu entries are within the same order as the
        ' parameter node functions)
        tempDropDownMenu = New ContextMenu
        ' The menu positions must match ParameterSubset, by which SetToolBarButtonsEnableState
        ' picks the items. GetGuiCommunicationRequestByMenuItem maps by MenuItem.Index, and the
        ' dictionary keys end in DropDown0..2.
        tempMenuItem = tempDropDownMenu.MenuItems.Add("Read all parameters")
        tempMenuItem.Index = ParameterSubset.AllParameter
        AddHandler tempMenuItem.Click, AddressOf DropDownMenu_Click

        tempMenuItem = tempDropDownMenu.MenuItems.Add("Read parameters of displayed directoy")
        tempMenuItem.Index = ParameterSubset.NodeParameter
        AddHandler tempMenuItem.Click, AddressOf DropDownMenu_Click

        tempMenuItem = tempDropDownMenu.MenuItems.Add("Read parameters of displayed directoy and sub-directories")
        tempMenuItem.Index = ParameterSubset.NodeAndChildParameter
        AddHandler tempMenuItem.Click, AddressOf DropDownMenu_Click

        tempToolBarButton.DropDownMenu = tempDropDownMenu

        ' WriteParameter
        tempToolBarButton = New CToolBarButton(m_ToolBarButtons)
        m_ToolBarButtons.Add(tempToolBarButton)
        tempToolBarButton.Icon = GetIcon(0, tempImageList.Images.Item(3))
        tempToolBarButton.Key = ToolBarButtons.WriteParameter.ToString
        tempToolBarButton.ToolTipText = "Write parameters"
        tempToolBarButton.Enabled = False
        ' By the change of ToolBarButtonStyle to DropDownButton, immediately the addition
        ' of the DropDownMenu brings up a (too early) Invalvidate() of the ToolBarButtons
        ' (StyleChanged). Therefore the style must be set as last change operation.
        tempToolBarButton.Style = ToolBarButtonStyle.DropDownButton

        '' DropDownMenu for WriteParameters (Note: Menu entries are within the same order as the
        '' parameter node functions)
        tempDropDownMenu = New ContextMenu
        tempMenuItem = tempDropDownMenu.MenuItems.Add("Write all parameters")
        tempMenuItem.Index = ParameterSubset.AllParameter
        AddHandler tempMenuItem.Click, AddressOf DropDownMenu_Click

        tempMenuItem = tempDropDownMenu.MenuItems.Add("Write parameters of displayed directoy")
        tempMenuItem.Index = ParameterSubset.NodeParameter
        AddHandler tempMenuItem.Click, AddressOf DropDownMenu_Click

        tempMenuItem = tempDropDownMenu.MenuItems.Add("Write parameters of displayed directoy and sub-directories")
        tempMenuItem.Index = ParameterSubset.NodeAndChildParameter
        AddHandler tempMenuItem.Click, AddressOf DropDownMenu_Click

        tempToolBarButton.DropDownMenu = tempDropDownMenu

        ' CyclicRefresh
        tempToolBarButton = New CToolBarButton(m_ToolBarButtons)
        m_ToolBarButtons.Add(tempToolBarButton)
        tempToolBarButton.Icon = GetIcon(0, tempImageList.Images.Item(4))
        tempToolBarButton.Key = ToolBarButtons.CyclicRefresh.ToString
        tempToolBarButton.ToolTipText = "Cyclic refresh of parameters"
        tempToolBarButton.Enabled = False

        ' Separator2
        tempToolBarButton = New CToolBarButton(m_ToolBarButtons)
        m_ToolBarButtons.Add(tempToolBarButton)
        tempToolBarButton.Style = ToolBarButtonStyle.Separator
        tempToolBarButton.Key = ToolBarButtons.Separator2.ToString

        ' OpenHelp
        tempToolBarButton = New CToolBarButton(m_ToolBarButtons)
        m_ToolBarButtons.Add(tempToolBarButton)
        tempToolBarButton.Style = ToolBarButtonStyle.DropDownButton
        tempToolBarButton.Icon = GetIcon(0, tempImageList.Images.Item(5))
        tempToolBarButton.Key = ToolBarButtons.OpenHelp.ToString
        tempToolBarButton.ToolTipText = "Help"
        ' The help menu starts empty and disabled. GetDictionaryText fills it from the data
        ' server's help entries.
        tempDropDownMenu = New ContextMenu
        tempToolBarButton.DropDownMenu = tempDropDownMenu
        tempToolBarButton.Enabled = False

        ' Separator3
        tempToolBarButton = New CToolBarButton(m_ToolBarButtons)
        m_ToolBarButtons.Add(tempToolBarButton)
        tempToolBarButton.Style = ToolBarButtonStyle.Separator
        tempToolBarButton.Key = ToolBarButtons.Separator3.ToString

        ' PrintParameter
        tempToolBarButton = New CToolBarButton(m_ToolBarButtons)
        m_ToolBarButtons.Add(tempToolBarButton)
        tempToolBarButton.Style = ToolBarButtonStyle.DropDownButton
        tempToolBarButton.Icon = GetIcon(0, tempImageList.Images.Item(6))
        tempToolBarButton.Key = ToolBarButtons.PrintParameter.ToString
        tempToolBarButton.ToolTipText = "Print"
        tempDropDownMenu = New ContextMenu

        ' Position 0 is the node only and position 1 is the node with its subtree, in line with
        ' PrintDropDownMenuItems and SetToolBarButtonsEnableState.
        tempMenuItem = tempDropDownMenu.MenuItems.Add("Print parameters of displayed directoy")
        AddHandler tempMenuItem.Click, AddressOf DropDownMenu_Click

        tempMenuItem = tempDropDownMenu.MenuItems.Add("Print parameters of displayed directoy and sub-directories")
        AddHandler tempMenuItem.Click, AddressOf DropDownMenu_Click

        tempToolBarButton.DropDownMenu = tempDropDownMenu
        ' This initial state is overwritten by SetToolBarButtonsEnableState, which also requires
        ' m_DtmFunctionPrintable.
        tempToolBarButton.Enabled = True
    End Sub

    Private Function GetButtonToolTipText(ByVal aToolBarButton As CToolBarButton, ByVal aVisible As Boolean) As String
        If aVisible Then
            Return aToolBarButton.ToolTipText
        Else
            Return ""
        End If
    End Function

    Private Sub UpdateToolBarToolTipTextVisible()
        Dim tempToolBar As System.Windows.Forms.ToolBar.ToolBarButtonCollection = Me.ToolBar1.Buttons
        Dim tempToolBarButton As CToolBarButton

        For Each tempToolBarButton In Me.m_ToolBarButtons
            ' The system toolbar may hold fewer buttons than the collection; buttons without a
            ' counterpart are skipped.
            If tempToolBarButton.Index < tempToolBar.Count Then
                tempToolBar.Item(tempToolBarButton.Index).ToolTipText = GetButtonToolTipText(tempToolBarButton, Me.ShowToolTips)
            End If
        Next
    End Sub

    Private Sub SetToolBarButtonIcon(ByVal aToolBarButton As CToolBarButton, ByVal sysToolBar As System.Windows.Forms.ToolBar, ByVal sysToolBarButton As ToolBarButton)
        If Not aToolBarButton.Icon Is Nothing Then

            ' Set the image list for the toolbar button initial with the appropriate size.
            If sysToolBar.ImageList Is Nothing Then
                sysToolBar.ImageList = New ImageList
            End If
            ' The first image fixes the image list size, and every later icon is scaled to that
            ' size.
            If sysToolBar.ImageList.Images.Count = 0 Then
                sysToolBar.ImageList.ImageSize = aToolBarButton.Icon.Size
            End If

            ' Take the icon from the toolbar button and convert it to the size of the imagelist.
            Dim tempToolBarButtonIcon As New Icon(aToolBarButton.Icon, sysToolBar.ImageList.ImageSize)
            Dim tempToolBarButtonImage As Image = tempToolBarButtonIcon.ToBitmap
            tempToolBarButtonIcon.Dispose()
            If sysToolBarButton.ImageIndex >= 0 Then
                ' If the toolbar button has an image index (>= 0), replace the image.
                sysToolBar.ImageList.Images(sysToolBarButton.ImageIndex) = tempToolBarButtonImage
            ElseIf sysToolBarButton.ImageIndex = -1 Then
                ' If the toolbar button has no image index (= -1), link the image index to the new
                ' ToolBarButton and add the image to the ImageList.
                sysToolBarButton.ImageIndex = sysToolBar.ImageList.Images.Count
                sysToolBar.ImageList.Images.Add(tempToolBarButtonImage)
            End If
        End If
    End Sub

    Private Function CreateToolBarButton(ByVal aToolBarButton As CToolBarButton) As ToolBarButton
        Dim newSysToolBarButton As New ToolBarButton

        ' Copy the properties of the skin independend toolbar button to the real toolbar button
        ' of the system.
        newSysToolBarButton.Enabled = aToolBarButton.Enabled
        newSysToolBarButton.Pushed = aToolBarButton.Pushed
        newSysToolBarButton.Style = aToolBarButton.Style
        newSysToolBarButton.ToolTipText = GetButtonToolTipText(aToolBarButton, Me.ShowToolTips)
        newSysToolBarButton.Visible = aToolBarButton.Visible

        SetToolBarButtonIcon(aToolBarButton, Me.ToolBar1, newSysToolBarButton)

        ' Mono refuses Nothing here; a button without a menu keeps none.
        If aToolBarButton.DropDownMenu IsNot Nothing Then newSysToolBarButton.DropDownMenu = aToolBarButton.DropDownMenu
        Return newSysToolBarButton
    End Function

#End Region

#Region "Text Method"

    ' Generates ToolTipText for the Toolbar from gui-dictionary.
    Private Function ToolBarBtnDictKey(ByVal aToolBarBtnKey As String) As String
        ' For example "ReadParameter" gives "GuiTbReadParameterToolTip".
        Return "GuiTb" & aToolBarBtnKey & "ToolTip"
    End Function

    ' Generates Text for DropDownButton of the ToolBars' Buttons from gui-dictionary.
    Private Function ToolBarBtnDropDownDictKey(ByVal aToolBarBtnKey As String, ByVal aIndex As Integer) As String
        ' For example ("ReadParameter", 2) gives "GuiTbReadParameter.DropDown2".
        Return "GuiTb" & aToolBarBtnKey & ".DropDown" & aIndex.ToString
    End Function

    Private Sub GetDictionaryText(ByVal aGUIDataServer As IGUIDataServer)
        If aGUIDataServer Is Nothing Then
            Exit Sub
        End If

        ' Determine dictionary keys for toolbar (ToolTipTexts), and dropdown menu.
        Dim tempKeys As New ArrayList
        Dim iToolBarButton As CToolBarButton
        Dim iToolBarButtonKey As String
        For Each iToolBarButton In Me.m_ToolBarButtons
            If iToolBarButton.Style <> ToolBarButtonStyle.Separator Then
                iToolBarButtonKey = iToolBarButton.Key

                ' ToolBarButtons
                tempKeys.Add(ToolBarBtnDictKey(iToolBarButtonKey))
                ' Cyclic refresh has a second tooltip, "GuiTbCyclicRefreshStopToolTip", shown
                ' while refresh runs.
                If iToolBarButtonKey = ToolBarButtons.CyclicRefresh.ToString Then
                    tempKeys.Add(ToolBarBtnDictKey(iToolBarButtonKey & "Stop"))
                End If

                ' ToolBarButtons with dropdown menu
                If Not iToolBarButton.DropDownMenu Is Nothing AndAlso _
                    (iToolBarButton.Key <> ToolBarButtons.OpenHelp.ToString And _
                    iToolBarButton.Key <> ToolBarButtons.CyclicRefresh.ToString) Then

                    Dim iIndex As Integer
                    ' Help and cyclic refresh menus are built at run time, so only the fixed menus
                    ' get translated item texts.
                    For iIndex = 0 To iToolBarButton.DropDownMenu.MenuItems.Count - 1
                        tempKeys.Add(ToolBarBtnDropDownDictKey(iToolBarButtonKey, iIndex))
                    Next
                End If
            End If
        Next
        tempKeys.Add("GuiMsgPrivateDialogNotYetEnable")

        ' Backup Keys in order to use them while changing the language if no language manager 
        ' is available.
        m_DictKeys = tempKeys.ToArray(GetType(String))

        ' Get collection of dictionary entries from GUI data server
        Me.m_DictLangTexts = aGUIDataServer.GetDictionaryTexts("STRING", m_DictKeys)

        ' Without texts, the tooltips and menu texts keep their previous values, and the help menu
        ' is not rebuilt.
        If Me.m_DictLangTexts Is Nothing Then
            ChangedGUI(New CGUIControlEventData("No language text defined", MethodBase.GetCurrentMethod), Me)
            Exit Sub
        End If

        ' Set ToolTipContents of ToolBar.
        For Each iToolBarButton In m_ToolBarButtons
            If iToolBarButton.Style <> ToolBarButtonStyle.Separator Then
                iToolBarButtonKey = iToolBarButton.Key
                ' Texts are looked up by the position of their key in m_DictKeys, so the returned
                ' array must have the same order as the key array. A running cyclic refresh keeps
                ' its "Stop" text.
                iToolBarButton.ToolTipText = m_DictLangTexts(Array.IndexOf(m_DictKeys, ToolBarBtnDictKey(iToolBarButtonKey & If(iToolBarButton.Pushed And iToolBarButtonKey = ToolBarButtons.CyclicRefresh.ToString, "Stop", ""))))

                ' ToolBarButtons with dropdown menu
                If Not iToolBarButton.DropDownMenu Is Nothing AndAlso _
                    (iToolBarButton.Key <> ToolBarButtons.OpenHelp.ToString And _
                    iToolBarButton.Key <> ToolBarButtons.CyclicRefresh.ToString) Then

                    Dim iIndex As Integer
                    For iIndex = 0 To iToolBarButton.DropDownMenu.MenuItems.Count - 1
                        iToolBarButton.DropDownMenu.MenuItems.Item(iIndex).Text = m_DictLangTexts(Array.IndexOf(m_DictKeys, ToolBarBtnDropDownDictKey(iToolBarButtonKey, iIndex)))
                    Next
                End If
            End If

        Next
        ' The tooltip texts were just replaced, so the "(n sec)" suffix has to be added again.
        Me.UpdateCyclicRefreshTimeToToolTip()

        ' Create DropDown for OpenHelp
        Dim tempHelpButton As CToolBarButton = Me.m_ToolBarButtons.Item(ToolBarButtons.OpenHelp.ToString)
        Dim tempStruct As String()
        Dim tempHelpName, tempFile As String
        Dim tempHelpNames As Hashtable = aGUIDataServer.GetHelpMenuEntries
        If Not tempHelpNames Is Nothing Then

            Dim iMenuItem As MenuItem

            ' Remove all previous entries
            tempHelpButton.DropDownMenu.MenuItems.Clear()
            ' Store the helpname/files in a local hash table
            Me.m_HelpNameFilePairs.Clear()

            ReDim tempStruct(1)
            ' The button is enabled when any entry exists, even if every entry has an empty name
            ' and the menu stays empty.
            tempHelpButton.Enabled = (tempHelpNames.Values.Count > 0)
            For Each tempStruct In tempHelpNames.Values
                tempHelpName = tempStruct(0)
                tempFile = tempStruct(1)
                If tempHelpName.Length > 0 Then
                    iMenuItem = tempHelpButton.DropDownMenu.MenuItems.Add(tempHelpName)
                    AddHandler iMenuItem.Click, AddressOf Me.DropDownMenu_Click
                    ' Each value is a string array of help name and file path. A help name that
                    ' appears twice makes Hashtable.Add throw ArgumentException.
                    Me.m_HelpNameFilePairs.Add(tempHelpName, tempFile)
                End If
            Next
        End If
    End Sub

#End Region

#Region "Change Menu Enables"

    ' Sets the enable state of the toolbar buttons depending to the the contents of the
    ' selected tree node.
    Private Sub SetToolBarButtonsEnableState(ByVal aLocked As Boolean, ByVal aDisabled As Boolean, ByVal aCommunicationIsSet As Boolean)
        ' Without a selected node, all enable states stay as they are.
        If Me.m_SelTreeNode Is Nothing Then
            Exit Sub
        End If

        ' m_GUIMirror is set by ToolbarUpdate, which must have arrived before this runs.
        Dim tempRootNode As IGUINavigationNode = Me.m_GUIMirror.GetRootGroupOfFunction(Nothing)
        Try
            ' Set ReadParameter Buttons and related menu
            Dim tempReadToolButton As CToolBarButton = Me.m_ToolBarButtons(ToolBarButtons.ReadParameter.ToString)
            Dim tempWriteToolButton As CToolBarButton = Me.m_ToolBarButtons(ToolBarButtons.WriteParameter.ToString)
            Dim tempCyclicRefreshToolButton As CToolBarButton = Me.m_ToolBarButtons(ToolBarButtons.CyclicRefresh.ToString)

            If Not aCommunicationIsSet Then
                ' Unpush button if gui-communication is not set anymore.
                tempReadToolButton.Pushed = False
                tempWriteToolButton.Pushed = False
                tempCyclicRefreshToolButton.Pushed = False
            End If

            Dim tempReadMenuItems As Menu.MenuItemCollection = tempReadToolButton.DropDownMenu.MenuItems
            ' AllParameter covers the whole tree below the root, NodeAndChildParameter the selected
            ' node and its subtree, and NodeParameter the selected node only.
            tempReadMenuItems(ParameterSubset.AllParameter).Enabled = IsNodeReadable(tempRootNode, NodeChildOption.BaseAndAllDeeperSubNodes, aLocked, aDisabled, aCommunicationIsSet, Me.m_UserLevel)
            tempReadMenuItems(ParameterSubset.NodeAndChildParameter).Enabled = IsNodeReadable(Me.m_SelTreeNode, NodeChildOption.BaseAndAllDeeperSubNodes, aLocked, aDisabled, aCommunicationIsSet, Me.m_UserLevel)
            tempReadMenuItems(ParameterSubset.NodeParameter).Enabled = IsNodeReadable(Me.m_SelTreeNode, NodeChildOption.JustBaseNode, aLocked, aDisabled, aCommunicationIsSet, Me.m_UserLevel)

            ' Set WriteParameter Buttons and related menu.
            Dim tempWriteMenuItems As Menu.MenuItemCollection = tempWriteToolButton.DropDownMenu.MenuItems
            tempWriteMenuItems(ParameterSubset.AllParameter).Enabled = IsNodeWriteable(tempRootNode, NodeChildOption.BaseAndAllDeeperSubNodes, aLocked, aDisabled, aCommunicationIsSet, Me.m_UserLevel)
            tempWriteMenuItems(ParameterSubset.NodeAndChildParameter).Enabled = IsNodeWriteable(Me.m_SelTreeNode, NodeChildOption.BaseAndAllDeeperSubNodes, aLocked, aDisabled, aCommunicationIsSet, Me.m_UserLevel)
            tempWriteMenuItems(ParameterSubset.NodeParameter).Enabled = IsNodeWriteable(Me.m_SelTreeNode, NodeChildOption.JustBaseNode, aLocked, aDisabled, aCommunicationIsSet, Me.m_UserLevel)

            ' A drop-down button stays usable as long as any of its menu entries is.
            tempReadToolButton.Enabled = (tempReadMenuItems(ParameterSubset.AllParameter).Enabled Or tempReadMenuItems(ParameterSubset.NodeAndChildParameter).Enabled Or tempReadMenuItems(ParameterSubset.NodeParameter).Enabled)
            tempWriteToolButton.Enabled = (tempWriteMenuItems(ParameterSubset.AllParameter).Enabled Or tempWriteMenuItems(ParameterSubset.NodeAndChildParameter).Enabled Or tempWriteMenuItems(ParameterSubset.NodeParameter).Enabled)

            If tempCyclicRefreshToolButton.Pushed Then
                ' While refresh runs, the disabled state is passed as False, so disabling alone
                ' cannot grey out a running refresh. Lock, communication and user level still can.
                tempCyclicRefreshToolButton.Enabled = IsNodeReadable(Me.m_SelTreeNode, NodeChildOption.JustBaseNode, aLocked, False, aCommunicationIsSet, Me.m_UserLevel)
            Else
                tempCyclicRefreshToolButton.Enabled = tempReadMenuItems(ParameterSubset.NodeParameter).Enabled
            End If

            ' Set PrintButton and related menu.
            Dim tempPrintButton As CToolBarButton = Me.m_ToolBarButtons(ToolBarButtons.PrintParameter.ToString)
            Dim tempPrintMenuItems As Menu.MenuItemCollection = tempPrintButton.DropDownMenu.MenuItems

            Dim tempPrintNode As Boolean = IsNodePrintable(Me.m_SelTreeNode, NodeChildOption.JustBaseNode, aLocked, aDisabled, Me.m_UserLevel)
            Dim tempPrintSubTree As Boolean = IsNodePrintable(Me.m_SelTreeNode, NodeChildOption.BaseAndAllDeeperSubNodes, aLocked, aDisabled, Me.m_UserLevel)

            tempPrintMenuItems(PrintDropDownMenuItems.NodeParameter).Enabled = tempPrintNode
            tempPrintMenuItems(PrintDropDownMenuItems.NodeAndChildParameter).Enabled = tempPrintSubTree
            ' Printing needs both a printable function in the working area and at least one
            ' printable subset.
            tempPrintButton.Enabled = Me.m_DtmFunctionPrintable And (tempPrintNode Or tempPrintSubTree)

        Catch ex As ArgumentOutOfRangeException
            ' Ignore further processing
        End Try
    End Sub

#End Region

#Region "Configuration"

    Private Sub SetConfiguration(ByVal aConfEntries As Hashtable, ByVal applPath As String)
        Dim iBoolFound As Boolean
        Dim iIntFound As Boolean
        Dim iKey As String
        Dim iColor As Color
        Dim iValueString, iField As String
        Dim iValue As Boolean
        Dim tempFieldArray() As String
        Dim iInfo As String
        Dim iToolBarButton As CToolBarButton
        Dim iButtonIndex As Integer
        Dim iCyclicRefreshButton As CToolBarButton
        Dim tempDefault As Boolean
        Dim iMenu As MenuItem
        Dim iDropDownMenu As ContextMenu
        Dim tempIntervalDouble As Double
        Dim itemString As String
        Dim iDefaultMarkIndex As Integer
        Dim itemDouble As Double
        Dim i As Integer

        For Each iKey In aConfEntries.Keys
            ' Get value from configuration file and store it
            iValueString = aConfEntries.Item(iKey).ToString.Trim
            iBoolFound = False
            iIntFound = False

            Select Case iKey
                Case "BACKCOLOR"
                    iColor = ColorFromConfiguration(iValueString)
                    If Not iColor.IsEmpty Then
                        Me.BackColor = iColor
                        iBoolFound = True
                    End If
                Case "BUTTON_VISIBLE"
                    ' Set the visible property of the toolbar buttons.
                    ' e.g. BUTTON_VISIBLE = ShowIdentArea, ShowNavigationArea, Separator1
                    tempFieldArray = (iValueString.ToUpper.Replace("_", "")).Replace(" ", "").Split( _
                        New Char() {","})
                    ' Set to false for all buttons in the list of the enumeration
                    For Each iToolBarButton In m_ToolBarButtons
                        ' Fields are upper-cased and stripped of underscores and spaces, so
                        ' SHOW_IDENT_AREA and ShowIdentArea both match the upper-cased key of
                        ' ShowIdentArea. Every button not listed, separators included, is hidden.
                        i = Array.IndexOf(tempFieldArray, iToolBarButton.Key.ToUpper)
                        iToolBarButton.Visible = (i >= 0)
                    Next

                    ' Check if given button key matches at least one name in ToolBarButtons
                    ' enumeration.

                    ' List of names in combobox in order of the enumeration
                    iInfo = String.Join(",", [Enum].GetNames(GetType(ToolBarButtons))).ToUpper
                    iValue = False
                    For Each iField In tempFieldArray
                        iButtonIndex = -1
                        ' This is a substring test against the joined enum names, so any fragment
                        ' of a name, or an empty field left by a trailing comma, counts as known.
                        ' Unknown fields only cause the warning; visibility has already been
                        ' applied above.
                        iButtonIndex = iInfo.IndexOf(iField)
                        If iButtonIndex < 0 Then
                            iValue = True
                        End If
                    Next
                    If iValue = False Then
                        iBoolFound = True
                    End If
                Case ToolBarOption.IGNORE_DISABLING.ToString
                    ' Store the value for IGNORE_DISABLING and bring the Enable state of the 
                    ' toolbar-buttons in order of the current state.
                    If String.Compare(iValueString, False.ToString, True) = 0 Or _
                        String.Compare(iValueString, True.ToString, True) = 0 Then
                        m_IgnoreDisabling = Boolean.Parse(iValueString)
                        iBoolFound = True
                    End If
                Case ToolBarOption.CYCLIC_REFRESH_SECONDS.ToString
                    ' Get the tool button for cyclic refresh
                    iCyclicRefreshButton = Me.m_ToolBarButtons(ToolBarButtons.CyclicRefresh.ToString)
                    ' Hashtable keys come in no defined order, so BUTTON_VISIBLE may be applied
                    ' before or after this entry. The interval list is built only if the button is
                    ' visible at the moment this key is reached.
                    If iCyclicRefreshButton.Visible Then
                        tempFieldArray = (iValueString.Replace(" ", "")).Split( _
                                                    New Char() {","})

                        If tempFieldArray.Length > 0 Then
                            If iCyclicRefreshButton.DropDownMenu Is Nothing Then
                                iCyclicRefreshButton.Style = ToolBarButtonStyle.DropDownButton
                                iCyclicRefreshButton.DropDownMenu = New ContextMenu
                            End If
                            iDropDownMenu = iCyclicRefreshButton.DropDownMenu

                            tempDefault = False

                            For Each iField In tempFieldArray

                                ' Each field is a number of seconds and a trailing "D" marks the
                                ' default. For example "1, 2D, 5" gives the items "1 sec", "2 sec"
                                ' (checked) and "5 sec", with a default of 2.
                                itemString = iField.Replace("D", "")

                                If IsNumeric(itemString) Then
                                    ' Only values strictly between 0 and Integer.MaxValue seconds
                                    ' are added. Non-numeric or out-of-range fields are skipped
                                    ' without a message.
                                    itemDouble = Val(itemString)
                                    ' Within limits?
                                    If 0.0 < itemDouble And itemDouble < Integer.MaxValue Then

                                        ' The first accepted value, not the smallest, becomes the
                                        ' fallback default when no field carries a D.
                                        If iDropDownMenu.MenuItems.Count = 0 Then
                                            ' Store the first value as smallest value
                                            tempIntervalDouble = itemDouble
                                        End If

                                        ' Round to thirds a second
                                        itemString = itemDouble.ToString("0.###")

                                        ' "0.###" keeps at most three decimals, e.g. 2 gives "2
                                        ' sec" and 1.23456 gives "1.235 sec". DropDownMenu_Click
                                        ' parses this text back after removing "sec", so the
                                        ' format and the suffix must stay in step.
                                        iMenu = iDropDownMenu.MenuItems.Add(itemString & " sec")
                                        ' The position of "D" in the raw field decides the
                                        ' default. "2D" gives 1 and is marked, "D2" gives 0 and is
                                        ' not, and a field without D gives -1. If several fields
                                        ' are marked, all of them are checked and the last one
                                        ' sets the default.
                                        iDefaultMarkIndex = iField.IndexOf("D")
                                        'check if the retrieved values are default --> marked with a D in config (case sensetive)
                                        If iDefaultMarkIndex > 0 Then
                                            iMenu.Checked = True
                                            tempDefault = True
                                            m_CyclicRefreshSecDefault = itemDouble
                                        End If
                                        AddHandler iMenu.Click, AddressOf Me.DropDownMenu_Click

                                    End If
                                End If

                            Next
                            ' No usable interval: the entry is reported below.
                            If iDropDownMenu.MenuItems.Count = 0 Then Exit Select
                            If Not tempDefault Then
                                iDropDownMenu.MenuItems.Item(0).Checked = True
                                m_CyclicRefreshSecDefault = tempIntervalDouble
                            End If
                            ' If no autorefresh time intervals are avaiable,
                            ' remove the dropdownmenu and disable the button.
                            If iDropDownMenu.MenuItems.Count = 1 Then
                                ' With a single interval there is nothing to choose from. The menu
                                ' is removed and the button becomes a plain push button, while
                                ' m_CyclicRefreshSecDefault keeps that one value.
                                iMenu = iDropDownMenu.MenuItems.Item(0)
                                RemoveHandler iMenu.Click, AddressOf Me.DropDownMenu_Click
                                iDropDownMenu.MenuItems.Remove(iMenu)
                                iDropDownMenu.Dispose()
                                iDropDownMenu = Nothing

                                iCyclicRefreshButton.Style = ToolBarButtonStyle.PushButton

                            End If
                            iBoolFound = True

                        End If
                    End If
                Case Else
                    iIntFound = True
            End Select

            ' Could everything be set ?
            If Not iBoolFound Then
                ' Get name of the configuration table.
                iInfo = System.Enum.GetName(GetType(TableNames), TableNames.DeviceCommands)
                ' An unknown key is reported at debug severity. A known key whose value was
                ' rejected is reported as a warning.
                If iIntFound Then
                    ChangedGUI(New CGUIControlEventData(String.Format(CGUIMessages.Item(CGUIMessages.Keys.ConfEntryInvalidAddedDefault), iInfo, iKey), MethodBase.GetCurrentMethod, RTSeverity.RTDebug), Me)
                Else
                    ChangedGUI(New CGUIControlEventData(String.Format(CGUIMessages.Item(CGUIMessages.Keys.ConfEntryNotFound), iInfo, iKey), MethodBase.GetCurrentMethod, RTSeverity.RTWarning), Me)
                End If


            End If
        Next

        Me.UpdateCyclicRefreshTimeToToolTip()
    End Sub

    Private Sub UpdateCyclicRefreshTimeToToolTip()
        Dim tempCyclicRefreshToolButton As CToolBarButton = Me.m_ToolBarButtons(ToolBarButtons.CyclicRefresh.ToString)
        Dim tempDefaultTime As String = "(" & Me.m_CyclicRefreshSecDefault.ToString("0.###") & " sec)"

        Dim tempTimeIndexStart As Integer = tempCyclicRefreshToolButton.ToolTipText.IndexOf("(")
        Dim tempTimeIndexEnd As Integer = tempCyclicRefreshToolButton.ToolTipText.IndexOf(")")
        ' The suffix is found by the first "(" and the first ")" and must not start at position 0.
        ' For example "Cyclic refresh (2 sec)" becomes "Cyclic refresh (5 sec)", and a text
        ' without parentheses gets " (5 sec)" appended. A translated text that has parentheses of
        ' its own has that part replaced.
        If tempTimeIndexStart > 0 And tempTimeIndexEnd > 0 Then
            ' There are already any entries for cyclic refresh time at the end to replace
            Dim tempOldText As String = tempCyclicRefreshToolButton.ToolTipText.Substring(tempTimeIndexStart, tempTimeIndexEnd - tempTimeIndexStart + 1)
            tempCyclicRefreshToolButton.ToolTipText = tempCyclicRefreshToolButton.ToolTipText.Replace(tempOldText, tempDefaultTime)
        Else
            tempCyclicRefreshToolButton.ToolTipText &= " " & tempDefaultTime
        End If

    End Sub

#End Region

#Region "Change Button"
    ' Corresponding guicommunicationrequest is returned for specified button and menuitem
    Private Function GetGuiCommunicationRequestByMenuItem(ByVal aToolbarButton As CToolBarButton, _
                                                                                    ByVal aMenuItem As MenuItem) As GuiCommunicationRequest
        If aToolbarButton Is Nothing Then
            Return GuiCommunicationRequest.None
        End If

        If aMenuItem Is Nothing Then
            Return GuiCommunicationRequest.None
        End If

        Select Case aToolbarButton.Key
            Case ToolBarButtons.ReadParameter.ToString
                ' The menu position decides the request, so it depends on the order the items were
                ' created in. Any other button or position gives None.
                Select Case aMenuItem.Index
                    Case ParameterSubset.AllParameter
                        Return GuiCommunicationRequest.ReadAll
                    Case ParameterSubset.NodeParameter
                        Return GuiCommunicationRequest.ReadNodeOnly
                    Case ParameterSubset.NodeAndChildParameter
                        Return GuiCommunicationRequest.ReadNodeChilds
                End Select
            Case ToolBarButtons.WriteParameter.ToString
                Select Case aMenuItem.Index
                    Case ParameterSubset.AllParameter
                        Return GuiCommunicationRequest.WriteAll
                    Case ParameterSubset.NodeParameter
                        Return GuiCommunicationRequest.WriteNodeOnly
                    Case ParameterSubset.NodeAndChildParameter
                        Return GuiCommunicationRequest.WriteNodeChilds
                End Select
        End Select
        ' No matching found
        Return GuiCommunicationRequest.None
    End Function

    Public Overrides Function UpdateGUI(ByVal aEventData As MIDETRA.DTM.GUI.Pattern.Mediator.CGUIEventData) As CGUIEventData.eResult
        ' Every event is answered with Changed, whether or not it was handled.
        Select Case aEventData.EventId
            Case ChangeEvents.SetUserLevel
                ' Set UserLevel
                Dim iEventData As CGUIControlEventData = CType(aEventData, CGUIControlEventData)
                Me.m_UserLevel = iEventData.UserLevel
                Me.SetToolBarButtonsEnableState(Me.m_Locked, Me.m_Disabled, Me.m_CommunicationIsSet)
            Case ChangeEvents.ToolButtonClicked
                ' nothing to do since the tool bar already has a change state
            Case ChangeEvents.IdentificationVisibleChanged
                ' Visibility of the identification area has been toggled
                Try
                    Dim iEventData As MIDETRA.DTM.GUI.Controls.IdentificationArea.CIdentEventData = CType(aEventData, MIDETRA.DTM.GUI.Controls.IdentificationArea.CIdentEventData)
                    Dim iToolBarButton As CToolBarButton = Me.m_ToolBarButtons(ToolBarButtons.ShowIdentArea.ToString)
                    iToolBarButton.Pushed = iEventData.Visible
                Catch e As ArgumentOutOfRangeException
                    ' Ignore further processing
                End Try
            Case ChangeEvents.NavigationChanged
                ' Visibility of the navigation area has been toggled
                Try
                    Dim iEventData As CNavigationAreaEventData = CType(aEventData, CNavigationAreaEventData)
                    Dim iToolBarButton As CToolBarButton = Me.m_ToolBarButtons(ToolBarButtons.ShowNavigationArea.ToString)
                    iToolBarButton.Pushed = Not iEventData.Hidden
                Catch e As ArgumentOutOfRangeException
                    ' Ignore further processing
                End Try
            ' The communication state is cached, so later lock and disable events evaluate against
            ' it.
            Case ChangeEvents.SetCommunication
                Dim iEventData As CGUIControlEventData = CType(aEventData, CGUIControlEventData)
                If Not iEventData Is Nothing Then
                    ' cache communication status
                    Me.m_CommunicationIsSet = iEventData.CommunicationIsSet
                    ' set common button controls.
                    Me.SetToolBarButtonsEnableState(Me.m_Locked, Me.m_Disabled, Me.m_CommunicationIsSet)
                End If
            Case ChangeEvents.ToolButtonActionDone
                ' Communication result received
                Dim iEventData As CToolBarEventData = CType(aEventData, CToolBarEventData)
                If Not iEventData Is Nothing Then
                    ' The button named in the result is released, ending its pushed state after a
                    ' request.
                    Me.m_ToolBarButtons.Item(iEventData.Button.Key).Pushed = False
                End If
            Case ChangeEvents.NavigationSelectedNodeInfo
                ' By changing the focus with the command 'ChangeSelectedNode' of the 
                '  navigation-area
                Dim iEventData As CNavigationAreaEventData = CType(aEventData, CNavigationAreaEventData)
                If Not iEventData Is Nothing Then
                    ' Only the node is stored here; the enable states are refreshed by
                    ' NavigationUpdateNodeStates.
                    Me.m_SelTreeNode = iEventData.NavigationNode
                End If
            Case ChangeEvents.NavigationUpdateNodeStates
                Me.SetToolBarButtonsEnableState(Me.m_Locked, Me.m_Disabled, Me.m_CommunicationIsSet)
            Case ChangeEvents.ToolbarUpdate
                Dim iEventData As CToolBarEventData = CType(aEventData, CToolBarEventData)
                ' The dictionary is read before m_GUIMirror is set; SetConfiguration below needs
                ' m_GUIMirror for the application path.
                If Not iEventData Is Nothing Then
                    ' Get the dictionary texts
                    Me.GetDictionaryText(iEventData.GUIDataServer)

                    ' Get the mirror interface for providing more
                    Me.m_GUIMirror = iEventData.GUIDataServer.Mirror
                    ' Set the printable state of the selected DTM function on GUI WorkingArea
                    Me.m_DtmFunctionPrintable = iEventData.IsFunctionPrintable

                    If Not iEventData.ConfigurationEntries Is Nothing Then
                        If iEventData.ConfigurationEntries.Count > 0 Then
                            Me.SetConfiguration(iEventData.ConfigurationEntries, Me.m_GUIMirror.Environment.ApplicationPath)
                        End If
                    End If
                End If
            Case ChangeEvents.SetLanguage
                ' change language of tooltips to local language
                Dim iEventData As CGUIControlEventData = CType(aEventData, CGUIControlEventData)
                If Not iEventData Is Nothing Then
                    Me.GetDictionaryText(iEventData.GUIDataServer)
                End If
            Case ChangeEvents.ControlsLock
                Me.m_Locked = True
                Me.SetToolBarButtonsEnableState(Me.m_Locked, Me.m_Disabled, Me.m_CommunicationIsSet)
            Case ChangeEvents.ControlsUnLock
                Me.m_Locked = False
                Me.SetToolBarButtonsEnableState(Me.m_Locked, Me.m_Disabled, Me.m_CommunicationIsSet)
            Case ChangeEvents.ControlsDisable
                ' With IGNORE_DISABLING the flag is left unchanged, but the states are still
                ' re-evaluated.
                If Not Me.m_IgnoreDisabling Then
                    Me.m_Disabled = True
                End If
                Me.SetToolBarButtonsEnableState(Me.m_Locked, Me.m_Disabled, Me.m_CommunicationIsSet)
            Case ChangeEvents.ControlsEnable
                If Not Me.m_IgnoreDisabling Then
                    Me.m_Disabled = False
                End If
                Me.SetToolBarButtonsEnableState(Me.m_Locked, Me.m_Disabled, Me.m_CommunicationIsSet)
        End Select

        Return CGUIEventData.eResult.Changed
    End Function

    ' Sends the current state of the button clicked to all other GUI areas.
    Private Sub ChangedGUIButtonClicked(ByVal aToolBarButton As CToolBarButton)
        ' ToolButtonClicked carries the clicked button's state to the other areas.
        Dim iEventData As New CToolBarEventData(ChangeEvents.ToolButtonClicked, aToolBarButton)

        If ChangedGUI(iEventData, Me) = CGUIEventData.eResult.NotChanged AndAlso aToolBarButton.Pushed Then
            ' No other GUI area could change to an optained state
            aToolBarButton.Pushed = False
        End If
    End Sub

    ' Sends the icon of the current button to all other GUI areas.
    ' (Attention: Do not change any internal toolbar properties during acknowledement
    ' processing.)
    Private Sub ChangedGUIButtonCreated(ByVal aToolBarButton As CToolBarButton)
        Dim iEventData As New CToolBarEventData(ChangeEvents.ToolButtonCreated, aToolBarButton)
        ChangedGUI(iEventData, Me)
    End Sub

    ' Sends the current state of the dropdownbutton clicked - therefor includes which menuitem
    ' was clicked - to all other GUI areas.
    Private Sub ChangedGUIDropDownButtonClicked(ByVal aToolBarButton As CToolBarButton, ByVal aMenuItem As MenuItem)
        Dim iEventData As New CToolBarEventData(ChangeEvents.ToolButtonDropDownMenuClicked, aToolBarButton, aMenuItem)

        ' If no other area accepted the selection, a pushed button is released so that it does not
        ' stay pressed.
        If ChangedGUI(iEventData, Me) = CGUIEventData.eResult.NotChanged AndAlso aToolBarButton.Pushed Then
            ' No other GUI area could change to an optained state
            aToolBarButton.Pushed = False
        End If
    End Sub
#End Region

#Region "Routing Methods"
    'Returns interval in milliseconds
    Public Function GetCyclicRefreshInterval() As Integer
        ' The value is converted to milliseconds with CInt, which rounds half to even: 2.0 gives
        ' 2000, 0.25 gives 250, and 1.2345 gives 1234.
        Return CInt(m_CyclicRefreshSecDefault * 1000)
    End Function
    Private Sub m_ToolBarButtons_ButtonAdded(ByVal aButton As CToolBarButton) _
        Handles m_ToolBarButtons.ButtonAdded
        ' The system button is appended at the same position, keeping both collections aligned.
        Dim iNewSysToolBarButton As ToolBarButton = CreateToolBarButton(aButton)
        Me.ToolBar1.Buttons.Add(iNewSysToolBarButton)
        ChangedGUIButtonCreated(aButton)
    End Sub

    Private Sub m_ToolBarButtons_ButtonInserted(ByVal aButton As CToolBarButton) _
        Handles m_ToolBarButtons.ButtonInserted
        Dim iNewSysToolBarButton As ToolBarButton = CreateToolBarButton(aButton)
        ' The insertion uses the collection index, so both lists stay aligned.
        Me.ToolBar1.Buttons.Insert(aButton.Index, iNewSysToolBarButton)
        ChangedGUIButtonCreated(aButton)
    End Sub

    Private Sub m_ToolBarButtons_ButtonChanged(ByVal aButton As CToolBarButton, ByVal aChangedEvent As CToolBarButton.ButtonChangedEvents) _
        Handles m_ToolBarButtons.ButtonChanged

        ' Try to set the new proeprty value.
        Dim tempSysToolBarButton As ToolBarButton = Nothing
        Dim iError As SystemException = Nothing

        ' ASSERT: aButton is not Nothing because this is checked already by the button
        If aButton Is Nothing Then
            Exit Sub
        End If

        Try
            ' An index of -1 means the button is no longer in the collection.
            If aButton.Index = -1 Then
                ' Button is removed
                Exit Sub
            End If

            tempSysToolBarButton = Me.ToolBar1.Buttons.Item(aButton.Index)
        Catch e As NullReferenceException
            iError = e
        Catch e As ArgumentOutOfRangeException
            iError = e
        Catch e As ArgumentNullException
            iError = e
        End Try

        ' If no system button could be resolved, the error is reported and the change is not
        ' applied.
        If Not iError Is Nothing Then
            ChangedGUI(New CGUIControlEventData(iError, MethodBase.GetCurrentMethod), Me)
            Exit Sub
        End If

        Select Case aChangedEvent
            Case CToolBarButton.ButtonChangedEvents.EnabledChanged
                tempSysToolBarButton.Enabled = aButton.Enabled
            Case CToolBarButton.ButtonChangedEvents.PushedChanged
                tempSysToolBarButton.Pushed = aButton.Pushed
                ' The toolbar is repainted at once so that the pushed state shows before any
                ' long-running request.
                Me.ToolBar1.Update()

                If aButton.Key = ToolBarButtons.CyclicRefresh.ToString Then
                    ' Change the picture and toolbar button style for cyclic refresh

                    ' Set the corresponding label for tooltip text
                    Dim tempLabelKey As String = aButton.Key
                    If aButton.Pushed = True Then
                        tempLabelKey = tempLabelKey & "Stop"
                    End If
                    ' The tooltip switches between the start and stop text, and the interval
                    ' suffix is added again below. Without texts the tooltip is kept.
                    If Me.m_DictLangTexts IsNot Nothing Then aButton.ToolTipText = Me.m_DictLangTexts(Array.IndexOf(Me.m_DictKeys, ToolBarBtnDictKey(tempLabelKey)))

                    ' Add the cyclic refresh time interval to tooltip and set default
                    Me.UpdateCyclicRefreshTimeToToolTip()
                ElseIf aButton.Key = ToolBarButtons.ReadParameter.ToString Or _
                    aButton.Key = ToolBarButtons.WriteParameter.ToString Then
                    ' Change the picture and toolbar button style for read/write all parameter

                    If tempSysToolBarButton.Pushed Then
                        ' Deactivate dropdown functionality while button is pressed (an empty menu:
                        ' Mono refuses Nothing)
                        tempSysToolBarButton.DropDownMenu = New ContextMenu
                    Else
                        ' While pushed, the drop-down is detached, so its arrow cannot open the
                        ' menu again.
                        tempSysToolBarButton.DropDownMenu = aButton.DropDownMenu
                    End If
                End If
            Case CToolBarButton.ButtonChangedEvents.ToolTipTextChanged
                tempSysToolBarButton.ToolTipText = GetButtonToolTipText(aButton, ShowToolTips)
            Case CToolBarButton.ButtonChangedEvents.StyleChanged
                tempSysToolBarButton.Style = aButton.Style
            Case CToolBarButton.ButtonChangedEvents.VisibleChanged
                tempSysToolBarButton.Visible = aButton.Visible
            Case CToolBarButton.ButtonChangedEvents.IconChanged
                ' The repaint is forced with child controls, so the new image shows at once.
                SetToolBarButtonIcon(aButton, Me.ToolBar1, Me.ToolBar1.Buttons.Item(aButton.Index))
                Me.ToolBar1.Invalidate(True)
            Case CToolBarButton.ButtonChangedEvents.DropDownMenuChanged
                ' A cleared menu becomes an empty one (Mono refuses Nothing).
                tempSysToolBarButton.DropDownMenu = If(aButton.DropDownMenu, New ContextMenu)
        End Select
    End Sub

    Private Sub m_ToolBarButtons_ButtonRemoved(ByVal aIndex As Integer) _
        Handles m_ToolBarButtons.ButtonRemoved
        Dim iToolBar As System.Windows.Forms.ToolBar.ToolBarButtonCollection = Me.ToolBar1.Buttons
        If iToolBar Is Nothing Then
            Exit Sub
        End If

        Dim iButton As ToolBarButton
        Dim iImageIndex As Integer
        Try
            ' The image index has to be read before the button is removed.
            iImageIndex = iToolBar(aIndex).ImageIndex
            ' Buttons without an image (e.g. separators) have no entry in the image list.
            If iImageIndex >= 0 Then
                Me.ToolBar1.ImageList.Images.RemoveAt(iImageIndex)
            End If

            ' Remove ToolBarButton in question
            iToolBar.RemoveAt(aIndex)

            ' Adjust indizes of those ToolBarButtons, which come after.
            If iImageIndex >= 0 Then
                ' The images after the removed one have moved down by one, so higher indexes are
                ' decremented.
                For Each iButton In iToolBar
                    If iButton.ImageIndex > iImageIndex Then
                        iButton.ImageIndex -= 1
                    End If
                Next
            End If
        Catch ex As ArgumentOutOfRangeException
            ChangedGUI(New CGUIControlEventData(ex, MethodBase.GetCurrentMethod), Me)
        End Try
    End Sub
#End Region

#Region "Control Events"
    Private Sub ToolBar1_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles ToolBar1.ButtonClick
        ' Get skin independend ToolBarButton
        Dim tempIndex As Integer = e.Button.Parent.Buttons.IndexOf(e.Button)
        If tempIndex >= 0 Then
            ' The system button's position is used as the index into m_ToolBarButtons, which only
            ' works while both collections stay aligned.
            Dim tempToolBarButton As CToolBarButton = Me.m_ToolBarButtons.Item(tempIndex)

            Select Case tempToolBarButton.Key
                Case ToolBarButtons.ReadParameter.ToString, ToolBarButtons.WriteParameter.ToString, ToolBarButtons.OpenHelp.ToString, ToolBarButtons.PrintParameter.ToString
                    ' ToolBarButtons with dropdown type. If yet pushed, the dropdown menu closes automatically.
                    If tempToolBarButton.Pushed Then
                        Exit Sub
                    End If
                    ' The menu opens below the button. m_CurrDropDownButton records which button a
                    ' following menu click belongs to.
                    tempToolBarButton.DropDownMenu.Show(Me.ToolBar1, New Point(e.Button.Rectangle.X, e.Button.Rectangle.Bottom))
                    m_CurrDropDownButton = tempToolBarButton

                Case ToolBarButtons.CyclicRefresh.ToString
                    ' Cyclic refresh toggles on every click; the new state is announced to the
                    ' other areas.
                    tempToolBarButton.Pushed = Not tempToolBarButton.Pushed
                    Me.ChangedGUIButtonClicked(tempToolBarButton)

                Case Else
                    Me.ChangedGUIButtonClicked(tempToolBarButton)
            End Select
        End If

    End Sub

    Private Sub ToolBar1_ButtonDropDown(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles ToolBar1.ButtonDropDown
        ' Get skin independend ToolBarButton
        Dim tempIndex As Integer = e.Button.Parent.Buttons.IndexOf(e.Button)
        If tempIndex >= 0 Then
            ' The drop-down arrow bypasses ButtonClick, so the owning button is recorded here as
            ' well.
            m_CurrDropDownButton = m_ToolBarButtons.Item(tempIndex)
        End If
    End Sub

    Private Sub ToolBar1_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolBar1.SizeChanged
        If ToolBar1.Height <> Me.Height Then
            ' The control's height follows the toolbar, e.g. when a larger image list makes the
            ' toolbar taller.
            Me.Height = ToolBar1.Height
        End If
    End Sub

    Private Sub CToolBar_ShowToolTipsChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ShowToolTipsChanged
        Dim iCToolBar As CToolBar = CType(sender, CToolBar)
        Me.ToolTip1.Active = iCToolBar.ShowToolTips

        ' Update ToolTips of ToolBar and Menu
        Me.UpdateToolBarToolTipTextVisible()
    End Sub

    Private Sub CToolBar_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        ChangedGUI(New CGUIControlEventData("", MethodBase.GetCurrentMethod), Me)
    End Sub

    Public Sub DropDownMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If sender Is Nothing Then
            Exit Sub
        ElseIf Not sender.GetType.Equals(GetType(MenuItem)) Then
            Exit Sub
        End If

        Dim iSelMenuItem As MenuItem = CType(sender, MenuItem)
        If iSelMenuItem Is Nothing Then
            Exit Sub
        End If

        If m_CurrDropDownButton Is Nothing Then
            Exit Sub
        End If

        If m_CurrDropDownButton.Key = ToolBarButtons.OpenHelp.ToString Then

            ' Help files open only when the private dialog is enabled; otherwise the translated
            ' notice is shown.
            If Not Me.m_GUIMirror.Environment.PrivateDialogEnabled Then

                Dim tempMessage As String = Me.m_DictLangTexts(Array.IndexOf(Me.m_DictKeys, "GuiMsgPrivateDialogNotYetEnable"))

                Me.m_GUIMirror.Environment.DisplayMessage(tempMessage, Nothing, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, Nothing, Nothing)
                Exit Sub
            End If

            ' Open help file
            If Me.m_HelpNameFilePairs.Contains(iSelMenuItem.Text) Then
                Dim tempFile As String = CStr(Me.m_HelpNameFilePairs.Item(iSelMenuItem.Text))
                ' Only existing files are opened. Process.Start hands the file to the application
                ' associated with its type.
                If File.Exists(tempFile) Then
                    Try
                        Process.Start(tempFile)
                    Catch ex As Exception
                        ' Display message and cancel further processing
                        ChangedGUI(New CGUIControlEventData(ex, MethodBase.GetCurrentMethod), Me)
                    End Try
                End If
            End If
        Else
            Select Case m_CurrDropDownButton.Key
                Case ToolBarButtons.ReadParameter.ToString, ToolBarButtons.WriteParameter.ToString
                    'Pushbutton automatically toggle its state after selection of
                    'a dropdown item
                    'This mimics only the toggle state behaviour which is used when
                    'clicked straigt away without a dropdown menu selection. The effect
                    'on toogle will be reverted by a communication failure.
                    m_CurrDropDownButton.Pushed = Not m_CurrDropDownButton.Pushed
                    Dim request As GuiCommunicationRequest = GetGuiCommunicationRequestByMenuItem(Me.m_CurrDropDownButton, iSelMenuItem)
                    ' If the request cannot be sent, the toggle above is undone.
                    If Not SendCommunicationRequest(request, Me.m_SelTreeNode) Then
                        If Not m_CurrDropDownButton Is Nothing Then
                            If m_CurrDropDownButton.Pushed Then
                                m_CurrDropDownButton.Pushed = False
                            End If
                        End If
                    End If
                Case ToolBarButtons.CyclicRefresh.ToString
                    ' Deactivate all other refresh times and link the pushed button
                    ' with the defaut time.
                    m_CurrDropDownButton.Pushed = True
                    ' Exactly one interval stays checked, namely the selected one.
                    For Each iMenu As MenuItem In m_CurrDropDownButton.DropDownMenu.MenuItems
                        iMenu.Checked = False
                    Next
                    iSelMenuItem.Checked = True

                    Dim itemString As String = iSelMenuItem.Text.Replace("sec", "").Trim
                    If IsNumeric(itemString) Then
                        ' The text was written with the current culture by "0.###", and IsNumeric
                        ' and CDbl read it back with the same culture.
                        m_CyclicRefreshSecDefault = CDbl(itemString)
                    End If

                    ' Write new cylic refresh time to the tooltip text.
                    UpdateCyclicRefreshTimeToToolTip()

                    ChangedGUIDropDownButtonClicked(m_CurrDropDownButton, iSelMenuItem)

                ' Print selections arrive here. They toggle the pushed state and send
                ' ToolButtonDropDownMenuClicked with the chosen menu item. The print has no done call:
                ' the button is released after it.
                Case Else
                    ' Either read/write all or node parameters - without use of RaiseCommunicationRequest
                    m_CurrDropDownButton.Pushed = Not m_CurrDropDownButton.Pushed
                    ChangedGUIDropDownButtonClicked(m_CurrDropDownButton, iSelMenuItem)
                    m_CurrDropDownButton.Pushed = False
            End Select
        End If
    End Sub

#End Region

End Class

End Namespace
