Imports System.ComponentModel.Design
Imports System.Windows.Forms
Imports System.Drawing
Imports System.ComponentModel

''' <summary>
''' MenuItem subclass with Win32 menu item declarations. Each of the three constructors runs
''' InitializeComponent.
''' </summary>
Public Class CMenuItem
    Inherits MenuItem
#Region " Code für Windows Form-Designer unterstützt "

    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        'Erforderlich für die Unterstützung des Windows Form-Designers
        Container.Add(Me)
    End Sub

    Public Sub New()
        MyBase.New()

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        'Fügen Sie eine beliebige Initialisierung nach dem InitializeComponent()-Aufruf hinzu.
    End Sub

    ''' <summary>
    ''' Text and click handler pass unchanged to the MenuItem constructor.
    ''' </summary>
    Public Sub New(ByVal text As String, ByVal onClick As EventHandler)
        MyBase.New(text, onClick)

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        'Fügen Sie eine beliebige Initialisierung nach dem InitializeComponent()-Aufruf hinzu.
    End Sub

    'Component überschreibt den Löschvorgang und bereinigt die Komponentenliste.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Erforderlich für den Windows Form-Designer
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten der Prozedur ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container

    End Sub

#End Region

    ' Copied from "C:\Program Files\COM+ SDK\Include\WinUser.h"
    Public Structure MENUITEMINFO
        ''' <summary>
        ''' Field order and types mirror the Win32 MENUITEMINFO layout for marshalling, so
        ''' reordering or retyping fields corrupts the native call. cbSize must hold the
        ''' marshalled size of this structure.
        ''' </summary>
        Public cbSize As Integer
        Public fMask As Integer
        Public fType As Integer
        Public fState As Integer
        Public wID As Integer
        Public hSubMenu As IntPtr
        Public hbmpChecked As IntPtr
        Public hbmpUnchecked As IntPtr
        Public dwItemData As IntPtr
        ''' <summary>
        ''' Marshalled as a UTF-16 string pointer, so it pairs with the wide-character menu
        ''' functions.
        ''' </summary>
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPWStr)> Public dwTypeData As String
        Public cch As Integer
        Public hbmpItem As IntPtr
    End Structure
    ' Copied from "C:\Program Files\COM+ SDK\Include\WinUser.h"
    Const MIIM_STATE As Integer = &H1
    ''' <summary>
    ''' These constants are fMask bits and can be combined with Or to choose which fields are
    ''' read or written.
    ''' </summary>
    Const MIIM_ID As Integer = &H2
    Const MIIM_TYPE As Integer = &H10
    Const MIIM_SUBMENU As Integer = &H4
    Const MIIM_CHECKMARKS As Integer = &H8
    Const MIIM_BITMAP As Integer = &H80

    ' To retrieve/set menu attributes and strings.
    Const MIIM_DATA As Integer = &H20

    ' The following flags are used with the "fMask" field.
    ' Copied from "C:\Program Files\COM+ SDK\Include\WinUser.h"
    Public Const MIIM_FTYPE As Integer = &H100

    ' The following flags are used with the "fMask" field.
    ' Copied from "C:\Program Files\COM+ SDK\Include\WinUser.h"
    Public Const MIIM_STRING As Integer = &H40

    ' Copied from "C:\Program Files\COM+ SDK\Include\WinUser.h"
    'Flags for wFlags Parameter of GetSystemMenu Function
    Public Const MF_BYPOSITION As Integer = &H400

    'Flags
    'Used for Bitmap
    ' Copied from "C:\Program Files\COM+ SDK\Include\WinUser.h"
    Public Const HBMMENU_SYSTEM As Integer = 1

    Private Const MFT_BITMAP As Integer = &H4
    Private m_Bitmap As Bitmap

End Class
