Namespace Global.Func
    ''' <summary>
    ''' A small window with a text and a marquee progress bar, shown on the calling thread.
    ''' </summary>
    Public Class MarqueeProgressClass
        ''' <summary>
        ''' Nothing while no window is shown. StartProgress overwrites it, so each start needs its
        ''' EndProgress before the next start.
        ''' </summary>
        Private progressForm As Form = Nothing

        Public Sub StartProgress(ByVal text As String)
            progressForm = New Form With {.Text = text, .Width = 320, .Height = 90, .ControlBox = False,
                .FormBorderStyle = FormBorderStyle.FixedDialog, .StartPosition = FormStartPosition.CenterScreen}
            progressForm.Controls.Add(New ProgressBar With {.Style = ProgressBarStyle.Marquee, .Dock = DockStyle.Bottom})
            progressForm.Controls.Add(New Label With {.Text = text, .Dock = DockStyle.Fill})
            progressForm.Show()
            ' DoEvents lets the new window paint before the caller's work blocks this thread. The
            ' marquee only moves while messages are pumped.
            Application.DoEvents()
        End Sub

        Public Sub EndProgress()
            If progressForm IsNot Nothing Then
                progressForm.Close()
                progressForm = Nothing
            End If
        End Sub
    End Class
End Namespace
