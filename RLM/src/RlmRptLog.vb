' Reads an RLM report log and returns a DataSet with three tables: Detailed pairs each checkout
' with the checkin or server shutdown that ends it, Log gives usage counts at each event, and
' Denials lists refused requests. Header lines keep a running server, date, year, format and
' product list, while OUT, IN and DENY lines become event rows. Gen_dtbDetailed runs first,
' filling the roaming lookup and adding generated checkins to the IN array. AddTo_dtbLog then
' makes the Log rows, and Gen_Cur_roam turns the roaming marks into running totals. The caller
' resumes reading through a stored row number and line text. Parse errors and rejected formats
' yield a lone Error table.
Imports System.IO
Imports System.Data
Imports Microsoft.VisualBasic.DateAndTime

''' <summary>
''' Parses an RLM report log into DataTables. All working tables are rebuilt on each
''' GetFeatureUsageAndDetailedLogTable call; dtbDetailedSorted and dtbLogSorted are the copies that
''' get returned, sorted by file position.
''' </summary>
Public Class RlmRptLog

    ''' <summary>
    ''' Reset to 0 at the start of each call and written, with the elapsed seconds, into log at the
    ''' end; nothing else in this class changes it.
    ''' </summary>
    Private debugIndex As Integer
    ''' <summary>
    ''' Timer reading, in seconds since midnight, taken when a call starts; the elapsed time is
    ''' measured from it.
    ''' </summary>
    Private debugTime As Double
    ''' <summary>
    ''' Whole seconds the last call took, rounded by CInt even though the field is a Double.
    ''' </summary>
    Private mElapsedTime As Double
    ''' <summary>
    ''' Public text reset to a dashed line on each call; a final "debugIndex : seconds" line is
    ''' appended on the success, rejected-format and error paths alike.
    ''' </summary>
    Public log As String
    ''' <summary>
    ''' Gets one row per parsed OUT, IN and DENY line and one per START or SHUTDOWN line; the START
    ''' and SHUTDOWN rows are removed again before returning, and this table itself is not part of
    ''' the returned DataSet.
    ''' </summary>
    Private dtbEvents As DataTable
    ''' <summary>
    ''' One row per PRODUCT line, dated by the date context current when it was read; AddTo_dtbLog
    ''' takes license counts from it.
    ''' </summary>
    Private dtbProducts As DataTable
    ''' <summary>
    ''' Checkout/checkin pairs built by Gen_dtbDetailed; copied in Index order into
    ''' dtbDetailedSorted for return.
    ''' </summary>
    Private dtbDetailed As DataTable
    ''' <summary>
    ''' Usage rows built by AddTo_dtbLog and completed by Gen_Cur_roam; copied in Index order into
    ''' dtbLogSorted for return.
    ''' </summary>
    Private dtbLog As DataTable
    ''' <summary>
    ''' One row per DENY line whose field 8 is not "0", in file order; it is returned as it stands
    ''' under the name Denials.
    ''' </summary>
    Private dtbDenials As DataTable
    Private dtbDetailedSorted As DataTable
    Private dtbLogSorted As DataTable
    ''' <summary>
    ''' Server name from the most recent START line, written into every event and product row read
    ''' after it; it stays empty for lines before the first START.
    ''' </summary>
    Private strServer As String = ""
    ''' <summary>
    ''' Used in Gen_dtbDetailed as the checkin time of a roaming row that has none, so that, as long
    ''' as it is earlier than the checkout time, the expected return is computed instead. Being
    ''' Public Shared, a change made anywhere affects every instance.
    ''' </summary>
    Public Shared dtSystemDefault As Date = DateSerial(2001, 1, 1)

    ''' <summary>
    ''' With bRLMCompleteLog True, or RLMLastRowID 0, every checkout, checkin and denial line is
    ''' used; otherwise only lines after line number RLMLastRowID, and only once that line's text
    ''' equals strRLMLastRowString. Both ByRef values are overwritten with the next resume point
    ''' before the empty-log check, so they are updated even when that check throws.
    ''' </summary>
    Public Function GetFeatureUsageAndDetailedLogTable(ByVal strFullpath As String, ByVal bRLMCompleteLog As Boolean, ByRef RLMLastRowID As Int64, ByRef strRLMLastRowString As String) As DataSet
        debugIndex = 0
        debugTime = Timer
        log = "-------------------------------"
        DebugLog(Now & " Debug log (ProcessRLM) RlmRptLog start 1")
        ' The stream is opened with FileShare.ReadWrite so the file can be read while another
        ' process still has it open for writing; an exception while opening is outside the Try
        ' below and reaches the caller.
        Dim inputstream As New FileStream(strFullpath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
        Dim fileReader As New StreamReader(inputstream)
        ' Counts every line read, empty ones too, so it equals the line number of the current line
        ' and can be compared with RLMLastRowID.
        Dim intCurrentRow As Integer = 0

Try

        Dim thisString As String = ""
        Dim thisRawString As String = Nothing
        Dim strState As String = ""
        Dim strWhy As String = ""
        Dim strProduct As String = ""
        Dim strVersion As String = ""
        Dim strPoolNr As String = ""
        Dim strUser As String = ""
        Dim strHost As String = ""
        Dim strIsv_def As String = ""
        Dim strCount As String = ""
        Dim strCur_Use As String = ""
        Dim strCur_Resuse As String = ""
        Dim strHandle As String = ""
        Dim strShare_handle As String = ""
        Dim strProcess_Id As String = ""
        Dim strProject As String = ""
        Dim strOriginal_Product As String = ""
        Dim strOriginal_Version As String = ""
        Dim strLast_Attempt As String = ""
        strServer = ""
        Dim strName As String = ""
        Dim strProdVersion As String = ""
        Dim strProdPoolNr As String = ""
        Dim strProdCount As String = ""
        Dim strProdNrReservations As String = ""
        Dim strProdSoft_Limit As String = ""
        Dim strProdHostId As String = ""
        Dim strProdContract As String = ""
        Dim strProdCustomer As String = ""
        Dim strProdIssuer As String = ""
        Dim strProdLine_Item As String = ""

        ' Stays 0 until a line beginning with RLM sets it, and selects the field layout used for
        ' OUT and IN lines.
        Dim intFormat As Integer = 0
        Dim DblVersion As Double = 0
        Dim dtDateAndTime As Date = Nothing
        ' dtLastDate is the running date context, set by START, SHUTDOWN, REREAD and bare
        ' timestamp lines; strYear holds a year taken from it and is prefixed to the month/day
        ' fields of checkout, checkin and denial lines, which carry no year.
        Dim dtLastDate As Date = Nothing
        Dim strYear As String = ""
        Dim TempArray As Array
        Dim RereadArray As Array
        Dim CheckoutArray As Array
        Dim SoftwareArray As Array
        ' Set only at a rejected format line; it tells the FormatRejected block apart from the
        ' normal fall-through.
        Dim bFormatRejected As Boolean = False

        dtbEvents = New DataTable
        dtbProducts = New DataTable
        dtbDetailed = New DataTable
        dtbLog = New DataTable
        dtbDenials = New DataTable
        dtbDetailedSorted = New DataTable
        dtbLogSorted = New DataTable

        Dim drLine As DataRow
        Dim startShutdownRows As New System.Collections.Generic.List(Of DataRow)  'used for processing dtbEvents
        Dim dsTemp As New DataSet
        dtbEvents.Columns.Add(New DataColumn("Server", System.Type.GetType("System.String")))
        dtbEvents.Columns.Add(New DataColumn("State", System.Type.GetType("System.String")))
        dtbEvents.Columns.Add(New DataColumn("Why", System.Type.GetType("System.String")))
        dtbEvents.Columns.Add(New DataColumn("Product", System.Type.GetType("System.String")))
        dtbEvents.Columns.Add(New DataColumn("Version", System.Type.GetType("System.String")))
        dtbEvents.Columns.Add(New DataColumn("PoolNr", System.Type.GetType("System.String")))
        dtbEvents.Columns.Add(New DataColumn("User", System.Type.GetType("System.String")))
        dtbEvents.Columns.Add(New DataColumn("Host", System.Type.GetType("System.String")))
        dtbEvents.Columns.Add(New DataColumn("Isv_Def", System.Type.GetType("System.String")))
        dtbEvents.Columns.Add(New DataColumn("Count", System.Type.GetType("System.String")))
        dtbEvents.Columns.Add(New DataColumn("Cur_Use", System.Type.GetType("System.String")))
        dtbEvents.Columns.Add(New DataColumn("Cur_Resuse", System.Type.GetType("System.String")))
        dtbEvents.Columns.Add(New DataColumn("Handle", System.Type.GetType("System.String")))
        dtbEvents.Columns.Add(New DataColumn("Share_Handle", System.Type.GetType("System.String")))
        dtbEvents.Columns.Add(New DataColumn("Process_Id", System.Type.GetType("System.String")))
        dtbEvents.Columns.Add(New DataColumn("Project", System.Type.GetType("System.String")))
        dtbEvents.Columns.Add(New DataColumn("Original_Product", System.Type.GetType("System.String")))
        dtbEvents.Columns.Add(New DataColumn("Original_Version", System.Type.GetType("System.String")))
        dtbEvents.Columns.Add(New DataColumn("Last_Attempt", System.Type.GetType("System.String")))
        dtbEvents.Columns.Add(New DataColumn("DateAndTime", System.Type.GetType("System.DateTime")))

        dtbProducts.Columns.Add(New DataColumn("Server", System.Type.GetType("System.String")))
        dtbProducts.Columns.Add(New DataColumn("Name", System.Type.GetType("System.String")))
        dtbProducts.Columns.Add(New DataColumn("Version", System.Type.GetType("System.String")))
        dtbProducts.Columns.Add(New DataColumn("PoolNr", System.Type.GetType("System.String")))
        dtbProducts.Columns.Add(New DataColumn("Count", System.Type.GetType("System.String")))
        dtbProducts.Columns.Add(New DataColumn("NrReservations", System.Type.GetType("System.String")))
        dtbProducts.Columns.Add(New DataColumn("Soft_Limit", System.Type.GetType("System.String")))
        dtbProducts.Columns.Add(New DataColumn("HostId", System.Type.GetType("System.String")))
        dtbProducts.Columns.Add(New DataColumn("Contract", System.Type.GetType("System.String")))
        dtbProducts.Columns.Add(New DataColumn("Customer", System.Type.GetType("System.String")))
        dtbProducts.Columns.Add(New DataColumn("Issuer", System.Type.GetType("System.String")))
        dtbProducts.Columns.Add(New DataColumn("Line_Item", System.Type.GetType("System.String")))
        dtbProducts.Columns.Add(New DataColumn("DateAndTime", System.Type.GetType("System.DateTime")))

        dtbDetailed.Columns.Add(New DataColumn("Server", System.Type.GetType("System.String")))
        dtbDetailed.Columns.Add(New DataColumn("Product", System.Type.GetType("System.String")))
        dtbDetailed.Columns.Add(New DataColumn("Version", System.Type.GetType("System.String")))
        dtbDetailed.Columns.Add(New DataColumn("User", System.Type.GetType("System.String")))
        dtbDetailed.Columns.Add(New DataColumn("Host", System.Type.GetType("System.String")))
        dtbDetailed.Columns.Add(New DataColumn("Handle", System.Type.GetType("System.String")))
        dtbDetailed.Columns.Add(New DataColumn("Project", System.Type.GetType("System.String")))
        dtbDetailed.Columns.Add(New DataColumn("DateAndTimeOut", System.Type.GetType("System.DateTime")))
        dtbDetailed.Columns.Add(New DataColumn("DateAndTimeIn", System.Type.GetType("System.DateTime")))
        dtbDetailed.Columns.Add(New DataColumn("Licenses", System.Type.GetType("System.String")))

        dtbLog.Columns.Add(New DataColumn("Server", System.Type.GetType("System.String")))
        dtbLog.Columns.Add(New DataColumn("Product", System.Type.GetType("System.String")))
        dtbLog.Columns.Add(New DataColumn("Version", System.Type.GetType("System.String")))
        dtbLog.Columns.Add(New DataColumn("Count", System.Type.GetType("System.String")))
        dtbLog.Columns.Add(New DataColumn("Cur_Use", System.Type.GetType("System.String")))
        dtbLog.Columns.Add(New DataColumn("Cur_Resuse", System.Type.GetType("System.String")))
        dtbLog.Columns.Add(New DataColumn("DateAndTime", System.Type.GetType("System.DateTime")))

        dtbDenials.Columns.Add(New DataColumn("Product", System.Type.GetType("System.String")))
        dtbDenials.Columns.Add(New DataColumn("Version", System.Type.GetType("System.String")))
        dtbDenials.Columns.Add(New DataColumn("User", System.Type.GetType("System.String")))
        dtbDenials.Columns.Add(New DataColumn("Host", System.Type.GetType("System.String")))
        dtbDenials.Columns.Add(New DataColumn("Count", System.Type.GetType("System.String")))
        dtbDenials.Columns.Add(New DataColumn("DateAndTime", System.Type.GetType("System.DateTime")))

        ' The Index columns record file order, because IN and OUT rows are processed in time order
        ' but returned in the order they were read.
        dtbEvents.Columns.Add(New DataColumn("Index", System.Type.GetType("System.Int64")))
        dtbDetailed.Columns.Add(New DataColumn("Index", System.Type.GetType("System.Int64")))
        dtbLog.Columns.Add(New DataColumn("Index", System.Type.GetType("System.Int64")))

        ' Roam_days and Roam_handle are filled only from format 2 OUT lines; every other event row
        ' gets 0 and "0".
        dtbEvents.Columns.Add(New DataColumn("Roam_days", System.Type.GetType("System.Int64")))
        dtbEvents.Columns.Add(New DataColumn("Roam_handle", System.Type.GetType("System.String")))

        dtbDetailed.Columns.Add(New DataColumn("Roam_days", System.Type.GetType("System.Int64")))

        ' Cur_roam is +1 for a roaming checkout, -1 for its return and 0 otherwise, until
        ' Gen_Cur_roam replaces the non-zero marks with running totals.
        dtbLog.Columns.Add(New DataColumn("Cur_roam", System.Type.GetType("System.Int64")))

        ' Clone copies only the schema; it is taken after every column is added, so the sorted
        ' tables also carry Index, Roam_days and Cur_roam.
        dtbDetailedSorted = dtbDetailed.Clone
        dtbLogSorted = dtbLog.Clone


        fileReader.BaseStream.Seek(0, SeekOrigin.Begin)

        Dim bFirstRowFound As Boolean = False
        Dim bProceed As Boolean = True

        ' Resulting start state: complete mode proceeds at once, and incremental mode waits for
        ' the resume line, except when RLMLastRowID is 0, which means read from the first line.
        If bRLMCompleteLog = False Then
            bProceed = False
        End If

        If RLMLastRowID = 0 Then
            bProceed = True
        End If

        DebugLog(Now & " Debug log (ProcessRLM) RlmRptLog bRLMCompleteLog:" & bRLMCompleteLog)
        DebugLog(Now & " Debug log (ProcessRLM) RlmRptLog bProceed:" & bProceed)

        While fileReader.Peek > -1
            intCurrentRow = intCurrentRow + 1

            thisRawString = fileReader.ReadLine
            Dim lineLength As Integer = thisRawString.Length

            thisString = thisRawString
            If intCurrentRow < 100 Then DebugLog(thisString)


            ' Once True, bProceed stays True. If line RLMLastRowID no longer holds the saved text,
            ' it never becomes True, no checkout lines are parsed, and the resume point is reset
            ' after the loop.
            If bProceed = False Then
                ' the following lines are to only proceed when both array index and the header are equal
                If RLMLastRowID = intCurrentRow AndAlso strRLMLastRowString = thisString Then
                    DebugLog(Now & " Debug log (ProcessRLM) RlmRptLog bProceed set to True")
                    bProceed = True
                End If
            End If




            If lineLength > 0 Then

                ' Empty lines before it are skipped, so the first non-empty line is the one that
                ' must carry the report log title; anything else throws and ends in the Error
                ' table of the Catch block.
                If bFirstRowFound = False Then

                    If Not thisString.Contains("RLM Report Log") Then
                        Throw New ApplicationException("The first row is expected to contain the text 'RLM Report Log'")
                    End If

                    bFirstRowFound = True
                    DebugLog(Now & " Debug log (ProcessRLM) RlmRptLog bFirstRowFound set to True")

                End If


            End If

            Dim bProceedLogArea As Boolean

            bProceedLogArea = bProceed AndAlso (bRLMCompleteLog Or RLMLastRowID < intCurrentRow)


            If lineLength > 0 Then

                ' Runs of spaces are shrunk so that splitter, which treats each space as a
                ' separator, yields one field per word; for "a    b" the first pass gives "a  b"
                ' and the second "a b". Tabs are turned into spaces on the same passes.
                While Not thisString.LastIndexOf("  ") <= 0
                    thisString = thisString.Replace(ControlChars.Tab, " ")
                    thisString = thisString.Replace("  ", " ")
                End While

                ' Header keywords are matched at the start of the line and tested before OUT, IN
                ' and DENY, whatever bProceedLogArea is, so format, server, year and product list
                ' are current when the resume point is reached.
                If thisString.IndexOf("RLM") = 0 Then
                    ' The format is the text between "Format" and the first comma, and the version
                    ' is the four characters after "version"; for text such as "Format 2, version
                    ' 2.0" that gives 2 and "2.0", read as 2. Both lookups are case sensitive.
                    intFormat = CInt(thisString.Substring(thisString.IndexOf("Format") + 6, (thisString.IndexOf(",") - thisString.IndexOf("Format") - 6)).Trim)
                    DblVersion = CDbl(thisString.Substring(thisString.IndexOf("version") + 7, 4).Trim)
                    ' Any other format, or a version below 2, skips all further parsing; the
                    ' DataSet then holds only the Error table added at FormatRejected.
                    If Not ((intFormat = 0 OrElse intFormat = 1 OrElse intFormat = 2) AndAlso DblVersion >= 2) Then
                        bFormatRejected = True
                        ' GoTo leaves the loop with the file still open; the FormatRejected block
                        ' closes it.
                        GoTo FormatRejected
                    End If


                ElseIf thisString.IndexOf("SHUTDOWN") = 0 Then
                    TempArray = splitter(thisString)
                    ' Fields 3 and 4 hold month/day and time; the current strYear is inserted, so
                    ' the shutdown is dated in the year already in effect.
                    dtLastDate = CDate(TempArray(3).ToString & "/" & strYear & " " & TempArray(4).ToString)
                    strYear = dtLastDate.Year.ToString
                    dtDateAndTime = dtLastDate

                    drLine = dtbEvents.NewRow
                    drLine("Server") = strServer
                    drLine("State") = "IN"
                    drLine("Why") = "SHUTDOWN"
                    drLine("DateAndTime") = dtDateAndTime
                    ' Index is the row's position in dtbEvents at insertion, so it grows in file
                    ' order; it serves as the key in usedInRows and roamingInRows and as the sort
                    ' order of the returned tables.
                    drLine("Index") = dtbEvents.Rows.Count
                    dtbEvents.Rows.Add(drLine)
                    ' START and SHUTDOWN rows are only needed to close checkouts in
                    ' Gen_dtbDetailed; they are listed here so they can be dropped from dtbEvents
                    ' afterwards.
                    startShutdownRows.Add(drLine)

                ElseIf thisString.IndexOf("START") = 0 Then

                    TempArray = splitter(thisString)
                    ' Field 1 names the server, and fields 2 and 3 give a full date and time,
                    ' which reset both dtLastDate and strYear.
                    strServer = TempArray(1).ToString
                    dtLastDate = CDate(TempArray(2).ToString & " " & TempArray(3).ToString)
                    strYear = dtLastDate.Year.ToString
                    ' The row added here has State IN and Why SHUTDOWN like a SHUTDOWN line, so
                    ' Gen_dtbDetailed ends open checkouts of this server at it. Its time is
                    ' dtDateAndTime, the last time set by a SHUTDOWN or checkout line, not the
                    ' START time just read.
                    drLine = dtbEvents.NewRow
                    drLine("Server") = strServer
                    drLine("State") = "IN"
                    drLine("Why") = "SHUTDOWN"
                    drLine("DateAndTime") = dtDateAndTime
                    drLine("Index") = dtbEvents.Rows.Count
                    dtbEvents.Rows.Add(drLine)
                    startShutdownRows.Add(drLine)

                ElseIf thisString.IndexOf("REREAD") = 0 Then
                    RereadArray = splitter(thisString)
                    ' REREAD only moves dtLastDate, which dates the PRODUCT rows that follow and format
                    ' 1 checkout times; the year is left as it is.
                    dtLastDate = CDate(RereadArray(3).ToString & "/" & strYear & " " & RereadArray(4).ToString)

                ElseIf thisString.IndexOf("PRODUCT") = 0 Then
                    SoftwareArray = splitter(thisString)
                    ' Fields 1 to 8 must all exist; a shorter PRODUCT line throws
                    ' IndexOutOfRangeException and the whole call ends in the Error table.
                    strName = SoftwareArray(1).ToString
                    strProdVersion = SoftwareArray(2).ToString
                    strProdPoolNr = SoftwareArray(3).ToString
                    strProdCount = SoftwareArray(4).ToString
                    strProdNrReservations = SoftwareArray(5).ToString
                    strProdSoft_Limit = SoftwareArray(6).ToString
                    strProdHostId = SoftwareArray(7).ToString
                    strProdContract = SoftwareArray(8).ToString
                    ' Fields 9 to 11 are optional; an index past the end of the array throws and
                    ' is caught, leaving the value empty.
                    Try
                        strProdCustomer = SoftwareArray(9).ToString
                    Catch
                        strProdCustomer = ""
                    End Try
                    Try
                        strProdIssuer = SoftwareArray(10).ToString
                    Catch
                        strProdIssuer = ""
                    End Try
                    Try
                        strProdLine_Item = SoftwareArray(11).ToString
                    Catch
                        strProdLine_Item = ""
                    End Try
                    drLine = dtbProducts.NewRow
                    drLine("Server") = strServer
                    drLine("Name") = strName
                    drLine("Version") = strProdVersion
                    drLine("PoolNr") = strProdPoolNr
                    drLine("Count") = strProdCount
                    drLine("NrReservations") = strProdNrReservations
                    drLine("Soft_Limit") = strProdSoft_Limit
                    drLine("HostId") = strProdHostId
                    drLine("Contract") = strProdContract
                    drLine("Customer") = strProdCustomer
                    drLine("Issuer") = strProdIssuer
                    drLine("Line_Item") = strProdLine_Item
                    ' The product row gets dtLastDate, so AddTo_dtbLog uses it only for events at
                    ' or after that time.
                    drLine("DateAndTime") = dtLastDate

                    dtbProducts.Rows.Add(drLine)


                Else
                    If bProceedLogArea Then

                        ' Every line starting with OUT, IN or DENY ends at Continue While, even
                        ' when no row is made, so it never reaches the timestamp parse.
                        If thisString.IndexOf("OUT") = 0 OrElse thisString.IndexOf("IN") = 0 OrElse thisString.IndexOf("DENY") = 0 Then

                            CheckoutArray = splitter(thisString)
                            drLine = dtbEvents.NewRow

                            ' Defaults kept by IN and DENY lines and by OUT lines in formats 0 and
                            ' 1.
                            Dim roam_days As Integer = 0
                            Dim roam_handle As String = "0"


                            ' The first field must equal the keyword exactly; a line whose first
                            ' word merely begins with IN, OUT or DENY goes to Case Else and
                            ' produces no row.
                            Select Case CheckoutArray(0)
                                Case "OUT"
                                    Select Case intFormat

                                        Case 0, 2
                                            ' Format 0 and 2 OUT lines need at least 18 fields, 0
                                            ' to 17. Fields 14 and 15 hold the original product
                                            ' and version, which replace product and version in
                                            ' Detailed and Log when they are not empty.
                                            strState = CheckoutArray(0).ToString                        'case0/2
                                            strWhy = Nothing                                            's
                                            strProduct = CheckoutArray(1).ToString                      'p
                                            strVersion = CheckoutArray(2).ToString                      'v
                                            strPoolNr = CheckoutArray(3).ToString                       'pn
                                            strUser = CheckoutArray(4).ToString                         'u
                                            strHost = CheckoutArray(5).ToString                         'h
                                            strIsv_def = CheckoutArray(6).ToString                      'none
                                            strCount = CheckoutArray(7).ToString                        'cnt
                                            strCur_Use = CheckoutArray(8).ToString                      'cu
                                            strCur_Resuse = CheckoutArray(9).ToString                   'cur
                                            strHandle = CheckoutArray(10).ToString                      'ha
                                            strShare_handle = CheckoutArray(11).ToString                'sh
                                            strProcess_Id = CheckoutArray(12).ToString                  'pi
                                            strProject = CheckoutArray(13).ToString                     'prj
                                            strOriginal_Product = CheckoutArray(14).ToString            'none
                                            strOriginal_Version = CheckoutArray(15).ToString            'none
                                            strLast_Attempt = Nothing                                   'none
                                            ' With strYear "yyyy" and a field "mm/dd", the text
                                            ' parsed is "yyyy-mm-dd" followed by the time field;
                                            ' the year is never on the line itself.
                                            dtDateAndTime = Convert.ToDateTime(strYear & "-" & CheckoutArray(16).ToString.Replace("/", "-") & " " & CheckoutArray(17).ToString)
                                            If intFormat = 2 Then
                                                Try
                                                    roam_days = Val(CheckoutArray(20))
                                                    ' A format 2 line without fields 20 and 21 keeps
                                                    ' roam_days 0 and roam_handle "0". The handle goes
                                                    ' through CInt, so it is always a numeric string,
                                                    ' which CBool in the Log loop and the "0" comparison
                                                    ' in Gen_dtbDetailed rely on.
                                                    roam_handle = CStr(CInt(Val(CheckoutArray(21))))
                                                Catch ex As Exception

                                                End Try
                                            End If

                                        ' Format 1 OUT lines carry no pool, usage counts, process
                                        ' id or project, and their time field has hours and
                                        ' minutes only. The date therefore comes from dtLastDate,
                                        ' and ":00" supplies the seconds: for a time field "hh:mm"
                                        ' the text parsed is the dtLastDate date, a space and
                                        ' "hh:mm:00".
                                        Case 1
                                            strState = CheckoutArray(0).ToString                        'case1
                                            strWhy = Nothing                                            's
                                            strProduct = CheckoutArray(1).ToString                      'p
                                            strVersion = CheckoutArray(2).ToString                      'v
                                            strPoolNr = Nothing                                         'pn
                                            strUser = CheckoutArray(3).ToString                         'u
                                            strHost = CheckoutArray(4).ToString                         'h
                                            strIsv_def = CheckoutArray(5).ToString                      'none
                                            strCount = CheckoutArray(6).ToString                        'cnt
                                            strCur_Use = Nothing                                        'cu
                                            strCur_Resuse = Nothing                                     'cur
                                            strHandle = CheckoutArray(7).ToString                       'ha
                                            strShare_handle = CheckoutArray(8).ToString                 'sh
                                            strProcess_Id = Nothing                                     'pi
                                            strProject = Nothing                                        'prj
                                            strOriginal_Product = Nothing                               'none
                                            strOriginal_Version = Nothing                               'none
                                            strLast_Attempt = Nothing                                   'none
                                            dtDateAndTime = Convert.ToDateTime(dtLastDate.Date & " " & CheckoutArray(9).ToString & ":00")
                                    End Select


                                Case "IN"
                                    Select Case intFormat

                                        ' For format 0 and 2 checkins, field 1 is the reason and
                                        ' field 10 the handle; together with product, version,
                                        ' user and host, the handle is what Gen_dtbDetailed
                                        ' matches against the checkout. Fields 11 and 12 give the
                                        ' month/day and time.
                                        Case 0, 2
                                            strState = CheckoutArray(0).ToString                        'case0
                                            strWhy = CheckoutArray(1).ToString                          's
                                            strProduct = CheckoutArray(2).ToString                      'p
                                            strVersion = CheckoutArray(3).ToString                      'v
                                            strPoolNr = Nothing                                         'pn
                                            strUser = CheckoutArray(4).ToString                         'u
                                            strHost = CheckoutArray(5).ToString                         'h
                                            strIsv_def = CheckoutArray(6).ToString                      'none
                                            strCount = CheckoutArray(7).ToString                        'cnt
                                            strCur_Use = CheckoutArray(8).ToString                      'cu
                                            strCur_Resuse = CheckoutArray(9).ToString                   'cur
                                            strHandle = CheckoutArray(10).ToString                      'ha
                                            strShare_handle = Nothing                                   'sh
                                            strProcess_Id = Nothing                                     'pi
                                            strProject = Nothing                                        'prj
                                            strOriginal_Product = Nothing                               'none
                                            strOriginal_Version = Nothing                               'none
                                            strLast_Attempt = Nothing                                   'none
                                            dtDateAndTime = Convert.ToDateTime(strYear & "-" & CheckoutArray(11).ToString.Replace("/", "-") & " " & CheckoutArray(12).ToString)

                                        ' Format 1 checkins carry only a reason, count, handle and
                                        ' an hours:minutes time; product, version, user and host
                                        ' are left empty, and the date again comes from
                                        ' dtLastDate.
                                        Case 1
                                            strState = CheckoutArray(0).ToString                        'case1
                                            strWhy = CheckoutArray(1).ToString                          's
                                            strProduct = Nothing                                        'p
                                            strVersion = Nothing                                        'v
                                            strPoolNr = Nothing                                         'pn
                                            strUser = Nothing                                           'u
                                            strHost = Nothing                                           'h
                                            strIsv_def = Nothing                                        'none
                                            strCount = CheckoutArray(2).ToString                        'cnt
                                            strCur_Use = Nothing                                        'cu
                                            strCur_Resuse = Nothing                                     'cur
                                            strHandle = CheckoutArray(3).ToString                       'ha
                                            strShare_handle = Nothing                                   'sh
                                            strProcess_Id = Nothing                                     'pi
                                            strProject = Nothing                                        'prj
                                            strOriginal_Product = Nothing                               'none
                                            strOriginal_Version = Nothing                               'none
                                            strLast_Attempt = Nothing                                   'none
                                            dtDateAndTime = Convert.ToDateTime(dtLastDate.Date & " " & CheckoutArray(4).ToString & ":00")
                                    End Select


                                Case "DENY"
                                    ' A denial whose field 8 is "0" gets neither a Denials row nor a row of
                                    ' its own.
                                    If CheckoutArray(8).ToString = "0" = False Then
                                        ' All three formats share one DENY layout: the reason is
                                        ' in field 7, the last attempt in field 8, and the
                                        ' month/day and time in fields 9 and 10, dated with
                                        ' strYear.
                                        Select Case intFormat

                                            Case 0, 1, 2
                                                strState = CheckoutArray(0).ToString                        'case 1
                                                strWhy = CheckoutArray(7).ToString                          's
                                                strProduct = CheckoutArray(1).ToString                      'p
                                                strVersion = CheckoutArray(2).ToString                      'v
                                                strPoolNr = Nothing                                         'pn
                                                strUser = CheckoutArray(3).ToString                         'u
                                                strHost = CheckoutArray(4).ToString                         'h
                                                strIsv_def = CheckoutArray(5).ToString                      'none
                                                strCount = CheckoutArray(6).ToString                        'cnt
                                                strCur_Use = Nothing                                        'cu
                                                strCur_Resuse = Nothing                                     'cur
                                                strHandle = Nothing                                         'ha
                                                strShare_handle = Nothing                                   'sh
                                                strProcess_Id = Nothing                                     'pi
                                                strProject = Nothing                                        'prj
                                                strOriginal_Product = Nothing                               'none
                                                strOriginal_Version = Nothing                               'none
                                                strLast_Attempt = CheckoutArray(8).ToString                 'none
                                                dtDateAndTime = Convert.ToDateTime(strYear & "-" & CheckoutArray(9).ToString.Replace("/", "-") & " " & CheckoutArray(10).ToString)


                                        End Select
                                        ' The denial goes to dtbDenials and also, through drLine,
                                        ' into dtbEvents with State DENY; the IN and OUT
                                        ' selections after the loop never pick DENY rows, so only
                                        ' dtbDenials carries denials into the result.
                                        Dim drDenial As DataRow

                                        drDenial = dtbDenials.NewRow
                                        drDenial("Product") = strProduct
                                        drDenial("Version") = strVersion
                                        drDenial("User") = strUser
                                        drDenial("Host") = strHost
                                        drDenial("Count") = strCount
                                        drDenial("DateAndTime") = dtDateAndTime
                                        dtbDenials.Rows.Add(drDenial)

                                    Else
                                        ' Clearing drLine skips the add below; the fresh row made
                                        ' by NewRow is never added.
                                        drLine = Nothing
                                    End If

                                Case Else
                                    drLine = Nothing
                            End Select


                            ' Every column is written from the str variables, and each branch
                            ' above sets all of them, so no value from a previous line carries
                            ' over.
                            If drLine Is Nothing = False Then

                                drLine("Server") = strServer
                                drLine("State") = strState
                                drLine("Why") = strWhy
                                drLine("Product") = strProduct
                                drLine("Version") = strVersion
                                drLine("PoolNr") = strPoolNr
                                drLine("User") = strUser
                                drLine("Host") = strHost
                                drLine("Isv_Def") = strIsv_def
                                drLine("Count") = strCount
                                drLine("Cur_Use") = strCur_Use
                                drLine("Cur_Resuse") = strCur_Resuse
                                drLine("Handle") = strHandle
                                drLine("Share_Handle") = strShare_handle
                                drLine("Process_Id") = strProcess_Id
                                drLine("Project") = strProject
                                drLine("Original_Product") = strOriginal_Product
                                drLine("Original_Version") = strOriginal_Version
                                drLine("Last_Attempt") = strLast_Attempt
                                drLine("DateAndTime") = dtDateAndTime

                                drLine("Index") = dtbEvents.Rows.Count
                                drLine("Roam_days") = roam_days
                                drLine("Roam_handle") = roam_handle


                                dtbEvents.Rows.Add(drLine)
                            End If

                            Continue While
                        End If
                    End If

                    ' Any other line is tried as a timestamp whose first two fields form a date; a
                    ' failed parse is ignored and keeps the previous dtLastDate and strYear. Checkout
                    ' lines before the resume row also reach this point.
                    TempArray = splitter(thisString)
                    Try
                        dtLastDate = CDate(TempArray(0).ToString & " " & TempArray(1).ToString)
                        strYear = dtLastDate.Year.ToString
                    Catch ex As Exception

                    End Try

                End If

            End If

        End While

        DebugLog(Now & " Debug log (ProcessRLM) RlmRptLog reading finished 1")

        DebugLog(Now & " Debug log (ProcessRLM) RlmRptLog bProceed:" & bProceed)
        DebugLog(Now & " Debug log (ProcessRLM) RlmRptLog bRLMCompleteLog:" & bRLMCompleteLog)

        ' The whole file has been read at this point; everything after works only on the tables.
        fileReader.Close()
        inputstream.Close()

        '' save next start position
        If bRLMCompleteLog = False And bProceed = False Then
            RLMLastRowID = 0
            strRLMLastRowString = "FENROTOR World Re-read this log"
        Else
            ' Otherwise the last line read, even if empty, becomes the resume point together with
            ' its number; the next call resumes after it only if that line number still holds this
            ' exact text.
            RLMLastRowID = intCurrentRow
            strRLMLastRowString = thisRawString
        End If

        DebugLog(Now & " Debug log (ProcessRLM) RlmRptLog reading finished 2")


        ' START and SHUTDOWN lines add event rows, so a log that has only those still passes this
        ' check.
        If dtbEvents.Rows.Count = 0 And dtbProducts.Rows.Count = 0 Then
            Throw New ApplicationException("The 'RLM Report Log' is empty")
        End If

        DebugLog(Now & " Debug log (ProcessRLM) RlmRptLog reading finished 3")


        ' Both lists must be sorted by time, because Gen_dtbDetailed scans InRows forward only,
        ' starting where the previous checkout's search began.
        Dim InRows() As DataRow = dtbEvents.Select("State = 'IN'", "DateAndTime ASC")
        Dim OutRows() As DataRow = dtbEvents.Select("State = 'OUT'", "DateAndTime ASC")
        ' Products sorted by time let AddTo_dtbLog stop at the first product dated after the
        ' event.
        Dim ProductRows() As DataRow = dtbProducts.Select("", "DateAndTime ASC")

        ' Gen_dtbDetailed adds to it the matched checkins of roaming checkouts, keyed by their
        ' Index, and its own generated checkins without a key.
        Dim roamingInRows As New Collection


        If OutRows.Count <> 0 Then
            ' InRows is passed ByRef, so the generated checkins that Gen_dtbDetailed appends are
            ' seen by the loop below.
            Gen_dtbDetailed(dtbDetailed, OutRows, InRows, roamingInRows)
        End If

        DebugLog(Now & " Debug log (ProcessRLM) RlmRptLog reading finished 4")


        Dim oRowIn As DataRow
        Dim NewRow As DataRow
        ' InRows now also holds the IN rows Gen_dtbDetailed generated for roaming periods that
        ' ended inside the log.
        For Each oRowIn In InRows
            ' Rows with Why SHUTDOWN, which include those made from START lines, give no Log row.
            If Not oRowIn("Why") = "SHUTDOWN" Then

                NewRow = AddTo_dtbLog(oRowIn, ProductRows)
                NewRow("Cur_roam") = 0

                ' Generated checkins were added to roamingInRows without a key, so Contains cannot
                ' find them; the Index -1 test marks them instead.
                If roamingInRows.Contains(CStr(oRowIn("Index"))) OrElse oRowIn("Index") = -1 Then
                    NewRow("Cur_roam") = -1
                End If

            End If
        Next
        ' Only checkouts whose Roam_handle is "0" are logged; CBool("0") is False, while a
        ' non-zero numeric handle such as "5" is True.
        For Each oRowIn In OutRows
            If CBool(oRowIn("Roam_handle")) = False Then
                NewRow = AddTo_dtbLog(oRowIn, ProductRows)
                NewRow("Cur_roam") = 0
                ' A roaming checkout, one with Roam_days above 0, is marked +1 so Gen_Cur_roam
                ' counts it.
                If oRowIn("Roam_days") > 0 Then
                    NewRow("Cur_roam") = 1
                End If
            End If
        Next

        ' Must follow both loops, because it reads every Log row in time order and links generated
        ' checkins to the roaming rows before them.
        Gen_Cur_roam(dtbLog)


        ' The variable names are reused here: they now hold Detailed and Log rows sorted by Index,
        ' so the returned tables follow file order, and ImportRow copies each row into the clone.
        InRows = dtbDetailed.Select("", "Index")
        OutRows = dtbLog.Select("", "Index")

        For Each row As DataRow In InRows
            dtbDetailedSorted.ImportRow(row)
        Next

        For Each row As DataRow In OutRows
            dtbLogSorted.ImportRow(row)
        Next

        ' START and SHUTDOWN rows are taken out of dtbEvents only after all pairing and logging is
        ' done, because Gen_dtbDetailed needed them.
        For Each dtrRow As DataRow In startShutdownRows
            dtbEvents.Rows.Remove(dtrRow)
        Next
        dtbEvents.Columns.Remove("Index")
        ' Index is dropped from the returned copies only; dtbDetailed and dtbLog keep theirs.
        dtbDetailedSorted.Columns.Remove("Index")
        dtbLogSorted.Columns.Remove("Index")

        dsTemp.Tables.Add(dtbDetailedSorted)
        dsTemp.Tables.Add(dtbLogSorted)
        dsTemp.Tables.Add(dtbDenials)

        ' Callers can find the tables by position 0 to 2 or by these names.
        dsTemp.Tables(0).TableName = "Detailed"
        dsTemp.Tables(1).TableName = "Log"
        dsTemp.Tables(2).TableName = "Denials"

        DebugLog(Now & " Debug log (ProcessRLM) RlmRptLog reading finished 5")

' Reached both by falling through after a successful parse and by the GoTo above; only the second
' case has bFormatRejected set.
FormatRejected:

        If bFormatRejected Then
            fileReader.Close()
            inputstream.Close()
            Dim ErrorsTable As DataTable
            Dim ErrorRow As DataRow

            ErrorsTable = dsTemp.Tables.Add("Error")
            ErrorsTable.Columns.Add("ErrorText")
            ErrorRow = ErrorsTable.NewRow()
            ' The message quotes the parsed format and version, so the caller can see why the file
            ' was rejected.
            ErrorRow("ErrorText") = "File is not in correct Format or Version," & vbCrLf & "Details are here : " & vbCrLf & "Format : " & intFormat.ToString & ", " & vbCrLf & "Version : " & DblVersion.ToString & " ."
            ErrorsTable.Rows.Add(ErrorRow)
        End If

        ' The Timer difference in seconds, rounded to a whole number.
        mElapsedTime = CInt(Timer - debugTime)
        log = log & ControlChars.CrLf & debugIndex.ToString & " : " & mElapsedTime.ToString

        Return dsTemp


Catch ex As Exception

    ' Any exception raised after the file is opened ends here: the partly built DataSet is
    ' dropped, and a new one holds only an Error table with the exception in ErrorText. There is
    ' no Finally, so the reader and stream are closed here and in the paths above separately.
    Dim dsTemp As New DataSet
    Dim ErrorsTable As DataTable
    Dim ErrorRow As DataRow
    ErrorsTable = dsTemp.Tables.Add("Error")
    ErrorsTable.Columns.Add("ErrorText")
    ErrorRow = ErrorsTable.NewRow()
    ErrorRow("ErrorText") = ex
    ErrorsTable.Rows.Add(ErrorRow)
    fileReader.Close()
    inputstream.Close()

    mElapsedTime = CInt(Timer - debugTime)
    log = log & ControlChars.CrLf & debugIndex.ToString & " : " & mElapsedTime.ToString

    Return dsTemp

End Try


    End Function

    ''' <summary>
    ''' Builds Detailed rows from the time-sorted OutRows and InRows. Each checkout with Roam_handle
    ''' "0" gets one row, closed by the first matching checkin or same-server shutdown at or after
    ''' it, and each checkin that closed nothing gets one more. For roaming checkouts it also fills
    ''' roamingInRows and either computes Roam_days from the real return or appends a generated
    ''' checkin to InRows, which is why InRows is ByRef.
    ''' </summary>
    Private Sub Gen_dtbDetailed(ByVal dtbDetailed As DataTable, ByRef OutRows() As DataRow, ByRef InRows() As DataRow, ByVal roamingInRows As Collection)
        Dim OutRow, InRow As DataRow
        Dim NewRow As DataRow
        ' Highest index of InRows as passed in; checkins appended at the end of this method are
        ' never scanned by the loop.
        Dim InCount As Long = InRows.Length - 1
        ' Scan start in InRows. It only moves forward, which works because OutRows is in time
        ' order: a checkin earlier than one checkout is also earlier than every later checkout.
        Dim i As Long = 0
        Dim j As Long
        Dim dtOut As Date
        Dim dtIn As Date
        Dim found As Boolean
        Dim usedInRows As New Collection
        Dim roamingNewRows As New Collection
        For Each OutRow In OutRows
            ' Checkouts with a non-zero Roam_handle get no Detailed row.
            If Not OutRow("Roam_handle") <> "0" Then

                NewRow = dtbDetailed.NewRow
                AddDataTo_drwDetailed(NewRow, OutRow)
                NewRow("DateAndTimeOut") = OutRow("DateAndTime")
                NewRow("Roam_days") = OutRow("Roam_days")
                ' Roaming rows are collected for the second pass at the end, which sets their
                ' return time and Roam_days.
                If NewRow("Roam_days") <> 0 Then roamingNewRows.Add(NewRow)
                found = False

                For j = i To InCount

                    InRow = InRows(CInt(j))
                    If found = False Then
                        ' The first checkin at or after the checkout time starts the matching, and
                        ' its position becomes the scan start for the next checkout.
                        If InRow("DateAndTime") >= OutRow("DateAndTime") Then
                            found = True
                            i = j
                        End If
                    End If
                    If found = True Then
                        ' A shutdown of the same server ends a normal checkout at the shutdown
                        ' time; a roaming checkout stays open through it and is dated in the
                        ' second pass. Either way the search stops.
                        If InRow("Why") = "SHUTDOWN" AndAlso InRow("Server") = NewRow("Server") Then
                            If NewRow("Roam_days") <> 0 Then
                                Exit For
                            Else
                                NewRow("DateAndTimeIn") = InRow("DateAndTime")
                                Exit For
                            End If
                        Else
                            ' Each IN closes at most one checkout, because once used its Index
                            ' goes into usedInRows. The first unused IN with the same product,
                            ' version, user, host and handle wins; if none matches, DateAndTimeIn
                            ' stays empty.
                            If usedInRows.Contains(CStr(InRow("Index"))) = False Then
                                If InRow("Product") = NewRow("Product") AndAlso InRow("Version") = NewRow("Version") AndAlso InRow("User") = NewRow("User") AndAlso InRow("Host") = NewRow("Host") AndAlso InRow("Handle") = NewRow("Handle") Then
                                    NewRow("DateAndTimeIn") = InRow("DateAndTime")
                                    usedInRows.Add(InRow, InRow("Index").ToString)
                                    If NewRow("Roam_days") <> 0 Then
                                        ' Keyed by Index so the Log loop in GetFeatureUsageAndDetailedLogTable can
                                        ' mark this IN with Cur_roam -1.
                                        roamingInRows.Add(InRow, CStr(InRow("Index")))
                                        Exit For
                                    Else
                                        Exit For
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next
                dtbDetailed.Rows.Add(NewRow)
            End If
        Next
        ' Checkins that closed no checkout, for example those whose checkout came before the
        ' parsed area, get a Detailed row with only DateAndTimeIn set and the checkin's Index.
        For Each InRow In InRows

            If Not InRow("Why") = "SHUTDOWN" Then
                If usedInRows.Contains(CStr(InRow("Index"))) = False Then
                    NewRow = dtbDetailed.NewRow
                    AddDataTo_drwDetailed(NewRow, InRow)
                    NewRow("DateAndTimeIn") = InRow("DateAndTime")
                    dtbDetailed.Rows.Add(NewRow)
                End If
            End If
        Next


        ' The later of the last checkout and the last IN row, shutdowns included, marks the end of
        ' the log span for the generated-checkin test below.
        dtOut = OutRows.Last.Item("DateAndTime")
        dtIn = InRows.Last.Item("DateAndTime")

        Dim dtLastEvent As Date
        dtLastEvent = IIf(dtIn > dtOut, dtIn, dtOut)

        ' Each roaming Detailed row gets either a Roam_days computed from its real return or an
        ' expected return time.
        For Each OutRow In roamingNewRows
            dtOut = OutRow("DateAndTimeOut")
            Try
                ' An unset DateAndTimeIn is DBNull, whose conversion to Date throws, so
                ' dtSystemDefault takes its place.
                dtIn = OutRow("DateAndTimeIn")
            Catch ex As Exception
                dtIn = dtSystemDefault
            End Try

            If dtIn > dtOut Then
                ' Days are counted as started days: out on day D at 10:00 and in on day D+2 at
                ' 09:00 is 1 day 23 hours, so Days is 1 and Roam_days is 2.
                OutRow("Roam_days") = dtIn.Subtract(dtOut).Days + 1
            Else
                ' Without a later return, the expected return is the end of the last roaming day:
                ' out at 14:30 with Roam_days 3 gives day D+3 at 14:30, and adding the 9:30 left
                ' until 24:00 gives 00:00 on day D+4.
                dtIn = dtOut.AddDays(OutRow("Roam_days"))
                Dim untilMidnight As New TimeSpan(24, 0, 0)
                untilMidnight = untilMidnight - dtIn.TimeOfDay
                dtIn = dtIn.Add(untilMidnight)
                OutRow("DateAndTimeIn") = dtIn

                ' Only an expected return inside the log span gets a generated checkin; later ones
                ' stay open with just the computed DateAndTimeIn.
                If dtIn <= dtLastEvent Then
                    ' The row takes its columns from dtbEvents but is never added to it. Cur_Use
                    ' "0" is replaced in Gen_Cur_roam by the previous running count minus one, or
                    ' by -1 when no roaming row of that key came before.
                    NewRow = dtbEvents.NewRow
                    NewRow("Server") = OutRow("Server")
                    NewRow("State") = "IN"
                    NewRow("Why") = ""
                    NewRow("Product") = OutRow("Product")
                    NewRow("Version") = OutRow("Version")
                    NewRow("User") = OutRow("User")
                    NewRow("Host") = OutRow("Host")
                    NewRow("Cur_Use") = "0"
                    NewRow("Cur_Resuse") = "0"
                    NewRow("Handle") = OutRow("Handle")
                    NewRow("DateAndTime") = OutRow("DateAndTimeIn")
                    ' Index -1 marks the row as generated for the Log loop and for Gen_Cur_roam,
                    ' which replaces it with the Index of the Log row just before it in time.
                    NewRow("Index") = -1
                    NewRow("Roam_days") = 0
                    NewRow("Roam_handle") = "0"
                    ' Grows the array by one element while keeping its contents, so the new row
                    ' takes the last slot.
                    ReDim Preserve InRows(InRows.Count)
                    InRows(InRows.Count - 1) = NewRow
                    ' Added without a key, unlike the matched checkins.
                    roamingInRows.Add(NewRow)
                End If

            End If
        Next
    End Sub

    ''' <summary>
    ''' Walks dtbLog in time order and turns each non-zero Cur_roam (+1 for a roaming checkout, -1
    ''' for its return) into the running number of roaming licenses per server, product and version.
    ''' For generated checkins it also fills in usage counts and a sort position.
    ''' </summary>
    Private Sub Gen_Cur_roam(ByVal dtbLog As DataTable)
        Dim actRow As DataRow
        Dim selArray() As DataRow = dtbLog.Select("", "DateAndTime ASC")
        Dim lastIndex As Integer
        Dim roamTotal As Integer
        Dim prevRoamingRow As DataRow
        Dim lastRoamingRows As New Collection
        Dim roamTotals As New Collection
        For Each actRow In selArray
            ' Rows with no Cur_roam value are passed over but still update lastIndex.
            If Not IsDBNull(actRow("Cur_roam")) Then
                If actRow("Cur_roam") <> 0 Then
                    Dim serverProductVersion As String
                    ' One key per server, product and version, for example "S P 1.0"; every count
                    ' below is kept per key.
                    serverProductVersion = actRow("Server") + " " + actRow("Product") + " " + actRow("Version")
                    ' A generated checkin takes the Index of the row just before it in time, so
                    ' the later sort by Index places it after that row.
                    If actRow("Index") = -1 Then
                        actRow("Index") = lastIndex
                        Try
                            ' Reading a missing key from a Collection throws, which here means
                            ' there is no earlier roaming row for this key.
                            prevRoamingRow = lastRoamingRows(serverProductVersion)
                        Catch ex As Exception
                            prevRoamingRow = Nothing
                        End Try
                        If prevRoamingRow Is Nothing Then
                            ' With no earlier roaming row, Cur_use becomes the Cur_roam mark
                            ' itself, "-1".
                            actRow("Cur_use") = actRow("Cur_roam").ToString
                        Else
                            ' Otherwise the usage is the earlier roaming row's Cur_use plus -1, so
                            ' "4" becomes "3", and that row's Cur_resuse is copied.
                            actRow("Cur_use") = (Val(prevRoamingRow("Cur_use")) + actRow("Cur_roam")).ToString
                            actRow("Cur_resuse") = prevRoamingRow("Cur_resuse").ToString

                        End If
                    End If
                    ' Remove followed by Add replaces the key's latest roaming row. Remove throws
                    ' when the key is new, which is ignored, and Finally adds the row in both
                    ' cases.
                    Try
                        lastRoamingRows.Remove(serverProductVersion)
                    Catch ex As Exception
                    Finally
                        lastRoamingRows.Add(actRow, serverProductVersion)
                    End Try
                    ' roamTotals holds the running total per key, which is added to
                    ' this row's +1 or -1.
                    If roamTotals.Contains(serverProductVersion) Then
                        roamTotal = roamTotals(serverProductVersion)
                        roamTotals.Remove(serverProductVersion)
                    Else
                        roamTotal = 0
                    End If
                    ' Example for one key: a checkout +1 gives total 1, a second checkout +1 gives
                    ' 2, and a return -1 gives 1; each row keeps the total reached after itself.
                    actRow("Cur_roam") += roamTotal
                    roamTotals.Add(actRow("Cur_roam"), serverProductVersion)
                End If
            End If
            ' Recorded for every row, roaming or not, after any reassignment above, as the Index
            ' that a following generated checkin borrows.
            lastIndex = actRow("Index")
        Next
    End Sub


    ''' <summary>
    ''' Copies the identifying columns of an event row into a Detailed row, preferring
    ''' Original_Product and Original_Version when they hold text; OrElse keeps the string
    ''' comparison from running on DBNull. Index is copied so the result can be sorted into file
    ''' order, and Count becomes Licenses. Times and Roam_days are set by the caller.
    ''' </summary>
    Private Sub AddDataTo_drwDetailed(ByVal drwDetailed As DataRow, ByVal Row As DataRow)
        drwDetailed("Server") = Row("Server")
        If (IsDBNull(Row("Original_Product")) OrElse Row("Original_Product") = "") Then
            drwDetailed("Product") = Row("Product")
        Else
            drwDetailed("Product") = Row("Original_Product")
        End If
        If (IsDBNull(Row("Original_Version")) OrElse Row("Original_Version") = "") Then
            drwDetailed("Version") = Row("Version")
        Else
            drwDetailed("Version") = Row("Original_Version")
        End If
        drwDetailed("User") = Row("User")
        drwDetailed("Host") = Row("Host")
        drwDetailed("Handle") = Row("Handle")
        drwDetailed("Project") = Row("Project")
        drwDetailed("Index") = Row("Index")
        drwDetailed("Licenses") = Row("Count")
    End Sub


    ''' <summary>
    ''' Adds one row to dtbLog for an event and returns it so the caller can set Cur_roam. Product
    ''' and version follow the same Original_ preference as AddDataTo_drwDetailed.
    ''' </summary>
    Private Function AddTo_dtbLog(ByVal Row As DataRow, ByVal productRows As DataRow()) As DataRow
        Dim drLog As DataRow
        Dim drProd As DataRow = Nothing
        drLog = dtbLog.NewRow
        drLog("Server") = Row("Server")
        If (IsDBNull(Row("Original_Product")) OrElse Row("Original_Product") = "") Then
            drLog("Product") = Row("Product")
        Else
            drLog("Product") = Row("Original_Product")
        End If
        If (IsDBNull(Row("Original_Version")) OrElse Row("Original_Version") = "") Then
            drLog("Version") = Row("Version")
        Else
            drLog("Version") = Row("Original_Version")
        End If
        ' productRows is in time order, so the loop stops at the first product dated after the
        ' event and keeps the last earlier one with the same name. With rows for X at times 1 and
        ' 3 holding counts 5 and 10, an event at time 2 gets 5. Server and version are not
        ' compared, and with no match Count is "".
        For Each productRow As DataRow In productRows
            If productRow("DateAndTime") > Row("DateAndTime") Then
                Exit For
            ElseIf productRow("Name") = drLog("Product") Then
                drProd = productRow
            End If

        Next
        If drProd Is Nothing = False Then
            drLog("Count") = drProd("Count")
        Else
            drLog("Count") = ""
        End If
        ' Usage counts, time and Index come from the event; generated checkins carry Index -1 here
        ' until Gen_Cur_roam sets it.
        drLog("Cur_Use") = Row("Cur_Use")
        drLog("Cur_Resuse") = Row("Cur_Resuse")
        drLog("DateAndTime") = Row("DateAndTime")
        drLog("Index") = Row("Index")
        dtbLog.Rows.Add(drLog)
        Return drLog
    End Function

    ''' <summary>
    ''' Splits a line into fields at spaces outside double quotes and drops the quotes, so a quoted
    ''' value keeps its spaces: OUT "a b" 1.0 gives "OUT", "a b" and "1.0". Spaces become tabs and
    ''' the text is split on tabs, so any tab already in the line also separates fields.
    ''' </summary>
    Private Function splitter(ByVal StringToSplit As String) As String()
        Dim inQuotes As Boolean = False
        Dim thisChar As Char
        Dim result As String = ""
        For charIndex As Integer = 0 To StringToSplit.Length - 1
            thisChar = StringToSplit.Chars(charIndex)
            If thisChar = """" And Not inQuotes Then
                inQuotes = True
            ElseIf thisChar = """" And inQuotes Then
                inQuotes = False
            ElseIf Not inQuotes And thisChar = " " Then
                thisChar = ControlChars.Tab
            End If
            ' Quote characters never reach the result, yet an empty quoted value still yields a
            ' field: a "" b becomes a, tab, tab, b, which splits into "a", "" and "b".
            If thisChar <> """" Then
                result &= thisChar
            End If
        Next
        Return result.Split(New Char() {ControlChars.Tab})
    End Function

End Class
