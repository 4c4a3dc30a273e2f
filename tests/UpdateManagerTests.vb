''' <summary>
''' Runs the whole program through Harness.RunStart over data folders built for each case, checking
''' what the Update Manager offers and what it writes back. Each act works on the shown window;
''' RunStart rethrows any failed assertion from it and returns the message-box texts, after which a
''' test may inspect the database bytes, its first subscription, Prodkey.txt or the address raised
''' through DisplayWebSub. Component indexes pair with controls as the cases show: 0, 1 and 5 with
''' UCEUSCoin, UCEWorldCoin and UCEUSPaper and with UPNow0, UBNow1 and UBNow2; coin quarters 7 + q
''' with UCECoinQq and UBNow6; paper quarter 12 with UCEPMQ1 and UBNow7.
''' </summary>
Public Class UpdateManagerTests
    Private Const NoSubscription As String = "You do not have any active subscriptions"

    ''' <summary>
    ''' Passes only when all eleven component boxes are unchecked and all five update buttons are
    ''' hidden; each control's name is the failure message.
    ''' </summary>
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
        ' Assert.Single fails if any other message box opened.
        Assert.StartsWith(NoSubscription, Assert.Single(messages))
        ' Main disposes the window once ShowDialog returns.
        Assert.True(window.IsDisposed)
    End Sub

    <Theory>
    <InlineData(-1, 0)>
    <InlineData(0, -1)>
    Sub LapsedSubscriptionOffersNoUpdate(yearsAgo As Integer, quartersAgo As Integer)
        ' a past year's record, or this year's that ended in an earlier quarter
        Dim folder = DataFolder(Subscription(ThisYear + yearsAgo, ThisQuarter + quartersAgo, 0, 1, 5, 8, 12))
        ' A lapsed record behaves like an empty database: one message and nothing offered. With
        ' ThisQuarter 1, the second case gives end quarter 0.
        Dim messages = RunStart(folder, AddressOf AssertNothingOffered)
        Assert.StartsWith(NoSubscription, Assert.Single(messages))
    End Sub

    <Fact>
    Sub CurrentSubscriptionShowsItsComponentsAndTheUpdatesDue()
        ' End quarter 4 gives the December expiry; component 5 was last updated on the first of
        ' January this year, so UBNow2 shows only when the run falls after January.
        Dim rec = Subscription(ThisYear, 4, 0, 1, 5, 7 + ThisQuarter, 12) ' 7 + ThisQuarter: this quarter's coin values
        rec.SubComponentNeverUpdated(1) = False
        rec.SubComponentLastUpdate(1) = Date.Today
        rec.SubComponentNeverUpdated(5) = False
        rec.SubComponentLastUpdate(5) = New Date(ThisYear, 1, 1)
        rec.SubComponentNeverUpdated(12) = False
        Dim messages = RunStart(DataFolder(rec), Sub(window)
            Assert.Equal("Current subscription expires on December " & ThisYear, window.ULRenewal.Text)
            Assert.Equal({True, True, True, ThisQuarter = 1, ThisQuarter = 2, ThisQuarter = 3, ThisQuarter = 4, True, False, False, False},
                         {window.UCEUSCoin.Checked, window.UCEWorldCoin.Checked, window.UCEUSPaper.Checked,
                          window.UCECoinQ1.Checked, window.UCECoinQ2.Checked, window.UCECoinQ3.Checked, window.UCECoinQ4.Checked,
                          window.UCEPMQ1.Checked, window.UCEPMQ2.Checked, window.UCEPMQ3.Checked, window.UCEPMQ4.Checked})
            ' never updated; updated this month; updated in January; this quarter's values never updated; paper values updated
            Assert.Equal({True, False, ThisMonth > 1, True, False},
                         {window.UPNow0.Visible, window.UBNow1.Visible, window.UBNow2.Visible, window.UBNow6.Visible, window.UBNow7.Visible})
        End Sub)
        Assert.Empty(messages)
    End Sub

    <Theory>
    <InlineData(1, "September")>
    <InlineData(2, "June")>
    Sub LaterYearsGiveTheExpiryAndThisYearTheUpdates(laterYears As Integer, expiryMonth As String)
        ' Each later year's record ends a quarter earlier, so the expiry follows the last record
        ' loaded (September for quarter 3, June for quarter 2), while the boxes and buttons follow
        ' this year's record: component 1, subscribed only in later years, stays unchecked.
        Dim records = {Subscription(ThisYear, 4, 0), Subscription(ThisYear + 1, 3, 1, 5), Subscription(ThisYear + 2, 2, 1, 5)}
        RunStart(DataFolder(records.Take(1 + laterYears).ToArray()), Sub(window)
            Assert.Equal("Current subscription expires on " & expiryMonth & " " & (ThisYear + laterYears), window.ULRenewal.Text)
            Assert.True(window.UCEUSCoin.Checked)
            Assert.True(window.UPNow0.Visible)
            Assert.False(window.UCEWorldCoin.Checked)
            Assert.False(window.UBNow1.Visible)
        End Sub)
    End Sub

    <Theory>
    <InlineData("")>
    <InlineData("buq0000000000000000000aa1q")>
    Sub RefusedActivationCodeLeavesTheRecordsAndWritesProdkey(code As String)
        Dim folder = DataFolder(Subscription(ThisYear, 4, 0))
        ' The bytes are taken before the run so the refusal can be shown to write nothing to the
        ' database.
        Dim before = DBBytes(folder)
        Dim messages = RunStart(folder, Sub(window)
                                            window.txtActivateCode.Text = code
                                            window.UBActivate.PerformClick()
                                            Assert.Equal(before, DBBytes(folder))
                                            window.UPNow0.PerformClick() ' the update saves the subscription as it stands
                                        End Sub)
        Assert.StartsWith("Invalid activation code", Assert.Single(messages))
        ' The update click rewrote the first subscription, yet with the same components as before.
        Assert.Equal(Subscription(ThisYear, 4, 0).SubComponent, FirstRecord(folder).SubComponent)
        ' The run leaves this key in Prodkey.txt; its six-digit group reads 000000 where the key
        ' in CustomerNumberIsReadFromProdkey carries 012345.
        Assert.Equal("pv-umnrz-zz-000000-0745678AutoUser", IO.File.ReadAllText(folder & "/Prodkey.txt"))
    End Sub

    <Fact>
    Sub CustomerNumberIsReadFromProdkey()
        Dim folder = DataFolder()
        IO.File.WriteAllText(folder & "/Prodkey.txt", "pv-umnrz-zz-012345-0745678AutoUser")
        Dim customer As Object = Nothing
        ' gblCustID is private, hence reflection; the boxed value equals 12345L only if the field
        ' is a Long holding 12345, the six-digit group of the key without its leading zero.
        RunStart(folder, Sub(window) customer = GetType(Updates.Updates).GetField("gblCustID", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(window))
        Assert.Equal(12345L, customer)
    End Sub

    <Theory>
    <InlineData("UPNow0", 0, "c{0}l{1}u{2}r{3}d8x5.exe")>
    <InlineData("UBNow1", 1, "c{0}l{1}f{2}r{3}d8x5.exe")>
    <InlineData("UBNow2", 5, "p{0}l{1}u{2}r{3}d8x5.exe")>
    Sub UpdateNowShowsTheDownloadAndSavesTheUpdate(buttonName As String, component As Integer, fileName As String)
        Dim folder = DataFolder(Subscription(ThisYear, 4, component))
        Dim address As String = Nothing
        RunStart(folder, Sub(window)
                             ' This handler is added beside Program's own, which shows the address
                             ' in the browser panel, as the asserts below confirm.
                             AddHandler window.DisplayWebSub, Sub(sender, url) address = url
                             ' Controls looks only at the form's direct children by name, so each
                             ' update button must sit directly on the form.
                             Dim button = window.Controls(buttonName)
                             CType(button, Button).PerformClick()
                             Assert.False(button.Visible)
                             Assert.True(window.UGBBrowse.Visible)
                             Assert.Equal(DockStyle.Fill, window.UGBBrowse.Dock)
                             Assert.True(window.WebBrowser.Visible)
                         End Sub)
        ' With the year 2031 the coded digits are 4, 6, 1 and 2, so the first case expects
        ' c4l6u1r2d8x5.exe appended to SubURL and this year's folder.
        Assert.Equal(DownloadAddress(YearCoded(ThisYear, fileName)), address)
        Dim saved = FirstRecord(folder)
        Assert.False(saved.SubComponentNeverUpdated(component))
        Assert.Equal(Date.Today, saved.SubComponentLastUpdate(component))
        ' A second run over the saved folder must hide the button, since the component is now
        ' updated today.
        RunStart(folder, Sub(window) Assert.False(window.Controls(buttonName).Visible))
    End Sub

    <Theory>
    <InlineData("UBNow6", 8, "c{0}v{1}u{2}{4}{3}d8x6.exe")>
    <InlineData("UBNow7", 12, "p{0}v{1}u{2}{4}{3}d8x6.exe")>
    Sub UpdateNowForMarketValuesTakesTheLatestQuarterSubscribed(buttonName As String, firstQuarter As Integer, fileName As String)
        ' Subscribes quarters 1 to ThisQuarter: in quarter 3 the coin case subscribes components
        ' 8, 9 and 10.
        Dim quarters = Enumerable.Range(firstQuarter, ThisQuarter).ToArray()
        Dim folder = DataFolder(Subscription(ThisYear, 4, quarters))
        Dim address As String = Nothing
        RunStart(folder, Sub(window)
                             AddHandler window.DisplayWebSub, Sub(sender, url) address = url
                             CType(window.Controls(buttonName), Button).PerformClick()
                         End Sub)
        ' The quarter letter is a, d, g or j for quarters 1 to 4, taken from ThisQuarter, the last
        ' quarter subscribed.
        Assert.Equal(DownloadAddress(YearCoded(ThisYear, fileName, "adgj"(ThisQuarter - 1))), address)
        Dim saved = FirstRecord(folder)
        ' Only the last quarter is marked updated; earlier quarters stay never updated.
        Assert.Equal(quarters.Select(Function(q) q <> quarters.Last()), quarters.Select(Function(q) saved.SubComponentNeverUpdated(q)))
        Assert.Equal(Date.Today, saved.SubComponentLastUpdate(quarters.Last()))
    End Sub

    <Fact>
    Sub MarketValuesWithNoQuarterSubscribedRaiseNothing()
        Dim folder = DataFolder(Subscription(ThisYear, 4, 0))
        Dim before = DBBytes(folder)
        Dim raised As Boolean
        RunStart(folder, Sub(window)
                             AddHandler window.DisplayWebSub, Sub(sender, url) raised = True
                             ' With no quarter subscribed the buttons stay hidden, so the update
                             ' is called directly by reflection with 6 and 7, matching UBNow6 and
                             ' UBNow7.
                             CallPrivate(window, "UpdateNowProcess", 6)
                             CallPrivate(window, "UpdateNowProcess", 7)
                         End Sub)
        Assert.False(raised)
        Assert.Equal(before, DBBytes(folder))
    End Sub

    <Fact>
    Sub DirectLinkGivesTheAddressAndSavesNothing()
        ' Component 0 is due and 1 was updated today, so UPNow0 shows and UBNow1 stays hidden.
        Dim rec = Subscription(ThisYear, 4, 0, 1)
        rec.SubComponentNeverUpdated(1) = False
        rec.SubComponentLastUpdate(1) = Date.Today
        Dim folder = DataFolder(rec)
        Dim before = DBBytes(folder)
        Dim raised As Boolean
        RunStart(folder, Sub(window)
                             AddHandler window.DisplayWebSub, Sub(sender, url) raised = True
                             window.UBShowDirect.PerformClick()
                             Assert.True(window.UTEDirectLink.Visible)
                             Assert.True(window.ULDirect.Visible)
                             ' Each direct-link button shows exactly when its update button does.
                             Assert.Equal({window.UPNow0.Visible, window.UBNow1.Visible, window.UBNow2.Visible, window.UBNow6.Visible, window.UBNow7.Visible},
                                          {window.UBDirectLink1.Visible, window.UBDirectLink2.Visible, window.UBDirectLink3.Visible, window.UBDirectLink4.Visible, window.UBDirectLink5.Visible})
                             Assert.True(window.UBDirectLink1.Visible)
                             window.UBDirectLink1.PerformClick()
                             ' The link only fills the text box: no DisplayWebSub is raised,
                             ' nothing is saved, and UPNow0 stays visible.
                             Assert.Equal(DownloadAddress(YearCoded(ThisYear, "c{0}l{1}u{2}r{3}d8x5.exe")), window.UTEDirectLink.Text)
                             Assert.True(window.UPNow0.Visible)
                         End Sub)
        Assert.False(raised)
        Assert.Equal(before, DBBytes(folder))
    End Sub

    <Fact>
    Sub PurchaseShowsTheBrowserPanelUntilItIsClicked()
        RunStart(DataFolder(), Sub(window)
                                   window.UBPurchase.PerformClick()
                                   Assert.True(window.UGBBrowse.Visible)
                                   Assert.Equal(DockStyle.Fill, window.UGBBrowse.Dock)
                                   Assert.True(window.WebBrowser.Visible)
                                   ' GroupBox has no PerformClick, so the click is raised through
                                   ' its protected OnClick.
                                   CallPrivate(window.UGBBrowse, "OnClick", EventArgs.Empty)
                                   Assert.False(window.UGBBrowse.Visible)
                               End Sub)
    End Sub
End Class
