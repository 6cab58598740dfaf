' Holds a user role state as a UserRoleStates value, with an integer State view that accepts only
' defined enum values. Create copies a state through that checked setter.
Imports MIDETRA.DTM.GUI.Interface

Namespace StatusBar
	Public Class CUserRoleState
		Inherits CState

		Private m_State As UserRoleStates

		Public Sub New()
		End Sub

		Public Overrides Property State() As Integer
			Get
				Return StateByEnum
			End Get
			Set(ByVal Value As Integer)
				' An integer that is not a defined UserRoleStates member is rejected before it is
				' stored.
				If System.Enum.IsDefined(GetType(UserRoleStates), Value) = False Then
					Throw New System.ComponentModel.InvalidEnumArgumentException("Value", Value, GetType(UserRoleStates))
				End If

				StateByEnum = Value
			End Set
		End Property

		Public Property StateByEnum() As UserRoleStates
			Get
				Return m_State
			End Get
			Set(ByVal Value As UserRoleStates)
				If m_State <> Value Then
					m_State = Value
				End If
			End Set
		End Property

		#Region "ICloneable implementation"
		Protected Overrides Function Create(ByVal aState As CState) As CState
			Dim lState As CUserRoleState

			lState = New CUserRoleState()
			' The copy goes through the validating State setter, so a source whose State is
			' undefined throws here.
			lState.State = aState.State

			Return lState
		End Function
		#End Region
	End Class
End Namespace
