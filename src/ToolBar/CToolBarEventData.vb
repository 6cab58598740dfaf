' Event data for toolbar actions. Two constructors carry the button involved, and one of them also
' a menu item. The third passes an IGUIDataServer to the base and carries only a printable flag.
Imports MIDETRA.DTM.GUI.Interface.Remoting
Imports MIDETRA.DTM.GUI.Pattern.Mediator

Namespace ToolBar
    Public Class CToolBarEventData
        Inherits CGUIEventServerData

        Private m_button As CToolBarButton
        Private m_MenuItem As System.Windows.Forms.MenuItem

        Private m_IsFunctionPrintable As Boolean

        Public Sub New(ByVal aEventId As Integer, ByVal aButton As CToolBarButton)
            MyBase.New(aEventId)
            m_button = aButton
        End Sub

        Public Sub New(ByVal aEventId As Integer, ByVal aButton As CToolBarButton, ByVal aMenuItem As System.Windows.Forms.MenuItem)
            MyBase.New(aEventId)
            m_button = aButton
            m_MenuItem = aMenuItem
        End Sub

        Public Sub New(ByVal aEventId As Integer, ByVal aGUIDataServer As IGUIDataServer, ByVal aIsFunctionPrintable As Boolean)
            MyBase.New(aEventId, aGUIDataServer)
            m_IsFunctionPrintable = aIsFunctionPrintable
        End Sub

        Public ReadOnly Property Button() As CToolBarButton
            Get
                Return m_button
            End Get
        End Property

        Public ReadOnly Property MenuItem() As System.Windows.Forms.MenuItem
            Get
                Return m_MenuItem
            End Get
        End Property

        ''' <summary>
        ''' This stays False unless the data-server constructor set it. That constructor in turn
        ''' leaves Button and MenuItem as Nothing.
        ''' </summary>
        Public ReadOnly Property IsFunctionPrintable() As Boolean
            Get
                Return m_IsFunctionPrintable
            End Get
        End Property
    End Class
End Namespace
