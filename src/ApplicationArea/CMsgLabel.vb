' Provides the panel's error label: it is hidden at creation, ShowErrorMessage shows text in red,
' and DeleteErrorMessage clears and hides it. On each text change it resizes itself to fit the
' text, which the panel's layout then centres.
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.Drawing
Namespace ApplicationArea
Public Class CMsgLabel

    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()
        ' Registering with the container lets the container dispose this label along with its
        ' other components.
        Container.Add(Me)
    End Sub
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        PostInitializeComponent()
    End Sub

#Region "Post-initialization"
    Private Sub PostInitializeComponent()
        Me.Visible = False
    End Sub
#End Region

    Public Sub ShowErrorMessage(ByVal aErrorMessage As String)

        Me.Text = aErrorMessage
        Me.ForeColor = Color.Red
        Me.Visible = True

    End Sub
    Public Sub DeleteErrorMessage()

        Me.Text = ""
        Me.Visible = False

    End Sub

    Private m_TextSizeF As SizeF
    Private Sub CMsgLabel_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.TextChanged

        Dim lGraphics As Graphics

        lGraphics = MyBase.CreateGraphics
        ' Measures only once parented. For example, a measured 50.4 x 13.2 gives a client size of
        ' 51 x 14.
        If Not Me.Parent Is Nothing Then
            m_TextSizeF = lGraphics.MeasureString(Me.Text, Me.Font)
            Me.ClientSize = New Size(CInt(m_TextSizeF.Width + 1), CInt(m_TextSizeF.Height + 1))
        End If
        lGraphics.Dispose()

    End Sub
End Class
End Namespace
