' Part of the replacement of MIDETRA.DTM.GUI.Interface, written from its callers in src/: the status-bar
' model that IGUIStatusBar hands on (panels, their collection and the base of the panel states).
' It sits in the status bar's namespace, where the state classes of src/ find CState.
Namespace Global.MIDETRA.DTM.GUI.Controls.StatusBar

    ''' <summary>
    ''' One configured state of a panel: its value, text, tool tip and icons. Icon2 is a second
    ''' icon; when it is animated the panel shows Icon and Icon2 in turn.
    ''' </summary>
    Public MustInherit Class CState
        Implements ICloneable

        Public Enum Icons
            Icon1
            Icon2
        End Enum

        Private m_Text As String = String.Empty
        Private m_ToolTipText As String = String.Empty
        Private m_Icon As Icon
        Private m_Icon2 As Icon
        Private m_AnimatedIcon As Boolean

        Public Sub New()
        End Sub

        Public MustOverride Property State() As Integer

        ''' <summary>
        ''' A new state of the derived class with the value of aState.
        ''' </summary>
        Protected MustOverride Function Create(ByVal aState As CState) As CState

        Public Property Text() As String
            Get
                Return m_Text
            End Get
            Set(ByVal Value As String)
                m_Text = Value
            End Set
        End Property

        Public Property ToolTipText() As String
            Get
                Return m_ToolTipText
            End Get
            Set(ByVal Value As String)
                m_ToolTipText = Value
            End Set
        End Property

        Public Property Icon() As Icon
            Get
                Return m_Icon
            End Get
            Set(ByVal Value As Icon)
                m_Icon = Value
            End Set
        End Property

        Default Public ReadOnly Property Item(ByVal aIcon As Icons) As Icon
            Get
                If aIcon = Icons.Icon2 Then Return m_Icon2
                Return m_Icon
            End Get
        End Property

        Public ReadOnly Property AnimatedIcon() As Boolean
            Get
                Return m_AnimatedIcon
            End Get
        End Property

        Public Sub SetIcon(ByVal aIcon As Icon, ByVal aWhich As Icons, ByVal aAnimated As Boolean)
            If aWhich = Icons.Icon2 Then
                m_Icon2 = aIcon
            Else
                m_Icon = aIcon
            End If
            m_AnimatedIcon = aAnimated
        End Sub

        Public Function Clone() As Object Implements ICloneable.Clone
            Dim copy As CState = Create(Me)
            copy.m_Text = m_Text
            copy.m_ToolTipText = m_ToolTipText
            copy.m_Icon = m_Icon
            copy.m_Icon2 = m_Icon2
            copy.m_AnimatedIcon = m_AnimatedIcon
            Return copy
        End Function

    End Class

    ''' <summary>
    ''' A status-bar panel: its configured states and the current one. Every change is raised as an
    ''' event, which the owning CPanelCollection passes on.
    ''' </summary>
    Public Class CPanel
        Implements ICloneable

        Public Enum PanelChangedEvents
            IconChanged
            TextChanged
            TextVisibleChanged
            ToolTipTextChanged
            MinWidthChanged
        End Enum

        Friend Event PropertyChanged(ByVal aPanel As CPanel, ByVal aPropertyChanged As PanelChangedEvents)
        Friend Event StateChanged(ByVal aPanel As CPanel)

        Private m_PanelType As Integer
        Private m_ConfiguredStates As New ArrayList
        Private m_State As Integer
        Private m_TextVisible As Boolean = True
        Private m_IconWidth As Integer
        Private m_TextWidth As Integer
        Private m_ShowIcon2 As Boolean

        Public Sub New(ByVal aPanelType As Integer)
            m_PanelType = aPanelType
        End Sub

        Public ReadOnly Property PanelType() As Integer
            Get
                Return m_PanelType
            End Get
        End Property

        Public ReadOnly Property ConfiguredStates() As ArrayList
            Get
                Return m_ConfiguredStates
            End Get
        End Property

        ''' <summary>
        ''' Takes the texts and tool tips of the given states for the states of equal value; a
        ''' state not configured yet is added as a copy. The own icons stay.
        ''' </summary>
        Public Sub UpdateConfiguredStates(ByVal aConfiguredStates As ArrayList)
            If aConfiguredStates Is Nothing Then Return
            For Each newState As CState In aConfiguredStates
                Dim own As CState = FindState(newState.State)
                If own Is Nothing Then
                    m_ConfiguredStates.Add(newState.Clone())
                Else
                    own.Text = newState.Text
                    own.ToolTipText = newState.ToolTipText
                End If
            Next
            RaiseEvent PropertyChanged(Me, PanelChangedEvents.TextChanged)
            RaiseEvent PropertyChanged(Me, PanelChangedEvents.ToolTipTextChanged)
        End Sub

        Public Property TextVisible() As Boolean
            Get
                Return m_TextVisible
            End Get
            Set(ByVal Value As Boolean)
                m_TextVisible = Value
                RaiseEvent PropertyChanged(Me, PanelChangedEvents.TextVisibleChanged)
            End Set
        End Property

        Public Sub SetMinWidth(ByVal aIconWidth As Integer, ByVal aTextWidth As Integer)
            m_IconWidth = aIconWidth
            m_TextWidth = aTextWidth
            RaiseEvent PropertyChanged(Me, PanelChangedEvents.MinWidthChanged)
        End Sub

        ''' <summary>
        ''' The icon's width, and the text's besides when the text is shown.
        ''' </summary>
        Public ReadOnly Property MinWidth() As Integer
            Get
                If m_TextVisible Then Return m_IconWidth + m_TextWidth
                Return m_IconWidth
            End Get
        End Property

        ''' <summary>
        ''' Sets the first state; it is shown even when it equals the default value.
        ''' </summary>
        Public Sub InitializeState(ByVal aState As Integer)
            SetState(aState)
        End Sub

        Public ReadOnly Property State() As Integer
            Get
                Return m_State
            End Get
        End Property

        Public Sub SetState(ByVal aState As Integer)
            m_State = aState
            m_ShowIcon2 = False
            RaiseEvent StateChanged(Me)
        End Sub

        Public ReadOnly Property LongestTextState() As Integer
            Get
                Dim longest As CState = Nothing
                For Each state As CState In m_ConfiguredStates
                    If longest Is Nothing OrElse state.Text.Length > longest.Text.Length Then longest = state
                Next
                If longest Is Nothing Then Return m_State
                Return longest.State
            End Get
        End Property

        Public ReadOnly Property Icon() As Icon
            Get
                Dim current As CState = FindState(m_State)
                If current Is Nothing Then Return Nothing
                If m_ShowIcon2 AndAlso current.AnimatedIcon AndAlso current(CState.Icons.Icon2) IsNot Nothing Then Return current(CState.Icons.Icon2)
                Return current.Icon
            End Get
        End Property

        Public ReadOnly Property Text() As String
            Get
                Dim current As CState = FindState(m_State)
                If current Is Nothing Then Return String.Empty
                Return current.Text
            End Get
        End Property

        Public ReadOnly Property ToolTipText() As String
            Get
                Dim current As CState = FindState(m_State)
                If current Is Nothing Then Return String.Empty
                Return current.ToolTipText
            End Get
        End Property

        ''' <summary>
        ''' Shows the other icon of an animated state.
        ''' </summary>
        Public Sub ChangeAnimatedIcon()
            Dim current As CState = FindState(m_State)
            If current Is Nothing OrElse Not current.AnimatedIcon Then Return
            m_ShowIcon2 = Not m_ShowIcon2
            RaiseEvent PropertyChanged(Me, PanelChangedEvents.IconChanged)
        End Sub

        Public Function Clone() As Object Implements ICloneable.Clone
            Dim copy As New CPanel(m_PanelType)
            For Each state As CState In m_ConfiguredStates
                copy.m_ConfiguredStates.Add(state.Clone())
            Next
            copy.m_State = m_State
            copy.m_TextVisible = m_TextVisible
            copy.m_IconWidth = m_IconWidth
            copy.m_TextWidth = m_TextWidth
            Return copy
        End Function

        Private Function FindState(ByVal aState As Integer) As CState
            For Each state As CState In m_ConfiguredStates
                If state.State = aState Then Return state
            Next
            Return Nothing
        End Function

    End Class

    ''' <summary>
    ''' The panels of a status bar, in the order of their types. The changes of each panel are
    ''' raised here.
    ''' </summary>
    Public Class CPanelCollection
        Inherits CollectionBase

        Public Event PanelPropertyChanged(ByVal aPanel As CPanel, ByVal aPropertyChanged As CPanel.PanelChangedEvents)
        Public Event StateChanged(ByVal aPanel As CPanel)

        Public Sub New()
        End Sub

        Default Public ReadOnly Property Item(ByVal aIndex As Integer) As CPanel
            Get
                Return CType(List(aIndex), CPanel)
            End Get
        End Property

        Public Function Add(ByVal aPanel As CPanel) As Integer
            Return List.Add(aPanel)
        End Function

        Protected Overrides Sub OnInsertComplete(ByVal index As Integer, ByVal value As Object)
            Dim panel As CPanel = CType(value, CPanel)
            AddHandler panel.PropertyChanged, AddressOf OnPanelPropertyChanged
            AddHandler panel.StateChanged, AddressOf OnPanelStateChanged
        End Sub

        Protected Overrides Sub OnRemoveComplete(ByVal index As Integer, ByVal value As Object)
            Dim panel As CPanel = CType(value, CPanel)
            RemoveHandler panel.PropertyChanged, AddressOf OnPanelPropertyChanged
            RemoveHandler panel.StateChanged, AddressOf OnPanelStateChanged
        End Sub

        Private Sub OnPanelPropertyChanged(ByVal aPanel As CPanel, ByVal aPropertyChanged As CPanel.PanelChangedEvents)
            RaiseEvent PanelPropertyChanged(aPanel, aPropertyChanged)
        End Sub

        Private Sub OnPanelStateChanged(ByVal aPanel As CPanel)
            RaiseEvent StateChanged(aPanel)
        End Sub

    End Class

End Namespace
