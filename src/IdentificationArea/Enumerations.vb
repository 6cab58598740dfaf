' Declares the enumerations for the identification area, toolbar, navigation area and status bar,
' each in its own namespace.
#Region "  IdentificationArea Enumerations "

Namespace IdentificationArea

    ''' <summary>
    ''' Each member takes the matching System.Drawing.ContentAlignment value, so a value converts to
    ''' ContentAlignment by a plain cast; other alignments from that type have no member here.
    ''' </summary>
    Public Enum HorizontalContentAlignment
        MiddleCenter = System.Drawing.ContentAlignment.MiddleCenter
        MiddleLeft = System.Drawing.ContentAlignment.MiddleLeft
        MiddleRight = System.Drawing.ContentAlignment.MiddleRight
    End Enum

End Namespace

#End Region


#Region " ToolBar Enumeration "

Namespace ToolBar

    ''' <summary>
    ''' Values run from 0 to 10 in declaration order, with the three separators at 8 to 10.
    ''' </summary>
    Public Enum ToolBarButtons
        ShowNavigationArea
        ShowIdentArea
        ReadParameter
        WriteParameter
        CyclicRefresh
        PrintParameter
        OpenHelp
        OpenManual
        Separator1
        Separator2
        Separator3
    End Enum

End Namespace

#End Region

#Region " NavigationArea Enumeration "

Namespace NavigationArea


    ''' <summary>
    ''' Declaration order gives None 0 through ExpandedInvalidModifiedSelected 20.
    ''' CComponents.GetTreeNodeImage maps each member by name, and a new member would fall to its
    ''' Case Else image at index 0.
    ''' </summary>
    Public Enum TreeNodeStates
        None
        Initial
        InitialSelected
        LeafInitial
        LeafInitialSelected
        LeafValidModified
        LeafValidModifiedSelected
        LeafInvalidModified
        LeafInvalidModifiedSelected
        CollapsedInitial
        CollapsedInitialSelected
        CollapsedValidModified
        CollapsedValidModifiedSelected
        CollapsedInvalidModified
        CollapsedInvalidModifiedSelected
        ExpandedInitial
        ExpandedInitialSelected
        ExpandedValidModified
        ExpandedValidModifiedSelected
        ExpandedInvalidModified
        ExpandedInvalidModifiedSelected
    End Enum

    Public Enum NodeDataSetStates
        None
        Initial
        DataLoaded
        ValidModified
        InvalidModified
    End Enum


End Namespace
#End Region

#Region " StatusBar Enumerations "

Namespace StatusBar


    ''' <summary>
    ''' Panels are numbered from 0 (Connection) to 8 (Progress) in declaration order.
    ''' </summary>
    Public Enum StatusBarPanels
        Connection
        CommunicationInProgress
        DataSource
        InstanceDataSet
        ModifiedInDevice
        DirectMode
        DeviceDiagnosis
        UserRole
        Progress
    End Enum

    Public Enum ProgressStates
        None
        ProgressActive
        Invisible
        Visible
    End Enum

    Public Enum DirectModeStates
        None
        DirectModeActive
    End Enum

    Public Enum ModifiedInDeviceStates
        None
        ModifiedInDevice
    End Enum

    Public Enum DeviceDiagnosisStates
        None
        Failure
        FuncCheck
        OffSpec
        Maintenance
        Valid
        Inactive
    End Enum


End Namespace
#End Region
