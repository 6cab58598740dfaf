' Implements an action-button strip (OK, Apply, Cancel, Close) that takes part in the GUI mediator
' as a colleague. Incoming events through UpdateGUI record the user level, lock state, navigation
' root and selected node, and each such change re-runs UpdateActionButtons to choose which buttons
' show, are enabled and act as default. A GUI-start or configuration event loads the button
' captions and tooltips from the data server's dictionary, and a configuration event also applies
' the colour and IGNORE_DISABLING entries. Button clicks go back out through ChangedGUI as
' ActionAreaBtnClicked events that carry the button id.
Option Strict On
Option Explicit On 
Imports MIDETRA.DTM.GUI.Interface
Imports MIDETRA.DTM.GUI.Interface.Remoting
Imports MIDETRA.DTM.GUI.Pattern.Mediator
Imports MIDETRA.DTM.GUI.Controls.NavigationArea
Imports MIDETRA.DTM.Global.Tracing

Namespace ActionArea
Public Class CActionArea
    Inherits CGUIColleague

    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        PostInitializeComponent()
        'Add any initialization after the InitializeComponent() call
    End Sub

#Region " Private members "

    ''' <summary>
    ''' The last node from NavigationNodeSelected; together with the root node it is re-evaluated
    ''' whenever the user level or lock state changes.
    ''' </summary>
    Private m_SelectedNode As IGUINavigationNode
    Private m_NavigationRootNode As IGUINavigationNode
    ''' <summary>
    ''' Passed to the node lock and editability checks, so a user-level change can flip button state
    ''' without a new selection.
    ''' </summary>
    Private m_UserLevel As Integer
    ''' <summary>
    ''' Set by the Lock and Unlock events and ORed with the node's own lock, so either one disables
    ''' OK and Apply.
    ''' </summary>
    Private m_Locked As Boolean
    ''' <summary>
    ''' Taken only from the IGUI_DISABLING-style configuration entry IGNORE_DISABLING; when true, a
    ''' Disable event leaves the control enabled.
    ''' </summary>
    Private m_IgnoreDisabling As Boolean
#End Region

#Region " Private routines "

    Private Sub PostInitializeComponent()

    End Sub

    Private Sub GetDictionaryText(ByVal aGUIDataServer As IGUIDataServer)
        If aGUIDataServer Is Nothing Then
            Return
        End If
        Dim PropNames(7) As String
        PropNames(0) = "GuiAcBtnOKTxt"
        PropNames(1) = "GuiAcBtnApplyTxt"
        PropNames(2) = "GuiAcBtnCancelTxt"
        PropNames(3) = "GuiAcBtnCloseTxt"
        PropNames(4) = "GuiAcBtnOKToolTipTxt"
        PropNames(5) = "GuiAcBtnApplyToolTipTxt"
        PropNames(6) = "GuiAcBtnCancelToolTipTxt"
        PropNames(7) = "GuiAcBtnCloseToolTipTxt"
        Dim ControlTexts() As String
        ' The result is read by each name's position in PropNames, so it must come back in the
        ' same order as the requested names.
        ControlTexts = aGUIDataServer.GetDictionaryTexts("STRING", PropNames)
        If ControlTexts Is Nothing Then
            ' With no texts the captions and tooltips keep their designer values, and an event is
            ' raised instead.
            ChangedGUI(New CGUIControlEventData("No language text defined", System.Reflection.MethodBase.GetCurrentMethod), Me)
            Return
        End If
        Me.cmdOk.Text = ControlTexts(Array.IndexOf(PropNames, "GuiAcBtnOKTxt"))
        Me.cmdApply.Text = ControlTexts(Array.IndexOf(PropNames, "GuiAcBtnApplyTxt"))
        Me.cmdCancel.Text = ControlTexts(Array.IndexOf(PropNames, "GuiAcBtnCancelTxt"))
        Me.cmdClose.Text = ControlTexts(Array.IndexOf(PropNames, "GuiAcBtnCloseTxt"))

        Me.ToolTip1.SetToolTip(Me.cmdOk, ControlTexts(Array.IndexOf(PropNames, "GuiAcBtnOKToolTipTxt")))
        Me.ToolTip1.SetToolTip(Me.cmdApply, ControlTexts(Array.IndexOf(PropNames, "GuiAcBtnApplyToolTipTxt")))
        Me.ToolTip1.SetToolTip(Me.cmdCancel, ControlTexts(Array.IndexOf(PropNames, "GuiAcBtnCancelToolTipTxt")))
        Me.ToolTip1.SetToolTip(Me.cmdClose, ControlTexts(Array.IndexOf(PropNames, "GuiAcBtnCloseToolTipTxt")))
    End Sub

    ''' <summary>
    ''' With no node, the defaults give an editable but locked view: OK, Apply and Cancel are
    ''' visible, OK and Apply are disabled, and Cancel becomes the default button.
    ''' </summary>
    Private Sub UpdateActionButtons(ByVal aNode As IGUINavigationNode, ByVal aRootNode As IGUINavigationNode)
        Dim lDirectMode As Boolean = False
        Dim lHasEditDocument As Boolean = True
        Dim lLocked As Boolean = True
        Dim lDisabled As Boolean = Not lLocked
        If aNode IsNot Nothing Then
            lDirectMode = aNode.IsDirectMode
            lLocked = aNode.IsLocked(m_UserLevel) Or m_Locked
            If aRootNode IsNot Nothing Then
                lHasEditDocument = aRootNode.HasEditableParameters(m_UserLevel, NodeChildOption.CheckOnlyChildren)
            End If
        End If

        ' Worked case: a node in direct mode gives bEditable False, which hides OK, Apply and
        ' Cancel and shows only Close, whatever the lock state.
        Dim bEditable As Boolean = Not (lDirectMode) And lHasEditDocument
        ' Despite its name, lDisabled holds the enabled state for OK and Apply, which is true only
        ' when neither the node nor the area is locked.
        lDisabled = Not lLocked

        Me.cmdOk.Visible = bEditable
        Me.cmdApply.Visible = bEditable
        Me.cmdCancel.Visible = bEditable
        Me.cmdClose.Visible = Not bEditable
        Me.cmdOk.Enabled = lDisabled
        Me.cmdApply.Enabled = lDisabled
        Me.cmdCancel.Enabled = True
        Me.cmdClose.Enabled = True
        ' Only one visible, usable button should be the default. OK takes the role when possible;
        ' otherwise whichever of Cancel or Close is visible does.
        If Me.cmdOk.Visible And Me.cmdOk.Enabled Then
            Me.cmdOk.NotifyDefault(True)
            Me.cmdCancel.NotifyDefault(False)
            Me.cmdClose.NotifyDefault(False)
        Else
            Me.cmdOk.NotifyDefault(False)
            Me.cmdCancel.NotifyDefault(Me.cmdCancel.Visible)
            Me.cmdClose.NotifyDefault(Me.cmdClose.Visible)
        End If
    End Sub

    Private Sub UpdateActionButtonsBackcolor(ByVal aColor As Color)
        Me.cmdOk.BackColor = aColor
        Me.cmdApply.BackColor = aColor
        Me.cmdCancel.BackColor = aColor
        Me.cmdClose.BackColor = aColor
    End Sub

    Private Sub UpdateActionButtonsForecolor(ByVal aColor As Color)
        Me.cmdOk.ForeColor = aColor
        Me.cmdApply.ForeColor = aColor
        Me.cmdCancel.ForeColor = aColor
        Me.cmdClose.ForeColor = aColor
    End Sub

    ''' <summary>
    ''' Each key is handled on its own. Unknown keys raise a warning event, and known keys whose
    ''' value cannot be used raise an error event naming the ActionAreaButtons table.
    ''' </summary>
    Private Sub SetConfiguration(ByVal aConfEntries As Hashtable, ByVal applPath As String)
        For Each lEntryName As String In aConfEntries.Keys
            Dim bProcessed As Boolean = False
            Dim bUnknown As Boolean = False
            Select Case lEntryName
                Case "BACKCOLOR"
                    Dim lColor As Color = CGUIHelpers.ColorFromConfiguration(aConfEntries(lEntryName).ToString)
                    ' An empty colour from ColorFromConfiguration counts as an invalid value, so
                    ' nothing is changed and the error path below runs.
                    If Not lColor.IsEmpty Then
                        Me.BackColor = lColor
                        bProcessed = True
                    End If
                Case "BUTTON_BACKCOLOR"
                    Dim lColor As Color = CGUIHelpers.ColorFromConfiguration(aConfEntries(lEntryName).ToString)
                    If Not lColor.IsEmpty Then
                        Me.UpdateActionButtonsBackcolor(lColor)
                        bProcessed = True
                    End If
                Case "BUTTON_FORECOLOR"
                    Dim lColor As Color = CGUIHelpers.ColorFromConfiguration(aConfEntries(lEntryName).ToString)
                    If Not lColor.IsEmpty Then
                        Me.UpdateActionButtonsForecolor(lColor)
                        bProcessed = True
                    End If
                Case "IGNORE_DISABLING"
                    Dim sValue As String = aConfEntries(lEntryName).ToString.Trim
                    ' Only "True" or "False", in any case and with surrounding spaces ignored, are
                    ' accepted; anything else, such as "1", is reported as invalid.
                    If String.Compare(sValue, Boolean.FalseString, True) = 0 _
                        Or String.Compare(sValue, Boolean.TrueString, True) = 0 Then
                        m_IgnoreDisabling = CType(sValue, Boolean)
                        bProcessed = True
                    End If
                Case Else
                    bUnknown = True
            End Select

            If Not bProcessed Then
                Dim sControlName As String = System.Enum.GetName(GetType(TableNames), TableNames.ActionAreaButtons)
                If bUnknown Then
                    ChangedGUI(New CGUIControlEventData(String.Format(CGUIMessages.Item(CGUIMessages.Keys.UnknownConfigEntry), sControlName, lEntryName), System.Reflection.MethodBase.GetCurrentMethod, ITracer.RTSeverity.warning), Me)
                Else
                    ChangedGUI(New CGUIControlEventData(String.Format(CGUIMessages.Item(CGUIMessages.Keys.InvalidConfigValue), sControlName, lEntryName), System.Reflection.MethodBase.GetCurrentMethod, ITracer.RTSeverity.error), Me)
                End If
            End If
        Next
    End Sub

    Private Sub ChangedGUIButtonClicked(ByVal aButtonID As ActionAreaButton)
        ' The previous cursor is put back in Finally, so the wait cursor is cleared even if a
        ' handler of the click event throws.
        Dim lOldCursor As Cursor = Me.Cursor

        Try
            Me.Cursor = Cursors.WaitCursor
            Dim lEventData As New CActionAreaEventData(GUIEventCodes.ActionAreaBtnClicked, aButtonID)
            ChangedGUI(lEventData, Me)
        Finally
            Me.Cursor = lOldCursor
        End Try
    End Sub

#End Region

#Region " Overrided methods of CGUIColleague "

    ''' <summary>
    ''' Every path returns UNDEFINED; the work is done through side effects on the buttons and the
    ''' stored state.
    ''' </summary>
    Public Overrides Function UpdateGUI(ByVal aEventData As CGUIEventData) As CGUIEventData.eResult
        Const CLocked As Boolean = False
        Const CUnlocked As Boolean = True

        Dim lResult As CGUIEventData.eResult = CGUIEventData.eResult.UNDEFINED

        Dim lEventID As Integer = aEventData.EventId

        Select Case lEventID
            Case GUIEventCodes.UserLevelChanged
                Dim lUserEvenData As CGUIControlEventData
                lUserEvenData = CType(aEventData, CGUIControlEventData)
                Me.m_UserLevel = lUserEvenData.UserLevel
                UpdateActionButtons(Me.m_SelectedNode, Me.m_NavigationRootNode)
            Case GUIEventCodes.Lock
                m_Locked = True
                UpdateActionButtons(Me.m_SelectedNode, Me.m_NavigationRootNode)
            Case GUIEventCodes.Unlock
                m_Locked = False
                UpdateActionButtons(Me.m_SelectedNode, Me.m_NavigationRootNode)
            Case GUIEventCodes.Disable
                ' CLocked is False, so after Disable the control stays enabled only when
                ' IGNORE_DISABLING was configured true.
                Me.Enabled = CLocked Or Me.m_IgnoreDisabling
            Case GUIEventCodes.Enable
                ' CUnlocked is True, so Enable always re-enables the control.
                Me.Enabled = CUnlocked Or Me.m_IgnoreDisabling
            Case GUIEventCodes.NavigationTreeRootNode
                Dim lNavEventdata As CNavigationAreaEventData
                lNavEventdata = CType(aEventData, CNavigationAreaEventData)
                ' Only stored here; the buttons are refreshed with it on the next selection, lock
                ' or user-level event.
                Me.m_NavigationRootNode = lNavEventdata.NavigationNode
            Case GUIEventCodes.NavigationNodeSelected
                Dim lNavEventdata As CNavigationAreaEventData
                Dim lOldDocNode As IGUINavigationNode

                lNavEventdata = CType(aEventData, CNavigationAreaEventData)

                If lNavEventdata Is Nothing Then
                    Return lResult
                End If

                With lNavEventdata
                    lOldDocNode = lNavEventdata.NavigationNode
                    Me.m_SelectedNode = lNavEventdata.NavigationNode

                    UpdateActionButtons(Me.m_SelectedNode, Me.m_NavigationRootNode)
                End With
            Case GUIEventCodes.GUIStarted
                Dim lACEventdata As CGUIControlEventData
                lACEventdata = CType(aEventData, CGUIControlEventData)
                GetDictionaryText(lACEventdata.GUIDataServer)
            Case GUIEventCodes.GUIConfigRequested
                Dim lACEventdata As CActionAreaEventData
                lACEventdata = CType(aEventData, CActionAreaEventData)
                GetDictionaryText(lACEventdata.GUIDataServer)
                ' Captions and button state are refreshed before the configuration entries are
                ' applied, so configured colours are set after the dictionary texts.
                UpdateActionButtons(Me.m_SelectedNode, Me.m_NavigationRootNode)
                If lACEventdata.ConfigurationEntries IsNot Nothing _
                    AndAlso lACEventdata.ConfigurationEntries.Count > 0 Then
                    Dim lGUIMirror As IGUIMirror
                    ' The mirror is read only when there are entries to apply.
                    lGUIMirror = lACEventdata.GUIDataServer.Mirror
                    Me.SetConfiguration(lACEventdata.ConfigurationEntries, lGUIMirror.Environment.ApplicationPath)
                End If
        End Select
        Return lResult
    End Function

#End Region

#Region " CActionArea control events "

    Private Sub CActionArea_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SizeChanged
        ' Centres the buttons vertically and moves them one pixel down: for a height of 40 and a
        ' button height of 23, (40 - 23) / 2 = 8.5, which CInt rounds to even as 8, so the top is
        ' 9.
        Dim lTop As Integer = CInt((Me.Height - Me.cmdApply.Height) / 2) + 1
        Me.cmdApply.Top = lTop
        Me.cmdCancel.Top = lTop
        Me.cmdOk.Top = lTop
        Me.cmdClose.Top = lTop
    End Sub

    Private Sub CActionArea_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        ' Sends an event with an empty message so that the mediator is told the control has been
        ' disposed.
        ChangedGUI(New CGUIControlEventData("", System.Reflection.MethodBase.GetCurrentMethod), Me)
    End Sub
#End Region

#Region " Button click events "

    Private Sub cmdOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        ChangedGUIButtonClicked(ActionAreaButton.OK)
    End Sub


    Private Sub cmdApply_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdApply.Click
        ChangedGUIButtonClicked(ActionAreaButton.Apply)
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ChangedGUIButtonClicked(ActionAreaButton.Cancel)
    End Sub

    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        ' Close_ is the enum member for the Close button, so every button click goes through the
        ' same cursor-and-notify path.
        ChangedGUIButtonClicked(ActionAreaButton.Close_)
    End Sub

#End Region

End Class
End Namespace
