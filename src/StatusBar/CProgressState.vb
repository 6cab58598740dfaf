Imports System.ComponentModel

Namespace StatusBar

    ''' <summary>
    ''' Holds one ProgressStates value and exposes it as the Integer State of CState.
    ''' </summary>
    Public Class CProgressState
        Inherits CState

        Private m_State As ProgressStates

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' The Integer form of the state. The setter throws InvalidEnumArgumentException for any
        ''' number that ProgressStates does not define, so m_State only ever holds a defined value.
        ''' </summary>
        Public Overrides Property State() As Integer
            Get
                Return (CInt(Me.StateByEnum))
            End Get
            Set(ByVal Value As Integer)
                If (Not System.Enum.IsDefined(GetType(ProgressStates), Value)) Then
                    Throw New InvalidEnumArgumentException("Value", CInt(Value), GetType(ProgressStates))
                End If
                Me.StateByEnum = CType(Value, ProgressStates)
            End Set
        End Property 'State

        Public Property StateByEnum() As ProgressStates
            Get
                Return (Me.m_State)
            End Get
            Set(ByVal Value As ProgressStates)
                Me.m_State = Value
            End Set
        End Property 'StateByEnum

        ''' <summary>
        ''' Builds a new CProgressState from the Integer State of aState, which can be another kind
        ''' of CState. A number that ProgressStates does not define makes the setter throw here.
        ''' </summary>
        Protected Overrides Function Create(ByVal aState As CState) As CState
            Dim Instance As CProgressState = New CProgressState()
            Instance.State = aState.State()
            Return (Instance)
        End Function

    End Class

End Namespace
