' Stand-in of the host's navigation node (IGUINavigationNode of MIDETRA.DTM.GUI.Interface.Remoting):
' a group of a device description file, with its parameters and sub-groups. Its state folds the
' parameter states up the tree (InvalidModified over ValidModified over Initial).
Imports System.Text
Imports MIDETRA.DTM.GUI.Interface
Imports MIDETRA.DTM.GUI.Interface.Remoting

Namespace Global.HostStandIn

    Public Class CDeviceGroup
        Implements IGUINavigationNode, IGUIExternalControl

#Region "Fields"
        Private m_Key As String
        Private m_Label As String
        Private m_DirectMode As Boolean
        Private m_Children As New ArrayList
        Private m_Parameters As New ArrayList
        Private m_State As ParameterState = ParameterState.Initial
        Private m_CommRequestedByGuiId As String = ""
#End Region

        Public Sub New(ByVal aKey As String, ByVal aLabel As String, ByVal aParent As CDeviceGroup, ByVal aDirectMode As Boolean)
            m_Key = aKey
            m_Label = aLabel
            m_DirectMode = aDirectMode
            If aParent IsNot Nothing Then aParent.m_Children.Add(Me)
        End Sub

#Region "Stand-in data"
        ''' <summary>The group's own parameters (CDeviceParameter), in file order.</summary>
        Public ReadOnly Property Parameters() As ArrayList
            Get
                Return m_Parameters
            End Get
        End Property

        Public Function GetParameter(ByVal aName As String) As CDeviceParameter
            For Each param As CDeviceParameter In m_Parameters
                If param.Name = aName Then Return param
            Next
            Return Nothing
        End Function

        ''' <summary>Adds this group and, when asked, all deeper groups to aList.</summary>
        Public Sub CollectGroups(ByVal aList As ArrayList, ByVal aWithChilds As Boolean)
            aList.Add(Me)
            If Not aWithChilds Then Return
            For Each child As CDeviceGroup In m_Children
                child.CollectGroups(aList, True)
            Next
        End Sub

        ''' <summary>Writes the group's parameters (and the sub-groups' when asked) as text lines.</summary>
        Public Sub WriteTo(ByVal aText As StringBuilder, ByVal aWithSubGroups As Boolean, ByVal aIndent As String)
            aText.AppendLine(aIndent & "[" & m_Label & "]")
            For Each param As CDeviceParameter In m_Parameters
                If Not param.IsAction Then aText.AppendLine(aIndent & "  " & param.Label & " = " & param.CacheValue & " " & param.Unit)
            Next
            If Not aWithSubGroups Then Return
            For Each child As CDeviceGroup In m_Children
                child.WriteTo(aText, True, aIndent & "  ")
            Next
        End Sub

        ''' <summary>The data parameters (no actions) in the scope of aOption.</summary>
        Private Function ParametersInScope(ByVal aOption As NodeChildOption) As ArrayList
            Dim list As New ArrayList
            If aOption <> NodeChildOption.CheckOnlyChildren Then
                For Each param As CDeviceParameter In m_Parameters
                    If Not param.IsAction Then list.Add(param)
                Next
            End If
            If aOption <> NodeChildOption.JustBaseNode Then
                For Each child As CDeviceGroup In m_Children
                    list.AddRange(child.ParametersInScope(NodeChildOption.BaseAndAllDeeperSubNodes))
                Next
            End If
            Return list
        End Function
#End Region

#Region "IGUINavigationNode"
        Public ReadOnly Property Key() As String Implements IGUINavigationNode.Key
            Get
                Return m_Key
            End Get
        End Property

        Public ReadOnly Property Label() As String Implements IGUINavigationNode.Label
            Get
                Return m_Label
            End Get
        End Property

        Public ReadOnly Property ChildNodes() As ArrayList Implements IGUINavigationNode.ChildNodes
            Get
                Return New ArrayList(m_Children)
            End Get
        End Property

        Public ReadOnly Property State() As ParameterState Implements IGUINavigationNode.State
            Get
                Return m_State
            End Get
        End Property

        Public ReadOnly Property IsDirectMode() As Boolean Implements IGUINavigationNode.IsDirectMode
            Get
                Return m_DirectMode
            End Get
        End Property

        ''' <summary>The group is shown by an external control; it is its own descriptor.</summary>
        Public Property IsControl() As Boolean Implements IGUINavigationNode.IsControl

        Public Property CommRequestedByGuiId() As String Implements IGUINavigationNode.CommRequestedByGuiId
            Get
                Return m_CommRequestedByGuiId
            End Get
            Set(ByVal value As String)
                m_CommRequestedByGuiId = value
            End Set
        End Property

        ''' <summary>Any data parameter in scope that the user level reaches.</summary>
        Public Function IsReadable(ByVal aUserLevel As Integer, ByVal aNodeOption As NodeChildOption) As Boolean Implements IGUINavigationNode.IsReadable
            For Each param As CDeviceParameter In ParametersInScope(aNodeOption)
                If param.Level <= aUserLevel Then Return True
            Next
            Return False
        End Function

        ''' <summary>Any writeable parameter in scope that the user level reaches.</summary>
        Public Function IsWriteable(ByVal aUserLevel As Integer, ByVal aNodeOption As NodeChildOption) As Boolean Implements IGUINavigationNode.IsWriteable
            For Each param As CDeviceParameter In ParametersInScope(aNodeOption)
                If param.IsWriteable AndAlso param.Level <= aUserLevel Then Return True
            Next
            Return False
        End Function

        Public Function IsPrintable(ByVal aUserLevel As Integer, ByVal aNodeOption As NodeChildOption) As Boolean Implements IGUINavigationNode.IsPrintable
            Return IsReadable(aUserLevel, aNodeOption)
        End Function

        Public Function HasEditableParameters(ByVal aUserLevel As Integer, ByVal aNodeOption As NodeChildOption) As Boolean Implements IGUINavigationNode.HasEditableParameters
            Return IsWriteable(aUserLevel, aNodeOption)
        End Function

        Public Function IsLocked(ByVal aUserLevel As Integer) As Boolean Implements IGUINavigationNode.IsLocked
            Return False
        End Function

        ''' <summary>
        ''' Recomputes the states of this group and its sub-groups from their parameters.
        ''' </summary>
        Public Sub UpdateNodeState() Implements IGUINavigationNode.UpdateNodeState
            Dim state As ParameterState = ParameterState.Initial
            For Each child As CDeviceGroup In m_Children
                child.UpdateNodeState()
                state = Fold(state, child.m_State)
            Next
            For Each param As CDeviceParameter In m_Parameters
                state = Fold(state, param.State)
            Next
            m_State = state
        End Sub

        Private Shared Function Fold(ByVal aState As ParameterState, ByVal aOther As ParameterState) As ParameterState
            If aOther = ParameterState.InvalidModified OrElse (aOther = ParameterState.ValidModified AndAlso aState = ParameterState.Initial) Then Return aOther
            Return aState
        End Function

        Public Function GetNodeItems() As ArrayList Implements IGUINavigationNode.GetNodeItems
            Return New ArrayList(m_Parameters)
        End Function

        ''' <summary>False (pending changes) while a parameter of the group holds an invalid value.</summary>
        Public Function DoPostEdit() As Boolean Implements IGUINavigationNode.DoPostEdit
            For Each param As CDeviceParameter In m_Parameters
                If param.State = ParameterState.InvalidModified Then Return False
            Next
            Return True
        End Function

        Public Function DoPreEdit() As Boolean Implements IGUINavigationNode.DoPreEdit
            Return True
        End Function

        Public Function GetExternalControl() As IGUIExternalControl Implements IGUINavigationNode.GetExternalControl
            Return If(IsControl, Me, Nothing)
        End Function
#End Region

    End Class

End Namespace
