' Replacement of the outside assembly MIDETRA.DTM.GUI.Interface, written from its callers in src/:
' the interfaces between the control, its areas and the host, the shared helpers and the enums.
Imports MIDETRA.DTM.GUI.Interface.Remoting
Imports MIDETRA.DTM.Global.Tracing

Namespace Global.MIDETRA.DTM.GUI.[Interface]

    Public Interface IGUIControl
        Function Init(ByVal aGUIDataServer As Remoting.IGUIDataServer) As Boolean
        Function SetLanguage(ByVal LanguageId As Integer) As Boolean
        Sub Validate()
        Sub UpdateState(ByVal bUpdateState As Boolean)
        Function Disable() As Boolean
        Function Enable() As Boolean
        Function Lock() As Boolean
        Function UnLock() As Boolean
        Function SetCommunication(ByVal aSetCommunication As Boolean) As Boolean
        Function SetConnectionState(ByVal aConnectionState As Remoting.ConnectionStates) As Boolean
        Function SetCommunicationInProgressState(ByVal aCommunicationInProgressState As Remoting.CommunicationInProgressStates) As Boolean
        Function SetDataSourceState(ByVal aDataSourceState As Remoting.DataSourceStates) As Boolean
        Function SetInstanceDataSetState(ByVal aInstanceDataSetState As Remoting.InstanceDataSetStates) As Boolean
        Function SetUserLevel(ByVal aFDTUserRole As UserRoleStates, ByVal aUserLevel As Integer) As Boolean
        Function SetProcessProgress(ByVal aCommInvokeId As String, ByVal aPercent As Short, ByVal aIsCyclic As Boolean) As Boolean
        Function SetDoneReadParameter(ByVal astrCommRequestedByGuiId As String) As Boolean
        Function SetDoneWriteParameter(ByVal astrCommRequestedByGuiId As String) As Boolean
        Function SetDoneWriteAction(ByVal astrParameterActionId As String) As Boolean
        Function SetDoWriteAction() As Boolean
        Sub SetCyclicRefreshStopped(ByVal aCyclicRefreshContinued As Boolean, ByVal aCyclicRefreshId As String)
        Sub AllowFinalPrepareToRelease()
        ReadOnly Property SynchronizeInvoke() As System.ComponentModel.ISynchronizeInvoke
        Sub TraceMessage(ByVal aMessage As String, ByVal aMethod As System.Reflection.MethodBase, Optional ByVal aSeverity As ITracer.RTSeverity = ITracer.RTSeverity.cstrINFO)
        Sub TraceException(ByVal aEx As System.Exception, ByVal aMethod As System.Reflection.MethodBase)
        ReadOnly Property MiddleAreasPanel() As System.Windows.Forms.Panel
        ReadOnly Property GuiControlPanel() As System.Windows.Forms.Panel
    End Interface

    Public Interface IGUINotification
        Sub Exception(ByVal aException As System.Exception, ByVal aMethod As System.Reflection.MethodBase)
        Function Message(ByVal aMethod As System.Reflection.MethodBase, ByVal aMessage As String, _
                         Optional ByVal aTitle As String = Nothing, _
                         Optional ByVal aButtons As System.Windows.Forms.MessageBoxButtons = Nothing, _
                         Optional ByVal aIcon As System.Windows.Forms.MessageBoxIcon = System.Windows.Forms.MessageBoxIcon.Exclamation, _
                         Optional ByVal aDefButton As System.Windows.Forms.MessageBoxDefaultButton = Nothing, _
                         Optional ByVal aHelpFile As String = Nothing, _
                         Optional ByVal aHelpContext As String = Nothing) As System.Windows.Forms.DialogResult
        Sub Trace(ByVal aMessage As String, ByVal aMethod As System.Reflection.MethodBase, Optional ByVal aSeverity As ITracer.RTSeverity = ITracer.RTSeverity.Information)
        Function GetDictionaryTexts(ByVal aDictionary As String, ByVal aKeys() As String) As String()
        Sub SetParameterValue(ByVal aParameter As Remoting.IGUIParameter, ByVal aValue As String)
        Function DoParameterAction(ByVal aParameter As Remoting.IGUIParameter) As Boolean
    End Interface

    Public Interface IGUIStatusBar
        ReadOnly Property Panel() As Global.MIDETRA.DTM.GUI.Controls.StatusBar.CPanel
        ReadOnly Property Panel(ByVal aIndex As Integer) As Object
    End Interface

    Public Interface IGUIDataControl
        ReadOnly Property IsExternal() As Boolean
        ReadOnly Property FormControl() As System.Windows.Forms.Control
        Function Close() As Boolean
        Sub UpdateData()
        Sub SetLanguage(ByVal aLanguage As String)
    End Interface

    ''' <summary>
    ''' Shared helpers of the areas. The window messages are answered portably from the WinForms
    ''' controls themselves, so no theme and no native status bar are needed.
    ''' </summary>
    Public NotInheritable Class CGUIHelpers

        Public Const SB_GETRECT As Integer = &H40A
        Private Const SB_GETBORDERS As Integer = &H407
        Private Const SB_SETBKCOLOR As Integer = &H2001
        Private Const PBM_SETBARCOLOR As Integer = &H409

        Public Structure RECT
            Public left As Integer
            Public top As Integer
            Public right As Integer
            Public bottom As Integer
        End Structure

        Private Sub New()
        End Sub

        ''' <summary>
        ''' A colour name, #RRGGBB, #AARRGGBB, "R,G,B" or "A,R,G,B"; Color.Empty when unreadable.
        ''' </summary>
        Public Shared Function ColorFromConfiguration(ByVal aValue As String) As Color
            If aValue Is Nothing Then Return Color.Empty
            Dim text As String = aValue.Trim()
            Try
                If text.StartsWith("#") AndAlso (text.Length = 7 OrElse text.Length = 9) Then
                    Dim argb As Integer = Convert.ToInt32(text.Substring(1), 16)
                    If text.Length = 7 Then argb = argb Or &HFF000000
                    Return Color.FromArgb(argb)
                End If
                Dim parts() As String = text.Split(","c)
                If parts.Length = 3 Then
                    Return Color.FromArgb(Integer.Parse(parts(0).Trim()), Integer.Parse(parts(1).Trim()), Integer.Parse(parts(2).Trim()))
                ElseIf parts.Length = 4 Then
                    Return Color.FromArgb(Integer.Parse(parts(0).Trim()), Integer.Parse(parts(1).Trim()), Integer.Parse(parts(2).Trim()), Integer.Parse(parts(3).Trim()))
                End If
            Catch ex As FormatException
                Return Color.Empty
            Catch ex As OverflowException
                Return Color.Empty
            Catch ex As ArgumentException
                Return Color.Empty
            End Try
            Dim named As Color = Color.FromName(text)
            If named.IsKnownColor Then Return named
            Return Color.Empty
        End Function

        ''' <summary>
        ''' Shallow copy; the target is created when it is Nothing.
        ''' </summary>
        Public Shared Sub CopyHashTable(ByVal aSource As Hashtable, ByRef aDestination As Hashtable)
            If aDestination Is Nothing Then aDestination = New Hashtable
            If aSource Is Nothing Then Return
            For Each entry As DictionaryEntry In aSource
                aDestination(entry.Key) = entry.Value
            Next
        End Sub

        ''' <summary>
        ''' SB_SETBKCOLOR sets the status bar's colour, PBM_SETBKCOLOR and PBM_SETBARCOLOR the progress
        ''' bar's; lParam is a Win32 COLORREF. Returns 0 when the window or message is unknown.
        ''' </summary>
        Public Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
            Dim ctrl As Control = Control.FromHandle(hWnd)
            If ctrl Is Nothing Then Return 0
            Dim clr As Color = ColorTranslator.FromWin32(lParam)
            Select Case msg
                ' The stub sets the control's BackColor and returns 1, unlike the Win32
                ' SendMessage of SB_SETBKCOLOR (or PBM_SETBKCOLOR), which returns the previous
                ' background colour; a handle that belongs to no WinForms control gives 0 here.
                Case SB_SETBKCOLOR
                    ' The same number is PBM_SETBKCOLOR for a progress bar.
                    ctrl.BackColor = clr
                    Return 1
                ' The stub sets ForeColor and returns 1, unlike Win32 PBM_SETBARCOLOR, which
                ' returns the previous bar colour.
                Case PBM_SETBARCOLOR
                    ctrl.ForeColor = clr
                    Return 1
            End Select
            Return 0
        End Function

        ''' <summary>
        ''' SB_GETRECT: the client rectangle of panel wParam, laid out from the panel widths as the
        ''' status bar lays them out (2 pixels border, 3 pixels between panels).
        ''' </summary>
        Public Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wParam As Integer, ByRef lParam As RECT) As Integer
            ' The stub computes the rectangle from the panel widths with a fixed 2-pixel border
            ' and 3-pixel gap, rather than taking the rectangle the native status bar reports. For
            ' example, panels 100 and 50 wide give panel 1 a left of 2 + 100 + 3 = 105 and a right
            ' of 155.
            Dim bar As StatusBar = TryCast(Control.FromHandle(hWnd), StatusBar)
            If msg <> SB_GETRECT OrElse bar Is Nothing OrElse wParam < 0 OrElse wParam >= bar.Panels.Count Then Return 0
            Dim left As Integer = 2
            For i As Integer = 0 To wParam - 1
                left += bar.Panels(i).Width + 3
            Next
            lParam.left = left
            lParam.top = 2
            lParam.right = left + bar.Panels(wParam).Width
            lParam.bottom = 2 + bar.ClientSize.Height - 3
            Return 1
        End Function

        ''' <summary>
        ''' SB_GETBORDERS: horizontal border, vertical border and the gap between panels.
        ''' </summary>
        Public Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wParam As Integer, ByVal lParam As Integer()) As Integer
            ' The stub fills in the fixed values 0, 2 and 2 rather than the borders the native
            ' status bar reports for its current style.
            If msg <> SB_GETBORDERS OrElse lParam Is Nothing OrElse lParam.Length < 3 Then Return 0
            lParam(0) = 0
            lParam(1) = 2
            lParam(2) = 2
            Return 1
        End Function

        Public Shared Function IsWinXpOrGreater() As Boolean
            Return Environment.OSVersion.Platform = PlatformID.Win32NT AndAlso Environment.OSVersion.Version >= New Version(5, 1)
        End Function

        ''' <summary>
        ''' No visual-styles theme is used: the zero handle.
        ''' </summary>
        Public Shared Function GetWindowThemeByHandle(ByVal hWnd As IntPtr) As IntPtr
            Return IntPtr.Zero
        End Function

        ''' <summary>
        ''' Without a theme there is nothing to switch off.
        ''' </summary>
        Public Shared Function SetNoWindowTheme(ByVal hWnd As IntPtr) As Boolean
            Return True
        End Function

    End Class

    ''' <summary>
    ''' Trace texts of the configuration checks: {0} is the table, {1} the entry.
    ''' </summary>
    Public NotInheritable Class CGUIMessages

        Public Enum Keys
            DefaultValueUsed
            UnknownConfig
            UnknownConfigEntry
            InvalidConfigValue
            UnknownEntry01
            UnhandledEntry01
            UnknownConf
            UnknownConfType
            InvalidConfigurationEntryName
            InvalidConfigurationEntryValue
            ConfEntryInvalidAddedDefault
            ConfEntryNotFound
        End Enum

        Private Sub New()
        End Sub

        Public Shared ReadOnly Property Item(ByVal aKey As Keys) As String
            Get
                ' The texts follow the callers: each key is used by one area, for an unknown entry
                ' or for a known entry with an unusable value.
                Select Case aKey
                    Case Keys.DefaultValueUsed, Keys.UnknownConfigEntry, Keys.UnknownEntry01, Keys.UnknownConfType, _
                         Keys.InvalidConfigurationEntryName, Keys.ConfEntryInvalidAddedDefault
                        Return "Table {0}: unknown entry {1}."
                    Case Else
                        Return "Table {0}: entry {1} has an invalid value."
                End Select
            End Get
        End Property

    End Class

    Public Enum TableNames
        Configuration
        Companies
        DeviceCommands
        DeviceCommandGroupUsages
        DeviceCommandContents
        ActionAreaButtons
        StatusBarButtons
    End Enum

    Public Enum ToolBarOption
        IGNORE_DISABLING
        CYCLIC_REFRESH_SECONDS
    End Enum

    ''' <summary>The user roles of the frame application.</summary>
    Public Enum UserRoleStates
        None
        Observer
        [Operator]
        Maintenance
        PlanningEngineer
        Administrator
        OEMService
    End Enum

    Public Enum ActionAreaButton
        OK
        Apply
        Cancel
        Close_
        Simulate
    End Enum

    Public Enum ParameterState
        Initial
        ValidModified
        InvalidModified
        NotSupported
        Fixed
        NoCacheInMemoryMirror
    End Enum

    Public Enum ParameterSource
        Undefined
        Device
        Control
        CONFIGURATION
    End Enum

End Namespace
