' Stand-in of the host's application environment (IGUIAppEnvironment of
' MIDETRA.DTM.GUI.Interface.Remoting): the start folder, whether private dialogs are enabled, the
' error log (the console) and the message box.
Imports MIDETRA.DTM.GUI.Interface.Remoting

Namespace Global.HostStandIn

    Public Class CDeviceEnvironment
        Implements IGUIAppEnvironment

        Private m_ApplicationPath As String
        Private m_PrivateDialogEnabled As Boolean

        ''' <summary>When set, DisplayMessage shows no box and answers this (for tests).</summary>
        Public Answer As Nullable(Of DialogResult)
        ''' <summary>Every message shown, in order.</summary>
        Public ReadOnly Messages As New List(Of String)

        Public Sub New(ByVal aApplicationPath As String, ByVal aPrivateDialogEnabled As Boolean)
            m_ApplicationPath = aApplicationPath
            m_PrivateDialogEnabled = aPrivateDialogEnabled
        End Sub

        Public ReadOnly Property ApplicationPath() As String Implements IGUIAppEnvironment.ApplicationPath
            Get
                Return m_ApplicationPath
            End Get
        End Property

        Public ReadOnly Property PrivateDialogEnabled() As Boolean Implements IGUIAppEnvironment.PrivateDialogEnabled
            Get
                Return m_PrivateDialogEnabled
            End Get
        End Property

        Public Sub LogErrorMessage(ByVal aMessage As String) Implements IGUIAppEnvironment.LogErrorMessage
            Console.Error.WriteLine("Host error: " & aMessage)
        End Sub

        ''' <summary>
        ''' A message box. Called with the message alone (no title) it asks a Yes/No question, as
        ''' the control's close does.
        ''' </summary>
        Public Function DisplayMessage(ByVal aMessage As String, Optional ByVal aTitle As String = Nothing, Optional ByVal aButtons As MessageBoxButtons = MessageBoxButtons.OK, _
                                       Optional ByVal aIcon As MessageBoxIcon = MessageBoxIcon.None, Optional ByVal aDefButton As MessageBoxDefaultButton = MessageBoxDefaultButton.Button1, _
                                       Optional ByVal aHelpFile As String = Nothing, Optional ByVal aHelpContext As String = Nothing) As DialogResult Implements IGUIAppEnvironment.DisplayMessage
            Messages.Add(aMessage)
            If Answer.HasValue Then Return Answer.Value
            If aTitle Is Nothing Then Return MessageBox.Show(aMessage, "", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            Return MessageBox.Show(aMessage, aTitle, aButtons, aIcon, aDefButton)
        End Function

    End Class

End Namespace
