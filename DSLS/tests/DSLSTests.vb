''' <summary>
''' Tests for the DSLS import: some run the program end to end and read the database back, others
''' call DSLSRptLog.ReadDSLSLogFile and the open-checkout table helpers directly. The end-to-end
''' tests load the program's assembly into ProgramRun, pass a mode word (IMPORT, SERVICE or
''' SERVICEDENIALS) and its arguments, compare the rows that come back joined by "|", and expect an
''' empty error log. Most tests use the shared four-line log, so the same three results recur: one
''' closed session for alice, one open checkout for carol and one denial for bob. Culture and
''' environment changes are undone in Finally blocks.
''' </summary>
Public Class DSLSTests

    ' alice's checkout is returned, bob is denied in between, carol's checkout stays open.
    Private Shared ReadOnly LogLines() As String = {
        "2024/03/04 09:00:00:000 LICENSESERV srv1 CAT granted to client alice |host1| (pid 1)",
        "2024/03/04 09:30:00:000 LICENSESERV CAT not granted from client bob |host2| no more available license",
        "2024/03/04 10:00:00:000 LICENSESERV srv1 CAT detached from client alice |host1| (pid 1)",
        "2024/03/04 10:15:00:000 LICENSESERV srv1 DRW granted to client carol |host3| (pid 2)"}

    ''' <summary>
    ''' Rows come back joined by "|" in the column order selected, and dates are cut to minutes, as
    ''' the expected strings show. For alice, DateField is the detach time (10:00) and
    ''' CheckedOutDate is the grant time (09:00).
    ''' </summary>
    Private Shared Function Sessions(ByVal run As ProgramRun) As List(Of String)
        Return run.Rows("SELECT ServerName, UserName, UserHost, AppName, DateField, CheckedOutDate, LicHandle, Licenses FROM tblUserDetailedLog ORDER BY UserName")
    End Function

    ''' <summary>
    ''' LicenseSystem tells DSLS rows apart from other systems' rows in the same table, which the
    ''' last test relies on.
    ''' </summary>
    Private Shared Function OpenCheckouts(ByVal run As ProgramRun) As List(Of String)
        Return run.Rows("SELECT ServerName, UserName, UserHost, AppName, CheckedOutDate, LicenseSystem FROM tblUserDetailedLogPrev ORDER BY UserName")
    End Function

    ''' <summary>
    ''' There is no ORDER BY because every assertion expects at most one denial row.
    ''' </summary>
    Private Shared Function Denials(ByVal run As ProgramRun) As List(Of String)
        Return run.Rows("SELECT UserName, HostName, AppName, FirstDenial, Denials FROM tblDeniedUserLog")
    End Function

    <Fact>
    Public Sub ImportWritesSessionsOpenCheckoutsDenialsAndNamesOnce()
        Using run As New ProgramRun(GetType(DSLSForm).Assembly)
            Dim log As String = run.WriteFile("dsls.log", LogLines)
            ' Both imports must leave the same rows, so importing the same file again neither
            ' duplicates sessions or denials nor adds another open checkout.
            For i As Integer = 1 To 2
                ' The arguments are the log path, "5055" and the server name "dsls1", which comes
                ' back in the ServerName column. Exit code 0 means success.
                Assert.Equal(0, run.Run("IMPORT", log, "5055", "dsls1"))
                ' The trailing 0 and 1 are LicHandle and Licenses.
                Assert.Equal({"dsls1|alice|host1|CAT|2024-03-04 10:00|2024-03-04 09:00|0|1"}, Sessions(run))
                Assert.Equal({"dsls1|carol|host3|DRW|2024-03-04 10:15|DSLS"}, OpenCheckouts(run))
                Assert.Equal({"bob|host2|CAT|2024-03-04 09:30|1"}, Denials(run))
            Next
            ' bob and host2 are missing from the name tables, so a denial adds no user or host
            ' name. alice, carol and the hosts appear once each after two imports.
            Assert.Equal({"alice", "carol"}, run.Rows("SELECT UserName FROM tblUserDetails ORDER BY UserName"))
            Assert.Equal({"host1", "host3"}, run.Rows("SELECT HostName FROM tblHostDetails ORDER BY HostName"))
            Assert.Equal({"CAT", "DRW"}, run.Rows("SELECT AppName FROM tblAppName ORDER BY AppName"))
            Assert.Equal({"dsls1"}, run.Rows("SELECT ServerName FROM tblServerNames"))
            Assert.Equal("", run.ErrorLog())
        End Using
    End Sub

    <Fact>
    Public Sub ServiceModesReadTheNewestLogOfEachGridFolder()
        Using run As New ProgramRun(GetType(DSLSForm).Assembly)
            Dim older As String = run.WriteFile("a/older.log", "2024/03/01 09:00:00:000 LICENSESERV srv1 CAT granted to client zoe |host9| (pid 1)")
            ' Dating older.log back makes newer.log the newest file in folder a, so zoe's checkout
            ' must not be imported.
            File.SetLastWriteTime(older, New Date(2024, 3, 1))
            run.WriteFile("a/newer.log", LogLines(0), LogLines(1), LogLines(2))
            run.WriteFile("b/only.log", LogLines(3))
            ' Each entry has five tab-separated fields, the last being the folder to read. One
            ' entry writes "False" and the other "false", and both entries must still be read.
            run.SetRegistry("DSLSGrid", {"5054@srvA" & vbTab & "srvA" & vbTab & "x" & vbTab & "False" & vbTab & run.Folder & "a",
                                         "5054@srvB" & vbTab & "srvB" & vbTab & "x" & vbTab & "false" & vbTab & run.Folder & "b"})

            ' Each grid entry's rows carry that entry's server.
            Assert.Equal(0, run.Run("SERVICE"))
            Assert.Equal({"srvA|alice|host1|CAT|2024-03-04 10:00|2024-03-04 09:00|0|1"}, Sessions(run))
            Assert.Equal({"srvB|carol|host3|DRW|2024-03-04 10:15|DSLS"}, OpenCheckouts(run))
            ' SERVICE writes sessions and open checkouts but no denials.
            Assert.Empty(Denials(run))

            Assert.Equal(0, run.Run("SERVICEDENIALS"))
            Assert.Equal({"bob|host2|CAT|2024-03-04 09:30|1"}, Denials(run))
            ' SERVICEDENIALS adds bob's denial and leaves the single session as it was.
            Assert.Equal(1, Sessions(run).Count)
            Assert.Equal("", run.ErrorLog())
        End Using
    End Sub

    <Fact>
    Public Sub GrantedLinesPairWithTheNextDetachedLineAndDenialsMakeNoSession()
        Dim log As String = Path.GetTempFileName()
        ' dave gets a "detached by timeout" line and no grant, so a return with no checkout before
        ' it is covered.
        File.WriteAllLines(log, LogLines.Concat({"2024/03/04 11:00:00:000 LICENSESERV srv1 CAT detached by timeout from client dave |host4| (pid 3)"}))
        ' The arguments mean a complete read, no saved row (0 and "") and no denials-only mode.
        Dim ds As DataSet = New DSLSRptLog().ReadDSLSLogFile(log, True, 0, "", False)
        Dim checkouts = ds.Tables("Detailed").Rows.Cast(Of DataRow).Select(Function(r) r("User").ToString & "|" & r("Host").ToString & "|" & r("Product").ToString & "|" & r("DateAndTimeOut").ToString & "|" & r("DateAndTimeIn").ToString).ToArray
        ' carol has no return, so DateAndTimeIn is empty. dave has only a return, so
        ' DateAndTimeOut is empty. Dates are built with Date.ToString in the current culture,
        ' because the rows are compared the same way.
        Assert.Equal({"alice|host1|CAT|" & New Date(2024, 3, 4, 9, 0, 0).ToString & "|" & New Date(2024, 3, 4, 10, 0, 0).ToString,
                      "carol|host3|DRW|" & New Date(2024, 3, 4, 10, 15, 0).ToString & "|",
                      "dave|host4|CAT||" & New Date(2024, 3, 4, 11, 0, 0).ToString}, checkouts)

        ' With denials only, each denial line gives one row and no other line repeats it.
        ds = New DSLSRptLog().ReadDSLSLogFile(log, True, 0, "", True)
        ' The single denial gives Count 1.
        Assert.Equal({"bob|host2|CAT|1"}, ds.Tables("Denials").Rows.Cast(Of DataRow).Select(Function(r) r("User").ToString & "|" & r("Host").ToString & "|" & r("Product").ToString & "|" & r("Count").ToString).ToArray)
        File.Delete(log)
    End Sub

    <Fact>
    Public Sub ImportUsesAConnectionStringWithoutTrailingSemicolonAndLogsAFailedDetailedAppend()
        ' Each connection-string entry is rewritten without a trailing semicolon and made the
        ' defaultDatabase, so the import must connect through that entry.
        For Each name As String In {"ConnectionStringServer", "Connectionstring"}
            Using run As New ProgramRun(GetType(DSLSForm).Assembly)
                Dim config As String = Path.Combine(run.Folder, "FENROTOR FlexReport Config.exe.config")
                Dim doc As XDocument = XDocument.Load(config)
                ' a.@name is the XML axis for the name attribute of each add element. Single
                ' throws unless exactly one entry has that name.
                doc.Root.Element("connectionStrings").Elements("add").Single(Function(a) a.@name = name).@connectionString =
                    "Initial Catalog=" & ProgramRun.Database & ";User ID=flexreport;Password=flexreport;Data Source=" & run.Sql.Server
                doc.Root.Element("dataConfiguration").@defaultDatabase = name
                doc.Save(config)
                Dim log As String = run.WriteFile("dsls.log", LogLines)
                Assert.Equal(0, run.Run("IMPORT", log, "5055", "dsls1"))
                Assert.Equal({"dsls1|alice|host1|CAT|2024-03-04 10:00|2024-03-04 09:00|0|1"}, Sessions(run))
                Assert.Equal("", run.ErrorLog())
            End Using
        Next

        ' A detailed append that fails (here a database without tblHostDetails) is logged.
        Using run As New ProgramRun(GetType(DSLSForm).Assembly)
            ' With tblHostDetails dropped, the detailed append fails. The import still exits with
            ' 0, writes no session rows and reports the failure in the error log.
            run.Sql.Exec(ProgramRun.Database, "DROP TABLE tblHostDetails")
            Assert.Equal(0, run.Run("IMPORT", run.WriteFile("dsls.log", LogLines), "5055", "dsls1"))
            Assert.Empty(Sessions(run))
            Assert.Contains("Error in DSLS AppendToSQLServer", run.ErrorLog())
        End Using
    End Sub

    <Fact>
    Public Sub DatesReadTheSameUnderAnyCulture()
        Dim log As String = Path.GetTempFileName()
        File.WriteAllLines(log, {"2024/03/04 09:00:00:500 LICENSESERV srv1 CAT granted to client alice |host1| (pid 1)",
                                 "2024/03/04 09:00:00:800 LICENSESERV srv1 CAT detached from client alice |host1| (pid 1)"})
        ' Formatting with the invariant culture, milliseconds included, makes the comparison
        ' independent of the current culture. DBNull becomes "".
        Dim stamp = Function(v As Object) If(IsDBNull(v), "", CDate(v).ToString("yyyy-MM-dd HH:mm:ss.fff", Globalization.CultureInfo.InvariantCulture))
        Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Try
            ' th-TH uses the Thai Buddhist calendar by default, where 2024 is 2567, so a date
            ' parsed or printed in that culture would shift by years.
            For Each name As String In {"en-US", "th-TH", "et-EE"}
                Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo(name)
                Dim ds As DataSet = New DSLSRptLog().ReadDSLSLogFile(log, True, 0, "", False)
                ' The 500 and 800 ms survive, so the last part of the log's time field is read as
                ' milliseconds.
                Assert.Equal({"alice|2024-03-04 09:00:00.500|2024-03-04 09:00:00.800"}, ds.Tables("Detailed").Rows.Cast(Of DataRow).Select(Function(r) r("User").ToString & "|" & stamp(r("DateAndTimeOut")) & "|" & stamp(r("DateAndTimeIn"))).ToArray)
            Next
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
            File.Delete(log)
        End Try

        ' An import under a Buddhist-calendar culture stores the log's own dates and the 2001 placeholder.
        Using run As New ProgramRun(GetType(DSLSForm).Assembly)
            Dim lcAll As String = Environment.GetEnvironmentVariable("LC_ALL")
            ' LC_ALL is set only around the Run call and restored even if the call throws.
            Environment.SetEnvironmentVariable("LC_ALL", "th_TH.UTF-8")
            Try
                Assert.Equal(0, run.Run("IMPORT", run.WriteFile("dsls.log", LogLines), "5055", "dsls1"))
            Finally
                Environment.SetEnvironmentVariable("LC_ALL", lcAll)
            End Try
            ' The OUT column of a denial holds 2001-01-01 00:00, the same under a
            ' Buddhist-calendar culture.
            Assert.Equal({"bob|host2|CAT|2024-03-04 09:30|2001-01-01 00:00|1"}, run.Rows("SELECT UserName, HostName, AppName, FirstDenial, OUT, Denials FROM tblDeniedUserLog"))
            Assert.Equal({"dsls1|alice|host1|CAT|2024-03-04 10:00|2024-03-04 09:00|0|1"}, Sessions(run))
            Assert.Equal({"dsls1|carol|host3|DRW|2024-03-04 10:15|DSLS"}, OpenCheckouts(run))
        End Using
    End Sub

    <Fact>
    Public Sub IncrementalReadResumesAfterTheRememberedRowOrAsksForAReRead()
        Dim log As String = Path.GetTempFileName()
        File.WriteAllLines(log, LogLines)
        ' Row 0 with an empty string means no saved position, so the whole file is read.
        Dim lastRow As Long = 0
        Dim lastRowString As String = ""
        Call New DSLSRptLog().ReadDSLSLogFile(log, True, lastRow, lastRowString, False)
        ' After a complete read, lastRow is the number of lines read (4) and lastRowString is the
        ' text of the last line.
        Assert.Equal(4L, lastRow)
        Assert.Equal(LogLines(3), lastRowString)

        ' Only lines after row 1 count: alice's return has no checkout before it any more.
        lastRow = 1 : lastRowString = LogLines(0)
        Dim ds As DataSet = New DSLSRptLog().ReadDSLSLogFile(log, False, lastRow, lastRowString, False)
        Assert.Equal({"alice|False", "carol|True"}, ds.Tables("Detailed").Rows.Cast(Of DataRow).Select(Function(r) r("User").ToString & "|" & IsDBNull(r("DateAndTimeIn")).ToString).ToArray)

        ' The remembered row is gone (the log was replaced): the caller is told to read it again.
        lastRow = 2 : lastRowString = "a line this log does not hold"
        ' Row 2 exists, but its text differs, so the saved position is not found. Row 0 and the
        ' marker text are returned instead.
        Call New DSLSRptLog().ReadDSLSLogFile(log, False, lastRow, lastRowString, False)
        Assert.Equal(0L, lastRow)
        Assert.Equal("FENROTOR World Re-read this log", lastRowString)
        File.Delete(log)
    End Sub

    <Fact>
    Public Sub OpenCheckoutWritesReplaceOnlyTheirOwnLicenceSystem()
        Using sql As SqlStandIn = SqlStandIn.Start(), conn As New SqlConnection(sql.ConnectionString("FlexReport"))
            conn.Open()
            ' Writing rows for one license system replaces that system's earlier rows only. dave's
            ' DSLS write removes alice, while bob (RLM) and carol (Ranorex) stay.
            SQLServer_PutLogTablePrev(conn, Nothing, OpenCheckout("alice", "DSLS"), "DSLS")
            SQLServer_PutLogTablePrev(conn, Nothing, OpenCheckout("bob", "RLM"), "RLM")
            SQLServer_PutLogTablePrev(conn, Nothing, OpenCheckout("carol", "Ranorex"), "Ranorex")
            SQLServer_PutLogTablePrev(conn, Nothing, OpenCheckout("dave", "DSLS"), "DSLS")
            Assert.Equal({"bob|RLM", "carol|Ranorex", "dave|DSLS"}, PrevRows(conn))
            ' Clearing RLM removes only bob.
            SQLServer_ClearLogTablePrev(conn, "RLM")
            Assert.Equal({"carol|Ranorex", "dave|DSLS"}, PrevRows(conn))
        End Using
    End Sub

    ''' <summary>
    ''' Builds a one-row open-checkout table. Rows.Add lists values in column order: seven text
    ''' columns, then SnapShotDate and LingerDate as null and CheckedOutDate at 09:00.
    ''' </summary>
    Private Shared Function OpenCheckout(ByVal user As String, ByVal licenseSystem As String) As DataTable
        Dim dt As New DataTable
        For Each c As String In {"Server", "UserName", "UserHost", "Feature", "LicHandle", "Licenses", "LicenseSystem"}
            dt.Columns.Add(c)
        Next
        dt.Columns.Add("SnapShotDate", GetType(Date))
        dt.Columns.Add("LingerDate", GetType(Date))
        dt.Columns.Add("CheckedOutDate", GetType(Date))
        dt.Rows.Add("srv", user, "host", "CAT", 0, 1, licenseSystem, DBNull.Value, DBNull.Value, New Date(2024, 3, 4, 9, 0, 0))
        Return dt
    End Function

    Private Shared Function PrevRows(ByVal conn As SqlConnection) As String()
        Dim result As New List(Of String)
        ' GetString would throw on a NULL, so both columns must be filled in every row written
        ' above.
        Using cmd As New SqlCommand("SELECT UserName, LicenseSystem FROM tblUserDetailedLogPrev ORDER BY UserName", conn), reader = cmd.ExecuteReader()
            While reader.Read()
                result.Add(reader.GetString(0) & "|" & reader.GetString(1))
            End While
        End Using
        Return result.ToArray
    End Function

End Class
