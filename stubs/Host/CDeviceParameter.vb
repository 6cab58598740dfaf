' Stand-in of the host's parameter (IGUIParameter and IGUINodeItem of MIDETRA.DTM.GUI.Interface.Remoting):
' one parameter of a device description file, with its cached value (shown and edited in the GUI)
' and a simulated device value (what a read fetches and a write stores).
Imports System.Globalization
Imports MIDETRA.DTM.GUI.Interface
Imports MIDETRA.DTM.GUI.Interface.Remoting

Namespace Global.HostStandIn

    Public Class CDeviceParameter
        Implements IGUIParameter, IGUINodeItem

#Region "Fields"
        Private m_Group As CDeviceGroup
        Private m_Name As String
        Private m_Label As String
        Private m_ShortName As String
        Private m_Unit As String
        Private m_DataType As String
        Private m_Options() As String
        Private m_Writeable As Boolean
        Private m_Visible As Boolean
        Private m_Level As Integer
        Private m_Source As ParameterSource
        Private m_ValueIconIndex As Integer
        Private m_State As ParameterState = ParameterState.Initial
        Private m_ProtectedByEdit As Boolean
#End Region

#Region "Construction"
        ''' <summary>
        ''' aDataType is Integer, Double, String, Boolean, Enum (with aOptions) or Action.
        ''' </summary>
        Public Sub New(ByVal aGroup As CDeviceGroup, ByVal aName As String, ByVal aLabel As String, ByVal aShortName As String, _
                       ByVal aUnit As String, ByVal aDataType As String, ByVal aOptions() As String, ByVal aWriteable As Boolean, _
                       ByVal aVisible As Boolean, ByVal aLevel As Integer, ByVal aSource As ParameterSource, ByVal aValueIconIndex As Integer)
            m_Group = aGroup
            m_Name = aName
            m_Label = aLabel
            m_ShortName = aShortName
            m_Unit = aUnit
            m_DataType = aDataType
            m_Options = aOptions
            m_Writeable = aWriteable
            m_Visible = aVisible
            m_Level = aLevel
            m_Source = aSource
            m_ValueIconIndex = aValueIconIndex
        End Sub
#End Region

#Region "Stand-in data"
        ''' <summary>The value the GUI shows and edits.</summary>
        Public Property CacheValue As String = ""
        ''' <summary>The simulated value in the device.</summary>
        Public Property DeviceValue As String = ""
        ''' <summary>An action: the parameter it sets (a name in the group or GROUP.NAME) and the value.</summary>
        Public Property ActionTarget As CDeviceParameter
        Public Property ActionValue As String = ""

        Public ReadOnly Property Group() As CDeviceGroup
            Get
                Return m_Group
            End Get
        End Property

        Public ReadOnly Property DataType() As String
            Get
                Return m_DataType
            End Get
        End Property

        ''' <summary>The lowest user level that sees and edits the parameter.</summary>
        Public ReadOnly Property Level() As Integer
            Get
                Return m_Level
            End Get
        End Property

        Public Property State() As ParameterState Implements IGUIParameter.State
            Get
                Return m_State
            End Get
            Set(ByVal value As ParameterState)
                m_State = value
            End Set
        End Property

        ''' <summary>
        ''' True when the text is a value of the parameter's type (invariant culture).
        ''' </summary>
        Public Function Fits(ByVal aText As String) As Boolean
            If aText Is Nothing Then Return False
            Select Case m_DataType.ToLowerInvariant()
                Case "integer"
                    Return Integer.TryParse(aText, NumberStyles.Integer, CultureInfo.InvariantCulture, Nothing)
                Case "double"
                    Return Double.TryParse(aText, NumberStyles.Float, CultureInfo.InvariantCulture, Nothing)
                Case "boolean"
                    Return Boolean.TryParse(aText, Nothing)
                Case "enum"
                    Return Array.IndexOf(m_Options, aText) >= 0
                Case "string", "action"
                    Return True
            End Select
            Return False
        End Function
#End Region

#Region "IGUIParameter"
        Public ReadOnly Property Name() As String Implements IGUIParameter.Name
            Get
                Return m_Name
            End Get
        End Property

        Public ReadOnly Property Label() As String Implements IGUIParameter.Label
            Get
                Return m_Label
            End Get
        End Property

        Public ReadOnly Property ShortName() As String Implements IGUIParameter.ShortName
            Get
                Return m_ShortName
            End Get
        End Property

        Public ReadOnly Property Value() As String Implements IGUIParameter.Value
            Get
                Return CacheValue
            End Get
        End Property

        Public ReadOnly Property Unit() As String Implements IGUIParameter.Unit
            Get
                Return m_Unit
            End Get
        End Property

        Public ReadOnly Property Source() As ParameterSource Implements IGUIParameter.Source
            Get
                Return m_Source
            End Get
        End Property

        Public ReadOnly Property ValueIconIndex() As Integer Implements IGUIParameter.ValueIconIndex
            Get
                Return m_ValueIconIndex
            End Get
        End Property

        Public Property ProtectedByEdit() As Boolean Implements IGUIParameter.ProtectedByEdit
            Get
                Return m_ProtectedByEdit
            End Get
            Set(ByVal value As Boolean)
                m_ProtectedByEdit = value
            End Set
        End Property

        Public Sub DoPostEdit() Implements IGUIParameter.DoPostEdit
        End Sub

        Public ReadOnly Property IsAction() As Boolean Implements IGUIParameter.IsAction
            Get
                Return String.Compare(m_DataType, "Action", True) = 0
            End Get
        End Property

        Public ReadOnly Property IsWriteable() As Boolean Implements IGUIParameter.IsWriteable
            Get
                Return m_Writeable AndAlso Not IsAction
            End Get
        End Property
#End Region

#Region "IGUINodeItem"
        Public Function IsVisible(ByVal aUserLevel As Integer) As Boolean Implements IGUINodeItem.IsVisible
            Return m_Visible AndAlso aUserLevel >= m_Level
        End Function
#End Region

    End Class

End Namespace
