' Seven CState subclasses each hold one status value typed by its own enum and expose it two ways:
' State as a plain Integer for code that works on CState, and StateByEnum as the typed enum. The
' Integer setter checks the number against the enum with Enum.IsDefined before storing it through
' StateByEnum, so undefined numbers never reach the field by that path. Create copies another
' CState into a fresh instance of the same subclass by reading its Integer State and writing it
' through the checking setter. The classes share no state with each other; each keeps only its
' private enum field.
Imports System.ComponentModel
Imports MIDETRA.DTM.GUI.Interface.Remoting

Namespace StatusBar

    ''' <summary>
    ''' Holds a ConnectionStates value; the other classes below repeat this layout with their own
    ''' enum.
    ''' </summary>
    Public Class CConnectionState
        Inherits CState

#Region "Properties"
        ''' <summary>
        ''' Starts at the enum's zero value, so a new instance reports State = 0 before anything is
        ''' set, whether or not 0 is a named member.
        ''' </summary>
        Private m_State As ConnectionStates
#End Region

#Region "Methods"
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Overrides the base Integer view; reading converts the enum back to its underlying
        ''' number, so a value set as 3 reads back as 3.
        ''' </summary>
        Public Overrides Property State() As Integer
            Get
                Return (CInt(Me.StateByEnum))
            End Get
            Set(ByVal Value As Integer)
                ' The check runs before any store, so a rejected number, say 7 when no member has
                ' that value, raises InvalidEnumArgumentException and leaves the previous state
                ' untouched.
                If (Not System.Enum.IsDefined(GetType(ConnectionStates), Value)) Then
                    Throw New InvalidEnumArgumentException("Value", CInt(Value), GetType(ConnectionStates))
                End If
                ' Goes through StateByEnum so both views share one field and one store path.
                Me.StateByEnum = CType(Value, ConnectionStates)
            End Set
        End Property 'State

        ''' <summary>
        ''' The typed setter does no IsDefined check of its own; only values coming in through State
        ''' are validated.
        ''' </summary>
        Public Property StateByEnum() As ConnectionStates
            Get
                Return (Me.m_State)
            End Get
            Set(ByVal Value As ConnectionStates)
                ' Stores only on a change; with nothing else hanging on the change, setting the
                ' same value twice has no further effect.
                If (Me.m_State <> Value) Then
                    Me.m_State = Value
                End If
            End Set
        End Property 'StateByEnum

        ''' <summary>
        ''' Builds a new CConnectionState rather than reusing aState, so the copy and the source can
        ''' change independently afterwards.
        ''' </summary>
        Protected Overrides Function Create(Byval aState as CState) as CState
            Dim Instance as CConnectionState = new CConnectionState()
            ' Reads the source through its overridden Integer State and writes through this
            ' class's checking setter; if aState is a different subclass whose number is not a
            ' ConnectionStates member, this throws, and a Nothing argument fails on the read.
            Instance.State = aState.State()
            Return(Instance)
        End Function
#End Region

    End Class


    ''' <summary>
    ''' Same shape as CConnectionState, keyed to DataSourceStates; validation and copying use
    ''' DataSourceStates only.
    ''' </summary>
    Public Class CDataSourceState
        Inherits CState

#Region "Properties"
        Private m_State As DataSourceStates
#End Region

#Region "Methods"
        Public Sub New()
            MyBase.New()
        End Sub

        Public Overrides Property State() As Integer
            Get
                Return (CInt(Me.StateByEnum))
            End Get
            Set(ByVal Value As Integer)
                ' Each class checks against its own enum, so a number accepted by CConnectionState
                ' may still be rejected here.
                If (Not System.Enum.IsDefined(GetType(DataSourceStates), Value)) Then
                    Throw New InvalidEnumArgumentException("Value", CInt(Value), GetType(DataSourceStates))
                End If
                Me.StateByEnum = CType(Value, DataSourceStates)
            End Set
        End Property 'State

        Public Property StateByEnum() As DataSourceStates
            Get
                Return (Me.m_State)
            End Get
            Set(ByVal Value As DataSourceStates)
                If (Me.m_State <> Value) Then
                    Me.m_State = Value
                End If
            End Set
        End Property 'StateByEnum

        ''' <summary>
        ''' Only the Integer State is copied across; nothing else from aState is read here.
        ''' </summary>
        Protected Overrides Function Create(Byval aState as CState) as CState
            Dim Instance as CDataSourceState = new CDataSourceState()
            Instance.State = aState.State()
            Return(Instance)
        End Function
#End Region

    End Class

    ''' <summary>
    ''' Same pattern for CommunicationInProgressStates.
    ''' </summary>
    Public Class CCommunicationInProgressState
        Inherits CState

#Region "Properties"
        Private m_State As CommunicationInProgressStates
#End Region

#Region "Methods"
        Public Sub New()
            MyBase.New()
        End Sub

        Public Overrides Property State() As Integer
            Get
                Return (CInt(Me.StateByEnum))
            End Get
            Set(ByVal Value As Integer)
                ' Enum.IsDefined matches named members only, so a combination of member values
                ' that has no name of its own is rejected too.
                If (Not System.Enum.IsDefined(GetType(CommunicationInProgressStates), Value)) Then
                    Throw New InvalidEnumArgumentException("Value", CInt(Value), GetType(CommunicationInProgressStates))
                End If
                Me.StateByEnum = CType(Value, CommunicationInProgressStates)
            End Set
        End Property 'State

        Public Property StateByEnum() As CommunicationInProgressStates
            Get
                Return (Me.m_State)
            End Get
            Set(ByVal Value As CommunicationInProgressStates)
                If (Me.m_State <> Value) Then
                    Me.m_State = Value
                End If
            End Set
        End Property 'StateByEnum

        Protected Overrides Function Create(Byval aState as CState) as CState
            Dim Instance as CCommunicationInProgressState = new CCommunicationInProgressState()
            Instance.State = aState.State()
            Return(Instance)
        End Function
#End Region

    End Class

    ''' <summary>
    ''' Same pattern for DirectModeStates.
    ''' </summary>
    Public Class CDirectModeState
        Inherits CState

#Region "Properties"
        Private m_State As DirectModeStates
#End Region

#Region "Methods"
        Public Sub New()
            MyBase.New()
        End Sub

        Public Overrides Property State() As Integer
            Get
                Return (CInt(Me.StateByEnum))
            End Get
            Set(ByVal Value As Integer)
                If (Not System.Enum.IsDefined(GetType(DirectModeStates), Value)) Then
                    Throw New InvalidEnumArgumentException("Value", CInt(Value), GetType(DirectModeStates))
                End If
                Me.StateByEnum = CType(Value, DirectModeStates)
            End Set
        End Property 'State

        ''' <summary>
        ''' Direct enum assignment bypasses the range check, so a CType'd number outside
        ''' DirectModeStates is stored and later returned by State as is.
        ''' </summary>
        Public Property StateByEnum() As DirectModeStates
            Get
                Return (Me.m_State)
            End Get
            Set(ByVal Value As DirectModeStates)
                If (Me.m_State <> Value) Then
                    Me.m_State = Value
                End If
            End Set
        End Property 'StateByEnum

        Protected Overrides Function Create(Byval aState as CState) as CState
            Dim Instance as CDirectModeState = new CDirectModeState()
            Instance.State = aState.State()
            Return(Instance)
        End Function
#End Region

    End Class



    ''' <summary>
    ''' Same pattern for DeviceDiagnosisStates.
    ''' </summary>
    Public Class CDeviceDiagnosisState
        Inherits CState

#Region "Properties"
        Private m_State As DeviceDiagnosisStates
#End Region

#Region "Methods"
        Public Sub New()
            MyBase.New()
        End Sub

        Public Overrides Property State() As Integer
            Get
                Return (CInt(Me.StateByEnum))
            End Get
            Set(ByVal Value As Integer)
                If (Not System.Enum.IsDefined(GetType(DeviceDiagnosisStates), Value)) Then
                    Throw New InvalidEnumArgumentException("Value", CInt(Value), GetType(DeviceDiagnosisStates))
                End If
                Me.StateByEnum = CType(Value, DeviceDiagnosisStates)
            End Set
        End Property 'State

        Public Property StateByEnum() As DeviceDiagnosisStates
            Get
                Return (Me.m_State)
            End Get
            Set(ByVal Value As DeviceDiagnosisStates)
                If (Me.m_State <> Value) Then
                    Me.m_State = Value
                End If
            End Set
        End Property 'StateByEnum

        ''' <summary>
        ''' Returns the new object typed as CState; callers needing the enum view must cast back to
        ''' CDeviceDiagnosisState.
        ''' </summary>
        Protected Overrides Function Create(Byval aState as CState) as CState
            Dim Instance as CDeviceDiagnosisState = new CDeviceDiagnosisState()
            Instance.State = aState.State()
            Return(Instance)
        End Function
#End Region

    End Class

    ''' <summary>
    ''' Same pattern for InstanceDataSetStates.
    ''' </summary>
    Public Class CInstanceDataSetState
        Inherits CState

#Region "Properties"
        Private m_State As InstanceDataSetStates
#End Region

#Region "Methods"
        Public Sub New()
            MyBase.New()
        End Sub

        Public Overrides Property State() As Integer
            Get
                Return (CInt(Me.StateByEnum))
            End Get
            Set(ByVal Value As Integer)
                If (Not System.Enum.IsDefined(GetType(InstanceDataSetStates), Value)) Then
                    Throw New InvalidEnumArgumentException("Value", CInt(Value), GetType(InstanceDataSetStates))
                End If
                Me.StateByEnum = CType(Value, InstanceDataSetStates)
            End Set
        End Property 'State

        ''' <summary>
        ''' Reading and writing share m_State with State, so a value set here is what State returns
        ''' as an Integer.
        ''' </summary>
        Public Property StateByEnum() As InstanceDataSetStates
            Get
                Return (Me.m_State)
            End Get
            Set(ByVal Value As InstanceDataSetStates)
                If (Me.m_State <> Value) Then
                    Me.m_State = Value
                End If
            End Set
        End Property 'StateByEnum

        Protected Overrides Function Create(Byval aState as CState) as CState
            Dim Instance as CInstanceDataSetState = new CInstanceDataSetState()
            Instance.State = aState.State()
            Return(Instance)
        End Function
#End Region

    End Class


     ''' <summary>
     ''' Same pattern for ModifiedInDeviceStates, the last of the seven subclasses.
     ''' </summary>
     Public Class CModifiedInDeviceState
        Inherits CState

#Region "Properties"
        Private m_State As ModifiedInDeviceStates
#End Region

#Region "Methods"
        Public Sub New()
            MyBase.New()
        End Sub

        Public Overrides Property State() As Integer
            Get
                Return (CInt(Me.StateByEnum))
            End Get
            Set(ByVal Value As Integer)
                If (Not System.Enum.IsDefined(GetType(ModifiedInDeviceStates), Value)) Then
                    Throw New InvalidEnumArgumentException("Value", CInt(Value), GetType(ModifiedInDeviceStates))
                End If
                Me.StateByEnum = CType(Value, ModifiedInDeviceStates)
            End Set
        End Property 'State

        Public Property StateByEnum() As ModifiedInDeviceStates
            Get
                Return (Me.m_State)
            End Get
            Set(ByVal Value As ModifiedInDeviceStates)
                If (Me.m_State <> Value) Then
                    Me.m_State = Value
                End If
            End Set
        End Property 'StateByEnum

        ''' <summary>
        ''' As in the other classes, the copy runs through the validating State setter, so an
        ''' undefined source number throws InvalidEnumArgumentException instead of being copied.
        ''' </summary>
        Protected Overrides Function Create(Byval aState as CState) as CState
            Dim Instance as CModifiedInDeviceState = new CModifiedInDeviceState()
            Instance.State = aState.State()
            Return(Instance)
        End Function
#End Region

    End Class


End Namespace
