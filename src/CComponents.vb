' Holds three 16x16 image lists loaded from this class's resources and returns images from the
' GUI-controls list by state. The ImageLists are created inside the private components container,
' so disposing this component disposes them as well. The constructor that takes a container also
' registers the component with that parent, so the parent's disposal reaches it. GetTreeNodeImage,
' GetStatusImage and GetSourceImage each map an enum value to a fixed index in ImageGUIControls.
' The two list methods build a lookup table by calling the matching single-image method once per
' enum value.
Imports System.ComponentModel

Friend Class CComponents
    Inherits System.ComponentModel.Component

    Friend WithEvents ImageListToolBar As System.Windows.Forms.ImageList
    Friend WithEvents ImageListStatusBar As System.Windows.Forms.ImageList
    Friend WithEvents ImageGUIControls As System.Windows.Forms.ImageList

#Region " Windows Component Designer generated code "

    ''' <summary>
    ''' Chains to the parameterless constructor first, so the image lists exist before the component
    ''' joins the container.
    ''' </summary>
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)
    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

    End Sub

    'Component overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Only an explicit Dispose, where disposing is True, releases the container and with it
        ' all three image lists; a call with False leaves managed objects alone.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(CComponents))
        Me.ImageListStatusBar = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageListToolBar = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageGUIControls = New System.Windows.Forms.ImageList(Me.components)
        '
        'ImageListStatusBar
        '
        ImageListStatusBar.ImageSize = New System.Drawing.Size(16, 16)
        ImageListStatusBar.ImageStream = CType(resources.GetObject("ImageListStatusBar.ImageStream"), ImageListStreamer)
        ImageListStatusBar.TransparentColor = System.Drawing.Color.Transparent
        '
        'ImageListToolBar
        '
        ImageListToolBar.ImageSize = New System.Drawing.Size(16, 16)
        ImageListToolBar.ImageStream = CType(resources.GetObject("ImageListToolBar.ImageStream"), ImageListStreamer)
        ImageListToolBar.TransparentColor = System.Drawing.Color.Transparent
        '
        'ImageGUIControls
        '
        ImageGUIControls.ImageSize = New System.Drawing.Size(16, 16)
        ImageGUIControls.ImageStream = CType(resources.GetObject("ImageGUIControls.ImageStream"), System.Windows.Forms.ImageListStreamer)
        ImageGUIControls.TransparentColor = System.Drawing.Color.Transparent

    End Sub

#End Region

    ''' <summary>
    ''' Selected and unselected variants of a state return the same image, so selection does not
    ''' change the result. Initial, Leaf and Collapsed states share index 21 for initial, 23 for
    ''' valid-modified and 24 for invalid-modified, while Expanded states use 22, 25 and 26; for
    ''' example ExpandedValidModifiedSelected gives index 25. None and any value outside the listed
    ''' cases fall back to index 0. Images.Item throws ArgumentOutOfRangeException if the loaded
    ''' stream holds fewer images than an index used here.
    ''' </summary>
    Friend Function GetTreeNodeImage(ByVal aTreeNodeImage As NavigationArea.TreeNodeStates) As System.Drawing.Image

        Select Case aTreeNodeImage
            Case NavigationArea.TreeNodeStates.None
                Return ImageGUIControls.Images.Item(0)
            Case NavigationArea.TreeNodeStates.Initial
                Return ImageGUIControls.Images.Item(21)
            Case NavigationArea.TreeNodeStates.InitialSelected
                Return ImageGUIControls.Images.Item(21)
            Case NavigationArea.TreeNodeStates.LeafInitial
                Return ImageGUIControls.Images.Item(21)
            Case NavigationArea.TreeNodeStates.LeafInitialSelected
                Return ImageGUIControls.Images.Item(21)
            Case NavigationArea.TreeNodeStates.LeafValidModified
                Return ImageGUIControls.Images.Item(23)
            Case NavigationArea.TreeNodeStates.LeafValidModifiedSelected
                Return ImageGUIControls.Images.Item(23)
            Case NavigationArea.TreeNodeStates.LeafInvalidModified
                Return ImageGUIControls.Images.Item(24)
            Case NavigationArea.TreeNodeStates.LeafInvalidModifiedSelected
                Return ImageGUIControls.Images.Item(24)
            Case NavigationArea.TreeNodeStates.CollapsedInitial
                Return ImageGUIControls.Images.Item(21)
            Case NavigationArea.TreeNodeStates.CollapsedInitialSelected
                Return ImageGUIControls.Images.Item(21)
            Case NavigationArea.TreeNodeStates.CollapsedValidModified
                Return ImageGUIControls.Images.Item(23)
            Case NavigationArea.TreeNodeStates.CollapsedValidModifiedSelected
                Return ImageGUIControls.Images.Item(23)
            Case NavigationArea.TreeNodeStates.CollapsedInvalidModified
                Return ImageGUIControls.Images.Item(24)
            Case NavigationArea.TreeNodeStates.CollapsedInvalidModifiedSelected
                Return ImageGUIControls.Images.Item(24)
            Case NavigationArea.TreeNodeStates.ExpandedInitial
                Return ImageGUIControls.Images.Item(22)
            Case NavigationArea.TreeNodeStates.ExpandedInitialSelected
                Return ImageGUIControls.Images.Item(22)
            Case NavigationArea.TreeNodeStates.ExpandedValidModified
                Return ImageGUIControls.Images.Item(25)
            Case NavigationArea.TreeNodeStates.ExpandedValidModifiedSelected
                Return ImageGUIControls.Images.Item(25)
            Case NavigationArea.TreeNodeStates.ExpandedInvalidModified
                Return ImageGUIControls.Images.Item(26)
            Case NavigationArea.TreeNodeStates.ExpandedInvalidModifiedSelected
                Return ImageGUIControls.Images.Item(26)
            Case Else
                Return ImageGUIControls.Images.Item(0)
        End Select
    End Function

#Region " Image List "

    ''' <summary>
    ''' Initial and unlisted values give index 0, ValidModified 11, InvalidModified 12, NotSupported
    ''' 6 and Fixed 27, so the image stream needs at least 28 images for every case to succeed.
    ''' </summary>
    Friend Function GetStatusImage(ByVal aStatusIndex As [Interface].ParameterState) As System.Drawing.Image

        Select Case aStatusIndex
            Case [Interface].ParameterState.Initial
                Return ImageGUIControls.Images.Item(0)
            Case [Interface].ParameterState.ValidModified
                Return ImageGUIControls.Images.Item(11)
            Case [Interface].ParameterState.InvalidModified
                Return ImageGUIControls.Images.Item(12)
            Case [Interface].ParameterState.NotSupported
                Return ImageGUIControls.Images.Item(6)
            Case [Interface].ParameterState.Fixed
                Return ImageGUIControls.Images.Item(27)
            Case Else
                Return ImageGUIControls.Images.Item(0)
        End Select
    End Function

    ''' <summary>
    ''' Returns a new Hashtable on each call, keyed by the enum value, with one entry per value from
    ''' Enum.GetValues. If two ParameterState names shared a value, Add would throw
    ''' ArgumentException on the second one.
    ''' </summary>
    Friend Function GetStatusImageList() As Hashtable
        Dim lStatusImageList As New Hashtable

        For Each lParameterState As [Interface].ParameterState In [Enum].GetValues(GetType([Interface].ParameterState))
            lStatusImageList.Add(lParameterState, GetStatusImage(lParameterState))
        Next
        Return lStatusImageList
    End Function


    ''' <summary>
    ''' Undefined and unlisted values give index 0, Device gives 7 and Control gives 8.
    ''' </summary>
    Friend Function GetSourceImage(ByVal aStatusIndex As [Interface].ParameterSource) As System.Drawing.Image

        Select Case aStatusIndex
            Case [Interface].ParameterSource.Undefined
                Return ImageGUIControls.Images.Item(0)
            Case [Interface].ParameterSource.Device
                Return ImageGUIControls.Images.Item(7)
            Case [Interface].ParameterSource.Control
                Return ImageGUIControls.Images.Item(8)
            Case Else
                Return ImageGUIControls.Images.Item(0)
        End Select
    End Function

    ''' <summary>
    ''' Built the same way as GetStatusImageList, with one entry per ParameterSource value, in a new
    ''' table on each call.
    ''' </summary>
    Friend Function GetSourceImageList() As Hashtable
        Dim lSourceImageList As New Hashtable

        For Each lParameterSource As [Interface].ParameterSource In [Enum].GetValues(GetType([Interface].ParameterSource))
            lSourceImageList.Add(lParameterSource, GetSourceImage(lParameterSource))
        Next
        Return lSourceImageList
    End Function

#End Region

End Class
