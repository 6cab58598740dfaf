' Hosts one data control, either a CSimpleParametersView grid or an external IGUIDataControl, with
' a hidden message label centred over it. The two-argument constructor picks the kind through
' IsExternal. After that, each forwarding member checks the external reference first, then the
' grid, and falls back to a default when neither is set. Locked and Enabled are kept as the
' panel's own flags and pushed to the grid's Locked, while the external control's Enabled is
' driven by Locked alone. When the hosted control is disposed, the panel disposes itself unless
' m_Disposing is set.
Imports MIDETRA.DTM.GUI.Interface
Imports MIDETRA.DTM.GUI.Interface.Remoting
Imports ICS.DTM.GUI.ParameterGrid
Imports System.Windows.Forms
Imports System.Drawing
Imports System.ComponentModel
Imports System.Globalization
Namespace ApplicationArea
Public Class CApplPanel

    Public Sub New()
        MyBase.New()

        InitializeComponent()

        ' The label is added before any hosted control, which puts it ahead of that control in
        ' z-order, so it can show over a docked-fill control.
        m_MessageLabel = New CMsgLabel
        Me.Controls.Add(m_MessageLabel)

    End Sub

    Public Sub New(ByVal aContainedControl As IGUIDataControl, ByVal aBorderStyle As Windows.Forms.BorderStyle)

        ' Runs the parameterless constructor first, so the message label exists before the hosted
        ' control is attached.
        MyClass.New()

        PostInitializeComponent(aContainedControl, aBorderStyle)

    End Sub

#Region " Control Contact "
    Private WithEvents m_ContainedControl As Windows.Forms.Control
    Private WithEvents m_ContainedParameterGrid As CSimpleParametersView

    ''' <summary>
    ''' With Nothing passed, the panel stays empty and the border style is not applied. A
    ''' non-external FormControl must be a CSimpleParametersView, or CType throws
    ''' InvalidCastException.
    ''' </summary>
    Private Sub PostInitializeComponent(ByVal aContainedControl As IGUIDataControl, ByVal aBorderStyle As Windows.Forms.BorderStyle)

        If Not aContainedControl Is Nothing Then
            If Not aContainedControl.IsExternal Then
                m_ContainedParameterGrid = CType(aContainedControl.FormControl, CSimpleParametersView)
            Else
                m_ContainedIExternGUIControl = aContainedControl
            End If

            ' Set for both kinds, so the WithEvents Disposed handler and the colour, font and
            ' TabStop forwarding work for either.
            m_ContainedControl = aContainedControl.FormControl

            If Not m_ContainedControl Is Nothing Then
                m_ContainedControl.Dock = Windows.Forms.DockStyle.Fill
                Me.Controls.Add(m_ContainedControl)
                ' Keeps the width and takes the hosted control's height; Dock Fill then sizes the
                ' control to the client area.
                Me.ClientSize = New Size(Me.Width, m_ContainedControl.Height)
            End If
            BorderStyle = aBorderStyle
        End If
    End Sub
#End Region

#Region " Position Message Label "
    Private Sub UpdateMsgLabelSize()

        Dim lX As Integer
        Dim lY As Integer

        If m_MessageLabel Is Nothing Then Exit Sub
        If Not m_MessageLabel.Visible Then Exit Sub

        ' Centres the label; for example, a 200x100 client area and an 80x20 label give (60, 40).
        ' A label wider or taller than the panel is clamped to 0 on that axis.
        lX = (Me.ClientSize.Width - m_MessageLabel.Size.Width) \ 2
        lY = (Me.ClientSize.Height - m_MessageLabel.Size.Height) \ 2

        If lX < 0 Then lX = 0
        If lY < 0 Then lY = 0

        m_MessageLabel.Location = New Point(lX, lY)

    End Sub
#End Region

#Region " Update Locked/Enabled State of contained Parameter Grids "
    ''' <summary>
    ''' Unlocking does not by itself re-enable anything: the external control becomes enabled and
    ''' the grid becomes unlocked only while the panel's own Enabled flag is True.
    ''' </summary>
    Private Sub UpdateLocked(ByVal aLocked As Boolean)
        If Not m_ContainedIExternGUIControl Is Nothing Then
            If m_ContainedControl Is Nothing Then Exit Sub
            If Not aLocked Then
                ' aLocked is False in this branch, so this reduces to the panel's Enabled flag.
                m_ContainedControl.Enabled = Me.Enabled And Not aLocked
            Else
                m_ContainedControl.Enabled = False
            End If

        ElseIf Not m_ContainedParameterGrid Is Nothing Then
            If Not aLocked Then
                m_ContainedParameterGrid.Locked = (Not Me.Enabled) Or aLocked
            Else
                m_ContainedParameterGrid.Locked = True
            End If
        End If

    End Sub
    ''' <summary>
    ''' The external control is left alone here. The grid is locked while the panel is disabled, and
    ''' on enabling it follows m_Locked; for example, with Locked True, setting Enabled to True
    ''' leaves the grid locked.
    ''' </summary>
    Private Sub UpdateEnabled(ByVal aEnabled As Boolean)

        If Not m_ContainedIExternGUIControl Is Nothing Then
            ' NichtS zu tun

        ElseIf Not m_ContainedParameterGrid Is Nothing Then
            If aEnabled Then
                m_ContainedParameterGrid.Locked = (Not aEnabled) Or m_Locked
            Else
                m_ContainedParameterGrid.Locked = True
            End If
        End If

    End Sub
#End Region

#Region " Forwarding to contained Parameter Grids "
    ''' <summary>
    ''' Returns True when nothing is hosted and False when closing fails. A control that throws is
    ''' disposed and let go, and the panel stays to show the message in its place.
    ''' </summary>
    Public Function Close() As Boolean
        If Not m_ContainedIExternGUIControl Is Nothing Then
            Try
                Return m_ContainedIExternGUIControl.Close()
            Catch lException As Exception
                If Not m_ContainedControl Is Nothing Then
                    If Not m_ContainedControl.IsDisposed Then
                        ' Keeps the Disposed handler from disposing the panel, so the panel
                        ' survives to show the error text.
                        m_Disposing = True
                        m_ContainedControl.Dispose()
                        m_Disposing = False
                    End If
                End If
                ' Clearing the reference makes later forwarding calls take their no-control
                ' defaults.
                m_ContainedIExternGUIControl = Nothing
                If Not m_MessageLabel Is Nothing Then
                    m_MessageLabel.ShowErrorMessage(lException.Message)
                End If
            End Try
            ' Reached only after an exception, because a successful Close returns from inside the
            ' Try.
            Return False
        End If
        If Not m_ContainedParameterGrid Is Nothing Then
            Try
                Return m_ContainedParameterGrid.Close()
            Catch lException As Exception
                If Not m_ContainedControl Is Nothing Then
                    If Not m_ContainedControl.IsDisposed Then
                        m_Disposing = True
                        m_ContainedControl.Dispose()
                        m_Disposing = False
                    End If
                End If
                m_ContainedParameterGrid = Nothing
                If Not m_MessageLabel Is Nothing Then
                    m_MessageLabel.ShowErrorMessage(lException.Message)
                End If
            End Try
            Return False
        End If
        Return True
    End Function

    Public Function ValidateParameters() As Boolean
        If Not m_ContainedIExternGUIControl Is Nothing Then
            ' External controls are not validated here and always count as valid.
            Return True
        End If
        If m_ContainedParameterGrid Is Nothing Then
            ValidateParameters = True
        Else
            Return m_ContainedParameterGrid.ValidateParameters(False)
        End If
    End Function

    Public Function UpdateNodeItems() As Boolean
        If Not m_ContainedIExternGUIControl Is Nothing Then
            ' External controls get a full UpdateData, whereas the grid gets its own node-item
            ' refresh.
            m_ContainedIExternGUIControl.UpdateData()
            Return True
        End If
        If Not m_ContainedParameterGrid Is Nothing Then
            m_ContainedParameterGrid.UpdateNodeItems()
            Return True
        End If
        Return True
    End Function

    Public Function UpdateNodeItemStates(ByVal aCyclicUpdate As Boolean) As Boolean
        If Not m_ContainedIExternGUIControl Is Nothing Then
            ' aCyclicUpdate reaches only the grid; the external control does the same full refresh
            ' in both cases.
            m_ContainedIExternGUIControl.UpdateData()
            Return True
        End If
        If Not m_ContainedParameterGrid Is Nothing Then
            m_ContainedParameterGrid.UpdateNodeItemStates(aCyclicUpdate)
            Return True
        End If
        Return True
    End Function

    Public Function UpdateParameterActionDone() As Boolean
        If Not m_ContainedIExternGUIControl Is Nothing Then
            Return True
        End If
        If Not m_ContainedParameterGrid Is Nothing Then
            m_ContainedParameterGrid.UpdateParameterActionDone()
            Return True
        End If
        Return True
    End Function

    Public Property CommunicationSet() As Boolean
        Get
            Return m_CommunicationSet
        End Get
        Set(ByVal aCommunicationSet As Boolean)
            ' Acts only on a change. The external control is told to refresh its data rather than
            ' being given the flag.
            If Me.m_CommunicationSet <> aCommunicationSet Then
                m_CommunicationSet = aCommunicationSet
                If Not m_ContainedIExternGUIControl Is Nothing Then
                    m_ContainedIExternGUIControl.UpdateData()
                ElseIf Not m_ContainedParameterGrid Is Nothing Then
                    m_ContainedParameterGrid.CommunicationSet = aCommunicationSet

                End If
            End If
        End Set
    End Property

    Public Property Language() As Integer
        Get
            Return m_Language
        End Get
        Set(ByVal aLanguage As Integer)
            ' aLanguage is a Windows LCID. For example, 1031 gives the three-letter name deu for
            ' the external control. An LCID unknown to the runtime makes the CultureInfo
            ' constructor throw, with m_Language already set.
            If m_Language <> aLanguage Then
                m_Language = aLanguage
                If Not m_ContainedIExternGUIControl Is Nothing Then
                    Dim lCultureInfo As CultureInfo
                    lCultureInfo = New CultureInfo(aLanguage)
                    m_ContainedIExternGUIControl.SetLanguage(lCultureInfo.ThreeLetterISOLanguageName)
                ElseIf Not m_ContainedParameterGrid Is Nothing Then
                    m_ContainedParameterGrid.Language = aLanguage
                End If
            End If
        End Set
    End Property

#End Region

    Private m_MessageLabel As CMsgLabel
    Private m_ContainedIExternGUIControl As IGUIDataControl

    Private m_CommunicationSet As Boolean
    Private m_Language As Integer
    Private m_Locked As Boolean
    Private m_UserLevel As Integer

    ''' <summary>
    ''' Prevents re-entry: Dispose disposes the hosted control, whose Disposed handler would
    ''' otherwise call Dispose again. Close sets it too, so that the panel outlives a failing control.
    ''' </summary>
    Private m_Disposing As Boolean

    ''' <summary>
    ''' Starts True, so UpdateEnabled first runs when Enabled is set to False.
    ''' </summary>
    Private m_Enabled As Boolean = True
    Public Property Locked() As Boolean
        Get
            Return m_Locked
        End Get
        Set(ByVal aLocked As Boolean)
            If m_Locked <> aLocked Then
                m_Locked = aLocked
                UpdateLocked(aLocked)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Only stored; it is not forwarded to either kind of hosted control.
    ''' </summary>
    Public Property UserLevel() As Integer
        Get
            Return m_UserLevel
        End Get
        Set(ByVal aUserLevel As Integer)
            If m_UserLevel <> aUserLevel Then
                m_UserLevel = aUserLevel
            End If
        End Set
    End Property

    Public Property Enabled() As Boolean
        Get
            Return m_Enabled
        End Get
        Set(ByVal aEnabled As Boolean)
            If m_Enabled <> aEnabled Then
                m_Enabled = aEnabled
                UpdateEnabled(aEnabled)
            End If
        End Set
    End Property

    <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Content)> _
    Public ReadOnly Property MessageLabel() As CMsgLabel
        Get
            Return m_MessageLabel
        End Get
    End Property
    ''' <summary>
    ''' Returns Nothing when no control is hosted, for example after a failed Close has cleared the
    ''' reference.
    ''' </summary>
    Public ReadOnly Property IGUIDataControl() As IGUIDataControl
        Get
            If Not m_ContainedIExternGUIControl Is Nothing Then
                Return m_ContainedIExternGUIControl
            ElseIf Not m_ContainedParameterGrid Is Nothing Then
                Return m_ContainedParameterGrid
            End If
        End Get
    End Property

    ''' <summary>
    ''' Delegates to the hosted control, reading False and ignoring writes when none is attached.
    ''' </summary>
    Public Property TabStop() As Boolean
        Get
            If m_ContainedControl Is Nothing Then Return False
            Return m_ContainedControl.TabStop
        End Get
        Set(ByVal Value As Boolean)
            If m_ContainedControl Is Nothing Then Exit Property
            If Value <> m_ContainedControl.TabStop Then
                m_ContainedControl.TabStop = Value
            End If

        End Set
    End Property

    Private Sub CApplPanel_BackColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.BackColorChanged
        If m_ContainedControl Is Nothing Then Exit Sub
        m_ContainedControl.BackColor = Me.BackColor
    End Sub

    Private Sub CApplPanel_FontChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.FontChanged
        If m_ContainedControl Is Nothing Then Exit Sub
        m_ContainedControl.Font = Me.Font
    End Sub

    ''' <summary>
    ''' Re-centres the label on every layout pass, so it follows resizes.
    ''' </summary>
    Private Sub CApplPanel_Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles Me.Layout
        UpdateMsgLabelSize()
    End Sub

    Private Sub m_ContainedControl_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_ContainedControl.Disposed
        ' A hosted control disposed from elsewhere takes the panel down with it.
        If Not m_Disposing Then Dispose()
    End Sub
End Class
End Namespace
