' Carries the data for action-area mediator events. It holds either the button that was clicked or
' the data server used when the area is configured, and the constructor that is chosen decides
' which of the two is set.
Imports MIDETRA.DTM.GUI.Interface
Imports MIDETRA.DTM.GUI.Interface.Remoting
Imports MIDETRA.DTM.GUI.Pattern.Mediator

Namespace ActionArea
Public Class CActionAreaEventData
    Inherits CCommonGUIEventData

    ''' <summary>
    ''' The ChangeEvents number of a button click.
    ''' </summary>
    Public Enum Action
        ''' <summary>
        ''' The value is given explicitly, so any code that compares change-event numbers relies on
        ''' 23 staying fixed.
        ''' </summary>
        ButtonClicked = 23
    End Enum

#Region " Private members "

    Private m_Button As ActionAreaButton
    Private m_GUIDataServer As IGUIDataServer

#End Region

#Region " Constructors "

    ''' <summary>
    ''' Used for click events; GUIDataServer stays Nothing with this constructor.
    ''' </summary>
    Public Sub New(ByVal aEventId As Integer, ByVal aButton As ActionAreaButton)
        MyBase.New(aEventId)

        m_Button = aButton
    End Sub

    ''' <summary>
    ''' Used for configuration requests; Button is left at the enum's default value.
    ''' </summary>
    Public Sub New(ByVal aEventId As Integer, ByVal aGUIDataServer As IGUIDataServer)
        MyBase.New(aEventId)

        m_GUIDataServer = aGUIDataServer
    End Sub

#End Region

#Region " Properties "

    Public Property Button() As ActionAreaButton
        Get
            Return m_Button
        End Get
        Set(ByVal Value As ActionAreaButton)
            m_Button = Value
        End Set
    End Property

    Public ReadOnly Property GUIDataServer() As IGUIDataServer
        Get
            Return m_GUIDataServer
        End Get
    End Property

#End Region

End Class
End Namespace
