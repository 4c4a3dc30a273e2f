Imports DBSupportV8.SubscriptionDB
Imports DisplayWin

Public Class Updates
    ''' <summary>
    ''' Database wrapper shared by every method in the form. MnuSubscribe sets its folder, file name
    ''' and extension and then opens it. UpdateNowProcess and AcceptSubscriberCode reuse that state
    ''' without setting the path again, so MnuSubscribe must run first, and the Load handler makes
    ''' sure it does.
    ''' </summary>
    Dim subDB As New DBSupportV8.SubscriptionDB
    ''' <summary>
    ''' Working records shared across methods. MnuSubscribe leaves SubRec holding the current-year
    ''' record and overwrites SubRec2 and SubRecMid while it looks ahead. AcceptSubscriberCode
    ''' clears all four and fills SubRec for the starting year, SubRecMid for the middle year and
    ''' SubRec2 for the last partial year. As New with several names gives each variable its own
    ''' instance.
    ''' </summary>
    Dim SubRec, SubRec2, SubRecMid, SubRecTemp As New DBSupportV8.SubscriptionDB.SubscriptionDBRecord
    Dim AnySubs As Boolean
    ''' <summary>
    ''' Only the Load handler sets the current date parts, from today's date. nRec and nRec2 serve
    ''' as MnuSubscribe's record-scan counters, and MnuSubscribe fills expireYear and expireQuarter
    ''' for the renewal label.
    ''' </summary>
    Dim currentYear, currentMonth, currentQuarter, expireYear, expireQuarter, nRec, nRec2 As Long
    Dim datestr As String
    ''' <summary>
    ''' Holds the last URL built: either the purchase page opened in the embedded browser or the
    ''' download path assembled by UpdateNowProcess.
    ''' </summary>
    Dim gblURL As String
    ''' <summary>
    ''' Customer number recovered from a product key file at load. -1 means no key file was found or
    ''' no field was long enough. 0 means the key file could not be opened. AcceptSubscriberCode
    ''' requires it to equal the number decoded from the activation code.
    ''' </summary>
    Dim gblCustID As Long
    ''' <summary>
    ''' Index of the record MnuSubscribe matched to the current year. UpdateNowProcess reads and
    ''' rewrites exactly this record, so the value only has meaning after a MnuSubscribe pass has
    ''' found such a record.
    ''' </summary>
    Dim CurrentSubRecordNum As Long
    ''' <summary>
    ''' Turned on by UBShowDirect_Click. While it is true, MnuSubscribe shows each direct-link
    ''' button next to its matching update button.
    ''' </summary>
    Dim DirectLinksActive As Boolean

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Prepares the date fields and recovers the customer number, then calls MnuSubscribe to open
    ''' the subscription database and fill the form. Any exception is swallowed so the form still
    ''' opens, possibly with fields left at their defaults.
    ''' </summary>
    Private Sub Updates_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Try
            DirectLinksActive = False
            currentYear = Year(Date.Today)
            currentMonth = Month(Date.Today)
            ' Maps the month to a calendar quarter. For example, month 5 falls in 4 To 6 and gives
            ' quarter 2. MnuSubscribe compares this quarter with each record's end quarter to
            ' decide whether the subscription has lapsed.
            Select Case currentMonth
                Case 1 To 3
                    currentQuarter = 1
                Case 4 To 6
                    currentQuarter = 2
                Case 7 To 9
                    currentQuarter = 3
                Case 10 To 12
                    currentQuarter = 4
                Case Else
                    currentQuarter = 1
            End Select
            ' -1 survives when neither key file exists or no field qualifies. This keeps it
            ' distinct from the 0 set when a file cannot be opened.
            gblCustID = -1
            ' The key file in the main directory is preferred. The fixed-path file below is tried
            ' only when it is missing.
            If System.IO.File.Exists(MainDir & "Prodkey.txt") Then
                Try
                    ' Tab-delimited parser. Only the first row is read, and the first field long
                    ' enough supplies the customer number.
                    Dim MyReader As Microsoft.VisualBasic.FileIO.TextFieldParser =
                       My.Computer.FileSystem.OpenTextFieldParser(MainDir & "Prodkey.txt")
                    MyReader.TextFieldType = FileIO.FieldType.Delimited
                    MyReader.Delimiters = New String() {vbTab}
                    Dim currentRow As String()
                    Dim currentField As String
                    ' A failure while reading the row is ignored and leaves gblCustID at -1. A
                    ' failure opening the file falls to the outer handler and sets 0.
                    Try
                        ' AcceptSubscriberCode writes this file as a 13-character prefix, the
                        ' five-digit customer number, a dash and seven more characters. The first
                        ' field longer than 18 characters therefore has the number at positions 14
                        ' to 18; five digits 00256 would yield 256.
                        currentRow = MyReader.ReadFields()
                        For Each currentField In currentRow
                            If Len(currentField) > 18 Then
                                ' Val reads the leading digits of the five characters. The result
                                ' is the value AcceptSubscriberCode must match against the decoded
                                ' customer number.
                                gblCustID = Val(Format(Mid(currentField, 14, 5), "General Number"))
                                Exit For
                            End If
                        Next
                    Catch ex As Exception
                        ' do nothing
                    End Try
                Catch ex As Exception
                    gblCustID = 0
                End Try

            Else
                ' Fallback key file at a fixed path, laid out with the customer number four
                ' positions earlier. The first field longer than 14 characters supplies characters
                ' 10 to 14.
                If System.IO.File.Exists("C:\CollectAsst\prod.txt") Then
                    Try
                        Dim MyReader As Microsoft.VisualBasic.FileIO.TextFieldParser =
                      My.Computer.FileSystem.OpenTextFieldParser("C:\CollectAsst\prod.txt")
                        MyReader.TextFieldType = FileIO.FieldType.Delimited
                        MyReader.Delimiters = New String() {vbTab}
                        Dim currentRow As String()
                        Dim currentField As String
                        ' Unlike the first branch, a read failure here also falls to the handler
                        ' below and sets gblCustID to 0.
                        currentRow = MyReader.ReadFields()
                        For Each currentField In currentRow
                            If Len(currentField) > 14 Then
                                gblCustID = Val(Format(Mid(currentField, 10, 5), "General Number"))
                                Exit For
                            End If
                        Next
                    Catch ex As Exception
                        gblCustID = 0
                    End Try
                End If
            End If
            ' Runs only after the customer number and current quarter are known. MnuSubscribe also
            ' opens the database that later button clicks rely on.
            MnuSubscribe()
        Catch ex As Exception
            ' nothing to do
        End Try
    End Sub

    ''' <summary>
    ''' Every update and direct-link button shares this handler. The clicked control's Tag is read
    ''' late-bound and converted to Integer, so the Tag values set on each button decide which
    ''' download it fetches and how the URL is delivered.
    ''' </summary>
    Private Sub UPNow0_Click(sender As Object, e As System.EventArgs) Handles UPNow0.Click, UBNow1.Click, UBNow2.Click, UBNow6.Click, UBNow7.Click _
    , UBDirectLink1.Click, UBDirectLink2.Click, UBDirectLink3.Click, UBDirectLink4.Click, UBDirectLink5.Click
        Dim whichone As Integer
        whichone = sender.Tag
        UpdateNowProcess(whichone)

    End Sub
    ''' <summary>
    ''' Works out the download file from today's date and the current-year record, and for tags
    ''' below 20 marks the component as updated. It saves the record and builds the full URL. It
    ''' then either hands the URL to the host through DisplayWebSub (tags below 20) or puts it in
    ''' UTEDirectLink for copying (tags 20 and above).
    ''' </summary>
    Private Sub UpdateNowProcess(ByVal whichOne As Integer)
        ' Any runtime error jumps to Whoops and shows the retry message, including a failed
        ' database read or write. If the failure comes after DBFilePut, the changed flags are
        ' already stored.
        On Error GoTo Whoops
        ' Rereading here means the flags written back below start from what is stored for
        ' CurrentSubRecordNum, not from whatever SubRec held after another method used it.
        subDB.DBFileGet(CurrentSubRecordNum) ' SubRec may hold a refused activation code's components
        SubRec = subDB.SubscriptionDBRec

        ' Year digits feed a short name code used in download file names; AcceptSubscriberCode
        ' builds the year folder name the same way.
        Dim intYear As Long = Year(Date.Today)
        Dim intMonth As Long = Month(Date.Today)
        Dim CYYYY As String = Format(intYear, "0000")

        ' The second digit plus 4 and the third digit plus 3, with the string from Mid added
        ' numerically before Val and Format. For a year such as 2024, CC is 0+4 = "4" and VV is
        ' 2+3 = "5".
        Dim CC As String = Format(Val(Mid(CYYYY, 2, 1) + 4), "0")
        Dim VV As String = Format(Val(Mid(CYYYY, 3, 1) + 3), "0")
        ' UU is the last digit and RR the first, so 2024 gives UU "4" and RR "2". The same four
        ' pieces, in the order CC, VV, UU, RR, form the year folder name AcceptSubscriberCode
        ' stores in SubURLThisYear.
        Dim UU As String = Mid(CYYYY, 4, 1)
        Dim RR As String = Mid(CYYYY, 1, 1)
        ' "n" marks that no quarter of this record is subscribed up to now. Tags 6, 26, 7 and 27
        ' return early on it, without saving or producing a URL.
        Dim NN As String = "n"
        Dim XX As String = "n"

        ' Picks the latest quarter, up to and including the current one, whose component is on.
        ' Coin quarters are components 8 to 11 and paper quarters 12 to 15, mapped to letters a,
        ' d, g and j for quarters 1 to 4. For example, in May with component 9 off and 8 on, NN
        ' becomes "a".
        Select Case intMonth
            Case 1 To 3 'from Jan through Mar
                If SubRec.SubComponent(8) = True Then
                    NN = "a"
                End If
                If SubRec.SubComponent(12) = True Then
                    XX = "a"
                End If


            ' In the second quarter a second-quarter component wins over a first-quarter one, so
            ' with both 8 and 9 on, NN is "d".
            Case 4 To 6 'from Apr through Jun
                If SubRec.SubComponent(9) = True Then
                    NN = "d"
                ElseIf SubRec.SubComponent(8) = True Then
                    NN = "a"
                End If
                If SubRec.SubComponent(13) = True Then
                    XX = "d"
                ElseIf SubRec.SubComponent(12) = True Then
                    XX = "a"
                End If

            ' Later quarters are tested first. With components 8 and 10 on in August, NN becomes
            ' "g" and the first-quarter file is not offered.
            Case 7 To 9 'from Jul through Sep
                If SubRec.SubComponent(10) = True Then
                    NN = "g"
                ElseIf SubRec.SubComponent(9) = True Then
                    NN = "d"
                ElseIf SubRec.SubComponent(8) = True Then
                    NN = "a"
                End If
                If SubRec.SubComponent(14) = True Then
                    XX = "g"
                ElseIf SubRec.SubComponent(13) = True Then
                    XX = "d"
                ElseIf SubRec.SubComponent(12) = True Then
                    XX = "a"
                End If


            ' In the fourth quarter any of the four coin quarters can be chosen. The latest
            ' subscribed one wins, and components for quarters after today never count.
            Case 10 To 12 'from Oct through Dec
                If SubRec.SubComponent(11) = True Then
                    NN = "j"
                ElseIf SubRec.SubComponent(10) = True Then
                    NN = "g"
                ElseIf SubRec.SubComponent(9) = True Then
                    NN = "d"
                ElseIf SubRec.SubComponent(8) = True Then
                    NN = "a"
                End If
                ' Paper quarters follow the same priority, using components 12 to 15 and the
                ' letter held in XX.
                If SubRec.SubComponent(15) = True Then
                    XX = "j"
                ElseIf SubRec.SubComponent(14) = True Then
                    XX = "g"
                ElseIf SubRec.SubComponent(13) = True Then
                    XX = "d"
                ElseIf SubRec.SubComponent(12) = True Then
                    XX = "a"
                End If
        End Select

        ' The purchase button is made visible whenever an update is requested.
        UBPurchase.Visible = True
        Dim updateFile As String = ""
        ' Tags 0 to 2 clear the never-updated flag and stamp today's date on components 0, 1 and 5
        ' before naming the file, so MnuSubscribe hides that button until a later month. Tags 20
        ' to 22 build the same names without touching the record.
        Select Case whichOne
            Case 0
                SubRec.SubComponentNeverUpdated(0) = False
                SubRec.SubComponentLastUpdate(0) = Date.Today
                ' Worked example for 2024: "c" & "4" & "l" & "5" & "u" & "4" & "r" & "2" &
                ' "d8x5.exe" gives c4l5u4r2d8x5.exe.
                updateFile = "c" & CC & "l" & VV & "u" & UU & "r" & RR & "d8x5.exe"  'Gets US Coins
            Case 20
                updateFile = "c" & CC & "l" & VV & "u" & UU & "r" & RR & "d8x5.exe"  'Gets US Coins
            Case 1
                SubRec.SubComponentNeverUpdated(1) = False
                SubRec.SubComponentLastUpdate(1) = Date.Today
                ' The world-coin name differs from the US coin name only by "f" in place of "u"
                ' after VV.
                updateFile = "c" & CC & "l" & VV & "f" & UU & "r" & RR & "d8x5.exe" 'gets World Coins
            Case 21
                updateFile = "c" & CC & "l" & VV & "f" & UU & "r" & RR & "d8x5.exe" 'gets World Coins
            Case 2
                SubRec.SubComponentNeverUpdated(5) = False
                SubRec.SubComponentLastUpdate(5) = Date.Today
                ' The US paper name replaces the leading "c" of the US coin name with "p".
                updateFile = "p" & CC & "l" & VV & "u" & UU & "r" & RR & "d8x5.exe" 'gets US Paper
            Case 22
                updateFile = "p" & CC & "l" & VV & "u" & UU & "r" & RR & "d8x5.exe" 'gets US Paper

            Case 3
            Case 23

            Case 4
            Case 24
            Case 5
            Case 25


            ' Only the quarter component matching NN is marked updated. Other subscribed quarters
            ' keep their never-updated flags, so MnuSubscribe can still show UBNow6 for an earlier
            ' quarter that was never fetched.
            Case 6  'US Coin values by quarter  NN = the letter for the current quarter
                If NN = "n" Then Exit Sub
                If NN = "a" Then
                    SubRec.SubComponentNeverUpdated(8) = False
                    SubRec.SubComponentLastUpdate(8) = Date.Today
                ElseIf NN = "d" Then
                    SubRec.SubComponentNeverUpdated(9) = False
                    SubRec.SubComponentLastUpdate(9) = Date.Today
                ElseIf NN = "g" Then
                    SubRec.SubComponentNeverUpdated(10) = False
                    SubRec.SubComponentLastUpdate(10) = Date.Today
                ElseIf NN = "j" Then
                    SubRec.SubComponentNeverUpdated(11) = False
                    SubRec.SubComponentLastUpdate(11) = Date.Today
                End If
                ' Quarterly names swap "l" for "v", put the quarter letter in place of "r" and end
                ' in "d8x6". In May 2024 with NN "a", this gives c4v5u4a2d8x6.exe.
                updateFile = "c" & CC & "v" & VV & "u" & UU & NN & RR & "d8x6.exe"
            Case 26   'US Coin values by quarter  NN = the letter for the current quarter
                If NN = "n" Then Exit Sub
                updateFile = "c" & CC & "v" & VV & "u" & UU & NN & RR & "d8x6.exe"

            ' Mirrors tag 6 for paper money, using XX and components 12 to 15.
            Case 7  'US Paper Money values by quarter  XX = the letter for the current quarter
                If XX = "n" Then Exit Sub
                If XX = "a" Then
                    SubRec.SubComponentNeverUpdated(12) = False
                    SubRec.SubComponentLastUpdate(12) = Date.Today
                ElseIf XX = "d" Then
                    SubRec.SubComponentNeverUpdated(13) = False
                    SubRec.SubComponentLastUpdate(13) = Date.Today
                ElseIf XX = "g" Then
                    SubRec.SubComponentNeverUpdated(14) = False
                    SubRec.SubComponentLastUpdate(14) = Date.Today
                ElseIf XX = "j" Then
                    SubRec.SubComponentNeverUpdated(15) = False
                    SubRec.SubComponentLastUpdate(15) = Date.Today
                End If
                ' Same pattern as the coin quarterly name, with a leading "p".
                updateFile = "p" & CC & "v" & VV & "u" & UU & XX & RR & "d8x6.exe"
            Case 27 'US Paper Money values by quarter  XX = the letter for the current quarter
                If XX = "n" Then Exit Sub
                updateFile = "p" & CC & "v" & VV & "u" & UU & XX & RR & "d8x6.exe"
        End Select
        ' The record is saved for every tag that reaches here, including 20 and above where
        ' nothing changed. The early exits for "n" skip the save.
        Call subDB.DBFilePut(CurrentSubRecordNum, SubRec)
        ' SubURL and SubURLThisYear come from AcceptSubscriberCode, so the URL points into the
        ' folder of the year stored on the current record. Trim removes padding the stored fields
        ' may carry.
        gblURL = Trim(SubRec.SubURL) & Trim(SubRec.SubURLThisYear) & Trim(updateFile)

        ' Below 20 the host receives the URL through DisplayWebSub. At 20 and above the event is
        ' not raised, and the URL goes into the direct-link text box for the user to copy.
        If whichOne < 20 Then
            RaiseEvent DisplayWebSub(Me, gblURL)
        Else
            UTEDirectLink.Text = gblURL
        End If

        ' Only the three whole-database buttons are hidden here. UBNow6 and UBNow7 stay visible
        ' until MnuSubscribe runs again.
        Select Case whichOne
            Case 0
                UPNow0.Visible = False
            Case 1
                UBNow1.Visible = False
            Case 2
                UBNow2.Visible = False
        End Select
        Exit Sub

' Reached only through On Error; the normal path leaves by Exit Sub above.
Whoops:
        MsgBox("Update not successful, try again later and contact Fenmeno Development if the problem persists.")
    End Sub

    ''' <summary>
    ''' Shows the browse panel filling the form and points the embedded browser at the upgrade and
    ''' purchase page. Any error is ignored, leaving the form as it was.
    ''' </summary>
    Private Sub UBPurchase_Click(sender As System.Object, e As System.EventArgs) Handles UBPurchase.Click

        Try
            UGBBrowse.Visible = True
            UGBBrowse.Dock = DockStyle.Fill
            gblURL = "https://www.fenmenodevelopment.com/Existing-Customer-Upgrades-and-Updates.html"
            WebBrowser.Visible = True
            WebBrowser.Show()
            WebBrowser.Navigate(gblURL)
        Catch ex As Exception
            ' do nothing
        End Try

    End Sub

    Private Sub UBActivate_Click(sender As System.Object, e As System.EventArgs) Handles UBActivate.Click
        ' The Activate button decodes and stores whatever code is in txtActivateCode.
        AcceptSubscriberCode()

    End Sub

    ''' <summary>
    ''' Hides rather than closes, so the form instance and its fields remain for the next time it is
    ''' shown.
    ''' </summary>
    Private Sub UPDone_Click(sender As System.Object, e As System.EventArgs) Handles UPDone.Click
        Me.Hide()

    End Sub

    ''' <summary>
    ''' Decodes the typed activation code into one to three yearly records: SubRec for the starting
    ''' year, SubRecMid for the next year when the year letter is upper case, and SubRec2 for the
    ''' leftover quarters when the start quarter is not 1. Three checks against the decoded customer
    ''' number must pass. Only then is the database trimmed to its first three records and the new
    ''' records appended, after which MnuSubscribe redisplays.
    ''' </summary>
    Private Sub AcceptSubscriberCode()

        ' ReDim without Preserve gives fresh arrays of 25 flags, 65 URLs and 25 dates holding
        ' default values. Flags left in these records by MnuSubscribe's scan cannot leak in, and
        ' the decoding below only needs to set the flags it uses.
        ReDim SubRec.SubComponent(24)
        ReDim SubRec.SubComponentURL(64)
        ReDim SubRec.SubComponentLastUpdate(24)
        ReDim SubRec.SubComponentNeverUpdated(24)
        ReDim SubRec2.SubComponent(24)
        ReDim SubRec2.SubComponentURL(64)
        ReDim SubRec2.SubComponentLastUpdate(24)
        ReDim SubRec2.SubComponentNeverUpdated(24)

        ReDim SubRecTemp.SubComponent(24)
        ReDim SubRecTemp.SubComponentURL(64)
        ReDim SubRecTemp.SubComponentLastUpdate(24)
        ReDim SubRecTemp.SubComponentNeverUpdated(24)

        ReDim SubRecMid.SubComponent(24)
        ReDim SubRecMid.SubComponentURL(64)
        ReDim SubRecMid.SubComponentLastUpdate(24)
        ReDim SubRecMid.SubComponentNeverUpdated(24)

        Try

            Dim Temp1, Temp2, Temp3, strYear As String
            Dim yearnumber As Long

            Dim Mnthpmcoin, TempFiveDigitProdNumFld, TmpFiveDigitNum As String
            Dim TMPCoinEncYrs, TMPCoinYear, TMPcoinmnth As Long
            Dim Tempfenptmnth As Integer
            Dim TmpPaperYear As Double
            Dim tmp, TempFirstCoinYr, TempTempYrs, TempSecondCoinYr As String
            Dim TmpTempYrs As Long
            Dim secondcoin As Boolean = False

            ' Fixed 1-based positions in the trimmed code. 1 is the coin code, 2 the product type,
            ' 3 the paper code, 4-9 a hex product check, 10-13 the hex customer number and 14-20 a
            ' hex quarter check. 21 is the coin quarter letter, 22 the paper quarter letter, 23
            ' the start-quarter digit and 24 the year character. A shorter code gives empty
            ' strings for missing positions.
            Temp1 = Mid(Trim(txtActivateCode.Text), 1, 1)   'Encoded coin database code
            Temp2 = Mid(Trim(txtActivateCode.Text), 2, 1)   'Encoded prod type code
            Temp3 = Mid(Trim(txtActivateCode.Text), 3, 1)   'Encoded paper money code
            TempSecondCoinYr = Mid(Trim(txtActivateCode.Text), 4, 6) 'Encoded check value of the product codes
            Mnthpmcoin = Mid(Trim(txtActivateCode.Text), 14, 7) 'Encoded check value of the quarterly codes
            TempFiveDigitProdNumFld = Mid(Trim(txtActivateCode.Text), 10, 4) 'Encoded customer number
            TempFirstCoinYr = Mid(Trim(txtActivateCode.Text), 21, 1) 'coin quarterly code
            TempTempYrs = Mid(Trim(txtActivateCode.Text), 22, 1) 'paper money quarterly code
            ' A start quarter that is not a digit becomes 0. That matches no case in the quarter
            ' switch below, so no quarter flags, end quarters or quarter weights are set.
            Tempfenptmnth = Val(Format(Mid(Trim(txtActivateCode.Text), 23, 1), "General Number")) 'start quarter
            strYear = Mid(Trim(txtActivateCode.Text), 24, 1) 'Encoded year
            '''' Decodes the Year character into current year 
            Select Case LCase(strYear)
                Case 7, 8, 9
                    yearnumber = Val(Format(strYear, "General Number")) + 2000
                Case "a", "b", "c", "d", "e", "f"
                    yearnumber = 2000 + Val("&h" & strYear)
                Case "g"
                    yearnumber = 2016
                Case "h"
                    yearnumber = 2017
                Case "i"
                    yearnumber = 2018
                Case "j"
                    yearnumber = 2019
                Case "k"
                    yearnumber = 2020
                Case "l"
                    yearnumber = 2021
                Case "m"
                    yearnumber = 2022
                Case "n"
                    yearnumber = 2023
                Case "o"
                    yearnumber = 2024
                Case "p"
                    yearnumber = 2025
                Case "q"
                    yearnumber = 2026
                Case "r"
                    yearnumber = 2027
                Case "s"
                    yearnumber = 2028
                Case "t"
                    yearnumber = 2029
                Case "u"
                    yearnumber = 2030
                Case "v"
                    yearnumber = 2031
                Case "w"
                    yearnumber = 2032
                Case "x"
                    yearnumber = 2033
                Case "y"
                    yearnumber = 2034
                Case "z"
                    yearnumber = 2035
                Case Else
                    yearnumber = 2016
            End Select

            'an upper case year character means a subscription over two years
            Select Case strYear
                Case "A", "B", "C", "D", "E", "F", "G", "H", "I", "J", "K", "L", "M", "N", "O",
                            "P", "Q", "R", "S", "T", "U", "V", "W", "X", "Y", "Z"
                    secondcoin = True
                Case Else
                    secondcoin = False
            End Select

            ' TmpTempYrs becomes a sum of the three product choices: coin u=1, f=2, b=3; type c=4,
            ' e=8, b=12; paper u=16, f=32, b=48. For example, u, c, u gives 1+4+16 = 21.
            ' Characters 4-9 must then decode to 21 times the customer number.
            TmpTempYrs = 0
            ' Components 0 and 1 are the two coin databases that MnuSubscribe shows as UCEUSCoin
            ' and UCEWorldCoin. All three records receive the same flags, so every year of the
            ' subscription covers the same databases.
            Select Case Temp1
                Case "u"
                    SubRec.SubComponentNeverUpdated(0) = True
                    SubRec.SubComponent(0) = True
                    SubRec.SubComponent(1) = False
                    SubRecMid.SubComponentNeverUpdated(0) = True
                    SubRecMid.SubComponent(0) = True
                    SubRecMid.SubComponent(1) = False
                    SubRec2.SubComponentNeverUpdated(0) = True
                    SubRec2.SubComponent(0) = True
                    SubRec2.SubComponent(1) = False
                    TmpTempYrs = 1
                Case "f"
                    SubRec.SubComponentNeverUpdated(1) = True
                    SubRec.SubComponent(1) = True
                    SubRec.SubComponent(0) = False
                    SubRecMid.SubComponentNeverUpdated(1) = True
                    SubRecMid.SubComponent(1) = True
                    SubRecMid.SubComponent(0) = False
                    SubRec2.SubComponentNeverUpdated(1) = True
                    SubRec2.SubComponent(1) = True
                    SubRec2.SubComponent(0) = False
                    TmpTempYrs = 2
                Case "b"
                    SubRec.SubComponentNeverUpdated(0) = True
                    SubRec.SubComponent(0) = True
                    SubRec.SubComponentNeverUpdated(1) = True
                    SubRec.SubComponent(1) = True
                    SubRecMid.SubComponentNeverUpdated(0) = True
                    SubRecMid.SubComponent(0) = True
                    SubRecMid.SubComponentNeverUpdated(1) = True
                    SubRecMid.SubComponent(1) = True
                    SubRec2.SubComponentNeverUpdated(0) = True
                    SubRec2.SubComponent(0) = True
                    SubRec2.SubComponentNeverUpdated(1) = True
                    SubRec2.SubComponent(1) = True
                    TmpTempYrs = 3
                Case Else
                    SubRec.SubComponent(0) = False
                    SubRec.SubComponent(1) = False
                    SubRecMid.SubComponent(0) = False
                    SubRecMid.SubComponent(1) = False
                    SubRec2.SubComponent(0) = False
                    SubRec2.SubComponent(1) = False

            End Select

            ' Components 3 and 4 follow the product-type character and add 4, 8 or 12 to the
            ' product sum.
            Select Case Temp2  'product type code
                Case "c"
                    SubRec.SubComponentNeverUpdated(3) = True
                    SubRec.SubComponent(3) = True
                    SubRec.SubComponent(4) = False
                    SubRecMid.SubComponentNeverUpdated(3) = True
                    SubRecMid.SubComponent(3) = True
                    SubRecMid.SubComponent(4) = False
                    SubRec2.SubComponentNeverUpdated(3) = True
                    SubRec2.SubComponent(3) = True
                    SubRec2.SubComponent(4) = False
                    TmpTempYrs = TmpTempYrs + 4
                Case "e"
                    SubRec.SubComponentNeverUpdated(4) = True
                    SubRec.SubComponent(4) = True
                    SubRec.SubComponent(3) = False
                    SubRecMid.SubComponentNeverUpdated(4) = True
                    SubRecMid.SubComponent(4) = True
                    SubRecMid.SubComponent(3) = False
                    SubRec2.SubComponentNeverUpdated(4) = True
                    SubRec2.SubComponent(4) = True
                    SubRec2.SubComponent(3) = False
                    TmpTempYrs = TmpTempYrs + 8
                Case "b"
                    SubRec.SubComponentNeverUpdated(3) = True
                    SubRec.SubComponent(3) = True
                    SubRec.SubComponentNeverUpdated(4) = True
                    SubRec.SubComponent(4) = True
                    SubRecMid.SubComponentNeverUpdated(3) = True
                    SubRecMid.SubComponent(3) = True
                    SubRecMid.SubComponentNeverUpdated(4) = True
                    SubRecMid.SubComponent(4) = True
                    SubRec2.SubComponentNeverUpdated(3) = True
                    SubRec2.SubComponent(3) = True
                    SubRec2.SubComponentNeverUpdated(4) = True
                    SubRec2.SubComponent(4) = True
                    TmpTempYrs = TmpTempYrs + 12
                Case Else
                    SubRec.SubComponent(4) = False
                    SubRecMid.SubComponent(4) = False
                    SubRec2.SubComponent(4) = False
            End Select

            ' Components 5 and 6 follow the paper character. Component 5 drives UCEUSPaper and the
            ' UBNow2 button in MnuSubscribe.
            Select Case Temp3  'paper money code
                Case "u"
                    SubRec.SubComponentNeverUpdated(5) = True
                    SubRec.SubComponent(5) = True
                    SubRec.SubComponent(6) = False
                    SubRecMid.SubComponentNeverUpdated(5) = True
                    SubRecMid.SubComponent(5) = True
                    SubRecMid.SubComponent(6) = False
                    SubRec2.SubComponentNeverUpdated(5) = True
                    SubRec2.SubComponent(5) = True
                    SubRec2.SubComponent(6) = False
                    TmpTempYrs = TmpTempYrs + 16
                Case "f"
                    SubRec.SubComponentNeverUpdated(6) = True
                    SubRec.SubComponent(6) = True
                    SubRec.SubComponent(5) = False
                    SubRecMid.SubComponentNeverUpdated(6) = True
                    SubRecMid.SubComponent(6) = True
                    SubRecMid.SubComponent(5) = False
                    SubRec2.SubComponentNeverUpdated(6) = True
                    SubRec2.SubComponent(6) = True
                    SubRec2.SubComponent(5) = False
                    TmpTempYrs = TmpTempYrs + 32

                Case "b"
                    SubRec.SubComponentNeverUpdated(5) = True
                    SubRec.SubComponent(5) = True
                    SubRec.SubComponentNeverUpdated(6) = True
                    SubRec.SubComponent(6) = True
                    SubRecMid.SubComponentNeverUpdated(5) = True
                    SubRecMid.SubComponent(5) = True
                    SubRecMid.SubComponentNeverUpdated(6) = True
                    SubRecMid.SubComponent(6) = True
                    SubRec2.SubComponentNeverUpdated(5) = True
                    SubRec2.SubComponent(5) = True
                    SubRec2.SubComponentNeverUpdated(6) = True
                    SubRec2.SubComponent(6) = True
                    TmpTempYrs = TmpTempYrs + 48

                Case Else
                    SubRec.SubComponent(5) = False
                    SubRec.SubComponent(6) = False
                    SubRecMid.SubComponent(5) = False
                    SubRecMid.SubComponent(6) = False
                    SubRec2.SubComponent(5) = False
                    SubRec2.SubComponent(6) = False
            End Select

            ' Component 4 has already been counted into TmpTempYrs, so clearing it here does not
            ' change the check. SubRecMid is not cleared and keeps what the type character set.
            SubRec.SubComponent(4) = False  'Turns off one-time component
            SubRec2.SubComponent(4) = False
            ' Six hex characters, weighted 16^5 down to 1. For example, "000150" is 1*256 + 5*16 +
            ' 0 = 336, which is 21 times a customer number of 16.
            TMPCoinEncYrs = 0  'strings represent hex values, most significant digit first
            TMPCoinEncYrs = TMPCoinEncYrs + Val("&H" & Mid(TempSecondCoinYr, 6, 1))
            TMPCoinEncYrs = TMPCoinEncYrs + Val("&H" & Mid(TempSecondCoinYr, 5, 1)) * 16
            TMPCoinEncYrs = TMPCoinEncYrs + Val("&H" & Mid(TempSecondCoinYr, 4, 1)) * 256
            TMPCoinEncYrs = TMPCoinEncYrs + Val("&H" & Mid(TempSecondCoinYr, 3, 1)) * 4096
            TMPCoinEncYrs = TMPCoinEncYrs + Val("&H" & Mid(TempSecondCoinYr, 2, 1)) * 65536
            TMPCoinEncYrs = TMPCoinEncYrs + Val("&H" & Mid(TempSecondCoinYr, 1, 1)) * 1048576

            ' Seven hex characters with a top weight of 16^6, held in a Double. The largest value
            ' is 268,435,455.
            TmpPaperYear = 0

            TmpPaperYear = TmpPaperYear + Val("&H" & Mid(Mnthpmcoin, 7, 1))
            TmpPaperYear = TmpPaperYear + Val("&H" & Mid(Mnthpmcoin, 6, 1)) * 16
            TmpPaperYear = TmpPaperYear + Val("&H" & Mid(Mnthpmcoin, 5, 1)) * 256
            TmpPaperYear = TmpPaperYear + Val("&H" & Mid(Mnthpmcoin, 4, 1)) * 4096
            TmpPaperYear = TmpPaperYear + Val("&H" & Mid(Mnthpmcoin, 3, 1)) * 65536
            TmpPaperYear = TmpPaperYear + Val("&H" & Mid(Mnthpmcoin, 2, 1)) * 1048576
            TmpPaperYear = TmpPaperYear + Val("&H" & Mid(Mnthpmcoin, 1, 1)) * 16777216

            ' Four hex characters, so the customer number ranges from 0 to 65535. For example,
            ' "0010" gives 16.
            TMPcoinmnth = 0  'customer number
            TMPcoinmnth = TMPcoinmnth + Val("&H" & Mid(TempFiveDigitProdNumFld, 4, 1))
            TMPcoinmnth = TMPcoinmnth + Val("&H" & Mid(TempFiveDigitProdNumFld, 3, 1)) * 16
            TMPcoinmnth = TMPcoinmnth + Val("&H" & Mid(TempFiveDigitProdNumFld, 2, 1)) * 256
            TMPcoinmnth = TMPcoinmnth + Val("&H" & Mid(TempFiveDigitProdNumFld, 1, 1)) * 4096

            ' A key file is created only when the main-directory file is missing. It holds the
            ' customer number at positions 14-18, where the Load handler looks. gblCustID is used
            ' when positive, otherwise the decoded number.
            If Not System.IO.File.Exists(MainDir + "Prodkey.txt") Then
                Dim goodrdr As New Microsoft.VisualBasic.FileIO.FileSystem
                Try
                    If gblCustID <= 0 Then
                        tmp = "pv-umnrz-zz-0" & Format(TMPcoinmnth, "00000") & "-" & "0745678"
                    Else
                        tmp = "pv-umnrz-zz-0" & Format(gblCustID, "00000") & "-" & "0745678"
                    End If
                    ' The second write appends with no separator, so the line ends in the seven
                    ' trailing characters followed by AutoUser. The first field stays longer than
                    ' 18 characters, and positions 14-18 are unchanged.
                    goodrdr.WriteAllText(MainDir + "Prodkey.txt", tmp, False)
                    tmp = "AutoUser"
                    goodrdr.WriteAllText(MainDir + "Prodkey.txt", tmp, True)
                    ' Only 0, the value for an unreadable key file, is replaced by the decoded
                    ' number. -1 and positive values stay as they are for the match at the end.
                    If gblCustID = 0 Then
                        gblCustID = TMPcoinmnth
                    End If

                Catch ex As Exception
                    'do nothing
                End Try
            End If
            ' SubRec gets the decoded year. With secondcoin, SubRecMid gets the next year and
            ' SubRec2 the year after. Otherwise SubRec2 gets the next year and SubRecMid 0, and
            ' SubRecMid is saved only when secondcoin is set.
            SubRec.SubThisYear = yearnumber
            If secondcoin = True Then
                SubRec2.SubThisYear = yearnumber + 2
                SubRecMid.SubThisYear = yearnumber + 1

            Else
                SubRec2.SubThisYear = yearnumber + 1
                SubRecMid.SubThisYear = 0
            End If

            ' TMPCoinYear adds the coin letter (a=1, s=2, q=3), the paper letter (a=4, s=8, q=12)
            ' and 16 times (start quarter - 1), then 64 per year since 2007. For start quarter 2,
            ' coin a, paper s and year 2024: 16+1+8+1088 = 1113. Characters 14-20 must then decode
            ' to 1113 times the customer number.
            TMPCoinYear = 0 'coin year
            ' The start quarter splits the span. SubRec covers the start quarter to quarter 4,
            ' SubRecMid all four quarters, and SubRec2 quarters 1 to start-1 of the last year.
            ' Letter a flags only the start quarter, s every other quarter from the start, and q
            ' every quarter. The flags carry into SubRecMid and SubRec2 where the span crosses a
            ' year.
            Select Case Tempfenptmnth
                ' With start quarter 1, SubRec runs the whole year and SubRec2's end quarter is 0.
                ' SubRec2's quarter flags are not set here because that record is not saved in
                ' this case.
                Case 1
                    SubRec.SubStartQuarter = 1
                    SubRec2.SubStartQuarter = 1
                    SubRec.SubEndQUarter = 4
                    SubRec2.SubEndQUarter = 0
                    SubRecMid.SubStartQuarter = 1
                    SubRecMid.SubEndQUarter = 4
                    Select Case TempFirstCoinYr
                        Case "a"
                            SubRec.SubComponent(8) = True
                            SubRec.SubComponentNeverUpdated(8) = True
                            SubRec.SubComponent(9) = False
                            SubRec.SubComponent(10) = False
                            SubRec.SubComponent(11) = False
                            SubRecMid.SubComponent(8) = True
                            SubRecMid.SubComponentNeverUpdated(8) = True
                            SubRecMid.SubComponent(9) = False
                            SubRecMid.SubComponent(10) = False
                            SubRecMid.SubComponent(11) = False
                            TMPCoinYear = TMPCoinYear + 1
                        Case "s"
                            SubRec.SubComponent(8) = True
                            SubRec.SubComponentNeverUpdated(8) = True
                            SubRec.SubComponent(9) = False
                            SubRec.SubComponent(10) = True
                            SubRec.SubComponentNeverUpdated(10) = True
                            SubRec.SubComponent(11) = False
                            SubRecMid.SubComponent(8) = True
                            SubRecMid.SubComponentNeverUpdated(8) = True
                            SubRecMid.SubComponent(9) = False
                            SubRecMid.SubComponent(10) = True
                            SubRecMid.SubComponentNeverUpdated(10) = True
                            SubRecMid.SubComponent(11) = False
                            TMPCoinYear = TMPCoinYear + 2
                        Case "q"
                            SubRec.SubComponent(8) = True
                            SubRec.SubComponentNeverUpdated(8) = True
                            SubRec.SubComponent(9) = True
                            SubRec.SubComponentNeverUpdated(9) = True
                            SubRec.SubComponent(10) = True
                            SubRec.SubComponentNeverUpdated(10) = True
                            SubRec.SubComponent(11) = True
                            SubRec.SubComponentNeverUpdated(11) = True
                            SubRecMid.SubComponent(8) = True
                            SubRecMid.SubComponentNeverUpdated(8) = True
                            SubRecMid.SubComponent(9) = True
                            SubRecMid.SubComponentNeverUpdated(9) = True
                            SubRecMid.SubComponent(10) = True
                            SubRecMid.SubComponentNeverUpdated(10) = True
                            SubRecMid.SubComponent(11) = True
                            SubRecMid.SubComponentNeverUpdated(11) = True
                            TMPCoinYear = TMPCoinYear + 3
                        Case Else
                            SubRec.SubComponent(8) = False
                            SubRec.SubComponent(9) = False
                            SubRec.SubComponent(10) = False
                            SubRec.SubComponent(11) = False
                            SubRecMid.SubComponent(8) = False
                            SubRecMid.SubComponent(9) = False
                            SubRecMid.SubComponent(10) = False
                            SubRecMid.SubComponent(11) = False
                    End Select
                    Select Case TempTempYrs
                        Case "a"
                            SubRec.SubComponent(12) = True
                            SubRec.SubComponentNeverUpdated(12) = True
                            SubRec.SubComponent(13) = False
                            SubRec.SubComponent(14) = False
                            SubRec.SubComponent(15) = False
                            SubRecMid.SubComponent(12) = True
                            SubRecMid.SubComponentNeverUpdated(12) = True
                            SubRecMid.SubComponent(13) = False
                            SubRecMid.SubComponent(14) = False
                            SubRecMid.SubComponent(15) = False
                            TMPCoinYear = TMPCoinYear + 4
                        Case "s"
                            SubRec.SubComponent(12) = True
                            SubRec.SubComponentNeverUpdated(12) = True
                            SubRec.SubComponent(13) = False
                            SubRec.SubComponent(14) = True
                            SubRec.SubComponentNeverUpdated(14) = True
                            SubRec.SubComponent(15) = False
                            SubRecMid.SubComponent(12) = True
                            SubRecMid.SubComponentNeverUpdated(12) = True
                            SubRecMid.SubComponent(13) = False
                            SubRecMid.SubComponent(14) = True
                            SubRecMid.SubComponentNeverUpdated(14) = True
                            SubRecMid.SubComponent(15) = False
                            TMPCoinYear = TMPCoinYear + 8
                        Case "q"
                            SubRec.SubComponent(12) = True
                            SubRec.SubComponentNeverUpdated(12) = True
                            SubRec.SubComponent(13) = True
                            SubRec.SubComponentNeverUpdated(13) = True
                            SubRec.SubComponent(14) = True
                            SubRec.SubComponentNeverUpdated(14) = True
                            SubRec.SubComponent(15) = True
                            SubRec.SubComponentNeverUpdated(15) = True
                            SubRecMid.SubComponent(12) = True
                            SubRecMid.SubComponentNeverUpdated(12) = True
                            SubRecMid.SubComponent(13) = True
                            SubRecMid.SubComponentNeverUpdated(13) = True
                            SubRecMid.SubComponent(14) = True
                            SubRecMid.SubComponentNeverUpdated(14) = True
                            SubRecMid.SubComponent(15) = True
                            SubRecMid.SubComponentNeverUpdated(15) = True
                            TMPCoinYear = TMPCoinYear + 12
                        Case Else
                            SubRec.SubComponent(12) = False
                            SubRec.SubComponent(13) = False
                            SubRec.SubComponent(14) = False
                            SubRec.SubComponent(15) = False
                            SubRecMid.SubComponent(12) = False
                            SubRecMid.SubComponent(13) = False
                            SubRecMid.SubComponent(14) = False
                            SubRecMid.SubComponent(15) = False
                    End Select
                ' Start quarter 2 adds 16. SubRec2 ends in quarter 1, so the only quarter flags it
                ' can receive are components 8 and 12, from the q letters.
                Case 2
                    SubRec.SubStartQuarter = 2
                    SubRec2.SubStartQuarter = 1
                    SubRec.SubEndQUarter = 4
                    SubRec2.SubEndQUarter = 1
                    SubRecMid.SubStartQuarter = 1
                    SubRecMid.SubEndQUarter = 4
                    TMPCoinYear = TMPCoinYear + 16
                    Select Case TempFirstCoinYr
                        Case "a"
                            SubRec.SubComponent(8) = False
                            SubRec.SubComponent(9) = True
                            SubRec.SubComponentNeverUpdated(9) = True
                            SubRec.SubComponent(10) = False
                            SubRec.SubComponent(11) = False
                            SubRecMid.SubComponent(8) = False
                            SubRecMid.SubComponent(9) = True
                            SubRecMid.SubComponentNeverUpdated(9) = True
                            SubRecMid.SubComponent(10) = False
                            SubRecMid.SubComponent(11) = False
                            SubRec2.SubComponent(8) = False
                            SubRec2.SubComponent(9) = False
                            SubRec2.SubComponent(10) = False
                            SubRec2.SubComponent(11) = False
                            TMPCoinYear = TMPCoinYear + 1
                        Case "s"
                            SubRec.SubComponent(8) = False
                            SubRec.SubComponent(9) = True
                            SubRec.SubComponentNeverUpdated(9) = True
                            SubRec.SubComponent(10) = False
                            SubRec.SubComponent(11) = True
                            SubRec.SubComponentNeverUpdated(11) = True
                            SubRecMid.SubComponent(8) = False
                            SubRecMid.SubComponent(9) = True
                            SubRecMid.SubComponentNeverUpdated(9) = True
                            SubRecMid.SubComponent(10) = False
                            SubRecMid.SubComponent(11) = True
                            SubRecMid.SubComponentNeverUpdated(11) = True
                            SubRec2.SubComponent(8) = False
                            SubRec2.SubComponent(9) = False
                            SubRec2.SubComponent(10) = False
                            SubRec2.SubComponent(11) = False
                            TMPCoinYear = TMPCoinYear + 2
                        ' With q starting in quarter 2, SubRec covers quarters 2-4 (components
                        ' 9-11) and SubRec2 the remaining quarter 1 (component 8), four quarters
                        ' in all.
                        Case "q"
                            SubRec.SubComponent(8) = False
                            SubRec.SubComponentNeverUpdated(8) = False
                            SubRec.SubComponent(9) = True
                            SubRec.SubComponentNeverUpdated(9) = True
                            SubRec.SubComponent(10) = True
                            SubRec.SubComponentNeverUpdated(10) = True
                            SubRec.SubComponent(11) = True
                            SubRec.SubComponentNeverUpdated(11) = True
                            SubRecMid.SubComponent(8) = True
                            SubRecMid.SubComponentNeverUpdated(8) = True
                            SubRecMid.SubComponent(9) = True
                            SubRecMid.SubComponentNeverUpdated(9) = True
                            SubRecMid.SubComponent(10) = True
                            SubRecMid.SubComponentNeverUpdated(10) = True
                            SubRecMid.SubComponent(11) = True
                            SubRecMid.SubComponentNeverUpdated(11) = True
                            SubRec2.SubComponent(8) = True
                            SubRec2.SubComponentNeverUpdated(8) = True
                            SubRec2.SubComponent(9) = False
                            SubRec2.SubComponent(10) = False
                            SubRec2.SubComponent(11) = False
                            TMPCoinYear = TMPCoinYear + 3
                        Case Else
                            SubRec.SubComponent(8) = False
                            SubRec.SubComponent(9) = False
                            SubRec.SubComponent(10) = False
                            SubRec.SubComponent(11) = False
                            SubRecMid.SubComponent(8) = False
                            SubRecMid.SubComponent(9) = False
                            SubRecMid.SubComponent(10) = False
                            SubRecMid.SubComponent(11) = False
                            SubRec2.SubComponent(8) = False
                            SubRec2.SubComponent(9) = False
                            SubRec2.SubComponent(10) = False
                            SubRec2.SubComponent(11) = False
                    End Select
                    Select Case TempTempYrs
                        Case "a"
                            SubRec.SubComponent(12) = False
                            SubRec.SubComponent(13) = True
                            SubRec.SubComponentNeverUpdated(13) = True
                            SubRec.SubComponent(14) = False
                            SubRec.SubComponent(15) = False
                            SubRecMid.SubComponent(12) = False
                            SubRecMid.SubComponent(13) = True
                            SubRecMid.SubComponentNeverUpdated(13) = True
                            SubRecMid.SubComponent(14) = False
                            SubRecMid.SubComponent(15) = False
                            SubRec2.SubComponent(12) = False
                            SubRec2.SubComponent(13) = False
                            SubRec2.SubComponent(14) = False
                            SubRec2.SubComponent(15) = False
                            TMPCoinYear = TMPCoinYear + 4
                        Case "s"
                            SubRec.SubComponent(12) = False
                            SubRec.SubComponent(13) = True
                            SubRec.SubComponentNeverUpdated(13) = True
                            SubRec.SubComponent(14) = False
                            SubRec.SubComponent(15) = True
                            SubRec.SubComponentNeverUpdated(15) = True
                            SubRecMid.SubComponent(12) = False
                            SubRecMid.SubComponent(13) = True
                            SubRecMid.SubComponentNeverUpdated(13) = True
                            SubRecMid.SubComponent(14) = False
                            SubRecMid.SubComponent(15) = True
                            SubRecMid.SubComponentNeverUpdated(15) = True
                            SubRec2.SubComponent(12) = False
                            SubRec2.SubComponent(13) = False
                            SubRec2.SubComponent(14) = False
                            SubRec2.SubComponent(15) = False
                            TMPCoinYear = TMPCoinYear + 8
                        Case "q"
                            SubRec.SubComponent(12) = False
                            SubRec.SubComponentNeverUpdated(12) = False
                            SubRec.SubComponent(13) = True
                            SubRec.SubComponentNeverUpdated(13) = True
                            SubRec.SubComponent(14) = True
                            SubRec.SubComponentNeverUpdated(14) = True
                            SubRec.SubComponent(15) = True
                            SubRec.SubComponentNeverUpdated(15) = True
                            SubRecMid.SubComponent(12) = True
                            SubRecMid.SubComponentNeverUpdated(12) = True
                            SubRecMid.SubComponent(13) = True
                            SubRecMid.SubComponentNeverUpdated(13) = True
                            SubRecMid.SubComponent(14) = True
                            SubRecMid.SubComponentNeverUpdated(14) = True
                            SubRecMid.SubComponent(15) = True
                            SubRecMid.SubComponentNeverUpdated(15) = True
                            SubRec2.SubComponent(12) = True
                            SubRec2.SubComponentNeverUpdated(12) = True
                            SubRec2.SubComponent(13) = False
                            SubRec2.SubComponent(14) = False
                            SubRec2.SubComponent(15) = False
                            TMPCoinYear = TMPCoinYear + 12
                        Case Else
                            SubRec.SubComponent(12) = False
                            SubRec.SubComponent(13) = False
                            SubRec.SubComponent(14) = False
                            SubRec.SubComponent(15) = False
                            SubRecMid.SubComponent(12) = False
                            SubRecMid.SubComponent(13) = False
                            SubRecMid.SubComponent(14) = False
                            SubRecMid.SubComponent(15) = False
                            SubRec2.SubComponent(12) = False
                            SubRec2.SubComponent(13) = False
                            SubRec2.SubComponent(14) = False
                            SubRec2.SubComponent(15) = False
                    End Select
                ' Start quarter 3 adds 32, and SubRec2 ends in quarter 2.
                Case 3
                    TMPCoinYear = TMPCoinYear + 32
                    SubRec.SubStartQuarter = 3
                    SubRec2.SubStartQuarter = 1
                    SubRec.SubEndQUarter = 4
                    SubRec2.SubEndQUarter = 2
                    SubRecMid.SubStartQuarter = 1
                    SubRecMid.SubEndQUarter = 4
                    Select Case TempFirstCoinYr
                        Case "a"
                            SubRec.SubComponent(8) = False
                            SubRec.SubComponent(9) = False
                            SubRec.SubComponent(10) = True
                            SubRec.SubComponentNeverUpdated(10) = True
                            SubRec.SubComponent(11) = False
                            SubRecMid.SubComponent(8) = False
                            SubRecMid.SubComponent(9) = False
                            SubRecMid.SubComponent(10) = True
                            SubRecMid.SubComponentNeverUpdated(10) = True
                            SubRecMid.SubComponent(11) = False
                            SubRec2.SubComponent(8) = False
                            SubRec2.SubComponent(9) = False
                            SubRec2.SubComponent(10) = False
                            SubRec2.SubComponent(11) = False
                            TMPCoinYear = TMPCoinYear + 1
                        ' With s starting in quarter 3, the alternate quarters are quarter 3 in
                        ' SubRec (component 10) and quarter 1 in SubRec2 (component 8).
                        Case "s"
                            SubRec.SubComponent(8) = False
                            SubRec.SubComponent(9) = False
                            SubRec.SubComponent(10) = True
                            SubRec.SubComponentNeverUpdated(10) = True
                            SubRec.SubComponent(11) = False
                            SubRecMid.SubComponent(8) = True
                            SubRecMid.SubComponent(9) = False
                            SubRecMid.SubComponent(10) = True
                            SubRecMid.SubComponentNeverUpdated(10) = True
                            SubRecMid.SubComponentNeverUpdated(8) = True
                            SubRecMid.SubComponent(11) = False
                            SubRec2.SubComponentNeverUpdated(8) = True
                            SubRec2.SubComponent(8) = True
                            SubRec2.SubComponent(9) = False
                            SubRec2.SubComponent(10) = False
                            SubRec2.SubComponent(11) = False
                            TMPCoinYear = TMPCoinYear + 2
                        Case "q"
                            SubRec.SubComponent(8) = False
                            SubRec.SubComponent(9) = False
                            SubRec.SubComponent(10) = True
                            SubRec.SubComponentNeverUpdated(10) = True
                            SubRec.SubComponent(11) = True
                            SubRec.SubComponentNeverUpdated(11) = True
                            SubRecMid.SubComponent(10) = True
                            SubRecMid.SubComponentNeverUpdated(10) = True
                            SubRecMid.SubComponent(11) = True
                            SubRecMid.SubComponentNeverUpdated(11) = True
                            SubRecMid.SubComponent(8) = True
                            SubRecMid.SubComponentNeverUpdated(8) = True
                            SubRecMid.SubComponent(9) = True
                            SubRecMid.SubComponentNeverUpdated(9) = True
                            SubRec2.SubComponent(8) = True
                            SubRec2.SubComponentNeverUpdated(8) = True
                            SubRec2.SubComponent(9) = True
                            SubRec2.SubComponentNeverUpdated(9) = True
                            SubRec2.SubComponent(10) = False
                            SubRec2.SubComponent(11) = False
                            TMPCoinYear = TMPCoinYear + 3
                        Case Else
                            SubRec.SubComponent(8) = False
                            SubRec.SubComponent(9) = False
                            SubRec.SubComponent(10) = False
                            SubRec.SubComponent(11) = False
                            SubRecMid.SubComponent(8) = False
                            SubRecMid.SubComponent(9) = False
                            SubRecMid.SubComponent(10) = False
                            SubRecMid.SubComponent(11) = False
                            SubRec2.SubComponent(8) = False
                            SubRec2.SubComponent(9) = False
                            SubRec2.SubComponent(10) = False
                            SubRec2.SubComponent(11) = False
                    End Select
                    Select Case TempTempYrs
                        Case "a"
                            SubRec.SubComponent(12) = False
                            SubRec.SubComponent(13) = False
                            SubRec.SubComponent(14) = True
                            SubRec.SubComponentNeverUpdated(14) = True
                            SubRec.SubComponent(15) = False
                            SubRecMid.SubComponent(12) = False
                            SubRecMid.SubComponent(13) = False
                            SubRecMid.SubComponent(14) = True
                            SubRecMid.SubComponentNeverUpdated(14) = True
                            SubRecMid.SubComponent(15) = False
                            SubRec2.SubComponent(12) = False
                            SubRec2.SubComponent(13) = False
                            SubRec2.SubComponent(14) = False
                            SubRec2.SubComponent(15) = False
                            TMPCoinYear = TMPCoinYear + 4
                        ' The paper s case from quarter 3 mirrors the coin one: component 14 in
                        ' SubRec, then component 12 in SubRec2.
                        Case "s"
                            SubRec.SubComponent(12) = False
                            SubRec.SubComponent(14) = True
                            SubRec.SubComponentNeverUpdated(14) = True
                            SubRec.SubComponent(13) = False
                            SubRec.SubComponent(15) = False
                            SubRecMid.SubComponent(14) = True
                            SubRecMid.SubComponentNeverUpdated(14) = True
                            SubRecMid.SubComponent(13) = False
                            SubRecMid.SubComponent(15) = False
                            SubRecMid.SubComponentNeverUpdated(12) = True
                            SubRecMid.SubComponent(12) = True
                            SubRec2.SubComponentNeverUpdated(12) = True
                            SubRec2.SubComponent(12) = True
                            SubRec2.SubComponent(13) = False
                            SubRec2.SubComponent(14) = False
                            SubRec2.SubComponent(15) = False
                            TMPCoinYear = TMPCoinYear + 8
                        Case "q"
                            SubRec.SubComponent(12) = False
                            SubRec.SubComponent(13) = False
                            SubRec.SubComponent(14) = True
                            SubRec.SubComponentNeverUpdated(14) = True
                            SubRec.SubComponent(15) = True
                            SubRec.SubComponentNeverUpdated(15) = True
                            SubRecMid.SubComponent(14) = True
                            SubRecMid.SubComponentNeverUpdated(14) = True
                            SubRecMid.SubComponent(15) = True
                            SubRecMid.SubComponentNeverUpdated(15) = True
                            SubRecMid.SubComponent(12) = True
                            SubRecMid.SubComponentNeverUpdated(12) = True
                            SubRecMid.SubComponent(13) = True
                            SubRecMid.SubComponentNeverUpdated(13) = True
                            SubRec2.SubComponent(12) = True
                            SubRec2.SubComponentNeverUpdated(12) = True
                            SubRec2.SubComponent(13) = True
                            SubRec2.SubComponentNeverUpdated(13) = True
                            SubRec2.SubComponent(14) = False
                            SubRec2.SubComponent(15) = False
                            TMPCoinYear = TMPCoinYear + 12
                        Case Else
                            SubRec.SubComponent(12) = False
                            SubRec.SubComponent(13) = False
                            SubRec.SubComponent(14) = False
                            SubRec.SubComponent(15) = False
                            SubRecMid.SubComponent(12) = False
                            SubRecMid.SubComponent(13) = False
                            SubRecMid.SubComponent(14) = False
                            SubRecMid.SubComponent(15) = False
                            SubRec2.SubComponent(12) = False
                            SubRec2.SubComponent(13) = False
                            SubRec2.SubComponent(14) = False
                            SubRec2.SubComponent(15) = False
                    End Select
                ' Start quarter 4 adds 48, and SubRec2 ends in quarter 3.
                Case 4
                    SubRec.SubStartQuarter = 4
                    SubRec2.SubStartQuarter = 1
                    SubRec.SubEndQUarter = 4
                    SubRec2.SubEndQUarter = 3
                    TMPCoinYear = TMPCoinYear + 48
                    SubRecMid.SubStartQuarter = 1
                    SubRecMid.SubEndQUarter = 4
                    Select Case TempFirstCoinYr
                        Case "a"
                            SubRec.SubComponent(8) = False
                            SubRec.SubComponent(9) = False
                            SubRec.SubComponentNeverUpdated(11) = True
                            SubRec.SubComponent(10) = False
                            SubRec.SubComponent(11) = True
                            SubRecMid.SubComponent(8) = False
                            SubRecMid.SubComponent(9) = False
                            SubRecMid.SubComponentNeverUpdated(11) = True
                            SubRecMid.SubComponent(10) = False
                            SubRecMid.SubComponent(11) = True
                            SubRec2.SubComponent(8) = False
                            SubRec2.SubComponent(9) = False
                            SubRec2.SubComponent(10) = False
                            SubRec2.SubComponent(11) = False
                            TMPCoinYear = TMPCoinYear + 1
                        Case "s"
                            SubRec.SubComponent(8) = False
                            SubRec.SubComponent(9) = False
                            SubRec.SubComponentNeverUpdated(11) = True
                            SubRec.SubComponent(10) = False
                            SubRec.SubComponent(11) = True
                            SubRecMid.SubComponentNeverUpdated(11) = True
                            SubRecMid.SubComponent(10) = False
                            SubRecMid.SubComponent(11) = True
                            SubRecMid.SubComponentNeverUpdated(9) = True
                            SubRecMid.SubComponent(8) = False
                            SubRecMid.SubComponent(9) = True
                            SubRec2.SubComponentNeverUpdated(9) = True
                            SubRec2.SubComponent(8) = False
                            SubRec2.SubComponent(9) = True
                            SubRec2.SubComponent(10) = False
                            SubRec2.SubComponent(11) = False
                            TMPCoinYear = TMPCoinYear + 2
                        ' With q starting in quarter 4, SubRec gets quarter 4 (component 11) and
                        ' SubRec2 quarters 1-3 (components 8-10).
                        Case "q"
                            SubRec.SubComponent(8) = False
                            SubRec.SubComponent(9) = False
                            SubRec.SubComponent(10) = False
                            SubRec.SubComponent(11) = True
                            SubRec.SubComponentNeverUpdated(11) = True
                            SubRecMid.SubComponent(11) = True
                            SubRecMid.SubComponentNeverUpdated(11) = True
                            SubRecMid.SubComponent(8) = True
                            SubRecMid.SubComponentNeverUpdated(8) = True
                            SubRecMid.SubComponent(9) = True
                            SubRecMid.SubComponentNeverUpdated(9) = True
                            SubRecMid.SubComponent(10) = True
                            SubRecMid.SubComponentNeverUpdated(10) = True
                            SubRec2.SubComponent(8) = True
                            SubRec2.SubComponentNeverUpdated(8) = True
                            SubRec2.SubComponent(9) = True
                            SubRec2.SubComponentNeverUpdated(9) = True
                            SubRec2.SubComponent(10) = True
                            SubRec2.SubComponentNeverUpdated(10) = True
                            SubRec2.SubComponent(11) = False
                            TMPCoinYear = TMPCoinYear + 3
                        Case Else
                            SubRec.SubComponent(8) = False
                            SubRec.SubComponent(9) = False
                            SubRec.SubComponent(10) = False
                            SubRec.SubComponent(11) = False
                            SubRecMid.SubComponent(8) = False
                            SubRecMid.SubComponent(9) = False
                            SubRecMid.SubComponent(10) = False
                            SubRecMid.SubComponent(11) = False
                            SubRec2.SubComponent(8) = False
                            SubRec2.SubComponent(9) = False
                            SubRec2.SubComponent(10) = False
                            SubRec2.SubComponent(11) = False
                    End Select
                    Select Case TempTempYrs
                        Case "a"
                            SubRec.SubComponent(12) = False
                            SubRec.SubComponent(15) = True
                            SubRec.SubComponentNeverUpdated(15) = True
                            SubRec.SubComponent(14) = False
                            SubRec.SubComponent(13) = False
                            SubRecMid.SubComponent(12) = False
                            SubRecMid.SubComponent(15) = True
                            SubRecMid.SubComponentNeverUpdated(15) = True
                            SubRecMid.SubComponent(14) = False
                            SubRecMid.SubComponent(13) = False
                            SubRec2.SubComponent(12) = False
                            SubRec2.SubComponent(13) = False
                            SubRec2.SubComponent(14) = False
                            SubRec2.SubComponent(15) = False
                            TMPCoinYear = TMPCoinYear + 4
                        ' The paper s case from quarter 4 keeps component 15 in SubRec and flags
                        ' quarter 2 (component 13) in SubRec2, matching the coin s case.
                        Case "s"
                            SubRec.SubComponent(12) = False
                            SubRec.SubComponent(13) = False
                            SubRec.SubComponent(14) = False
                            SubRec.SubComponent(15) = True
                            SubRec.SubComponentNeverUpdated(15) = True
                            SubRecMid.SubComponent(15) = True
                            SubRecMid.SubComponentNeverUpdated(15) = True
                            SubRecMid.SubComponent(12) = False
                            SubRecMid.SubComponent(13) = True
                            SubRecMid.SubComponentNeverUpdated(13) = True
                            SubRecMid.SubComponent(14) = False
                            SubRec2.SubComponent(12) = False
                            SubRec2.SubComponent(13) = True
                            SubRec2.SubComponentNeverUpdated(13) = True
                            SubRec2.SubComponent(14) = False
                            SubRec2.SubComponent(15) = False
                            TMPCoinYear = TMPCoinYear + 8
                        Case "q"
                            SubRec.SubComponent(12) = False
                            SubRec.SubComponent(13) = False
                            SubRec.SubComponent(14) = False
                            SubRec.SubComponentNeverUpdated(15) = True
                            SubRec.SubComponent(15) = True
                            SubRecMid.SubComponentNeverUpdated(15) = True
                            SubRecMid.SubComponent(15) = True
                            SubRecMid.SubComponent(12) = True
                            SubRecMid.SubComponentNeverUpdated(12) = True
                            SubRecMid.SubComponent(13) = True
                            SubRecMid.SubComponentNeverUpdated(13) = True
                            SubRecMid.SubComponent(14) = True
                            SubRecMid.SubComponentNeverUpdated(14) = True
                            SubRec2.SubComponent(12) = True
                            SubRec2.SubComponentNeverUpdated(12) = True
                            SubRec2.SubComponent(13) = True
                            SubRec2.SubComponentNeverUpdated(13) = True
                            SubRec2.SubComponent(14) = True
                            SubRec2.SubComponentNeverUpdated(14) = True
                            SubRec2.SubComponent(15) = False
                            TMPCoinYear = TMPCoinYear + 12
                        Case Else
                            SubRec.SubComponent(12) = False
                            SubRec.SubComponent(13) = False
                            SubRec.SubComponent(14) = False
                            SubRec.SubComponent(15) = False
                            SubRecMid.SubComponent(12) = False
                            SubRecMid.SubComponent(13) = False
                            SubRecMid.SubComponent(14) = False
                            SubRecMid.SubComponent(15) = False
                            SubRec2.SubComponent(12) = False
                            SubRec2.SubComponent(13) = False
                            SubRec2.SubComponent(14) = False
                            SubRec2.SubComponent(15) = False
                    End Select
            End Select
            ' For 2024 this adds 64 × 17 = 1088. The low six bits carry the start quarter and the
            ' two letters (at most 48 + 3 + 12 = 63), and the rest carries the year.
            TMPCoinYear = TMPCoinYear + 64 * (yearnumber - 2007)

            'confirm above values then ok
            If TmpTempYrs * TMPcoinmnth <> TMPCoinEncYrs Or TMPCoinYear * TMPcoinmnth <> TmpPaperYear Or TMPcoinmnth <> gblCustID Then
                MsgBox("Invalid activation code - check and correct, contact Fenmeno Development Corp if you need assistance!")
                Exit Sub
            End If
            ' Reopens the database with the path MnuSubscribe set, then deletes records from the
            ' last down to index 3. Records 0 to 2 survive, and MnuSubscribe's scan starts at
            ' index 3, so only the records added below are seen afterwards.
            subDB.DB_SubscriptionDBInit()
            Dim i As Long
            For i = subDB.DBInfo.DBNumRecords - 1 To 3 Step -1
                subDB.DeleteRec(i)
            Next

            ' Base download location, written with backslashes. UpdateNowProcess appends the year
            ' folder and file name to it.
            SubRec.SubURL = "https:\\www.fenmenodevelopment.com\ARSUB\"
            '''' Encodes the year into the code used in directory naming
            TmpFiveDigitNum = ""
            ' For 2024 the pieces 0+4, 2+3, 4 and 2 give "4542", so the folder is CQY4542USAR\.
            ' This matches the CC, VV, UU and RR codes UpdateNowProcess puts into file names for
            ' that year.
            strYear = Format(yearnumber, "0000")
            TmpFiveDigitNum = Format(Val(Mid(strYear, 2, 1) + 4), "0")
            TmpFiveDigitNum = TmpFiveDigitNum & Format(Val(Mid(strYear, 3, 1) + 3), "0") & Mid(strYear, 4, 1) & Mid(strYear, 1, 1)
            SubRec.SubURLThisYear = "CQY" & TmpFiveDigitNum & "USAR\"
            ' Every saved record is marked active and carries the decoded customer number.
            SubRec.SubRecActive = True
            SubRec.SubCustomerID = TMPcoinmnth
            ' Records are added in year order: SubRec first, then SubRecMid if present, then
            ' SubRec2.
            Call subDB.AddRec(SubRec)
            ' The middle year is saved only for upper-case year codes, and its folder uses
            ' yearnumber + 1.
            If secondcoin = True Then
                SubRecMid.SubURL = "https:\\www.fenmenodevelopment.com\ARSUB\"
                TmpFiveDigitNum = ""
                strYear = Format(yearnumber + 1, "0000")
                TmpFiveDigitNum = Format(Val(Mid(strYear, 2, 1) + 4), "0")
                TmpFiveDigitNum = TmpFiveDigitNum & Format(Val(Mid(strYear, 3, 1) + 3), "0") & Mid(strYear, 4, 1) & Mid(strYear, 1, 1)
                SubRecMid.SubURLThisYear = "CQY" & TmpFiveDigitNum & "USAR\"
                SubRecMid.SubRecActive = True
                SubRecMid.SubCustomerID = TMPcoinmnth

                Call subDB.AddRec(SubRecMid)
            End If
            ' With start quarter 1, the first record already ends in quarter 4, so no trailing
            ' record is needed. Otherwise SubRec2 holds the leftover quarters in the year after
            ' the last full year.
            If Tempfenptmnth <> 1 Then
                SubRec2.SubURL = "https:\\www.fenmenodevelopment.com\ARSUB\"
                TmpFiveDigitNum = ""
                If secondcoin = True Then
                    strYear = Format(yearnumber + 2, "0000")
                Else
                    strYear = Format(yearnumber + 1, "0000")
                End If

                TmpFiveDigitNum = Format(Val(Mid(strYear, 2, 1) + 4), "0")
                TmpFiveDigitNum = TmpFiveDigitNum & Format(Val(Mid(strYear, 3, 1) + 3), "0") & Mid(strYear, 4, 1) & Mid(strYear, 1, 1)
                SubRec2.SubURLThisYear = "CQY" & TmpFiveDigitNum & "USAR\"
                SubRec2.SubRecActive = True
                SubRec2.SubCustomerID = TMPcoinmnth
                Call subDB.AddRec(SubRec2)
            End If

            ' Redisplays so the new expiry date and update buttons appear at once.
            MnuSubscribe()
        Catch ex As Exception

        End Try


    End Sub
    ''' <summary>
    ''' Clears every checkbox and update button, opens the database, and takes the first record from
    ''' index 3 whose year is the current year. If that record has not ended, it works out the
    ''' expiry from records one and two years ahead, ticks the subscribed components and shows a
    ''' button for each one due. SubRec is left holding that record and CurrentSubRecordNum its
    ''' index, which UpdateNowProcess relies on.
    ''' </summary>
    Private Sub MnuSubscribe()
        ' Shows the current subscription and the updates that are available.
        Dim nii As Integer

        Try
            ' Purchasing stays available whatever the subscription state.
            UBPurchase.Enabled = True
            UCEUSCoin.Checked = False
            UCEWorldCoin.Checked = False
            UCEUSPaper.Checked = False
            UCECoinQ1.Checked = False
            UCECoinQ2.Checked = False
            UCECoinQ3.Checked = False
            UCECoinQ4.Checked = False
            UCEPMQ1.Checked = False
            UCEPMQ2.Checked = False
            UCEPMQ3.Checked = False
            UCEPMQ4.Checked = False

            ' Every update and direct-link button starts hidden, so only components found due
            ' below get one.
            UPNow0.Visible = False
            UBNow1.Visible = False
            UBNow2.Visible = False
            UBNow6.Visible = False
            UBNow7.Visible = False
            UBDirectLink1.Visible = False
            UBDirectLink2.Visible = False
            UBDirectLink3.Visible = False
            UBDirectLink4.Visible = False
            UBDirectLink5.Visible = False
            ' Stays False unless a current, unexpired record is found, and False triggers the
            ' no-subscription message at the end.
            AnySubs = False

            'first look for the existing subscription record - if exists and is current show and enable expiredate and any subscribed components
            subDB.MainDir = MainDir & "MyData\"
            subDB.FileName = "AutoUpdates"
            subDB.FileExt = ".ms8"
            ' Must follow the three settings above. AcceptSubscriberCode later reopens the
            ' database relying on them.
            subDB.DB_SubscriptionDBInit()
            ' Records 0 to 2 are skipped, matching AcceptSubscriberCode, which keeps them and
            ' writes subscription years from index 3 on.
            For nRec = 3 To subDB.DBInfo.DBNumRecords - 1
                subDB.DBFileGet(nRec)
                SubRec = subDB.SubscriptionDBRec
                If SubRec.SubThisYear = currentYear Then
                    ' The index is stored before the expiry test. An expired current-year record
                    ' therefore still becomes the one UpdateNowProcess would use, although no
                    ' update button is shown for it.
                    CurrentSubRecordNum = nRec
                    ' For example, a record ending in quarter 2 checked in August (quarter 3)
                    ' leaves the loop with AnySubs False, so the no-subscription message appears.
                    If SubRec.SubEndQUarter < currentQuarter Then
                        Exit For
                    End If
                    expireYear = currentYear
                    expireQuarter = SubRec.SubEndQUarter
                    ' Only a record running to quarter 4 can continue into later years. A
                    ' next-year record replaces the expiry, and a record two years ahead replaces
                    ' it again.
                    If expireQuarter = 4 Then
                        For nRec2 = 4 To subDB.DBInfo.DBNumRecords - 1
                            subDB.DBFileGet(nRec2)
                            SubRec2 = subDB.SubscriptionDBRec
                            ' The first next-year record found wins. The Exit For below stops this
                            ' scan even when no record two years ahead exists.
                            If SubRec2.SubThisYear = currentYear + 1 Then
                                expireYear = currentYear + 1
                                expireQuarter = SubRec2.SubEndQUarter
                                For nii = 4 To subDB.DBInfo.DBNumRecords - 1
                                    subDB.DBFileGet(nii)
                                    SubRecMid = subDB.SubscriptionDBRec
                                    If SubRecMid.SubThisYear = currentYear + 2 Then
                                        expireYear = currentYear + 2
                                        expireQuarter = SubRecMid.SubEndQUarter
                                        ' Skips the remaining scans and goes straight to marking
                                        ' the subscription as found.
                                        GoTo Foundit
                                    End If
                                Next
                                Exit For
                            End If
                        Next
                    End If
' Reached after the lookahead, or directly when the current record ends before quarter 4.
Foundit:
                    AnySubs = True
                    Exit For
                End If
            Next
            ULRenewal.Text = ""
            If AnySubs = True Then
                ' The expiry is shown as the last month of the quarter: 1 gives March, 2 June, 3
                ' September and 4 December. For example, expireQuarter 1 with expireYear 2025
                ' reads March 2025, and any other quarter value reads January.
                Select Case expireQuarter
                    Case 1
                        datestr = "March " & Format(expireYear, "0000")
                    Case 2
                        datestr = "June " & Format(expireYear, "0000")
                    Case 3
                        datestr = "September " & Format(expireYear, "0000")
                    Case 4
                        datestr = "December " & Format(expireYear, "0000")
                    Case Else
                        datestr = "January " & Format(expireYear, "0000")
                End Select
                ULRenewal.Text = "Current subscription expires on " & datestr
                ' SubRec still holds the current-year record, because the lookahead loops read
                ' into SubRec2 and SubRecMid. The buttons therefore reflect only this year's
                ' components.
                If SubRec.SubComponent(0) = True Then
                    UCEUSCoin.Checked = True
                    ' Monthly databases get a button when never updated or last updated in an
                    ' earlier month; for example, a February update checked in May gives 2 < 5.
                    ' Only the month is compared, not the year.
                    If Month(SubRec.SubComponentLastUpdate(0)) < currentMonth Or SubRec.SubComponentNeverUpdated(0) = True Then
                        UPNow0.Visible = True
                        ' Direct-link buttons follow their update button only after
                        ' UBShowDirect_Click has turned them on.
                        If DirectLinksActive = True Then
                            UBDirectLink1.Visible = True
                        End If
                    End If
                End If
                If SubRec.SubComponent(1) = True Then
                    UCEWorldCoin.Checked = True
                    If Month(SubRec.SubComponentLastUpdate(1)) < currentMonth Or SubRec.SubComponentNeverUpdated(1) = True Then
                        UBNow1.Visible = True
                        If DirectLinksActive = True Then
                            UBDirectLink2.Visible = True
                        End If

                    End If
                End If
                If SubRec.SubComponent(5) = True Then
                    UCEUSPaper.Checked = True
                    If Month(SubRec.SubComponentLastUpdate(5)) < currentMonth Or SubRec.SubComponentNeverUpdated(5) = True Then
                        UBNow2.Visible = True
                        If DirectLinksActive = True Then
                            UBDirectLink3.Visible = True
                        End If

                    End If
                End If
                If SubRec.SubComponent(8) = True Then
                    UCECoinQ1.Checked = True
                    ' Quarterly components share one button per kind: UBNow6 for coin quarters
                    ' (components 8-11) and UBNow7 for paper quarters (12-15). A quarter counts
                    ' once its first month has arrived (month above 0, 3, 6 or 9) and it was never
                    ' updated. The first quarter's test on month above 0 always holds.
                    If SubRec.SubComponentNeverUpdated(8) = True And currentMonth > 0 Then
                        UBNow6.Visible = True
                        If DirectLinksActive = True Then
                            UBDirectLink4.Visible = True
                        End If

                    End If
                End If
                If SubRec.SubComponent(9) = True Then
                    UCECoinQ2.Checked = True
                    ' For example, in May (5 > 3) a second-quarter coin component that was never
                    ' fetched shows UBNow6.
                    If SubRec.SubComponentNeverUpdated(9) = True And currentMonth > 3 Then
                        UBNow6.Visible = True
                        If DirectLinksActive = True Then
                            UBDirectLink4.Visible = True
                        End If

                    End If
                End If
                If SubRec.SubComponent(10) = True Then
                    UCECoinQ3.Checked = True
                    If SubRec.SubComponentNeverUpdated(10) = True And currentMonth > 6 Then
                        UBNow6.Visible = True
                        If DirectLinksActive = True Then
                            UBDirectLink4.Visible = True
                        End If

                    End If
                End If
                If SubRec.SubComponent(11) = True Then
                    UCECoinQ4.Checked = True
                    If SubRec.SubComponentNeverUpdated(11) = True And currentMonth > 9 Then
                        UBNow6.Visible = True
                        If DirectLinksActive = True Then
                            UBDirectLink4.Visible = True
                        End If

                    End If
                End If
                ' Paper quarters use the same month thresholds as coin quarters and share UBNow7
                ' and UBDirectLink5.
                If SubRec.SubComponent(12) = True Then
                    UCEPMQ1.Checked = True
                    If SubRec.SubComponentNeverUpdated(12) = True And currentMonth > 0 Then
                        UBNow7.Visible = True
                        If DirectLinksActive = True Then
                            UBDirectLink5.Visible = True
                        End If

                    End If
                End If
                If SubRec.SubComponent(13) = True Then
                    UCEPMQ2.Checked = True
                    If SubRec.SubComponentNeverUpdated(13) = True And currentMonth > 3 Then
                        UBNow7.Visible = True
                        If DirectLinksActive = True Then
                            UBDirectLink5.Visible = True
                        End If

                    End If
                End If
                If SubRec.SubComponent(14) = True Then
                    UCEPMQ3.Checked = True
                    If SubRec.SubComponentNeverUpdated(14) = True And currentMonth > 6 Then
                        UBNow7.Visible = True
                        If DirectLinksActive = True Then
                            UBDirectLink5.Visible = True
                        End If

                    End If
                End If
                If SubRec.SubComponent(15) = True Then
                    UCEPMQ4.Checked = True
                    If SubRec.SubComponentNeverUpdated(15) = True And currentMonth > 9 Then
                        UBNow7.Visible = True
                        If DirectLinksActive = True Then
                            UBDirectLink5.Visible = True
                        End If

                    End If
                End If

            End If
            ' Also shown when the current-year record has already ended, since the scan then
            ' leaves AnySubs False.
            If AnySubs = False Then
                MsgBox("You do not have any active subscriptions, you may click on Purchase Subscriptions to subscribe or exit the Update Manager by clicking on Done with Update Manager.")
            End If

        Catch ex As Exception
            ' nothing on loop, means we have a subs record current but not the second for next year
        End Try

    End Sub
    ''' <summary>
    ''' Raised by UpdateNowProcess for tags below 20, carrying the full download URL. The subscriber
    ''' decides how to open it.
    ''' </summary>
    Public Event DisplayWebSub(sender As Object, ByVal URLToUse As String)
    Private Sub UGBBrowse_Click(sender As System.Object, e As System.EventArgs) Handles UGBBrowse.Click
        ' Clicking the browse panel hides it again, uncovering the update controls underneath.
        UGBBrowse.Visible = False
    End Sub

    ''' <summary>
    ''' Reveals the direct-link box and label and shows a direct-link button beside every update
    ''' button currently visible. It also sets DirectLinksActive, so later MnuSubscribe passes keep
    ''' pairing them.
    ''' </summary>
    Private Sub UBShowDirect_Click(sender As System.Object, e As System.EventArgs) Handles UBShowDirect.Click
        DirectLinksActive = True
        UTEDirectLink.Visible = True
        ULDirect.Visible = True
        If UPNow0.Visible = True Then
            UBDirectLink1.Visible = True
        End If
        If UBNow1.Visible = True Then
            UBDirectLink2.Visible = True
        End If
        If UBNow2.Visible = True Then
            UBDirectLink3.Visible = True
        End If
        If UBNow6.Visible = True Then
            UBDirectLink4.Visible = True
        End If
        If UBNow7.Visible = True Then
            UBDirectLink5.Visible = True
        End If
    End Sub
End Class
