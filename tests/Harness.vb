<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Runs the program from its start on data folders that the tests make.
Public Module Harness
    Public ReadOnly ThisYear As Long = Year(Date.Today)
    Public ReadOnly ThisMonth As Long = Month(Date.Today)
    Public ReadOnly ThisQuarter As Integer = (Month(Date.Today) + 2) \ 3
    Private Const SubURL As String = "https:\\downloads.test\sub\"

    ' A data folder whose subscription database holds the records, from record 3 on.
    Public Function DataFolder(ParamArray records() As SubscriptionDB.SubscriptionDBRecord) As String
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
        Dim db As SubscriptionDB = OpenDB(folder)
        For Each rec In records
            db.AddRec(rec)
        Next
        Return folder
    End Function

    Public Function OpenDB(folder As String) As SubscriptionDB
        Dim db As New SubscriptionDB With {.MainDir = folder & "/MyData/", .FileName = "AutoUpdates", .FileExt = ".ms8"}
        db.DB_SubscriptionDBInit()
        Return db
    End Function

    Public Function DBBytes(folder As String) As Byte()
        Return IO.File.ReadAllBytes(folder & "/MyData/AutoUpdates.ms8")
    End Function

    Public Function FirstRecord(folder As String) As SubscriptionDB.SubscriptionDBRecord
        Dim db As SubscriptionDB = OpenDB(folder)
        db.DBFileGet(3)
        Return db.SubscriptionDBRec
    End Function

    ' A record as an activation leaves it: the components subscribed and never updated.
    Public Function Subscription(subYear As Long, endQuarter As Long, ParamArray components() As Integer) As SubscriptionDB.SubscriptionDBRecord
        Dim rec As New SubscriptionDB.SubscriptionDBRecord
        ReDim rec.SubComponent(24)
        ReDim rec.SubComponentNeverUpdated(24)
        ReDim rec.SubComponentLastUpdate(24)
        ReDim rec.SubComponentURL(64)
        For Each component In components
            rec.SubComponent(component) = True
            rec.SubComponentNeverUpdated(component) = True
        Next
        rec.SubThisYear = subYear
        rec.SubStartQuarter = 1
        rec.SubEndQUarter = endQuarter
        rec.SubURL = SubURL
        rec.SubURLThisYear = SubURLThisYear(subYear)
        rec.SubRecActive = True
        Return rec
    End Function

    ' The pattern with the year's four coded digits in {0} to {3}, and {4} the quarter's letter.
    Public Function YearCoded(codedYear As Long, pattern As String, Optional quarterLetter As String = "") As String
        Dim digits As String = Format(codedYear, "0000")
        Return String.Format(pattern, Val(digits(1)) + 4, Val(digits(2)) + 3, digits(3), digits(0), quarterLetter)
    End Function

    Private Function SubURLThisYear(subYear As Long) As String
        Return "CQY" & YearCoded(subYear, "{0}{1}{2}{3}") & "USAR\"
    End Function

    Public Function DownloadAddress(fileName As String) As String
        Return SubURL & SubURLThisYear(ThisYear) & fileName
    End Function

    Public Function CallPrivate(target As Object, name As String, ParamArray args() As Object) As Object
        Return target.GetType().GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, args)
    End Function

    ' Runs the program's Sub Main on the folder. Once the window shows, act works on it and Done is clicked;
    ' the message boxes are closed as they open, and their texts returned.
    Public Function RunStart(folder As String, Optional act As Action(Of Updates.Updates) = Nothing) As List(Of String)
        Dim messages As New List(Of String)
        Dim acting As Boolean
        Dim failure As Exception = Nothing
        Using ticker As New Timer With {.Interval = 100}
            AddHandler ticker.Tick,
                Sub()
                    For Each openForm As Form In Application.OpenForms.Cast(Of Form).ToList()
                        Dim window = TryCast(openForm, Updates.Updates)
                        If openForm.GetType().Name = "MessageBoxForm" Then
                            messages.Add(openForm.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(openForm))
                            openForm.Close()
                        ElseIf window IsNot Nothing AndAlso window.UPDone.CanSelect AndAlso Not acting Then
                            ' shown, and no message box holds it; act runs outside the tick, so that the ticks close its message boxes
                            acting = True
                            window.BeginInvoke(Sub()
                                                   Try
                                                       If act IsNot Nothing Then act(window)
                                                   Catch ex As Exception
                                                       failure = ex
                                                   End Try
                                                   window.UPDone.PerformClick()
                                               End Sub)
                        End If
                    Next
                End Sub
            ticker.Start()
            Updates.Program.Main({folder})
        End Using
        If failure IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(failure).Throw()
        Return messages
    End Function
End Module
