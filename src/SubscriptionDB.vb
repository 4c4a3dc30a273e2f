' The subscription database: a file of fixed-length records, MainDir & FileName & FileExt.
' Records 0 to 2 are the database's own; the subscriptions follow from record 3.
Namespace Global.DBSupportV8
    ''' <summary>
    ''' Each call reopens the file and closes it before returning; DBInfo.DBNumRecords, which counts
    ''' the three own records, lives only in memory, set by DB_SubscriptionDBInit and kept by AddRec
    ''' and DeleteRec.
    ''' </summary>
    Public Class SubscriptionDB
        Public Structure SubscriptionDBRecord
            <VBFixedArray(24)> Public SubComponent() As Boolean
            <VBFixedArray(24)> Public SubComponentNeverUpdated() As Boolean
            <VBFixedArray(24)> Public SubComponentLastUpdate() As Date
            <VBFixedArray(64), VBFixedString(64)> Public SubComponentURL() As String
            <VBFixedString(64)> Public SubURL As String
            <VBFixedString(64)> Public SubURLThisYear As String
            Public SubRecActive As Boolean
            Public SubCustomerID As Long
            Public SubThisYear As Long
            Public SubStartQuarter As Long
            Public SubEndQUarter As Long
        End Structure

        Public Structure DBInfoRecord
            Public DBNumRecords As Long
        End Structure

        ''' <summary>
        ''' These three are joined with no separator, so MainDir must end in one.
        ''' </summary>
        Public MainDir, FileName, FileExt As String
        Public DBInfo As DBInfoRecord
        Public SubscriptionDBRec As SubscriptionDBRecord

        ''' <summary>
        ''' Random access uses the structure's fixed length, so FileGet and FilePut count in whole
        ''' records; the caller closes the returned file number.
        ''' </summary>
        Private Function OpenDB() As Integer
            OpenDB = FreeFile()
            FileOpen(OpenDB, MainDir & FileName & FileExt, OpenMode.Random, OpenAccess.ReadWrite, OpenShare.Shared, Len(SubscriptionDBRec))
        End Function

        ' Opens the database, creating its folder and an empty database where they are missing.
        Public Sub DB_SubscriptionDBInit()
            IO.Directory.CreateDirectory(MainDir)
            Dim fileNum As Integer = OpenDB()
            ' A blank record at 1-based position 3 makes a new file three records long, which the
            ' next line counts as 3.
            If LOF(fileNum) = 0 Then FilePut(fileNum, New SubscriptionDBRecord, 3)
            DBInfo.DBNumRecords = LOF(fileNum) \ Len(SubscriptionDBRec)
            FileClose(fileNum)
        End Sub

        ''' <summary>
        ''' Indexes are 0-based, one below FileGet's record numbers; the result lands in
        ''' SubscriptionDBRec.
        ''' </summary>
        Public Sub DBFileGet(ByVal recNum As Long)
            Dim fileNum As Integer = OpenDB()
            SubscriptionDBRec = New SubscriptionDBRecord
            FileGet(fileNum, SubscriptionDBRec, recNum + 1)
            FileClose(fileNum)
        End Sub

        Public Sub DBFilePut(ByVal recNum As Long, ByVal rec As SubscriptionDBRecord)
            Dim fileNum As Integer = OpenDB()
            FilePut(fileNum, rec, recNum + 1)
            FileClose(fileNum)
        End Sub

        ''' <summary>
        ''' On a new database the first call writes index 3 and raises the count to 4.
        ''' </summary>
        Public Sub AddRec(ByVal rec As SubscriptionDBRecord)
            DBFilePut(DBInfo.DBNumRecords, rec)
            DBInfo.DBNumRecords += 1
        End Sub

        ''' <summary>
        ''' With six records, deleting 3 copies 4 to 3 and 5 to 4, then cuts the file to five;
        ''' SubscriptionDBRec is left holding the last record read.
        ''' </summary>
        Public Sub DeleteRec(ByVal recNum As Long)
            For i As Long = recNum + 1 To DBInfo.DBNumRecords - 1
                DBFileGet(i)
                DBFilePut(i - 1, SubscriptionDBRec)
            Next
            DBInfo.DBNumRecords -= 1
            Using db As New IO.FileStream(MainDir & FileName & FileExt, IO.FileMode.Open)
                db.SetLength(DBInfo.DBNumRecords * Len(SubscriptionDBRec))
            End Using
        End Sub
    End Class
End Namespace
