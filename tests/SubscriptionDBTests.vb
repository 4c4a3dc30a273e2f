''' <summary>
''' Runs one database through appends, an in-place overwrite and a delete, then reopens it so the
''' count comes from the file length. A new database counts its three own records; subscriptions go
''' to indexes 3 to 5, index 4 is replaced by changed, and deleting index 3 moves changed to 3 and
''' the last record to 4.
''' </summary>
Public Class SubscriptionDBTests
    <Fact>
    Sub RecordsKeepTheirPlacesAndFieldsFromOneOpeningToTheNext()
        Dim folder = DataFolder()
        Dim db = OpenDB(folder)
        Assert.Equal(3L, db.DBInfo.DBNumRecords)
        Dim changed = Subscription(2031, 2, 1)
        changed.SubComponentLastUpdate(1) = New Date(2031, 5, 6)
        changed.SubCustomerID = 4321
        db.AddRec(Subscription(2030, 1, 0))
        db.AddRec(Subscription(2031, 4, 5))
        db.AddRec(Subscription(2032, 3, 8))
        db.DBFilePut(4, changed)
        db.DBFileGet(3)
        Dim first = db.SubscriptionDBRec
        Assert.True(first.SubComponent(0))
        Assert.False(first.SubComponent(1))
        db.DeleteRec(3)

        Dim reopened = OpenDB(folder)
        Assert.Equal(5L, reopened.DBInfo.DBNumRecords)
        reopened.DBFileGet(3)
        Dim read = reopened.SubscriptionDBRec
        Assert.Equal(changed.SubComponent, read.SubComponent)
        Assert.Equal(changed.SubComponentNeverUpdated, read.SubComponentNeverUpdated)
        Assert.Equal(changed.SubComponentLastUpdate(1), read.SubComponentLastUpdate(1))
        ' Fixed strings come back padded with spaces to 64 characters.
        Assert.Equal(changed.SubURL, Trim(read.SubURL))
        Assert.Equal(changed.SubURLThisYear, Trim(read.SubURLThisYear))
        Assert.Equal({True, 4321L, 2031L, 1L, 2L}, {read.SubRecActive, read.SubCustomerID, read.SubThisYear, read.SubStartQuarter, read.SubEndQUarter})
        reopened.DBFileGet(4)
        Assert.Equal(2032L, reopened.SubscriptionDBRec.SubThisYear)
    End Sub
End Class
