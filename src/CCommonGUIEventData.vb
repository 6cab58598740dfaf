' Event data that carries an optional Hashtable of configuration entries along with the event id
' passed to the base; the table stays Nothing until it is set.
Imports MIDETRA.DTM.GUI.Pattern.Mediator

Public Class CCommonGUIEventData
    Inherits CGUIEventData

    Private m_ConfigurationEntries As Hashtable


    Public Sub New(ByVal aEventId As Integer)
        MyBase.New(aEventId)
    End Sub


    Public Property ConfigurationEntries() As Hashtable
        Get
            Return m_ConfigurationEntries
        End Get
        Set(ByVal Value As Hashtable)
            m_ConfigurationEntries = Value
        End Set
    End Property
End Class
