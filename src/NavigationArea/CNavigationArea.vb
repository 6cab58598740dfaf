Imports MIDETRA.DTM.GUI.Interface
Imports MIDETRA.DTM.GUI.Interface.Remoting
Imports MIDETRA.DTM.GUI.Pattern.Mediator
Imports MIDETRA.DTM.Global.Tracing

Namespace NavigationArea
''' <summary>
''' Tree of the groups under the navigation root, as a mediator colleague. A selection is asked
''' for with NavigationBeforeTreeViewSelected (refused while edits are pending) and announced with
''' NavigationAfterTreeViewSelected; the area's visibility goes out with NavigationChanged.
''' </summary>
Public Class CNavigationArea
    Inherits CCommonGUIColleague

    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        PostInitializeComponent()
    End Sub

#Region " Private members "

    Private m_GUIDataServer As IGUIDataServer
    ''' <summary>
    ''' The node last announced with NavigationAfterTreeViewSelected. The TreeView's own select
    ''' events for this node send nothing: under Mono they come late, once the handle exists.
    ''' </summary>
    Private m_SelectedTreeNode As TreeNode
    Private m_Hidden As Boolean
    Private m_IgnoreDisabling As Boolean
#End Region

#Region " Private routines "

    ''' <summary>
    ''' Image i of ImageList1 is the image of TreeNodeStates value i.
    ''' </summary>
    Private Sub PostInitializeComponent()
        Using lComponents As New CComponents
            For Each lState As TreeNodeStates In [Enum].GetValues(GetType(TreeNodeStates))
                Me.ImageList1.Images.Add(lComponents.GetTreeNodeImage(lState))
            Next
        End Using
    End Sub

    Private Sub AddTreeNode(ByVal aTreeNodes As TreeNodeCollection, ByVal aNode As IGUINavigationNode)
        ' The key is the node's name, so Find, NavigationBeforeTreeViewSelected and
        ' NavigationAfterTreeViewSelected use the group key.
        Dim lTreeNode As TreeNode = aTreeNodes.Add(aNode.Key, aNode.Label)
        lTreeNode.Tag = aNode
        For Each lChild As IGUINavigationNode In aNode.ChildNodes
            AddTreeNode(lTreeNode.Nodes, lChild)
        Next
    End Sub

    Private Sub UpdateNodeImages(ByVal aTreeNodes As TreeNodeCollection)
        For Each lTreeNode As TreeNode In aTreeNodes
            UpdateNodeImage(lTreeNode)
            UpdateNodeImages(lTreeNode.Nodes)
        Next
    End Sub

    ''' <summary>
    ''' TreeNodeStates runs Leaf, Collapsed, Expanded, each with Initial, ValidModified and
    ''' InvalidModified, each unselected then selected. Other node states show as Initial.
    ''' </summary>
    Private Sub UpdateNodeImage(ByVal aTreeNode As TreeNode)
        Dim lState As Integer = TreeNodeStates.LeafInitial
        If aTreeNode.Nodes.Count > 0 Then
            lState += If(aTreeNode.IsExpanded, 12, 6)
        End If
        Select Case CType(aTreeNode.Tag, IGUINavigationNode).State
            Case ParameterState.ValidModified
                lState += 2
            Case ParameterState.InvalidModified
                lState += 4
        End Select
        aTreeNode.ImageIndex = lState
        aTreeNode.SelectedImageIndex = lState + 1
    End Sub

    ''' <summary>
    ''' NavigationBeforeTreeViewSelected with the key of the node about to be selected. The
    ''' application area answers User_Error while the shown group has pending edits.
    ''' </summary>
    Private Function AllowSelection(ByVal aTreeNode As TreeNode) As Boolean
        Dim lEventData As New CNavigationAreaEventData(ChangeEvents.NavigationBeforeTreeViewSelected, m_GUIDataServer)
        lEventData.SelectedNodeKey = aTreeNode.Name
        Return ChangedGUI(lEventData, Me) <> CGUIEventData.eResult.User_Error
    End Function

    ''' <summary>
    ''' NavigationAfterTreeViewSelected; CGUIControl answers with NavigationSelectedNodeInfo (the new
    ''' node for all areas) and NavigationUpdateNodeStates.
    ''' </summary>
    Private Function AnnounceSelection(ByVal aTreeNode As TreeNode) As Boolean
        m_SelectedTreeNode = aTreeNode
        Dim lEventData As New CNavigationAreaEventData(ChangeEvents.NavigationAfterTreeViewSelected, m_GUIDataServer)
        lEventData.SelectedNodeKey = aTreeNode.Name
        lEventData.SelectedNodeIndex = aTreeNode.Index
        Return ChangedGUI(lEventData, Me) = CGUIEventData.eResult.HANDLED
    End Function

    ''' <summary>
    ''' NavigationSelectNode sends NavigationBeforeTreeViewSelected and NavigationAfterTreeViewSelected
    ''' itself: under Mono a TreeView without a handle raises no select events when SelectedNode is
    ''' set.
    ''' </summary>
    Private Function SelectNode(ByVal aNode As IGUINavigationNode) As Boolean
        If aNode Is Nothing Then
            Return False
        End If
        Dim lFound() As TreeNode = Me.tvNavigation.Nodes.Find(aNode.Key, True)
        If lFound.Length = 0 OrElse Not AllowSelection(lFound(0)) Then
            Return False
        End If
        m_SelectedTreeNode = lFound(0)
        Me.tvNavigation.SelectedNode = lFound(0)
        Return AnnounceSelection(lFound(0))
    End Function

    ''' <summary>
    ''' NavigationChanged: the tool bar's ShowNavigationArea button and the splitter follow it.
    ''' </summary>
    Private Sub SendVisibility()
        Dim lEventData As New CNavigationAreaEventData(ChangeEvents.NavigationChanged)
        lEventData.Hidden = m_Hidden
        ChangedGUI(lEventData, Me)
    End Sub

    Private Sub SetConfiguration(ByVal aConfEntries As Hashtable)
        ' An unknown key gives a warning, and a known key with an unusable value gives an error.
        For Each lEntryName As String In aConfEntries.Keys
            Dim bProcessed As Boolean = False
            Dim bUnknown As Boolean = False
            Dim sValue As String = aConfEntries(lEntryName).ToString.Trim
            Select Case lEntryName
                Case "BACKCOLOR"
                    Dim lColor As Color = CGUIHelpers.ColorFromConfiguration(sValue)
                    If Not lColor.IsEmpty Then
                        Me.BackColor = lColor
                        Me.tvNavigation.BackColor = lColor
                        bProcessed = True
                    End If
                Case "IGNORE_DISABLING"
                    If String.Compare(sValue, Boolean.FalseString, True) = 0 _
                        Or String.Compare(sValue, Boolean.TrueString, True) = 0 Then
                        m_IgnoreDisabling = CType(sValue, Boolean)
                        bProcessed = True
                    End If
                Case Else
                    bUnknown = True
            End Select

            If Not bProcessed Then
                Dim sTableName As String = System.Enum.GetName(GetType(TableNames), TableNames.DeviceCommandGroupUsages)
                If bUnknown Then
                    GUITrace(String.Format(CGUIMessages.Item(CGUIMessages.Keys.UnknownConfigEntry), sTableName, lEntryName), System.Reflection.MethodBase.GetCurrentMethod, ITracer.RTSeverity.warning)
                Else
                    GUITrace(String.Format(CGUIMessages.Item(CGUIMessages.Keys.InvalidConfigValue), sTableName, lEntryName), System.Reflection.MethodBase.GetCurrentMethod, ITracer.RTSeverity.error)
                End If
            End If
        Next
    End Sub

#End Region

#Region " Overrided methods of CGUIColleague "

    Public Overrides Function UpdateGUI(ByVal aEventData As CGUIEventData) As CGUIEventData.eResult
        Select Case aEventData.EventId
            Case ChangeEvents.NavigationSetTreeViewStructure
                Dim lNavEventData As CNavigationAreaEventData = CType(aEventData, CNavigationAreaEventData)
                m_GUIDataServer = lNavEventData.GUIDataServer
                m_SelectedTreeNode = Nothing
                Me.tvNavigation.Nodes.Clear()
                AddTreeNode(Me.tvNavigation.Nodes, lNavEventData.NavigationNode)
                Me.tvNavigation.Nodes(0).Expand()
                UpdateNodeImages(Me.tvNavigation.Nodes)
                If lNavEventData.ConfigurationEntries IsNot Nothing Then
                    SetConfiguration(lNavEventData.ConfigurationEntries)
                End If
                ' The tool bar creates its button released although the area is shown.
                SendVisibility()
            Case ChangeEvents.NavigationSelectNode
                Dim lNavEventData As CNavigationAreaEventData = CType(aEventData, CNavigationAreaEventData)
                m_GUIDataServer = lNavEventData.GUIDataServer
                If SelectNode(lNavEventData.NavigationNode) Then
                    Return CGUIEventData.eResult.HANDLED
                End If
                Return CGUIEventData.eResult.NOT_HANDLED
            Case ChangeEvents.NavigationUpdateNodeStates
                UpdateNodeImages(Me.tvNavigation.Nodes)
            Case ChangeEvents.ToolButtonClicked
                Dim lToolBarEventData As ToolBar.CToolBarEventData = CType(aEventData, ToolBar.CToolBarEventData)
                If lToolBarEventData.Button.Key = ToolBar.ToolBarButtons.ShowNavigationArea.ToString Then
                    ' The button still shows the old state: pushed while the area is shown.
                    m_Hidden = lToolBarEventData.Button.Pushed
                    Me.Visible = Not m_Hidden
                    SendVisibility()
                End If
            Case ChangeEvents.ControlsDisable, ChangeEvents.ControlsEnable
                ' With IGNORE_DISABLING set to True, Disable leaves the tree usable.
                Me.Enabled = (aEventData.EventId = ChangeEvents.ControlsEnable) Or m_IgnoreDisabling
        End Select
        Return CGUIEventData.eResult.UNDEFINED
    End Function

#End Region

#Region " TreeView events "

    Private Sub tvNavigation_BeforeSelect(ByVal sender As Object, ByVal e As TreeViewCancelEventArgs) Handles tvNavigation.BeforeSelect
        If e.Node IsNot m_SelectedTreeNode AndAlso Not AllowSelection(e.Node) Then
            e.Cancel = True
        End If
    End Sub

    Private Sub tvNavigation_AfterSelect(ByVal sender As Object, ByVal e As TreeViewEventArgs) Handles tvNavigation.AfterSelect
        If e.Node IsNot m_SelectedTreeNode Then
            AnnounceSelection(e.Node)
        End If
    End Sub

    Private Sub tvNavigation_AfterExpandCollapse(ByVal sender As Object, ByVal e As TreeViewEventArgs) Handles tvNavigation.AfterExpand, tvNavigation.AfterCollapse
        UpdateNodeImage(e.Node)
    End Sub

#End Region

End Class
End Namespace
