' Reads a license server's text log and turns its license grant, detach, timeout-detach and denial
' lines into DataTables returned in one DataSet. ReadDSLSLogFile reads the file line by line. For
' each matching line it uses the private splitter to get the date, time, server and product
' fields, and it cuts the pool number, user and product out of the raw text. It supports
' incremental reading: the caller passes the row number and text of the last line handled before,
' and both ByRef values are rewritten at the end for the next call. After reading, each OUT event
' is paired with the earliest later IN event for the same product, user and host, giving handle
' rows with checkout and checkin times. Any failure, including an empty result, comes back as a
' DataSet holding only an "Error" table instead of as an exception.
Imports System.IO
Public Class DSLSRptLog


    ''' <summary>
    ''' With bDSLSCompleteLog True every line is considered. With it False, processing starts only
    ''' after the line whose 1-based row number equals DSLSLastRowID and whose text equals
    ''' strDSLSLastRowString. With bOnlyDenials True, only "no more available license" lines get a
    ''' state, and no handle rows are built.
    ''' </summary>
    Public Function ReadDSLSLogFile(ByVal strFullpath As String, ByVal bDSLSCompleteLog As Boolean, _
                                ByRef DSLSLastRowID As Long, ByRef strDSLSLastRowString As String, _
                                Optional ByVal bOnlyDenials As Boolean = False) As DataSet
        ' FileShare.ReadWrite lets the file open while another process still has it open for
        ' writing, so a live log can be read.
        Dim fileStream As New FileStream(strFullpath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
        Dim streamReader As New StreamReader(fileStream)

        Dim strLine As String
        ' Holds the text of the current line, so it can be compared with the saved marker text.
        Dim strLineForLastRowString As String = ""
        ' 1-based count of lines read. After the loop it equals the number of lines in the file,
        ' and it becomes the next marker row.
        Dim iCurDSLSLogRow As Integer = 0

        Try
            Dim strState As String = ""
            Dim strOutWhy As String = ""

            ' These are declared outside the loop, so each keeps the value from the last line that
            ' set it until a later line overwrites it.
            Dim strProduct As String = ""
            Dim strServer As String = ""
            Dim strUser As String = ""
            Dim strPoolNr As String = ""
            Dim strContCount As String = ""
            Dim dateTimeOut As Date = Nothing
            ' These two only feed the text of the error row built when bDamaged is set.
            Dim iFormatNumber As Integer = 0
            Dim dVersionNumber As Double = 0
            Dim dateTimeIn As Date = Nothing
            Dim lineFields As Array
            Dim bDamaged As Boolean = False

            ' Intermediate table with one row per matched event. It is the source for the handle
            ' pairing below and is not itself added to the result.
            Dim dtbDSTDetailed As New DataTable
            'for task 1471 - handles by DSLS server 16 oct. 2008
            Dim dtbDSTLog As New DataTable
            ' One row per OUT event, plus one per IN event with no earlier OUT. It is returned
            ' under the name "Detailed".
            Dim dtnHandles As New DataTable
            Dim dtbDSTUsage As New DataTable
            ' One row per denial line. It is returned under the name "Denials", and its Host
            ' column receives the pool text taken from between the first two '|' characters.
            Dim dtbDSTDenied As New DataTable
            Dim dtsResult As New DataSet


            dtbDSTDetailed.Columns.Add(New DataColumn("Server", Type.GetType("System.String")))
            dtbDSTDetailed.Columns.Add(New DataColumn("State", Type.GetType("System.String")))
            dtbDSTDetailed.Columns.Add(New DataColumn("Why", Type.GetType("System.String")))
            dtbDSTDetailed.Columns.Add(New DataColumn("Product", Type.GetType("System.String")))
            dtbDSTDetailed.Columns.Add(New DataColumn("Version", Type.GetType("System.String")))
            dtbDSTDetailed.Columns.Add(New DataColumn("PoolNr", Type.GetType("System.String")))
            dtbDSTDetailed.Columns.Add(New DataColumn("User", Type.GetType("System.String")))
            dtbDSTDetailed.Columns.Add(New DataColumn("Host", Type.GetType("System.String")))
            dtbDSTDetailed.Columns.Add(New DataColumn("Isv_Def", Type.GetType("System.String")))
            dtbDSTDetailed.Columns.Add(New DataColumn("Count", Type.GetType("System.String")))
            dtbDSTDetailed.Columns.Add(New DataColumn("Cur_Use", Type.GetType("System.String")))
            dtbDSTDetailed.Columns.Add(New DataColumn("Cur_Resuse", Type.GetType("System.String")))
            dtbDSTDetailed.Columns.Add(New DataColumn("Handle", Type.GetType("System.String")))
            dtbDSTDetailed.Columns.Add(New DataColumn("Share_Handle", Type.GetType("System.String")))
            dtbDSTDetailed.Columns.Add(New DataColumn("Process_Id", Type.GetType("System.String")))
            dtbDSTDetailed.Columns.Add(New DataColumn("Project", Type.GetType("System.String")))
            dtbDSTDetailed.Columns.Add(New DataColumn("Original_Product", Type.GetType("System.String")))
            dtbDSTDetailed.Columns.Add(New DataColumn("Original_Version", Type.GetType("System.String")))
            dtbDSTDetailed.Columns.Add(New DataColumn("Last_Attempt", Type.GetType("System.String")))
            ' Typed as DateTime so the Select filters below can compare and sort these values as
            ' dates rather than as strings.
            dtbDSTDetailed.Columns.Add(New DataColumn("DateAndTime", Type.GetType("System.DateTime")))
            'for task 1471 - handles by DSLS server 16 oct. 2008
            dtbDSTLog.Columns.Add(New DataColumn("Server", Type.GetType("System.String")))
            dtbDSTLog.Columns.Add(New DataColumn("Name", Type.GetType("System.String")))
            dtbDSTLog.Columns.Add(New DataColumn("Version", Type.GetType("System.String")))
            dtbDSTLog.Columns.Add(New DataColumn("PoolNr", Type.GetType("System.String")))
            dtbDSTLog.Columns.Add(New DataColumn("Count", Type.GetType("System.String")))
            dtbDSTLog.Columns.Add(New DataColumn("NrReservations", Type.GetType("System.String")))
            dtbDSTLog.Columns.Add(New DataColumn("Soft_Limit", Type.GetType("System.String")))
            dtbDSTLog.Columns.Add(New DataColumn("HostId", Type.GetType("System.String")))
            dtbDSTLog.Columns.Add(New DataColumn("Contract", Type.GetType("System.String")))
            dtbDSTLog.Columns.Add(New DataColumn("Customer", Type.GetType("System.String")))
            dtbDSTLog.Columns.Add(New DataColumn("Issuer", Type.GetType("System.String")))
            dtbDSTLog.Columns.Add(New DataColumn("Line_Item", Type.GetType("System.String")))
            dtbDSTLog.Columns.Add(New DataColumn("DateAndTime", Type.GetType("System.DateTime")))
            'for task 1471 - handles by DSLS server 16 oct. 2008
            dtnHandles.Columns.Add(New DataColumn("Server", Type.GetType("System.String")))
            dtnHandles.Columns.Add(New DataColumn("Product", Type.GetType("System.String")))
            dtnHandles.Columns.Add(New DataColumn("Version", Type.GetType("System.String")))
            dtnHandles.Columns.Add(New DataColumn("User", Type.GetType("System.String")))
            dtnHandles.Columns.Add(New DataColumn("Host", Type.GetType("System.String")))
            dtnHandles.Columns.Add(New DataColumn("Handle", Type.GetType("System.String")))
            dtnHandles.Columns.Add(New DataColumn("Project", Type.GetType("System.String")))
            dtnHandles.Columns.Add(New DataColumn("DateAndTimeOut", Type.GetType("System.DateTime")))
            dtnHandles.Columns.Add(New DataColumn("DateAndTimeIn", Type.GetType("System.DateTime")))
            dtnHandles.Columns.Add(New DataColumn("Licenses", Type.GetType("System.String")))
            'for task 1471 - handles by DSLS server 30 october 2008 
            dtbDSTUsage.Columns.Add(New DataColumn("Server", Type.GetType("System.String")))
            dtbDSTUsage.Columns.Add(New DataColumn("Product", Type.GetType("System.String")))
            dtbDSTUsage.Columns.Add(New DataColumn("Version", Type.GetType("System.String")))
            dtbDSTUsage.Columns.Add(New DataColumn("Count", Type.GetType("System.String")))
            dtbDSTUsage.Columns.Add(New DataColumn("Cur_Use", Type.GetType("System.String")))
            dtbDSTUsage.Columns.Add(New DataColumn("Cur_Resuse", Type.GetType("System.String")))
            dtbDSTUsage.Columns.Add(New DataColumn("DateAndTime", Type.GetType("System.DateTime")))

            dtbDSTDenied.Columns.Add(New DataColumn("Product", Type.GetType("System.String")))
            dtbDSTDenied.Columns.Add(New DataColumn("Version", Type.GetType("System.String")))
            dtbDSTDenied.Columns.Add(New DataColumn("User", Type.GetType("System.String")))
            dtbDSTDenied.Columns.Add(New DataColumn("Host", Type.GetType("System.String")))
            dtbDSTDenied.Columns.Add(New DataColumn("Count", Type.GetType("System.String")))
            dtbDSTDenied.Columns.Add(New DataColumn("DateAndTime", Type.GetType("System.DateTime")))


            'Reading rows of DSLS log
            streamReader.BaseStream.Seek(0, System.IO.SeekOrigin.Begin)

            ' Gates processing. It starts True for a complete read and becomes True in an
            ' incremental read only once the saved marker line has been met.
            Dim bLastRowFound As Boolean = True
            Dim bProcessLine As Boolean
            Dim sLineState As String = "" '20101222 new soloution rewritten
            If bDSLSCompleteLog Then

            Else
                'not complete do not need look at ident row: start after last row.
                bLastRowFound = False
            End If

            ' Peek returns -1 at end of stream, which ends the loop after the last line.
            Do Until streamReader.Peek() <= -1 'read complete file

                ' The first line read is row 1, so a saved DSLSLastRowID of 0 never matches any
                ' row.
                iCurDSLSLogRow = iCurDSLSLogRow + 1

                strLine = streamReader.ReadLine()
                Dim iLineLength As Integer = strLine.Length
                strLineForLastRowString = strLine
                'Determine if we need to start processing  this row.  
                If Not bLastRowFound AndAlso Not bDSLSCompleteLog AndAlso DSLSLastRowID = iCurDSLSLogRow AndAlso (strDSLSLastRowString = strLineForLastRowString) Then
                    bLastRowFound = True
                End If
                ' The marker line itself is skipped: at row 120 the flag turns True, but 120 < 120
                ' fails, so processing starts at row 121. In a complete read every line passes.
                bProcessLine = bLastRowFound AndAlso (bDSLSCompleteLog Or DSLSLastRowID < iCurDSLSLogRow)
                ' Empty lines are skipped entirely, but they still count toward the row number.
                If iLineLength > 0 Then
                    ' Only a Case Else branch exists, so every non-empty line reaches the keyword
                    ' test.
                    Select Case strLine.Chars(1)

                        Case Else
                            ' IndexOf > 0 requires the phrase to occur after position 0, so a line
                            ' that begins with the phrase does not match.
                            If bProcessLine AndAlso (strLine.IndexOf("detached from client") > 0 Or _
                                strLine.IndexOf("detached by timeout from client") > 0 Or _
                                strLine.IndexOf("granted to client") > 0 Or _
                                strLine.IndexOf("no more available license") > 0) Then 'if row length>0  

                                ' Reset for each line, so a TIMEOUT reason or a state from the
                                ' previous line does not carry over.
                                strOutWhy = ""
                                sLineState = ""

                                ' With bOnlyDenials, only denial lines set sLineState.
                                If bOnlyDenials = False Then

                                    ' The tests run in sequence and later ones overwrite
                                    ' sLineState. If a line contained both a detach phrase and
                                    ' "granted to client", OUT would win.
                                    If strLine.IndexOf("detached from client") > 0 Then
                                        sLineState = "IN"
                                    End If

                                    ' The timeout wording does not contain "detached from client",
                                    ' so it needs its own test. It is the only case that sets a
                                    ' reason.
                                    If strLine.IndexOf("detached by timeout from client") > 0 Then
                                        sLineState = "IN"
                                        strOutWhy = "TIMEOUT"
                                    End If

                                    If strLine.IndexOf("granted to client") > 0 Then
                                        sLineState = "OUT"
                                    End If

                                End If
                                ' This test sits outside the bOnlyDenials guard, so denials are
                                ' always recognized. Because it comes last, DENY overrides any
                                ' earlier state.
                                If strLine.IndexOf("no more available license") > 0 Then
                                    sLineState = "DENY"
                                End If


                                ' The fields are split at spaces outside double quotes. The code
                                ' reads field 0 as the date, 1 as the time, 3 as the server and 4
                                ' as the product.
                                lineFields = splitter(strLine)

                                Select Case sLineState
                                    Case "OUT"
                                        'Line with OUT info taking fields apart.
                                        Dim iMarkerPos As Integer = strLine.IndexOf("|")
                                        Dim iFieldLength As Integer = strLine.Substring(iMarkerPos + 1).IndexOf("|")

                                        ' This requires a first '|' that is not at position 0 and
                                        ' a second '|' with at least one character between them.
                                        ' If it fails, nothing on this line is parsed and the
                                        ' earlier values remain.
                                        If iMarkerPos > 0 And iFieldLength > 0 Then
                                            strPoolNr = strLine.Substring(iMarkerPos + 1, iFieldLength)
                                            iMarkerPos = strLine.IndexOf("to client")
                                            ' The user is the token after "to client ". If
                                            ' IndexOf("to client") = p, the start is p + 1 + 9,
                                            ' the first character after the space, and the token
                                            ' runs up to the next space. If no space follows the
                                            ' name, Substring throws and the Catch returns the
                                            ' Error DataSet.
                                            iFieldLength = strLine.Substring(iMarkerPos + 1 + "to client".Length).IndexOf(" ")
                                            strUser = strLine.Substring(iMarkerPos + 1 + "to client".Length, iFieldLength)
                                            strState = sLineState
                                            strProduct = lineFields(4).ToString
                                            strServer = lineFields(3).ToString
                                            ' strContCount is a String, so this stores "1": each
                                            ' event counts as one license.
                                            strContCount = 1
                                            ' The slashes in the date field become dashes. The
                                            ' time keeps its first 8 characters, then a '.' and
                                            ' characters 9 to 11 as milliseconds, skipping the
                                            ' separator at index 8; for example, "13:45:07:250"
                                            ' becomes "13:45:07.250". The result is parsed with
                                            ' the invariant culture.
                                            dateTimeOut = Convert.ToDateTime(lineFields(0).ToString.Replace("/", "-") & " " & lineFields(1).ToString.Substring(0, 8) & "." & _
                                                                       lineFields(1).ToString.Substring(9, 3), System.Globalization.CultureInfo.InvariantCulture)
                                        End If
                                    ' Both detach wordings contain "from client", so one branch
                                    ' handles normal and timeout detaches. The event time is still
                                    ' stored in dateTimeOut, which feeds DateAndTime.
                                    Case "IN"
                                        'Line with IN info taking fields apart.
                                        Dim iMarkerPos As Integer = strLine.IndexOf("|")
                                        Dim iFieldLength As Integer = strLine.Substring(iMarkerPos + 1).IndexOf("|")

                                        If iMarkerPos > 0 And iFieldLength > 0 Then
                                            strPoolNr = strLine.Substring(iMarkerPos + 1, iFieldLength)
                                            iMarkerPos = strLine.IndexOf("from client")
                                            iFieldLength = strLine.Substring(iMarkerPos + 1 + "from client".Length).IndexOf(" ")
                                            strUser = strLine.Substring(iMarkerPos + 1 + "from client".Length, iFieldLength)
                                            strState = sLineState
                                            strProduct = lineFields(4).ToString
                                            strServer = lineFields(3).ToString
                                            strContCount = 1
                                            dateTimeOut = Convert.ToDateTime(lineFields(0).ToString.Replace("/", "-") & " " & _
                                                   lineFields(1).ToString.Substring(0, 8) & "." & lineFields(1).ToString.Substring(9, 3), System.Globalization.CultureInfo.InvariantCulture)

                                        End If

                                    ' The state is set before the marker checks, so the denial row
                                    ' below is labeled DENY even when the parsing guard fails.
                                    Case "DENY"
                                        strState = sLineState

                                        'Line with DENY info taking fields apart.
                                        Dim iMarkerPos As Integer = strLine.IndexOf("LICENSESERV ")
                                        ' The product is the text after "LICENSESERV " (12
                                        ' characters) up to "not granted". The -1 drops the space
                                        ' before "not granted". For example, "LICENSESERV ABC not
                                        ' granted" gives a remainder of "ABC not granted", an
                                        ' index of 4 and the product "ABC".
                                        Dim iFieldLength As Integer = strLine.Substring(iMarkerPos + 12).IndexOf("not granted")

                                        If iMarkerPos > 0 And iFieldLength > 0 Then

                                            strProduct = strLine.Substring(iMarkerPos + 12, iFieldLength - 1)
                                            iMarkerPos = strLine.IndexOf("|")
                                            iFieldLength = strLine.Substring(iMarkerPos + 1).IndexOf("|")
                                            strPoolNr = strLine.Substring(iMarkerPos + 1, iFieldLength)
                                            iMarkerPos = strLine.IndexOf("from client")
                                            iFieldLength = strLine.Substring(iMarkerPos + 1 + "from client".Length).IndexOf(" ")
                                            strUser = strLine.Substring(iMarkerPos + 1 + "from client".Length, iFieldLength)
                                            ' Denial lines carry no server, so the server is
                                            ' cleared rather than left over from an earlier line.
                                            strServer = ""
                                            strContCount = 1
                                            dateTimeOut = Convert.ToDateTime(lineFields(0).ToString.Replace("/", "-") & " " & lineFields(1).ToString.Substring(0, 8) & "." & _
                                                                    lineFields(1).ToString.Substring(9, 3), System.Globalization.CultureInfo.InvariantCulture)

                                        End If
                                        ' Version is not set, so it stays DBNull in denial rows.
                                        Dim dtrDSTDenied As DataRow
                                        dtrDSTDenied = dtbDSTDenied.NewRow
                                        dtrDSTDenied("Product") = strProduct.Trim
                                        dtrDSTDenied("User") = strUser.Trim
                                        dtrDSTDenied("Host") = strPoolNr.Trim
                                        dtrDSTDenied("Count") = strContCount.Trim
                                        dtrDSTDenied("DateAndTime") = dateTimeOut
                                        dtbDSTDenied.Rows.Add(dtrDSTDenied)
                                End Select
                                'for task 1471 - handles by DSLS server 26 nov. 2008
                                Dim dtrDSTDetailed As DataRow
                                ' Every line that passed the keyword test adds one detailed row,
                                ' denials included. State tells the event kinds apart, and Host
                                ' again receives the pool text.
                                dtrDSTDetailed = dtbDSTDetailed.NewRow

                                dtrDSTDetailed("Server") = strServer.Trim
                                dtrDSTDetailed("State") = strState.Trim
                                dtrDSTDetailed("Why") = strOutWhy.Trim
                                dtrDSTDetailed("Product") = strProduct.Trim
                                dtrDSTDetailed("User") = strUser.Trim
                                dtrDSTDetailed("Host") = strPoolNr.Trim
                                dtrDSTDetailed("Count") = strContCount.Trim
                                dtrDSTDetailed("DateAndTime") = dateTimeOut
                                dtbDSTDetailed.Rows.Add(dtrDSTDetailed)
                            End If

                    End Select
                End If


            Loop
            ' Closed here on the success path. The Catch closes them when an exception occurs.
            streamReader.Close()
            fileStream.Close()
            ' An incremental read that never met its marker resets the markers to row 0 and a
            ' fixed text. No row was processed in that case, so the empty check below then sends
            ' back the Error DataSet, but the caller's ByRef values have already been rewritten.
            If Not bDSLSCompleteLog And Not bLastRowFound Then
                'file full
                DSLSLastRowID = 0
                strDSLSLastRowString = "FENROTOR World Re-read this log"
            Else
                ' The last line read and its row number become the marker, so the next incremental
                ' call resumes after this line.
                DSLSLastRowID = iCurDSLSLogRow
                strDSLSLastRowString = strLine
            End If

            'Check wether the .DSLSLOG file contained any information. If SO, show warning
            If dtbDSTDetailed.Rows.Count = 0 AndAlso dtbDSTLog.Rows.Count = 0 Then
                Throw New ApplicationException("The 'DSLS Report Log' is empty")
            End If

            'for bug 1297 - handles moved
            'for task 1471 - handles by DSLS server 31 oct. 2008
            If bOnlyDenials = False Then
                ' Builds the handle rows by pairing events from the detailed table.
                For Each row As DataRow In dtbDSTDetailed.Rows
                    If row("State") = "IN" Or row("State") = "OUT" Then ', results in two handles for 1 out and 1 in on detailed log, without -z option
                        Dim drHandle As DataRow()
                        ' Looks for an OUT at or before this row for the same product, user and
                        ' host. Single quotes are doubled so the values stay valid inside the
                        ' Select filter literals. The time goes in as an invariant #date# literal
                        ' with its milliseconds.
                        drHandle = dtbDSTDetailed.Select("State='OUT' AND Product='" & row("Product").ToString.Replace("'", "''") & "' AND User='" & row("User").ToString.Replace("'", "''") & "' AND Host='" & row("Host").ToString.Replace("'", "''") & "' AND DateAndTime<=#" & CDate(row("DateAndTime")).ToString("yyyy-MM-dd HH:mm:ss.fff", System.Globalization.CultureInfo.InvariantCulture) & "#", "DateAndTime")

                        ' Every OUT row creates a handle. An IN row creates one only when no OUT
                        ' with the same product, user and host exists at or before it. For
                        ' example, a detach at 10:05 whose grant lies before the read window gets
                        ' a handle with only DateAndTimeIn.
                        If (row("State") = "IN" And drHandle.Length = 0) Or row("State") = "OUT" Then
                            'Handle created
                            Dim drnHandle As DataRow
                            drnHandle = dtnHandles.NewRow

                            drnHandle("Server") = row("Server").Trim
                            drnHandle("Product") = row("Product").Trim
                            drnHandle("User") = row("User").Trim
                            drnHandle("Host") = row("Host").Trim
                            ' The handle number is always stored as 0.
                            drnHandle("Handle") = 0
                            If row("State") = "OUT" Then  'for bug 1473 i teration 5
                                drnHandle("DateAndTimeOut") = row("DateAndTime")
                            End If

                            If row("State") = "OUT" Then

                                ' Sorting by DateAndTime puts the earliest IN at or after this OUT
                                ' first, so index 0 is the checkin that closes this checkout.
                                drHandle = dtbDSTDetailed.Select("State='IN' AND Product='" & drnHandle("Product").ToString.Replace("'", "''") & "' AND User='" & drnHandle("User").ToString.Replace("'", "''") & "' AND Host='" & drnHandle("Host").ToString.Replace("'", "''") & "' AND DateAndTime>=#" & CDate(row("DateAndTime")).ToString("yyyy-MM-dd HH:mm:ss.fff", System.Globalization.CultureInfo.InvariantCulture) & "#", "DateAndTime")

                                If drHandle.Length > 0 Then

                                    ' With no later IN, DateAndTimeIn stays DBNull, which marks a
                                    ' license still out at the end of the log.
                                    drnHandle("DateAndTimeIn") = drHandle(0)("DateAndTime")
                                End If
                            ElseIf row("State") = "IN" Then   'for bug 1473 iteration 5
                                drnHandle("DateAndTimeIn") = row("DateAndTime")
                            End If
                            ' Count was set to "1" during parsing, so each handle carries one
                            ' license.
                            drnHandle("Licenses") = row("Count")
                            dtnHandles.Rows.Add(drnHandle)
                        End If

                    End If
                Next
            End If
            ' Tables are added in the order that the renaming below depends on.
            dtsResult.Tables.Add(dtnHandles)
            dtsResult.Tables.Add(dtbDSTUsage)
            dtsResult.Tables.Add(dtbDSTDenied)
            ' Callers see the tables under these names in this order: handles as "Detailed",
            ' dtbDSTUsage as "Log" and dtbDSTDenied as "Denials". Reordering the Tables.Add
            ' calls above changes which table gets which name.
            dtsResult.Tables(0).TableName = "Detailed"
            dtsResult.Tables(1).TableName = "Log"
            dtsResult.Tables(2).TableName = "Denials"

            ' Appends an Error table to the normal result rather than replacing it, so the other
            ' three tables still come back.
            If bDamaged Then
                streamReader.Close()
                fileStream.Close()

                Dim dtbError As DataTable = dtsResult.Tables.Add("Error")
                dtbError.Columns.Add("ErrorText")
                Dim dtrError As DataRow = dtbError.NewRow
                dtrError("ErrorText") = "File is not in correct Format or Version," & _
                    ControlChars.NewLine & _
                    "Details are here : " & _
                    ControlChars.NewLine & _
                    "Format : " & iFormatNumber.ToString & ", " & _
                    ControlChars.NewLine & _
                    "Version : " & dVersionNumber.ToString & " ."
                dtbError.Rows.Add(dtrError)
            End If
            Return dtsResult

        Catch exception As System.Exception
            streamReader.Close()
            fileStream.Close()

            Dim dtsError As New DataSet
            Dim dtbError As DataTable = dtsError.Tables.Add("Error")

            dtbError.Columns.Add("ErrorText")
            Dim dtrError As DataRow = dtbError.NewRow
            dtrError("ErrorText") = exception
            dtbError.Rows.Add(dtrError)
            Return dtsError
        End Try

    End Function

    ''' <summary>
    ''' Walks the line character by character, toggling a quote flag at each double quote. It turns
    ''' spaces outside quotes into tabs and drops the quote characters. Then it splits on tabs. For
    ''' example, a "b c" d becomes a, b c and d. Consecutive spaces yield empty fields, which shift
    ''' the field indices used by the caller, and any tab already in the line also splits.
    ''' </summary>
    Private Function splitter(ByVal StringToSplit As String) As String()   '3rd try :-) First one messed up everythin trim problem

        Dim bInQuotes As Boolean = False
        Dim c As Char
        Dim sTabbed As String = ""


        Dim i As Integer
        For i = 0 To StringToSplit.Length - 1
            c = StringToSplit.Chars(i)

            If c = """" And bInQuotes = False Then
                bInQuotes = True
            ElseIf c = """" And bInQuotes = True Then
                bInQuotes = False
            ElseIf bInQuotes = False And c = " " Then
                c = ControlChars.Tab
            End If
            If c <> """" Then
                sTabbed = sTabbed & c
            End If

        Next i

        ' Splits on tab, which at this point marks the former unquoted spaces as well as any
        ' original tabs.
        Return sTabbed.Split(New Char() {ControlChars.Tab})


    End Function


End Class
