Imports DBSupportV8

Public Class UpdateManagerTests
    Private Const NoSubscription As String = "You do not have any active subscriptions"

    Private Shared Sub AssertNothingOffered(window As Updates.Updates)
        Assert.All({window.UCEUSCoin, window.UCEWorldCoin, window.UCEUSPaper, window.UCECoinQ1, window.UCECoinQ2, window.UCECoinQ3, window.UCECoinQ4,
                    window.UCEPMQ1, window.UCEPMQ2, window.UCEPMQ3, window.UCEPMQ4}, Sub(box) Assert.False(box.Checked, box.Name))
        Assert.All({window.UPNow0, window.UBNow1, window.UBNow2, window.UBNow6, window.UBNow7}, Sub(button) Assert.False(button.Visible, button.Name))
    End Sub

    <Fact>
    Sub EmptyDataFolderOffersNoUpdateAndDoneEndsTheProgram()
        Dim window As Updates.Updates = Nothing
        Dim messages = RunStart(DataFolder(), Sub(shown)
                                                  window = shown
                                                  AssertNothingOffered(shown)
                                                  shown.UPDone.PerformClick()
                                              End Sub)
        Assert.StartsWith(NoSubscription, Assert.Single(messages))
        Assert.False(window.Visible)
    End Sub
End Class
