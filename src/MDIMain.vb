''' <summary>
''' On load, creates the market watch, keeps it in MainModule.MarketWatch and shows it inside this
''' window.
''' </summary>
Public Class MDIMain

    Private Sub MDIMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        MainModule.MarketWatch = New frmMarketWatch
        MainModule.MarketWatch.MdiParent = Me
        MainModule.MarketWatch.Show()
    End Sub
End Class
