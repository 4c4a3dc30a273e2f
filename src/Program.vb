' The start: shows the Update Manager for the data folder that the first argument names.
Module Program
    Private WithEvents UpdateManager As Updates

    Sub Main(args As String())
        DisplayWin.DisplayWin.MainDir = If(args.Length > 0, IO.Path.GetFullPath(args(0) & "/"), AppDomain.CurrentDomain.BaseDirectory)
        UpdateManager = New Updates
        UpdateManager.ShowDialog()
        UpdateManager.Dispose()
    End Sub

    ' Shows the download's address in the window's browser panel, as UBPurchase_Click shows the purchase page.
    Private Sub ShowDownload(sender As Object, URLToUse As String) Handles UpdateManager.DisplayWebSub
        UpdateManager.UGBBrowse.Visible = True
        UpdateManager.UGBBrowse.Dock = DockStyle.Fill
        UpdateManager.WebBrowser.Visible = True
        UpdateManager.WebBrowser.Navigate(URLToUse)
    End Sub
End Module
