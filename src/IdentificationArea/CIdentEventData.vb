' Carries the identification data for one GUI event through IGUIIdentification: three line texts,
' three line labels, and the company and device image paths and URL paths. The second constructor
' fills the texts and paths from the IdentificationData of a given IGUIDataServer and keeps that
' server in GUIDataServer; the first constructor only passes on the event id. The setters only
' store values and raise no notifications. Visible is a plain flag with no link to the other
' members.
Imports MIDETRA.DTM.GUI.Pattern.Mediator
Imports MIDETRA.DTM.GUI.Interface.Remoting

Namespace IdentificationArea
    Public Class CIdentEventData
        Inherits CCommonGUIEventData

        Implements MIDETRA.DTM.GUI.Interface.Remoting.IGUIIdentification
        Sub New(ByVal aEventId As Integer)
            MyBase.New(aEventId)
        End Sub


        ''' <summary>
        ''' aIGUIDataServer must not be Nothing, because its IdentificationData is read at once.
        ''' Values are copied only here, so later changes on the server are not seen. The three
        ''' labels are not read and stay Nothing until they are set.
        ''' </summary>
        Sub New(ByVal aEventId As Integer, ByVal aIGUIDataServer As MIDETRA.DTM.GUI.Interface.Remoting.IGUIDataServer)
            MyBase.New(aEventId)
            ' IdentificationData is read once into a local, so every value copied below comes from
            ' the same returned object.
            Dim lIGUIMonitorData As MIDETRA.DTM.GUI.Interface.Remoting.IGUIIdentificationData = aIGUIDataServer.IdentificationData
            m_GUIDataServer = aIGUIDataServer
            m_Line1Text = lIGUIMonitorData.Line1Text
            m_Line2Text = lIGUIMonitorData.Line2Text
            m_Line3Text = lIGUIMonitorData.Line3Text
            m_DeviceImagePath = lIGUIMonitorData.DeviceImagePath
            m_CompanyImagePath = lIGUIMonitorData.CompanyImagePath
            m_CompanyImageUrlPath = lIGUIMonitorData.CompanyImageUrlPath
            m_DeviceImageUrlPath = lIGUIMonitorData.DeviceImageUrlPath
        End Sub

        ''' <summary>
        ''' Visible starts as False, the Boolean default, and nothing in this class reads it.
        ''' </summary>
        Private m_Visible As Boolean

        Public Property Visible() As Boolean
            Get
                Return m_Visible
            End Get
            Set(ByVal Value As Boolean)
                m_Visible = Value
            End Set
        End Property

        Private m_GUIDataServer As IGUIDataServer
        Public Property GUIDataServer() As IGUIDataServer
            Get
                Return Me.m_GUIDataServer
            End Get
            Set(ByVal Value As IGUIDataServer)
                Me.m_GUIDataServer = Value
            End Set
        End Property

        Private m_CompanyImagePath As String
        Public Property CompanyImagePath() As String Implements IGUIIdentification.CompanyImagePath
            Get
                Return Me.m_CompanyImagePath
            End Get
            Set(ByVal Value As String)
                ' This guard compares references, not content. A string with equal content held in
                ' a different instance is still assigned, which changes nothing visible because
                ' the setter does nothing else.
                If Not Object.ReferenceEquals(Me.m_CompanyImagePath, Value) Then
                    Me.m_CompanyImagePath = Value
                End If
            End Set
        End Property

        Private m_DeviceImagePath As String
        Public Property DeviceImagePath() As String Implements IGUIIdentification.DeviceImagePath
            Get
                Return Me.m_DeviceImagePath
            End Get
            Set(ByVal Value As String)
                If Not Object.ReferenceEquals(Me.m_DeviceImagePath, Value) Then
                    Me.m_DeviceImagePath = Value
                End If
            End Set
        End Property

        Private m_Line1Label As String
        Public Property Line1Label() As String Implements IGUIIdentification.Line1Label
            Get
                Return Me.m_Line1Label
            End Get
            Set(ByVal Value As String)
                ' Label and text setters use StrComp, which treats Nothing as an empty string. As
                ' a result, assigning an empty string to a field that is still Nothing leaves it
                ' Nothing, so a caller may read Nothing after setting an empty string.
                If StrComp(Me.m_Line1Label, Value) <> 0 Then
                    Me.m_Line1Label = Value
                End If
            End Set
        End Property

        Private m_Line1Text As String
        Public Property Line1Text() As String Implements IGUIIdentification.Line1Text
            Get
                Return Me.m_Line1Text
            End Get
            Set(ByVal Value As String)
                ' The second constructor takes Line1Text from the server. After the first
                ' constructor, it is Nothing until it is set.
                If StrComp(Me.m_Line1Text, Value) <> 0 Then
                    Me.m_Line1Text = Value
                End If
            End Set
        End Property

        Private m_Line2Label As String
        Public Property Line2Label() As String Implements IGUIIdentification.Line2Label
            Get
                Return Me.m_Line2Label
            End Get
            Set(ByVal Value As String)
                If StrComp(Me.m_Line2Label, Value) <> 0 Then
                    Me.m_Line2Label = Value
                End If
            End Set
        End Property

        Private m_Line2Text As String
        Public Property Line2Text() As String Implements IGUIIdentification.Line2Text
            Get
                Return Me.m_Line2Text
            End Get
            Set(ByVal Value As String)
                If StrComp(Me.m_Line2Text, Value) <> 0 Then
                    Me.m_Line2Text = Value
                End If
            End Set
        End Property

        Private m_Line3Label As String
        Public Property Line3Label() As String Implements IGUIIdentification.Line3Label
            Get
                Return Me.m_Line3Label
            End Get
            Set(ByVal Value As String)
                If StrComp(Me.m_Line3Label, Value) <> 0 Then
                    Me.m_Line3Label = Value
                End If
            End Set
        End Property

        Private m_Line3Text As String
        Public Property Line3Text() As String Implements IGUIIdentification.Line3Text
            Get
                Return Me.m_Line3Text
            End Get
            Set(ByVal Value As String)
                If StrComp(Me.m_Line3Text, Value) <> 0 Then
                    Me.m_Line3Text = Value
                End If
            End Set
        End Property

        ''' <summary>
        ''' The URL paths, like the image paths above, use the reference check in their setters.
        ''' Only the second constructor copies them from the server.
        ''' </summary>
        Private m_CompanyImageUrlPath As String
        Public Property CompanyImageUrlPath() As String Implements IGUIIdentification.CompanyImageUrlPath
            Get
                Return Me.m_CompanyImageUrlPath
            End Get
            Set(ByVal Value As String)
                If Not Object.ReferenceEquals(Me.m_CompanyImageUrlPath, Value) Then
                    Me.m_CompanyImageUrlPath = Value
                End If
            End Set
        End Property

        Private m_DeviceImageUrlPath As String
        Public Property DeviceImageUrlPath() As String Implements IGUIIdentification.DeviceImageUrlPath
            Get
                Return Me.m_DeviceImageUrlPath
            End Get
            Set(ByVal Value As String)
                If Not Object.ReferenceEquals(Me.m_DeviceImageUrlPath, Value) Then
                    Me.m_DeviceImageUrlPath = Value
                End If
            End Set
        End Property

    End Class

End Namespace
