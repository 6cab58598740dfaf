' A toolbar button model whose state lives in plain fields and is reported to its owning
' CToolBarButtonCollection. Each setter stores a value only when it differs from the current one,
' then calls ChangeButton with the matching ButtonChangedEvents member, and the collection raises
' that as ButtonChanged. The owning collection is therefore needed from the start, and the only
' public constructor takes it. The collection keeps Index equal to the button's position in its
' list.
Namespace ToolBar
    Public Class CToolBarButton
        'private member variables
        Private m_Enabled As Boolean = True
        Private m_Icon As System.Drawing.Icon = Nothing
        ''' <summary>
        ''' Index stays -1 until the collection's Add or Insert assigns a position. Enumeration and
        ''' Remove in the collection rely on it matching the list position.
        ''' </summary>
        Private m_Index As Integer = -1
        Private m_Key As String = ""
        Private m_Pushed As Boolean = False
        Private m_Style As System.Windows.Forms.ToolBarButtonStyle = System.Windows.Forms.ToolBarButtonStyle.PushButton
        Private m_ToolTipText As String = ""
        Private m_Visible As Boolean = True
        Private m_DropDownMenu As System.Windows.Forms.ContextMenu
        ''' <summary>
        ''' Every setter calls into this owner, so a button built with Nothing throws a
        ''' NullReferenceException on its first change.
        ''' </summary>
        Private m_toolbarButtons As CToolBarButtonCollection

        'constructor
        Public Sub New(ByVal toolbarButtons As CToolBarButtonCollection)
            m_toolbarButtons = toolbarButtons
        End Sub

        ''' <summary>
        ''' This constructor is private, so outside code must supply the owning collection.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Identifies which property a ButtonChanged notification refers to; there is one member
        ''' for each notifying property.
        ''' </summary>
        Public Enum ButtonChangedEvents
            EnabledChanged
            IconChanged
            IndexChanged
            KeyChanged
            PushedChanged
            ToolTipTextChanged
            StyleChanged
            VisibleChanged
            DropDownMenuChanged
        End Enum

        Public Property [Enabled]() As Boolean
            Get
                Return m_Enabled
            End Get
            Set(ByVal Value As Boolean)
                If m_Enabled <> Value Then
                    m_Enabled = Value
                    m_toolbarButtons.ChangeButton(Me, ButtonChangedEvents.EnabledChanged)
                End If
            End Set
        End Property

        Public Property Icon() As System.Drawing.Icon
            Get
                Return m_Icon
            End Get
            Set(ByVal Value As System.Drawing.Icon)
                ' Icons are compared by reference, so assigning a different Icon object with the
                ' same image still notifies.
                If m_Icon IsNot Value Then
                    m_Icon = Value
                    m_toolbarButtons.ChangeButton(Me, ButtonChangedEvents.IconChanged)
                End If
            End Set
        End Property

        Public Property Index() As Integer
            Get
                Return m_Index
            End Get

            Set(ByVal Value As Integer)
                ' The collection's Insert and RemoveAt shift this value by one through the setter,
                ' so each moved button raises IndexChanged. Setting Index directly does not move
                ' the button in the list.
                If m_Index <> Value Then
                    m_Index = Value
                    m_toolbarButtons.ChangeButton(Me, ButtonChangedEvents.IndexChanged)
                End If
            End Set
        End Property

        Public Property Key() As String
            Get
                Return m_Key
            End Get
            Set(ByVal Value As String)
                ' VB string comparison treats Nothing and "" as equal, so changing between them
                ' raises no event. The collection's key lookup, however, tells them apart.
                If m_Key <> Value Then
                    m_Key = Value
                    m_toolbarButtons.ChangeButton(Me, ButtonChangedEvents.KeyChanged)
                End If
            End Set
        End Property

        Public Property Pushed() As Boolean
            Get
                Return m_Pushed
            End Get
            Set(ByVal Value As Boolean)
                If m_Pushed <> Value Then
                    m_Pushed = Value
                    m_toolbarButtons.ChangeButton(Me, ButtonChangedEvents.PushedChanged)
                End If
            End Set
        End Property

        Public Property Style() As System.Windows.Forms.ToolBarButtonStyle
            Get
                Return m_Style
            End Get

            Set(ByVal Value As System.Windows.Forms.ToolBarButtonStyle)
                If m_Style <> Value Then
                    m_Style = Value
                    m_toolbarButtons.ChangeButton(Me, ButtonChangedEvents.StyleChanged)
                End If
            End Set
        End Property

        Public Property ToolTipText() As String
            Get
                Return m_ToolTipText
            End Get

            Set(ByVal Value As String)
                ' Nothing and "" compare as equal here, so switching between them stores nothing
                ' and raises no event.
                If m_ToolTipText <> Value Then
                    m_ToolTipText = Value
                    m_toolbarButtons.ChangeButton(Me, ButtonChangedEvents.ToolTipTextChanged)
                End If
            End Set
        End Property

        Public Property Visible() As Boolean
            Get
                Return m_Visible
            End Get
            Set(ByVal Value As Boolean)
                If (m_Visible <> Value) Then
                    m_Visible = Value
                    m_toolbarButtons.ChangeButton(Me, ButtonChangedEvents.VisibleChanged)
                End If
            End Set
        End Property

        Public Property DropDownMenu() As System.Windows.Forms.ContextMenu
            Get
                Return m_DropDownMenu
            End Get
            Set(ByVal Value As System.Windows.Forms.ContextMenu)
                ' Clearing disposes the previous menu and raises DropDownMenuChanged, so listeners
                ' let go of it.
                If Value Is Nothing Then
                    If m_DropDownMenu IsNot Nothing Then
                        m_DropDownMenu.Dispose()
                        m_DropDownMenu = Nothing
                        m_toolbarButtons.ChangeButton(Me, ButtonChangedEvents.DropDownMenuChanged)
                    End If
                ElseIf Not Value.Equals(m_DropDownMenu) Then
                    m_DropDownMenu = Value
                    m_toolbarButtons.ChangeButton(Me, ButtonChangedEvents.DropDownMenuChanged)
                End If
            End Set
        End Property
    End Class
End Namespace
