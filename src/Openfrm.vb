''' <summary>
''' Load starts a 3000 ms timer; its first tick stops it, hides this form and shows Mainfrm.
''' </summary>
Public Class Openfrm

    Private Sub Openfrm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Timer1.Interval = 3000
        Timer1.Start()
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Timer1.Stop()
        Me.Hide()
        Mainfrm.Show()
    End Sub
End Class
