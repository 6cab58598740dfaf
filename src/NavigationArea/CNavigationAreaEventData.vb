Imports MIDETRA.DTM.GUI.Interface.Remoting

Namespace NavigationArea

    ''' <summary>
    ''' Event data of the navigation events: the node to select or the selected node
    ''' (NavigationSelectNode, NavigationSetTreeViewStructure, NavigationSelectedNodeInfo), the key
    ''' and index of the node being selected (NavigationBeforeTreeViewSelected,
    ''' NavigationAfterTreeViewSelected) and the area's visibility (NavigationChanged).
    ''' </summary>
    Public Class CNavigationAreaEventData
        Inherits CGUIEventServerData

        ''' <summary>
        ''' The node to select or the tree root. It stays Nothing until a sender sets it.
        ''' </summary>
        Private m_NavigationNode As IGUINavigationNode
        ''' <summary>
        ''' Empty and -1 until set. The navigation area fills the key and the TreeNode index when it
        ''' announces a selection, and only the key when it asks to select.
        ''' </summary>
        Private m_SelectedNodeKey As String = String.Empty
        Private m_SelectedNodeIndex As Integer = -1
        ''' <summary>
        ''' True when the navigation area has been hidden through the tool bar button.
        ''' </summary>
        Private m_Hidden As Boolean

        ''' <summary>
        ''' Used without a data server, as for NavigationChanged, which carries only Hidden.
        ''' </summary>
        Public Sub New(ByVal aEventId As Integer)
            MyBase.New(aEventId)
        End Sub

        ''' <summary>
        ''' Used for the selection events, which also pass the IGUIDataServer the area received with
        ''' the tree structure.
        ''' </summary>
        Public Sub New(ByVal aEventId As Integer, ByVal aGUIDataServer As IGUIDataServer)
            MyBase.New(aEventId, aGUIDataServer)
        End Sub

        Public Property NavigationNode() As IGUINavigationNode
            Get
                Return m_NavigationNode
            End Get
            Set(ByVal Value As IGUINavigationNode)
                m_NavigationNode = Value
            End Set
        End Property

        Public Property SelectedNodeKey() As String
            Get
                Return m_SelectedNodeKey
            End Get
            Set(ByVal Value As String)
                m_SelectedNodeKey = Value
            End Set
        End Property

        Public Property SelectedNodeIndex() As Integer
            Get
                Return m_SelectedNodeIndex
            End Get
            Set(ByVal Value As Integer)
                m_SelectedNodeIndex = Value
            End Set
        End Property

        Public Property Hidden() As Boolean
            Get
                Return m_Hidden
            End Get
            Set(ByVal Value As Boolean)
                m_Hidden = Value
            End Set
        End Property

    End Class

End Namespace
