' Carries the data of one application-area GUI event: an event id handed to the base class, plus
' whichever payload the chosen constructor fills in. Each constructor sets only its own fields,
' and every other field keeps Nothing or False, so the receiver must know which constructor goes
' with the event id. Implementing IGUIApplicationArea lets the object stand in for an area, with
' the image lists and invisible-parameter flag read from another area at construction. Nothing can
' be changed after construction.
Imports MIDETRA.DTM.GUI.Interface.Remoting
Imports System.Collections
Imports MIDETRA.DTM.GUI.Interface
Namespace ApplicationArea
Public Class CApplAreaEventData
    Inherits CCommonGUIEventData
    Implements IGUIApplicationArea

    ''' <summary>
    ''' The ChangeEvents numbers of the events this class carries from the area.
    ''' </summary>
    Public Enum Action
        ParameterAction = 17
        ParameterUpdateAll = 20
        SetParameterValue = 21
    End Enum

#Region " Constructors and Destructors "
    Public Sub New(ByVal aEventId As Integer)

        MyBase.New(aEventId)

    End Sub

    Public Sub New(ByVal aEventId As Integer, ByVal aParameter As IGUIParameter)

        MyBase.New(aEventId)

        m_Parameter = aParameter

    End Sub

    ''' <summary>
    ''' Reads the three values from the given area once, so later changes to that area's
    ''' ShowInvisibleParameter are not seen here; a Nothing area throws NullReferenceException on
    ''' the first read.
    ''' </summary>
    Public Sub New(ByVal aEventId As Integer, ByVal aIGuiApplicationArea As IGUIApplicationArea)

        MyBase.New(aEventId)
        m_ValueImageList = aIGuiApplicationArea.ValueImageList
        m_ParameterImageList = aIGuiApplicationArea.ParameterImageList
        m_ShowInvisibleParameter = aIGuiApplicationArea.ShowInvisibleParameter

    End Sub


    ''' <summary>
    ''' Sets only the validation flag; Parameter and NewValue stay Nothing.
    ''' </summary>
    Public Sub New(ByVal aEventId As Integer, _
                   ByVal aDoGlobalValidate As Boolean)

        MyBase.New(aEventId)

        m_DoGlobalValidate = aDoGlobalValidate

    End Sub

    ''' <summary>
    ''' The new value is stored as given, Nothing included, and is not checked against the
    ''' parameter.
    ''' </summary>
    Public Sub New(ByVal aEventId As Integer, ByVal aParameter As IGUIParameter, ByVal aNewValue As String)

        MyBase.New(aEventId)

        m_Parameter = aParameter
        m_NewValue = aNewValue

    End Sub

#End Region

#Region " IGUIApplicationArea Implementation "

    Private m_ValueImageList As Hashtable
    Public ReadOnly Property ValueImageList() As Hashtable Implements IGUIApplicationArea.ValueImageList
        Get
            Return m_ValueImageList
        End Get

    End Property

    Private m_ParameterImageList As Hashtable
    Public ReadOnly Property ParameterImageList() As Hashtable Implements IGUIApplicationArea.ParameterImageList
        Get
            Return m_ParameterImageList
        End Get

    End Property

    Private m_ShowInvisibleParameter As Boolean
    Public ReadOnly Property ShowInvisibleParameter() As Boolean Implements IGUIApplicationArea.ShowInvisibleParameter
        Get
            Return m_ShowInvisibleParameter
        End Get

    End Property

#End Region

#Region " Parameter / DoGlobalValidate "

    Private m_Parameter As IGUIParameter
    Public ReadOnly Property Parameter() As IGUIParameter
        Get
            Return m_Parameter
        End Get

    End Property

    Private m_DoGlobalValidate As Boolean
    Public ReadOnly Property DoGlobalValidate() As Boolean
        Get
            Return m_DoGlobalValidate
        End Get

    End Property

    Private m_NewValue As String
    Public ReadOnly Property NewValue() As String
        Get
            Return m_NewValue
        End Get

    End Property

#End Region

End Class
End Namespace
