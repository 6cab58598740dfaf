' Carries status bar data for a GUI event: either a single panel reference or a private copy of a
' whole panel collection. The single-panel constructor fills only the Panel property, and the
' collection constructor fills only the indexed Panel property, so readers must use the form that
' matches how the instance was built.
Imports MIDETRA.DTM.GUI.Interface
Imports MIDETRA.DTM.GUI.Interface.Remoting

Namespace StatusBar
	Public Class CStatusBarEventData
		Inherits CCommonGUIEventData
		Implements MIDETRA.DTM.GUI.Interface.IGUIStatusBar

		Private m_Panel As CPanel
		Private m_ConnectionState As ConnectionStates
		Private m_UserRoleState As UserRoleStates
		Private m_Panels As CPanelCollection = New CPanelCollection

		Public Sub New(ByVal aEventId As Integer)
			MyBase.New(aEventId)
		End Sub

		Public Sub New(ByVal aEventId As Integer, ByVal aPanels As CPanelCollection)
			MyBase.New(aEventId)

			Dim lOneOfPanels As CPanel
			Dim lClonedPanel As CPanel
			' Each panel is cloned before it is stored, so the event keeps its own panel objects
			' rather than the caller's instances.
			For Each lOneOfPanels In aPanels
				lClonedPanel = lOneOfPanels.Clone
				m_Panels.Add(lClonedPanel)
			Next
		End Sub

		Public Sub New(ByVal aEventId As Integer, ByVal aPanel As CPanel)
			MyBase.New(aEventId)

			' Stores the caller's panel itself, not a clone, unlike the collection constructor.
			m_Panel = aPanel
		End Sub

		#Region "IEventData implementation"
			#Region "Properties"
				Public ReadOnly Property Panel() As CPanel Implements MIDETRA.DTM.GUI.Interface.IGUIStatusBar.Panel
					Get
						Return m_Panel
					End Get
				End Property

				Public ReadOnly Property Panel(ByVal aIndex As Integer) As Object Implements IGUIStatusBar.Panel
					Get
						' m_Panels is filled only by the collection constructor.
						Return m_Panels(aIndex)
					End Get
				End Property
			#End Region

		#End Region
	End Class
End Namespace
