' Builds and drives a status bar control: a colored status bar with nine Windows Forms panels in
' fixed order, mirrored by CPanel objects in m_Panels whose configured states carry text, tooltip
' and icons taken from an ImageList. UpdateGUI turns mediator events into panel states. CPanel
' StateChanged and PanelPropertyChanged events then push icon, text, tooltip and minimum width
' into the Windows Forms panel whose index equals the panel type's numeric value, so the add order
' in PostInitializeComponent must match StatusBarPanels. A 500 ms timer animates the communication
' icon, and configuration entries adjust colors, borders and visual styles.
#Region " Imports "

Option Strict On
Option Explicit On
Option Infer Off

Imports MIDETRA.DTM.GUI.Pattern.Mediator
Imports MIDETRA.DTM.GUI.Interface
Imports MIDETRA.DTM.GUI.Interface.Remoting

#End Region

Namespace StatusBar

  ''' <summary>
  ''' ExpandableObjectConverter lets a property grid expand this control's public properties, such
  ''' as Panels, into their members instead of showing a single value.
  ''' </summary>
  <System.ComponentModel.TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))> _
  Public Class CStatusBar

#Region " Types "

    ''' <summary>
    ''' One registered picture for a panel state, keyed by the triple panel type, state value and
    ''' icon index. Index 0 is the primary icon of a state and index 1 the second one. The lookup in
    ''' CImageCollection matches on this triple.
    ''' </summary>
    Friend Class CImage
      ''' <summary>
      ''' Nothing assigned to an Integer is 0, so an image built with the three-argument constructor
      ''' sits in icon slot 0, which is the slot the two-key lookup searches.
      ''' </summary>
      Private m_IconIndex As Integer = Nothing
      Private m_AnimatedIcon As Boolean
      Private m_Image As System.Drawing.Image = Nothing
      ''' <summary>
      ''' Nothing here yields the enum's zero value until a constructor overwrites it.
      ''' </summary>
      Private m_PanelType As StatusBarPanels = Nothing
      Private m_StateEnum As Integer = Nothing

      ''' <summary>
      ''' Registers a primary image: IconIndex stays 0 and AnimatedIcon stays False.
      ''' </summary>
      Friend Sub New(ByVal panelType As StatusBarPanels, ByVal stateEnumIndex As Integer, ByVal image As System.Drawing.Image)
        m_PanelType = panelType
        m_StateEnum = stateEnumIndex
        m_Image = image
      End Sub

      ''' <summary>
      ''' Registers an image in an explicit icon slot. The initializers use slot 1 for the second
      ''' icon of combined states, and the rotated communication icon is registered with the
      ''' animated flag set.
      ''' </summary>
      Friend Sub New(ByVal panelType As StatusBarPanels, ByVal stateEnumIndex As Integer, ByVal aIconIndex As Integer, ByVal aAnimatedIcon As Boolean, ByVal image As System.Drawing.Image)
        m_PanelType = panelType
        m_StateEnum = stateEnumIndex
        m_Image = image
        m_IconIndex = aIconIndex
        m_AnimatedIcon = aAnimatedIcon
      End Sub

      Friend Property PanelType() As StatusBarPanels
        Get
          Return m_PanelType
        End Get
        Set(ByVal Value As StatusBarPanels)
          m_PanelType = Value
        End Set
      End Property

      Friend Property State() As Integer
        Get
          Return m_StateEnum
        End Get
        Set(ByVal Value As Integer)
          m_StateEnum = Value
        End Set
      End Property

      Friend Property Image() As System.Drawing.Image
        Get
          Return m_Image
        End Get
        Set(ByVal Value As System.Drawing.Image)
          m_Image = Value
        End Set
      End Property

      Friend Property IconIndex() As Integer
        Get
          Return m_IconIndex
        End Get
        Set(ByVal Value As Integer)
          m_IconIndex = Value
        End Set
      End Property

      Friend Property AnimatedIcon() As Boolean
        Get
          Return m_AnimatedIcon
        End Get
        Set(ByVal Value As Boolean)
          m_AnimatedIcon = Value
        End Set
      End Property

    End Class  'CImage

    ''' <summary>
    ''' Flat list of CImage entries searched linearly. The initializers add entries before they
    ''' convert them into icons, so an entry must be present before GetIcon asks for it.
    ''' </summary>
    Friend Class CImageCollection
      Inherits System.Collections.CollectionBase

      ''' <summary>
      ''' Holds the item most recently returned by a lookup or passed to Add.
      ''' </summary>
      Private m_curItem As CImage = Nothing

      ''' <summary>
      ''' Positional access through CollectionBase. An index outside 0..Count-1 raises
      ''' ArgumentOutOfRangeException, and the cast fails if a foreign object was stored.
      ''' </summary>
      Default Friend Property Item(ByVal index As Integer) As CImage
        Get
          m_curItem = CType(Me.List(index), CImage)
          Return m_curItem
        End Get
        Set(ByVal Value As CImage)
          Me.List(index) = Value
        End Set
      End Property

      ''' <summary>
      ''' Shortcut for the primary icon of a state: delegates with icon index 0.
      ''' </summary>
      Default Friend ReadOnly Property Item(ByVal aPanelType As StatusBarPanels, ByVal aStateIdx As Integer) As CImage
        Get
          Return Me.Item(aPanelType, aStateIdx, 0)
        End Get
      End Property

      ''' <summary>
      ''' Scans in insertion order and returns the first entry whose panel type, state and icon
      ''' index all match, or Nothing when none does. With duplicates, the earlier entry wins. For
      ''' example, DataSource/DeviceAndInstanceDB has entries at slots 0 and 1, so asking for slot 1
      ''' returns the second image, while a single-image state returns Nothing for slot 1.
      ''' </summary>
      Default Friend ReadOnly Property Item(ByVal aPanelType As StatusBarPanels, ByVal aStateIdx As Integer, ByVal aIconIndex As Integer) As CImage
        Get
          m_curItem = Nothing
          For Each image As CImage In Me.List
            If image.PanelType = aPanelType AndAlso _
               image.State = aStateIdx AndAlso _
               image.IconIndex = aIconIndex Then
              m_curItem = image
              Exit For
            End If
          Next
          Return m_curItem
        End Get
      End Property

      ''' <summary>
      ''' Returns the zero-based position that the underlying list assigned to the new entry.
      ''' </summary>
      Friend Function Add(ByVal image As CImage) As Integer
        Add = Me.List.Add(image)
        m_curItem = image
      End Function

      Friend Sub Remove(ByVal value As CImage)
        Me.List.Remove(value)
      End Sub

    End Class  'CImages

#End Region

#Region " Declarations & Properties "

    ''' <summary>
    ''' Passed by every panel initializer as the second argument of CPanel.SetMinWidth.
    ''' </summary>
    Private Const MinPanelTextWidth As Integer = 70
    ''' <summary>
    ''' Upper bound in pixels that AdjustStatusBarPanelWidth applies to a content-sized panel,
    ''' unless the panel's MinWidth is larger.
    ''' </summary>
    Private Const cMaxPanelWidth As Integer = 200

    ''' <summary>
    ''' WithEvents wires m_Panels_StateChanged and m_Panels_PanelPropertyChanged as soon as the
    ''' collection is assigned in the constructor.
    ''' </summary>
    Private WithEvents m_Panels As CPanelCollection
    ''' <summary>
    ''' Remembers whether the Connection panel was last in ConfigurationFound, so ChangedGUIPanel
    ''' notifies colleagues only when that condition flips.
    ''' </summary>
    Private m_ValidConnected As Boolean
    ''' <summary>
    ''' Images registered per panel state during initialization. GetIcon reads them to build state
    ''' icons.
    ''' </summary>
    Private m_Images As CImageCollection

    Private m_Disposed As Boolean = False

    ''' <summary>
    ''' Win32 DestroyIcon, used by GetIcon to release the icon handle that Bitmap.GetHicon
    ''' allocates.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("user32.dll", EntryPoint:="DestroyIcon")> _
    Private Shared Function DestroyIcon(ByVal handle As System.IntPtr) As Boolean
    End Function

#End Region

#Region " Constructor "

    ''' <summary>
    ''' Both collections must exist before PostInitializeComponent runs, because InitializePanels
    ''' fills m_Panels and the panel initializers fill m_Images.
    ''' </summary>
    Public Sub New()
      MyBase.New()

      'add bitmaps to images
      'Note: all the images have to be added sequencially, otherwise the lookup will not return the images
      m_Images = New CImageCollection

      ' Assigning the WithEvents field here attaches the panel event handlers before any CPanel is
      ' added.
      m_Panels = New CPanelCollection

      'This call is required by the Windows Form Designer.
      InitializeComponent()

      'Add any initialization after the InitializeComponent() call
      PostInitializeComponent()
    End Sub

#End Region

#Region " Properties and Methods "

    Public ReadOnly Property Panels() As CPanelCollection
      Get
        Return Me.m_Panels
      End Get
    End Property

#End Region

#Region " Private Members "

    ''' <summary>
    ''' Post initialize component
    ''' </summary>
    Private Sub PostInitializeComponent()
      ' The nine StatusBarPanel objects are added in the order Connection,
      ' CommunicationInProgress, DataSource, InstanceDataSet, ModifiedInDevice, DirectMode,
      ' DeviceDiagnosis, UserRole, Progress. Handlers later address them as
      ' m_Statusbar.Panels(CInt(panelType)), so this order has to track the numeric values of
      ' StatusBarPanels.
      m_Statusbar = New CColoredStatusbar
      ProgressBar1 = New System.Windows.Forms.ProgressBar

      ' AutoSize None keeps the width fixed. AdjustStatusBarPanelWidth switches it to Contents
      ' only briefly to measure text.
      Me.m_PnlConnection = New System.Windows.Forms.StatusBarPanel()
      m_PnlConnection.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.None
      m_Statusbar.Panels.Add(m_PnlConnection)

      Me.m_PnlCommunicationInProgress = New System.Windows.Forms.StatusBarPanel()
      m_PnlCommunicationInProgress.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.None
      m_Statusbar.Panels.Add(m_PnlCommunicationInProgress)

      Me.m_PnlDataSource = New System.Windows.Forms.StatusBarPanel()
      m_PnlDataSource.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.None
      m_Statusbar.Panels.Add(m_PnlDataSource)

      Me.m_PnlInstanceDataSet = New System.Windows.Forms.StatusBarPanel()
      m_PnlInstanceDataSet.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.None
      m_Statusbar.Panels.Add(m_PnlInstanceDataSet)

      Me.m_PnlModifiedInDevice = New System.Windows.Forms.StatusBarPanel()
      m_PnlModifiedInDevice.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.None
      m_Statusbar.Panels.Add(m_PnlModifiedInDevice)

      Me.m_PnlDirectMode = New System.Windows.Forms.StatusBarPanel()
      m_PnlDirectMode.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.None
      m_Statusbar.Panels.Add(m_PnlDirectMode)

      Me.m_PnlDeviceDiagnosis = New System.Windows.Forms.StatusBarPanel()
      m_PnlDeviceDiagnosis.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.None
      m_Statusbar.Panels.Add(m_PnlDeviceDiagnosis)

      Me.m_PnlUserRole = New System.Windows.Forms.StatusBarPanel()
      m_PnlUserRole.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.None
      m_Statusbar.Panels.Add(m_PnlUserRole)

      Me.m_PnlProgress = New System.Windows.Forms.StatusBarPanel()
      ' Spring makes the last panel take the remaining width. AdjustStatusBarPanelWidth skips
      ' Spring panels, and m_Statusbar_Layout places the progress bar over this panel.
      m_PnlProgress.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
      m_Statusbar.Panels.Add(m_PnlProgress)

      m_Statusbar.Dock = System.Windows.Forms.DockStyle.Bottom
      m_Statusbar.ShowPanels = True
      ' Ticks every 500 ms to swap the communication icon. m_Panels_StateChanged starts it only
      ' while CommunicationInProgress is active and stops it otherwise.
      m_TimerIcon = New System.Windows.Forms.Timer()
      m_TimerIcon.Interval = 500


      ' The Windows Forms panels exist before InitializePanels runs, so state events raised while
      ' the CPanels are initialized find a matching panel.
      Me.Controls.Add(m_Statusbar)

      'Initialize icons & fonts
      InitializePanels(New CComponents(components).ImageListStatusBar)

      ' The progress bar is a child of the status bar so it can be drawn over the Progress panel.
      ' It stays hidden until the Progress panel enters the Visible state.
      m_Statusbar.Controls.Add(ProgressBar1)
      ProgressBar1.Visible = False

      ' Sizes the bar from the panel icons present at this point and from the font.
      ValidateStatusBarHeight(m_Statusbar)
    End Sub

    ''' <summary>
    ''' Initialize status bar panels
    ''' </summary>
    Private Sub InitializePanels(ByVal aImageList As System.Windows.Forms.ImageList)
      ' Enum.GetValues returns the values sorted by value, so the CPanels are added in ascending
      ' panel-type order, parallel to the Windows Forms panels. Each panel is added before its
      ' states are configured.
      For Each ePanelType As StatusBarPanels In System.Enum.GetValues(GetType(StatusBarPanels))
        Dim newPanel As New CPanel(ePanelType)
        m_Panels.Add(newPanel)
        InitializePanelStates(ePanelType, newPanel, aImageList)
      Next ePanelType
    End Sub

    ''' <summary>
    ''' Get icon
    ''' </summary>
    Private Function GetIcon(ByVal aPanelType As StatusBarPanels, ByVal aStateIdx As Integer, ByVal aIconIndex As Integer) As System.Drawing.Icon
      ' Returns Nothing when no image is registered for the triple, when the entry has no image,
      ' and always for UserRole, whose conversion is skipped. Otherwise the image is copied into a
      ' temporary Bitmap, GetHicon creates an unmanaged icon handle, the icon is cloned into a
      ' managed Icon, and then the handle and the temporary bitmap are released.
      Dim icon As System.Drawing.Icon = Nothing
      Dim stateImage As CImage = m_Images.Item(aPanelType, aStateIdx, aIconIndex)
      If stateImage Is Nothing Then Return Nothing
      Dim image As System.Drawing.Image = stateImage.Image
      If image Is Nothing Then Return Nothing
      If aPanelType <> StatusBarPanels.UserRole Then
        'The GetHicon function does not dispose the handle!!!
        Dim tempBitmap As New System.Drawing.Bitmap(image)
        Dim hIcon As System.Drawing.Icon = System.Drawing.Icon.FromHandle(tempBitmap.GetHicon)
        If Not hIcon Is Nothing Then
          ' The copy owns its own data, so the result stays usable after DestroyIcon frees the
          ' handle on the next line.
          icon = New System.Drawing.Icon(hIcon, hIcon.Size)
          DestroyIcon(hIcon.Handle)
        End If
        tempBitmap.Dispose()
      End If
      Return icon
    End Function

    ''' <summary>
    ''' Primary-icon shortcut with icon index 0.
    ''' </summary>
    Private Function GetIcon(ByVal aPanelType As StatusBarPanels, ByVal aStateIdx As Integer) As System.Drawing.Icon
      Return GetIcon(aPanelType, aStateIdx, 0)
    End Function

#Region " Initialization messages and panels "

    ''' <summary>
    ''' For each connection state, a state object is added whose text is the enum name with "None"
    ''' removed: None gives an empty text, LostConnection stays "LostConnection". The tooltip is the
    ''' panel name "Connection". One image is registered per state and immediately turned into the
    ''' state's icon. A state without a Case gets no image, so GetIcon leaves its icon as Nothing.
    ''' </summary>
    Private Sub InitializeConnectionPanel(ByVal aPanel As CPanel, ByVal aImageList As System.Windows.Forms.ImageList)
      For Each eConnectionState As ConnectionStates In System.Enum.GetValues(GetType(ConnectionStates))
        Dim newState As New CConnectionState
        aPanel.ConfiguredStates.Add(newState)
        newState.State = eConnectionState
        newState.Text = eConnectionState.ToString.Replace("None", "")
        newState.ToolTipText = StatusBarPanels.Connection.ToString.Replace("None", "")
        Select Case eConnectionState
          Case ConnectionStates.Init, ConnectionStates.Ready           '< STATUS IMAGE
            'add images to image list
            m_Images.Add(New CImage(StatusBarPanels.Connection, CInt(eConnectionState), aImageList.Images(1)))
          Case ConnectionStates.Error, ConnectionStates.LostConnection
            'add images to image list
            m_Images.Add(New CImage(StatusBarPanels.Connection, CInt(eConnectionState), aImageList.Images(4)))
          Case ConnectionStates.Closed
            'add images to image list
            m_Images.Add(New CImage(StatusBarPanels.Connection, CInt(eConnectionState), aImageList.Images(3)))
          Case ConnectionStates.ClosedCommunicationInProgress
            'add images to image list
            m_Images.Add(New CImage(StatusBarPanels.Connection, CInt(eConnectionState), aImageList.Images(5)))
          Case ConnectionStates.None
            'add images to image list
            m_Images.Add(New CImage(StatusBarPanels.Connection, CInt(eConnectionState), aImageList.Images(0)))
          Case ConnectionStates.ConfigurationFound
            'add images to image list
            m_Images.Add(New CImage(StatusBarPanels.Connection, CInt(eConnectionState), aImageList.Images(2)))
        End Select
        newState.Icon = GetIcon(StatusBarPanels.Connection, CInt(eConnectionState))             '< STATUS IMAGE
      Next eConnectionState
      aPanel.TextVisible = True
      ' The first argument is one and a half icon widths. A 16-pixel ImageList gives 24, and a
      ' 15-pixel one gives CInt(22.5) = 22 because CInt rounds halves to even.
      aPanel.SetMinWidth(CInt(aImageList.ImageSize.Width * 1.5), MinPanelTextWidth)
      ' Starts the panel in LostConnection until a ConnectionStateChanged event or status bar data
      ' sets another state.
      aPanel.InitializeState(CInt(ConnectionStates.LostConnection))
    End Sub

    ''' <summary>
    ''' Communication states get a second icon in slot 1 for the animation. None registers only slot
    ''' 0, so its second icon is Nothing. This panel passes True as the third argument of SetIcon,
    ''' while DataSource and ModifiedInDevice pass False.
    ''' </summary>
    Private Sub InitializeCommunicationInProgressPanel(ByVal aPanel As CPanel, ByVal aImageList As System.Windows.Forms.ImageList)
      For Each eCommunicationInProgressState As CommunicationInProgressStates In System.Enum.GetValues(GetType(CommunicationInProgressStates))
        Dim newState As New CCommunicationInProgressState
        aPanel.ConfiguredStates.Add(newState)
        newState.State = eCommunicationInProgressState
        newState.Text = eCommunicationInProgressState.ToString.Replace("None", "")
        newState.ToolTipText = StatusBarPanels.CommunicationInProgress.ToString.Replace("None", "")
        Select Case eCommunicationInProgressState
          Case CommunicationInProgressStates.None
            m_Images.Add(New CImage(StatusBarPanels.CommunicationInProgress, CInt(eCommunicationInProgressState), aImageList.Images(0)))
          Case CommunicationInProgressStates.CommunicationInProgress
            m_Images.Add(New CImage(StatusBarPanels.CommunicationInProgress, CInt(eCommunicationInProgressState), aImageList.Images(6)))
            'rotate image
            Dim rotatedImage As System.Drawing.Image = aImageList.Images(6)
            rotatedImage.RotateFlip(System.Drawing.RotateFlipType.Rotate90FlipNone)
            m_Images.Add(New CImage(StatusBarPanels.CommunicationInProgress, CInt(eCommunicationInProgressState), 1, True, rotatedImage))
        End Select
        newState.Icon = GetIcon(StatusBarPanels.CommunicationInProgress, CInt(eCommunicationInProgressState))             '< STATUS IMAGE
        newState.SetIcon(GetIcon(StatusBarPanels.CommunicationInProgress, CInt(eCommunicationInProgressState), 1), CState.Icons.Icon2, True)
      Next eCommunicationInProgressState
      aPanel.TextVisible = False
      aPanel.SetMinWidth(CInt(aImageList.ImageSize.Width * 1.5), MinPanelTextWidth)
      aPanel.InitializeState(CInt(CommunicationInProgressStates.None))
    End Sub

    ''' <summary>
    ''' Single sources register one image. Combined states register a primary image in slot 0 and
    ''' the second source's image in slot 1, which becomes Icon2. For single sources, slot 1 is
    ''' empty and Icon2 is set to Nothing. Unknown and Unloaded share the same image, and the panel
    ''' starts in Unloaded.
    ''' </summary>
    Private Sub InitializeDataSourcePanel(ByVal aPanel As CPanel, ByVal aImageList As System.Windows.Forms.ImageList)
      For Each eDataSourceState As DataSourceStates In System.Enum.GetValues(GetType(DataSourceStates))
        Dim newState As New CDataSourceState
        aPanel.ConfiguredStates.Add(newState)
        newState.State = eDataSourceState
        newState.Text = eDataSourceState.ToString.Replace("None", "")
        newState.ToolTipText = StatusBarPanels.DataSource.ToString.Replace("None", "")
        Select Case eDataSourceState
          Case DataSourceStates.Unknown, DataSourceStates.Unloaded
            m_Images.Add(New CImage(StatusBarPanels.DataSource, CInt(eDataSourceState), aImageList.Images(0)))
          Case DataSourceStates.DeviceDB
            m_Images.Add(New CImage(StatusBarPanels.DataSource, CInt(eDataSourceState), aImageList.Images(20)))
          Case DataSourceStates.InstanceDB
            m_Images.Add(New CImage(StatusBarPanels.DataSource, CInt(eDataSourceState), aImageList.Images(7)))
          Case DataSourceStates.Device
            m_Images.Add(New CImage(StatusBarPanels.DataSource, CInt(eDataSourceState), aImageList.Images(8)))
          Case DataSourceStates.Rack
            m_Images.Add(New CImage(StatusBarPanels.DataSource, CInt(eDataSourceState), aImageList.Images(10)))
          Case DataSourceStates.Variable
            m_Images.Add(New CImage(StatusBarPanels.DataSource, CInt(eDataSourceState), aImageList.Images(9)))
          Case DataSourceStates.DeviceAndInstanceDB
            m_Images.Add(New CImage(StatusBarPanels.DataSource, CInt(eDataSourceState), aImageList.Images(7)))
            m_Images.Add(New CImage(StatusBarPanels.DataSource, CInt(eDataSourceState), 1, False, aImageList.Images(8)))
          Case DataSourceStates.DeviceAndVariable
            m_Images.Add(New CImage(StatusBarPanels.DataSource, CInt(eDataSourceState), aImageList.Images(7)))
            m_Images.Add(New CImage(StatusBarPanels.DataSource, CInt(eDataSourceState), 1, False, aImageList.Images(9)))
          Case DataSourceStates.RackAndInstanceDB
            m_Images.Add(New CImage(StatusBarPanels.DataSource, CInt(eDataSourceState), aImageList.Images(10)))
            m_Images.Add(New CImage(StatusBarPanels.DataSource, CInt(eDataSourceState), 1, False, aImageList.Images(8)))
          Case DataSourceStates.RackAndVariable
            m_Images.Add(New CImage(StatusBarPanels.DataSource, CInt(eDataSourceState), aImageList.Images(10)))
            m_Images.Add(New CImage(StatusBarPanels.DataSource, CInt(eDataSourceState), 1, False, aImageList.Images(9)))
        End Select
        newState.Icon = GetIcon(StatusBarPanels.DataSource, CInt(eDataSourceState))              '< STATUS IMAGE
        newState.SetIcon(GetIcon(StatusBarPanels.DataSource, CInt(eDataSourceState), 1), CState.Icons.Icon2, False)
      Next eDataSourceState
      aPanel.TextVisible = True
      aPanel.SetMinWidth(CInt(aImageList.ImageSize.Width * 1.5), MinPanelTextWidth)
      aPanel.InitializeState(CInt(DataSourceStates.Unloaded))
    End Sub

    ''' <summary>
    ''' Only SingleInstance gets a distinct image; the other four states share the same one. Text is
    ''' hidden, so the panel shows its icon only, and it starts in Closed.
    ''' </summary>
    Private Sub InitializeInstanceDataSetPanel(ByVal aPanel As CPanel, ByVal aImageList As System.Windows.Forms.ImageList)
      For Each eInstanceDataSetState As InstanceDataSetStates In System.Enum.GetValues(GetType(InstanceDataSetStates))
        Dim newState As New CInstanceDataSetState
        aPanel.ConfiguredStates.Add(newState)
        newState.State = eInstanceDataSetState
        newState.Text = eInstanceDataSetState.ToString.Replace("None", "")
        newState.ToolTipText = StatusBarPanels.InstanceDataSet.ToString.Replace("None", "")
        Select Case eInstanceDataSetState
          Case InstanceDataSetStates.None
            m_Images.Add(New CImage(StatusBarPanels.InstanceDataSet, CInt(eInstanceDataSetState), aImageList.Images(0)))
          Case InstanceDataSetStates.Closed
            m_Images.Add(New CImage(StatusBarPanels.InstanceDataSet, CInt(eInstanceDataSetState), aImageList.Images(0)))
          Case InstanceDataSetStates.MultiInstance
            m_Images.Add(New CImage(StatusBarPanels.InstanceDataSet, CInt(eInstanceDataSetState), aImageList.Images(0)))
          Case InstanceDataSetStates.SingleInstance
            m_Images.Add(New CImage(StatusBarPanels.InstanceDataSet, CInt(eInstanceDataSetState), aImageList.Images(12)))
          Case InstanceDataSetStates.SingleInstanceCreated
            m_Images.Add(New CImage(StatusBarPanels.InstanceDataSet, CInt(eInstanceDataSetState), aImageList.Images(0)))

        End Select
        newState.Icon = GetIcon(StatusBarPanels.InstanceDataSet, CInt(eInstanceDataSetState))     '< STATUS IMAGE
      Next eInstanceDataSetState
      aPanel.TextVisible = False
      aPanel.SetMinWidth(CInt(aImageList.ImageSize.Width * 1.5), MinPanelTextWidth)
      aPanel.InitializeState(CInt(InstanceDataSetStates.Closed))
    End Sub

    ''' <summary>
    ''' The ModifiedInDevice state carries a second image in slot 1, and None carries a single
    ''' image. The panel is icon-only and starts in None.
    ''' </summary>
    Private Sub InitializeModifiedInDevicePanel(ByVal aPanel As CPanel, ByVal aImageList As System.Windows.Forms.ImageList)
      For Each eModifiedInDeviceState As ModifiedInDeviceStates In System.Enum.GetValues(GetType(ModifiedInDeviceStates))
        Dim newState As New CModifiedInDeviceState
        aPanel.ConfiguredStates.Add(newState)
        newState.State = eModifiedInDeviceState
        newState.Text = eModifiedInDeviceState.ToString.Replace("None", "")
        newState.ToolTipText = StatusBarPanels.ModifiedInDevice.ToString.Replace("None", "")
        Select Case eModifiedInDeviceState
          Case ModifiedInDeviceStates.None
            m_Images.Add(New CImage(StatusBarPanels.ModifiedInDevice, CInt(eModifiedInDeviceState), aImageList.Images(0)))
          Case ModifiedInDeviceStates.ModifiedInDevice
            m_Images.Add(New CImage(StatusBarPanels.ModifiedInDevice, CInt(eModifiedInDeviceState), aImageList.Images(11)))
            m_Images.Add(New CImage(StatusBarPanels.ModifiedInDevice, CInt(eModifiedInDeviceState), 1, False, aImageList.Images(8)))
        End Select
        newState.Icon = GetIcon(StatusBarPanels.ModifiedInDevice, CInt(eModifiedInDeviceState))    '< STATUS IMAGE
        newState.SetIcon(GetIcon(StatusBarPanels.ModifiedInDevice, CInt(eModifiedInDeviceState), 1), CState.Icons.Icon2, False)
      Next eModifiedInDeviceState
      aPanel.TextVisible = False
      aPanel.SetMinWidth(CInt(aImageList.ImageSize.Width * 1.5), MinPanelTextWidth)
      aPanel.InitializeState(CInt(ModifiedInDeviceStates.None))
    End Sub

    ''' <summary>
    ''' Two states, each with a single image. The panel is icon-only and starts in None.
    ''' </summary>
    Private Sub InitializeDirectModePanel(ByVal aPanel As CPanel, ByVal aImageList As System.Windows.Forms.ImageList)
      For Each eDirectModeState As DirectModeStates In System.Enum.GetValues(GetType(DirectModeStates))
        Dim newState As New CDirectModeState
        aPanel.ConfiguredStates.Add(newState)
        newState.State = eDirectModeState
        newState.Text = eDirectModeState.ToString.Replace("None", "")
        newState.ToolTipText = StatusBarPanels.DirectMode.ToString.Replace("None", "")
        Select Case eDirectModeState
          Case DirectModeStates.None
            m_Images.Add(New CImage(StatusBarPanels.DirectMode, CInt(eDirectModeState), aImageList.Images(0)))
          Case DirectModeStates.DirectModeActive
            m_Images.Add(New CImage(StatusBarPanels.DirectMode, CInt(eDirectModeState), aImageList.Images(19)))
        End Select
        newState.Icon = GetIcon(StatusBarPanels.DirectMode, CInt(eDirectModeState))              '< STATUS IMAGE
      Next eDirectModeState
      aPanel.TextVisible = False
      aPanel.SetMinWidth(CInt(aImageList.ImageSize.Width * 1.5), MinPanelTextWidth)
      aPanel.InitializeState(CInt(DirectModeStates.None))
    End Sub

    ''' <summary>
    ''' Every diagnosis state gets one image, Inactive and None sharing one. Text stays visible
    ''' beside the icon, and the panel starts in None.
    ''' </summary>
    Private Sub InitializeDeviceDiagnosisPanel(ByVal aPanel As CPanel, ByVal aImageList As System.Windows.Forms.ImageList)
      For Each eDeviceDiagnosisState As DeviceDiagnosisStates In System.Enum.GetValues(GetType(DeviceDiagnosisStates))
        Dim newState As New CDeviceDiagnosisState
        aPanel.ConfiguredStates.Add(newState)
        newState.State = eDeviceDiagnosisState
        newState.Text = eDeviceDiagnosisState.ToString.Replace("None", "")
        newState.ToolTipText = StatusBarPanels.DeviceDiagnosis.ToString.Replace("None", "")
        Select Case eDeviceDiagnosisState
          Case DeviceDiagnosisStates.Failure
            m_Images.Add(New CImage(StatusBarPanels.DeviceDiagnosis, CInt(eDeviceDiagnosisState), aImageList.Images(13)))
          Case DeviceDiagnosisStates.FuncCheck
            m_Images.Add(New CImage(StatusBarPanels.DeviceDiagnosis, CInt(eDeviceDiagnosisState), aImageList.Images(14)))
          Case DeviceDiagnosisStates.OffSpec
            m_Images.Add(New CImage(StatusBarPanels.DeviceDiagnosis, CInt(eDeviceDiagnosisState), aImageList.Images(15)))
          Case DeviceDiagnosisStates.Maintenance
            m_Images.Add(New CImage(StatusBarPanels.DeviceDiagnosis, CInt(eDeviceDiagnosisState), aImageList.Images(16)))
          Case DeviceDiagnosisStates.Valid
            m_Images.Add(New CImage(StatusBarPanels.DeviceDiagnosis, CInt(eDeviceDiagnosisState), aImageList.Images(17)))
          Case DeviceDiagnosisStates.Inactive
            m_Images.Add(New CImage(StatusBarPanels.DeviceDiagnosis, CInt(eDeviceDiagnosisState), aImageList.Images(0)))
          Case DeviceDiagnosisStates.None
            m_Images.Add(New CImage(StatusBarPanels.DeviceDiagnosis, CInt(eDeviceDiagnosisState), aImageList.Images(0)))

        End Select
        newState.Icon = GetIcon(StatusBarPanels.DeviceDiagnosis, CInt(eDeviceDiagnosisState))             '< STATUS IMAGE
      Next eDeviceDiagnosisState
      aPanel.TextVisible = True
      aPanel.SetMinWidth(CInt(aImageList.ImageSize.Width * 1.5), MinPanelTextWidth)
      aPanel.InitializeState(CInt(DeviceDiagnosisStates.None))
    End Sub

    ''' <summary>
    ''' No images are registered, and GetIcon returns Nothing for UserRole anyway, so this panel
    ''' shows text only.
    ''' </summary>
    Private Sub InitializeUserRolePanel(ByVal aPanel As CPanel, ByVal aImageList As System.Windows.Forms.ImageList)
      For Each eUserRoleState As UserRoleStates In System.Enum.GetValues(GetType(UserRoleStates))
        Dim newState As New CUserRoleState
        aPanel.ConfiguredStates.Add(newState)
        newState.State = eUserRoleState
        newState.Text = eUserRoleState.ToString.Replace("None", "")
        newState.ToolTipText = StatusBarPanels.UserRole.ToString.Replace("None", "")
      Next eUserRoleState
      aPanel.TextVisible = True
      aPanel.SetMinWidth(CInt(aImageList.ImageSize.Width * 1.5), MinPanelTextWidth)
      aPanel.InitializeState(CInt(UserRoleStates.None))
    End Sub

    ''' <summary>
    ''' No icons: the panel's visible content is the progress bar that m_Panels_StateChanged shows
    ''' for the Visible state. It starts Invisible, so the bar is hidden at startup.
    ''' </summary>
    Private Sub InitializeProgressPanel(ByVal aPanel As CPanel, ByVal aImageList As System.Windows.Forms.ImageList)
      For Each eProgressState As ProgressStates In System.Enum.GetValues(GetType(ProgressStates))
        Dim newState As New CProgressState
        aPanel.ConfiguredStates.Add(newState)
        newState.State = eProgressState
        newState.Text = eProgressState.ToString.Replace("None", "")
        newState.ToolTipText = StatusBarPanels.Progress.ToString.Replace("None", "")
      Next eProgressState
      aPanel.TextVisible = False
      aPanel.SetMinWidth(CInt(aImageList.ImageSize.Width * 1.5), MinPanelTextWidth)
      aPanel.InitializeState(CInt(ProgressStates.Invisible))
    End Sub

    ''' <summary>
    ''' Routes each panel type to its initializer. A StatusBarPanels value without a Case leaves its
    ''' CPanel with no configured states.
    ''' </summary>
    Private Sub InitializePanelStates(ByVal ePanelType As StatusBarPanels, ByVal aPanel As CPanel, ByVal aImageList As System.Windows.Forms.ImageList)
      Select Case ePanelType
        Case StatusBarPanels.Connection
          InitializeConnectionPanel(aPanel, aImageList)
        Case StatusBarPanels.CommunicationInProgress
          InitializeCommunicationInProgressPanel(aPanel, aImageList)
        Case StatusBarPanels.DataSource
          InitializeDataSourcePanel(aPanel, aImageList)
        Case StatusBarPanels.InstanceDataSet
          InitializeInstanceDataSetPanel(aPanel, aImageList)
        Case StatusBarPanels.ModifiedInDevice
          InitializeModifiedInDevicePanel(aPanel, aImageList)
        Case StatusBarPanels.DirectMode
          InitializeDirectModePanel(aPanel, aImageList)
        Case StatusBarPanels.DeviceDiagnosis
          InitializeDeviceDiagnosisPanel(aPanel, aImageList)
        Case StatusBarPanels.UserRole
          InitializeUserRolePanel(aPanel, aImageList)
        Case StatusBarPanels.Progress
          InitializeProgressPanel(aPanel, aImageList)
      End Select
    End Sub

#End Region

    ''' <summary>
    ''' Validate the height of the status bar which depends on the icons and the font
    ''' </summary>
    Private Sub ValidateStatusBarHeight(ByVal aStatusBar As System.Windows.Forms.StatusBar)
      ' The height is the largest of 22 pixels, the tallest panel icon, and the font height. With
      ' 16-pixel icons and a 13-pixel font the result is 22, and with a 25-pixel font it is 25. A
      ' Nothing argument leaves everything unchanged.
      If aStatusBar Is Nothing Then
        Exit Sub
      End If
      Dim panelHeight As Integer
      Dim statusBarHeight As Integer = 22
      'calculate correct size
      For Each statusBarPanel As System.Windows.Forms.StatusBarPanel In aStatusBar.Panels
        If Not statusBarPanel.Icon Is Nothing Then
          panelHeight = statusBarPanel.Icon.Size.Height
          If statusBarHeight < panelHeight Then statusBarHeight = panelHeight
        End If
      Next statusBarPanel
      If statusBarHeight < aStatusBar.Font.Height Then
        statusBarHeight = aStatusBar.Font.Height
      End If
      ' The size is reassigned only when the computed height differs, keeping the current width.
      If aStatusBar.Size.Height <> statusBarHeight Then
        aStatusBar.Size = New System.Drawing.Size(aStatusBar.Width, statusBarHeight)
      End If
    End Sub

    ''' <summary>
    ''' Converts the color to a Win32 COLORREF and sends it to the progress bar window with a
    ''' message carrying the color as lParam. A non-zero SendMessage result is reported as True. The
    ''' caller ignores the result.
    ''' </summary>
    Private Function SetProgressBarBackcolor(ByVal aHandle As System.IntPtr, ByVal aColor As System.Drawing.Color) As Boolean
      Dim bgr As Integer = System.Drawing.ColorTranslator.ToWin32(aColor)
      Dim lng As Integer = CGUIHelpers.SendMessage(aHandle, &H2001, 0, bgr)
      If lng = 0 Then
        Return False
      Else
        Return True
      End If
    End Function

    ''' <summary>
    ''' Same pattern as SetProgressBarBackcolor, sending a different message that carries the bar
    ''' fill color.
    ''' </summary>
    Private Function SetProgressBarBarcolor(ByVal aHandle As System.IntPtr, ByVal aBarColor As System.Drawing.Color) As Boolean
      Dim bgr As Integer = System.Drawing.ColorTranslator.ToWin32(aBarColor)
      Dim lng As Integer = CGUIHelpers.SendMessage(aHandle, &H409, 0, bgr)
      If lng = 0 Then
        Return False
      Else
        Return True
      End If
    End Function

    ''' <summary>
    ''' Each key is handled on its own. A recognized key with a usable value sets isConfigured. An
    ''' unrecognized key is reported as a warning, and a recognized key with an unusable value as an
    ''' error. Hashtable key order is unspecified, so entries are applied in no fixed order. A
    ''' Nothing table would fail on Keys. UpdateGUI calls this only with a non-empty table.
    ''' </summary>
    Private Sub SetConfiguration(ByVal aConfEntries As System.Collections.Hashtable, ByVal applPath As String)
      Dim isConfigured As Boolean
      Dim isNamingError As Boolean
      For Each El As String In aConfEntries.Keys
        isConfigured = False
        isNamingError = False
        Select Case El
          Case "BACKCOLOR"
            'documented in main form 
            Dim color As System.Drawing.Color = CGUIHelpers.ColorFromConfiguration(aConfEntries(El).ToString)
            ' An empty color is how an unparsable value shows up here, so it is treated as invalid
            ' and left unapplied.
            If Not color.IsEmpty Then
              ' Setting the control's BackColor raises BackColorChanged, whose handler copies the
              ' color to the inner status bar.
              BackColor = color
              isConfigured = True
            End If
          Case "PANEL_BACKCOLOR"
            Dim color As System.Drawing.Color = CGUIHelpers.ColorFromConfiguration(aConfEntries(El).ToString)
            If Not color.IsEmpty Then
              m_Statusbar.PanelBackColor = color
              ' The panel background color is also given to the progress bar so it blends into the
              ' panel it overlays.
              SetProgressBarBackcolor(ProgressBar1.Handle, color)
              isConfigured = True
            End If
          Case "PANEL_PROGRESS_BARCOLOR"
            Dim color As System.Drawing.Color = CGUIHelpers.ColorFromConfiguration(aConfEntries(El).ToString)
            If Not color.IsEmpty Then
              SetProgressBarBarcolor(ProgressBar1.Handle, color)
              isConfigured = True
            End If
          Case "NO_VISUAL_STYLES"
            Dim eFlag As String = aConfEntries(El).ToString
            eFlag = eFlag.Trim
            ' Only "true" or "false", in any case and after trimming, is accepted. "false" counts
            ' as configured but changes nothing: this code can only switch visual styles off, not
            ' back on.
            If String.Compare(eFlag, System.Boolean.FalseString, True) = 0 Or String.Compare(eFlag, System.Boolean.TrueString, True) = 0 Then
              If CType(eFlag, System.Boolean) Then
                m_Statusbar.SetNoVisualStyles()
                Dim lng As Boolean = CGUIHelpers.SetNoWindowTheme(ProgressBar1.Handle)
              End If
              isConfigured = True
            End If
          Case "PANEL_3D_VIEW"
            Dim e3DFlag As String = aConfEntries(El).ToString
            e3DFlag = e3DFlag.Trim
            ' "true" gives sunken panel borders and "false" removes the borders. Any other text is
            ' reported as an invalid value.
            If String.Compare(e3DFlag, System.Boolean.FalseString, True) = 0 Or String.Compare(e3DFlag, System.Boolean.TrueString, True) = 0 Then
              If CType(e3DFlag, System.Boolean) Then
                m_Statusbar.PanelBorderStyle = System.Windows.Forms.StatusBarPanelBorderStyle.Sunken
              Else
                m_Statusbar.PanelBorderStyle = System.Windows.Forms.StatusBarPanelBorderStyle.None
              End If
              isConfigured = True
            End If
          Case "PANEL_TOP_WIDTH"
            Dim eTest As Object = aConfEntries(El)
            ' The range check is strict, so the conversion to Integer cannot overflow. A
            ' fractional value is rounded to even: "2.5" becomes 2 and "3.5" becomes 4. Negative
            ' numbers pass the check.
            If IsNumeric(eTest) Then
              Dim eWidth As Double = Val(eTest)
              If eWidth > System.Int32.MinValue AndAlso eWidth < System.Int32.MaxValue Then
                m_Statusbar.PanelBorderTopWidth = CType(eWidth, Integer)
                isConfigured = True
              End If
            End If
          Case "PANEL_GAP_WIDTH"
            Dim eTest As Object = aConfEntries(El)
            If IsNumeric(eTest) Then
              Dim eWidth As Double = Val(eTest)
              If eWidth > System.Int32.MinValue AndAlso eWidth < System.Int32.MaxValue Then
                m_Statusbar.PanelBorderGapWidth = CType(eWidth, Integer)
                isConfigured = True
              End If
            End If
          Case Else
            isNamingError = True

        End Select
        ' A key that reaches here is either unknown or carries a value that was rejected above.
        If Not isConfigured Then
          ' Both messages name the table the entries come from and the offending key.
          Dim tabName As String = System.Enum.GetName(GetType(TableNames), TableNames.StatusBarButtons)
          If isNamingError Then
            ChangedGUI(New CGUIControlEventData(System.String.Format(CGUIMessages.Item(CGUIMessages.Keys.InvalidConfigurationEntryName), tabName, El), System.Reflection.MethodBase.GetCurrentMethod, Global.MIDETRA.DTM.[Global].Tracing.ITracer.RTSeverity.Warning), Me)
          Else
            ChangedGUI(New CGUIControlEventData(System.String.Format(CGUIMessages.Item(CGUIMessages.Keys.InvalidConfigurationEntryValue), tabName, El), System.Reflection.MethodBase.GetCurrentMethod, Global.MIDETRA.DTM.[Global].Tracing.ITracer.RTSeverity.Error), Me)
          End If
        End If

      Next El
    End Sub

    ''' <summary>
    ''' Measures the widest text the panel can show. It switches to the state with the longest text
    ''' and lets Windows Forms size the panel to its contents. After reading that width, it restores
    ''' a fixed width and the previous state. Spring panels and Nothing arguments are left alone.
    ''' </summary>
    Private Sub AdjustStatusBarPanelWidth(ByVal aStatusBarPanel As System.Windows.Forms.StatusBarPanel, ByVal aPanel As CPanel)
      If aStatusBarPanel Is Nothing Then Exit Sub
      If aPanel Is Nothing Then Exit Sub
      'Don't adjust the last panel
      If aStatusBarPanel.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring Then Exit Sub
      'Save the current state to set it back later
      Dim lastState As Integer = aPanel.State
      'Set the state with the longest text to get the max width
      aPanel.SetState(aPanel.LongestTextState)
      'Enforce to recalculate the width
      aStatusBarPanel.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
      Dim textWidth As Integer = aStatusBarPanel.Width
      'Reset without triggering the layout event
      aStatusBarPanel.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.None
      ' Content widths up to 200 stay as measured. A width of 260 is capped to 200 when MinWidth
      ' is 24, but becomes MinWidth itself when MinWidth is 220.
      If textWidth > cMaxPanelWidth Then
        If cMaxPanelWidth > aStatusBarPanel.MinWidth Then
          'Set the width to a maximum value
          aStatusBarPanel.Width = cMaxPanelWidth
        Else
          'The MinWidth overwrites the maximum width
          aStatusBarPanel.Width = aStatusBarPanel.MinWidth
        End If
      End If
      'Keep the current state
      aPanel.SetState(lastState)
    End Sub

    ''' <summary>
    ''' Copies the incoming panel's configured states first, so the longest-text measurement uses
    ''' the new texts. Then it sizes the Windows Forms panel and finally applies the incoming state.
    ''' If either panel is missing, the method returns without changes, and the cast fails if the
    ''' data supplies a panel that is not a CPanel.
    ''' </summary>
    Private Sub UpdatePanel(ByVal aPanelID As StatusBarPanels, ByVal aNewStatusBarData As IGUIStatusBar)
      Dim newPanel As CPanel = CType(aNewStatusBarData.Panel(aPanelID), CPanel)
      Dim currentPanel As CPanel = Panels.Item(aPanelID)
      If newPanel Is Nothing Then Exit Sub
      If currentPanel Is Nothing Then Exit Sub
      currentPanel.UpdateConfiguredStates(newPanel.ConfiguredStates)

      'Set minimum width and text with respect to the text length!
      If Not m_Statusbar Is Nothing Then
        AdjustStatusBarPanelWidth(m_Statusbar.Panels(aPanelID), currentPanel)
      End If

      currentPanel.SetState(newPanel.State)
    End Sub

#End Region

#Region " CCommon GUI Colleague "

    ''' <summary>
    ''' update the GUI of this colleague
    ''' </summary>
    ''' <param name="aEventData">the new event data</param>
    Public Overrides Function UpdateGUI(ByVal aEventData As CGUIEventData) As CGUIEventData.eResult
      ' Each state event casts the data to CGUIControlEventData, finds the panel by its panel-type
      ' number and sets the state from the matching field. A missing panel yields InvalidData.
      ' Events that are not listed, or are listed without code, return Succeeded.
      Dim eRes As CGUIEventData.eResult = CGUIEventData.eResult.Succeeded
      Select Case aEventData.EventId
        Case CGUIEventIdentifier.ConnectionStateChanged
          'no special purpose
          Dim eData As CGUIControlEventData = CType(aEventData, CGUIControlEventData)
          Dim panel As CPanel = m_Panels.Item(CInt(StatusBarPanels.Connection))
          If panel Is Nothing Then
            Return CGUIEventData.eResult.InvalidData
          End If
          panel.SetState(CInt(eData.ConnectionState))
        Case CGUIEventIdentifier.CommunicationInProgressStateChanged
          'no special purpose
          Dim eData As CGUIControlEventData = CType(aEventData, CGUIControlEventData)
          Dim eState As CommunicationInProgressStates = eData.CommunicationInProgressState
          Dim panel As CPanel = m_Panels.Item(CInt(StatusBarPanels.CommunicationInProgress))
          If panel Is Nothing Then
            Return CGUIEventData.eResult.InvalidData
          End If
          panel.SetState(CInt(eState))
        Case CGUIEventIdentifier.DataSourceChanged
          Dim eData As CGUIControlEventData = CType(aEventData, CGUIControlEventData)
          Dim panel As CPanel = m_Panels.Item(CInt(StatusBarPanels.DataSource))
          If panel Is Nothing Then
            Return CGUIEventData.eResult.InvalidData
          End If
          panel.SetState(CInt(eData.DataSourceState))
        Case CGUIEventIdentifier.InstanceDataSetOpened
          Dim eData As CGUIControlEventData = CType(aEventData, CGUIControlEventData)
          Dim panel As CPanel = m_Panels.Item(CInt(StatusBarPanels.InstanceDataSet))
          If panel Is Nothing Then
            Return CGUIEventData.eResult.InvalidData
          End If
          panel.SetState(CInt(eData.InstanceDataSet))
        Case CGUIEventIdentifier.FDTUserRoleChanged
          Dim eData As CGUIControlEventData = CType(aEventData, CGUIControlEventData)
          Dim panel As CPanel = m_Panels.Item(CInt(StatusBarPanels.UserRole))
          If panel Is Nothing Then
            Return CGUIEventData.eResult.InvalidData
          End If
          panel.SetState(CInt(eData.FDTUserRole))
        Case CGUIEventIdentifier.ProgressChanged
          Dim eData As CGUIControlEventData = CType(aEventData, CGUIControlEventData)
          Dim panel As CPanel = m_Panels.Item(CInt(StatusBarPanels.Progress))
          If panel Is Nothing Then
            Return CGUIEventData.eResult.InvalidData
          End If
          ' Zero resets and shows the bar, and a positive percent sets its value and shows it. A
          ' value outside the bar's Minimum..Maximum range makes ProgressBar.Value throw. A
          ' negative percent hides the panel and the bar.
          If eData.Percent = 0 Then
            'reset the value to min
            'if required
            ProgressBar1.Value = 0
            'show the progress bar
            panel.SetState(CInt(ProgressStates.Visible))
          ElseIf eData.Percent > 0 Then
            'set the current value
            ProgressBar1.Value = CInt(eData.Percent)
            'show the progress bar
            panel.SetState(CInt(ProgressStates.Visible))
          Else
            ' Blocks the calling thread for half a second, so the last value stays on screen
            ' before the panel is hidden.
            System.Threading.Thread.Sleep(500)
            panel.SetState(CInt(ProgressStates.Invisible))
            'hide the progress bar
            ProgressBar1.Value = 0
          End If
        ' Requests and responses are handled alike: all nine panels are refreshed from the carried
        ' data, then any configuration entries are applied.
        Case CGUIEventIdentifier.StatusBarDataResponse, CGUIEventIdentifier.StatusBarDataRequest
          'status bar data
          Dim eData As CStatusBarEventData = CType(aEventData, CStatusBarEventData)
          UpdatePanel(StatusBarPanels.Connection, eData)
          UpdatePanel(StatusBarPanels.CommunicationInProgress, eData)
          UpdatePanel(StatusBarPanels.DataSource, eData)
          UpdatePanel(StatusBarPanels.InstanceDataSet, eData)
          UpdatePanel(StatusBarPanels.ModifiedInDevice, eData)
          UpdatePanel(StatusBarPanels.DirectMode, eData)
          UpdatePanel(StatusBarPanels.DeviceDiagnosis, eData)
          UpdatePanel(StatusBarPanels.UserRole, eData)
          UpdatePanel(StatusBarPanels.Progress, eData)
          If Not eData.ConfigurationEntries Is Nothing AndAlso eData.ConfigurationEntries.Count > 0 Then
            SetConfiguration(eData.ConfigurationEntries, Nothing)
          End If
        Case CGUIEventIdentifier.MainFormVisibilityChanged
          ' no special purpose for that colleague
        Case CGUIEventIdentifier.SaveAllBlockDataRequest
          ' not handled by that colleague
        Case CGUIEventIdentifier.OnlineDataAvailable
          ' not handled by that colleague
        Case CGUIEventIdentifier.CommandResponse
          ' not handled by that colleague
        Case CGUIEventIdentifier.CollapseNodeRequest
          ' not handled by that colleague
        Case CGUIEventIdentifier.LogOutputSelected
          ' no special purpose for that colleague
        Case CGUIEventIdentifier.LogOutputVisibilityChanged
          ' no special purpose for that colleague
        Case CGUIEventIdentifier.LoadProjectRequest
          ' not handled by that colleague
        Case CGUIEventIdentifier.UpdateGUIBegin
          ' not handled by that colleague
        Case CGUIEventIdentifier.UpdateGUIEnd
          ' not handled by that colleague
        Case CGUIEventIdentifier.BuildAssociationsStarted
          ' not handled by that colleague
        Case CGUIEventIdentifier.BuildAssociationsCompleted
          ' not handled by that colleague
        Case CGUIEventIdentifier.UpdateAssociationsStarted
          ' not handled by that colleague
        Case CGUIEventIdentifier.UpdateAssociationsCompleted
          ' not handled by that colleague
        Case CGUIEventIdentifier.UpdateAllModifiedInDeviceStatesCompleted
          ' not handled by that colleague
        Case CGUIEventIdentifier.SelectCommunicationLinkRequest
          ' not handled by that colleague
        Case CGUIEventIdentifier.DocumentationViewVisibilityChanged
          ' not handled by that colleague
        Case CGUIEventIdentifier.ParameterGridViewVisibilityChanged
          ' not handled by that colleague
        Case CGUIEventIdentifier.SearchViewVisibilityChanged
          ' not handled by that colleague
        Case CGUIEventIdentifier.DeviceBrowserViewVisibilityChanged
          ' not handled by that colleague
      End Select
      Return (eRes)
    End Function

    ''' <summary>
    ''' Notify the colleagues about the panel change
    ''' </summary>
    ''' <param name="aPanel"></param>
    Private Sub ChangedGUIPanel(ByVal aPanel As CPanel)
      'send information to other colleagues
      Dim eData As New CStatusBarEventData(CGUIEventIdentifier.StatusBarChanged, aPanel)
      ' The event data is built for every call but only sent when updateNonGUI ends up True.
      Dim updateNonGUI As Boolean = False
      Select Case aPanel.PanelType
        Case StatusBarPanels.Connection
          ' And binds tighter than Or, so this reads (not connected And now ConfigurationFound) Or
          ' (connected And no longer ConfigurationFound). Starting unconnected, entering
          ' ConfigurationFound sets the flag and notifies, a later Ready clears it and notifies,
          ' and a second Ready sends nothing.
          If Not m_ValidConnected And aPanel.State = CInt(ConnectionStates.ConfigurationFound) _
          Or m_ValidConnected And aPanel.State <> CInt(ConnectionStates.ConfigurationFound) Then
            m_ValidConnected = aPanel.State = CInt(ConnectionStates.ConfigurationFound)
            updateNonGUI = True
          End If
        Case StatusBarPanels.CommunicationInProgress
          ' Every communication state change is forwarded, with no transition filter.
          updateNonGUI = True
      End Select
      If updateNonGUI Then
        ChangedGUI(eData, Me)
      End If

    End Sub

#End Region

#Region " Eventhandlers "

    ''' <summary>
    ''' Layout event handler for the CStatusBar control
    ''' </summary>
    ''' <param name="sender">the parent control</param>
    ''' <param name="e">the layout event arguments</param>
    Private Sub CStatusBar_Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles MyBase.Layout
      ' Layout can arrive before PostInitializeComponent has created the inner status bar. The
      ' guard skips those calls.
      If m_Statusbar Is Nothing Then Exit Sub
      Dim ctrlParent As System.Windows.Forms.Control = CType(sender, System.Windows.Forms.Control)
      'Adjust the panel control height of the parent container
      'to the height of the status bar control.
      'This is required to resize the status bar
      If ctrlParent.Height <> m_Statusbar.Height Then
        ' The host control is resized to the inner bar's height, which ValidateStatusBarHeight
        ' derives from icons and font.
        ctrlParent.Height = m_Statusbar.Height
      End If
    End Sub

    ''' <summary>
    ''' The inner bar takes the new font, and its height is recomputed because the font height can
    ''' exceed the 22-pixel base.
    ''' </summary>
    Private Sub CStatusBar_FontChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.FontChanged
      Dim ctrlStatusBar As CStatusBar = CType(sender, CStatusBar)
      m_Statusbar.Font = ctrlStatusBar.Font
      ValidateStatusBarHeight(m_Statusbar)
    End Sub

    ''' <summary>
    ''' Activates or deactivates the tooltip component, then rewrites every Windows Forms panel's
    ''' tooltip. An inactive tooltip gets an empty text. Each panel is addressed by its panel-type
    ''' number in both collections.
    ''' </summary>
    Private Sub CStatusBar_ShowToolTipsChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ShowToolTipsChanged
      Dim ctrlStatusBar As CStatusBar = CType(sender, CStatusBar)
      ToolTip1.Active = ctrlStatusBar.ShowToolTips
      For Each currentEnumValue As StatusBarPanels In System.Enum.GetValues(GetType(StatusBarPanels))
        m_Statusbar.Panels(CInt(currentEnumValue)).ToolTipText = GetPanelToolTipText(Panels.Item(CInt(currentEnumValue)), ToolTip1.Active)
      Next
    End Sub

    ''' <summary>
    ''' Keeps the inner bar's background in step with the control's, including changes made by the
    ''' BACKCOLOR configuration entry.
    ''' </summary>
    Private Sub CStatusBar_BackColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.BackColorChanged
      m_Statusbar.BackColor = Me.BackColor
    End Sub

    ''' <summary>
    ''' Tells the colleagues that this control was disposed, with an empty message and the current
    ''' method as the source.
    ''' </summary>
    Private Sub CStatusBar_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
      ChangedGUI(New CGUIControlEventData("", System.Reflection.MethodBase.GetCurrentMethod), Me)
    End Sub

    ''' <summary>
    ''' A hidden-text panel gets an empty string, so only its icon shows.
    ''' </summary>
    Private Function GetPanelText(ByVal aPanel As CPanel, ByVal aVisible As Boolean) As String
      If aVisible Then
        Return aPanel.Text
      Else
        Return ""
      End If
    End Function

    ''' <summary>
    ''' Tooltip text is blanked while tooltips are inactive, matching
    ''' CStatusBar_ShowToolTipsChanged.
    ''' </summary>
    Private Function GetPanelToolTipText(ByVal aPanel As CPanel, ByVal aVisible As Boolean) As String
      If aVisible Then
        Return aPanel.ToolTipText
      Else
        Return ""
      End If
    End Function

    ''' <summary>
    ''' Copies only the property that changed to the Windows Forms panel at the panel-type index. A
    ''' text visibility change refreshes the minimum width as well as the text. Change kinds without
    ''' a Case are ignored.
    ''' </summary>
    Private Sub m_Panels_PanelPropertyChanged(ByVal aPanel As CPanel, ByVal aPropertyChanged As CPanel.PanelChangedEvents) Handles m_Panels.PanelPropertyChanged
      Dim PanelIndex As Integer = CInt(aPanel.PanelType)
      Dim panel As System.Windows.Forms.StatusBarPanel = m_Statusbar.Panels(PanelIndex)
      Select Case aPropertyChanged
        Case CPanel.PanelChangedEvents.IconChanged
          panel.Icon = aPanel.Icon
        Case CPanel.PanelChangedEvents.TextChanged, CPanel.PanelChangedEvents.TextVisibleChanged
          panel.Text = GetPanelText(aPanel, aPanel.TextVisible)
          If aPropertyChanged = CPanel.PanelChangedEvents.TextVisibleChanged Then
            panel.MinWidth = aPanel.MinWidth
          End If
        Case CPanel.PanelChangedEvents.ToolTipTextChanged
          panel.ToolTipText = GetPanelToolTipText(aPanel, ToolTip1.Active)
        Case CPanel.PanelChangedEvents.MinWidthChanged
          panel.MinWidth = aPanel.MinWidth
      End Select
    End Sub

    ''' <summary>
    ''' Handle the  state changed event and update the GUI
    ''' </summary>
    ''' <param name="aPanel">is the panel that changed</param>
    Private Sub m_Panels_StateChanged(ByVal aPanel As CPanel) Handles m_Panels.StateChanged
      ' A state change copies icon, text, tooltip and minimum width in one step, so the visible
      ' panel matches the new state whatever changed.
      Dim PanelIndex As Integer = CInt(aPanel.PanelType)
      Dim panel As System.Windows.Forms.StatusBarPanel = m_Statusbar.Panels(PanelIndex)
      panel.Icon = aPanel.Icon
      panel.Text = GetPanelText(aPanel, aPanel.TextVisible)
      panel.ToolTipText = GetPanelToolTipText(aPanel, ToolTip1.Active)
      panel.MinWidth = aPanel.MinWidth
      Select Case aPanel.PanelType
        Case StatusBarPanels.CommunicationInProgress
          ' The animation timer runs only while the state is CommunicationInProgress.
          If aPanel.State = CInt(CommunicationInProgressStates.CommunicationInProgress) Then
            m_TimerIcon.Start()
          Else
            m_TimerIcon.Stop()
          End If
          ' Both CommunicationInProgress and Connection changes go through ChangedGUIPanel, which
          ' decides whether other colleagues hear about it.
          ChangedGUIPanel(aPanel)
        Case StatusBarPanels.Progress
          ' The Progress panel's state only toggles the overlaid progress bar, and UpdateGUI sets
          ' its value separately.
          If aPanel.State = CInt(ProgressStates.Visible) Then
            ProgressBar1.Visible = True
          Else
            ProgressBar1.Visible = False
          End If
        Case StatusBarPanels.Connection
          ChangedGUIPanel(aPanel)
        Case Else
          'nothing to do
      End Select
    End Sub

    ''' <summary>
    ''' Stops the timer for good if the inner bar or its panels are gone or empty, so ticks cannot
    ''' touch missing panels.
    ''' </summary>
    Private Sub m_TimerIcon_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_TimerIcon.Tick
      If m_Statusbar Is Nothing Then
        m_TimerIcon.Stop()
        Exit Sub
      End If
      If m_Statusbar.Panels Is Nothing Then
        m_TimerIcon.Stop()
        Exit Sub
      End If
      If m_Statusbar.Panels.Count = 0 Then
        m_TimerIcon.Stop()
        Exit Sub
      End If

      ' The position found in the Windows Forms collection is reused as an index into m_Panels,
      ' relying on both collections being filled in the same panel-type order. The CPanel then
      ' swaps to its other animation icon.
      Dim index As Integer = m_Statusbar.Panels.IndexOf(m_PnlCommunicationInProgress)
      Dim panel As CPanel
      panel = CType(m_Panels(index), CPanel)
      panel.ChangeAnimatedIcon()
    End Sub

    Private Sub m_PnlCommunicationInProgress_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_PnlCommunicationInProgress.Disposed

    End Sub

    Private Sub m_PnlConnection_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_PnlConnection.Disposed

    End Sub

    Private Sub m_PnlDataSource_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_PnlDataSource.Disposed

    End Sub

    Private Sub m_PnlDeviceDiagnosis_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_PnlDeviceDiagnosis.Disposed

    End Sub

    Private Sub m_PnlDirectMode_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_PnlDirectMode.Disposed

    End Sub

    Private Sub m_PnlInstanceDataSet_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_PnlInstanceDataSet.Disposed

    End Sub

    Private Sub m_PnlModifiedInDevice_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_PnlModifiedInDevice.Disposed

    End Sub

    Private Sub m_PnlProgress_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_PnlProgress.Disposed

    End Sub

    Private Sub m_PnlUserRole_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_PnlUserRole.Disposed

    End Sub

    ''' <summary>
    ''' Layout event handler for the CColorStatusBar control
    ''' </summary>
    ''' <param name="sender">the parent control</param>
    ''' <param name="e">the layout event arguments</param>
    Private Sub m_Statusbar_Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles m_Statusbar.Layout
      'We need to overlay the last panel with the progess bar
      Dim rect As System.Drawing.Rectangle
      'Retrieve the rectangle of the panel
      rect = m_Statusbar.GetPanelClientRectangle(m_PnlProgress)
      ' With visual styles, the rectangle is shrunk by one pixel on each side. For example, a
      ' 300×20 panel rectangle at x=500 becomes 298×18 at x=501.
      If m_Statusbar.VisualStyles Then
        'Inflate the rectangle to guarantee that the progress
        'control will fit into the panel without resize
        rect = System.Drawing.Rectangle.Inflate(rect, -1, -1)
      End If
      'Set the size of the progress bar to fit into the panel
      If Not ProgressBar1.Bounds.Equals(rect) Then
        ' Bounds are reassigned only when they differ from the panel rectangle.
        ProgressBar1.Bounds = rect
      End If
      'Validate the width
      If ProgressBar1.Width < 100 Then
        ' When the panel rectangle is narrower than 100 pixels, the bar is right-aligned over the
        ' last 100 pixels of the status bar. A 400-pixel bar gives Left 300 and Width 100, and it
        ' may then cover neighbouring panels.
        If m_Statusbar.Width > 100 Then
          'Set the min width to 100
          ProgressBar1.Left = m_Statusbar.Width - 100
          ProgressBar1.Width = 100
        Else
          'not set
          ProgressBar1.Left = 0
          ' A status bar of 100 pixels or less gets a progress bar spanning its full width from
          ' the left edge.
          ProgressBar1.Width = m_Statusbar.Width
        End If
      End If
    End Sub

#End Region

  End Class

End Namespace
