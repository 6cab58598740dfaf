Namespace ToolBar
    Public Class CToolBarComp
        Inherits System.Windows.Forms.ToolBar

        Private Const WM_PAINT As Integer = &HF

        ''' <summary>
        ''' True for major version 6 and above, or for major 5 with minor 1 or higher. Otherwise the
        ''' opaque painting path below is used.
        ''' </summary>
        Private m_IsWinXpOrGreater As Boolean = System.Environment.OSVersion.Version.Major >= 6 OrElse _
                                                (System.Environment.OSVersion.Version.Major >= 5 AndAlso _
                                                 System.Environment.OSVersion.Version.Minor >= 1)

        Public Sub New()
            MyBase.New()
            ' With Opaque set the base does not paint the background, so WndProc clears it itself.
            If Not m_IsWinXpOrGreater Then Me.SetStyle(ControlStyles.Opaque, True) : Me.UpdateStyles()
        End Sub

        Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
            If Not m_IsWinXpOrGreater Then
                Select Case m.Msg
                    Case WM_PAINT
                        ' Fills the client area with BackColor before the base paints the buttons;
                        ' all of it is marked invalid first, so the base repaints all of it.
                        Me.Invalidate()
                        Dim g = Graphics.FromHwnd(Me.Handle)
                        g.Clear(Me.BackColor)
                        g.Flush()
                        g.Dispose()
                End Select
            End If
            MyBase.WndProc(m)
        End Sub
    End Class
End Namespace
