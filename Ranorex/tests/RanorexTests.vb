''' <summary>
''' Tests the Ranorex log import two ways: through the built program under Mono against a fresh SQL
''' Server database (via ProgramRun), and by calling RanorexReader.ReadData directly on a temp log
''' file and checking the DataSet it returns. The shared log lines come from LogLines and the Line
''' helper; Leases, Sessions and OpenLeases turn results into "|"-joined strings so that whole
''' tables can be compared in one assertion.
''' </summary>
Public Class RanorexTests

    ''' <summary>
    ''' Eleven ";"-separated fields, in the order Line writes them.
    ''' </summary>
    Private Const Header As String = "Id;Action;License;User;Host;IP;Session;LeasedCount;MaxLeased;Feature;Time"

    ' A log line: id, action, licence, user, host, IP, session, leased count, max leased, feature, time.
    Private Shared Function Line(ByVal action As String, ByVal user As String, ByVal ip As String, ByVal session As String, ByVal time As String, Optional ByVal feature As String = "Studio", Optional ByVal host As String = Nothing) As String
        ' Only action, user, IP, session, time, feature and host vary. The date is always
        ' 04.03.2024, and the host defaults to "host-" plus the user, so Line("Lease", "bob", …)
        ' gives host "host-bob".
        Return String.Join(";", "1", action, "L1", user, If(host, "host-" & user), ip, session, "1", "5", feature, "04.03.2024 " & time)
    End Function

    Private Shared ReadOnly LogLines() As String = {
        Header,
        "0;ServiceStarted;;;;;;;;;04.03.2024 08:00:00",
        Line("Lease", "alice", "10.0.0.1", "1", "09:00:00"),
        Line("Lease", "bob", "10.0.0.2", "2", "09:10:00"),
        Line("Release", "alice", "10.0.0.1", "1", "10:00:00"),
        Line("Lease", "alice", "10.0.0.1", "3", "10:30:00"),
        Line("Release", "bob", "10.0.0.2", "2", "11:00:00")}

    ' Feature, user, host, out and in time of each Detailed row.
    Private Shared Function Leases(ByVal ds As DataSet) As String()
        Return ds.Tables("Detailed").Rows.Cast(Of DataRow).Select(Function(r) r("Feature").ToString & "|" & r("UserName").ToString & "|" & r("HostName").ToString & "|" & Time(r("DateAndTimeOut")) & "|" & Time(r("DateAndTimeIn"))).ToArray
    End Function

    ''' <summary>
    ''' Open or unmatched ends are DBNull, shown as "" so that a missing time is visible in the
    ''' joined string.
    ''' </summary>
    Private Shared Function Time(ByVal value As Object) As String
        Return If(IsDBNull(value), "", CDate(value).ToString("HH:mm"))
    End Function

    ''' <summary>
    ''' The temp file is deleted in Finally, so a ReadData that throws still leaves no file behind.
    ''' </summary>
    Private Shared Function Read(ByVal lines() As String, ByVal complete As Boolean, ByVal lastRowId As Long) As DataSet
        Dim log As String = Path.GetTempFileName()
        File.WriteAllLines(log, lines)
        Try
            Return New RanorexReader.RanorexReader().ReadData(log, complete, lastRowId, "")
        Finally
            File.Delete(log)
        End Try
    End Function

    <Fact>
    Public Sub ImportWritesLeasesAndReplacesTheOpenOnes()
        Using run As New ProgramRun(GetType(RanorexReader.RanorexReader).Assembly)
            Dim log As String = run.WriteFile("ranorex.log", LogLines)
            ' Exit code 0 is the program's success; any failure would also show in ErrorLog.
            Assert.Equal(0, run.Run("IMPORT", log))
            ' Each string is a Sessions row. DateField holds the release time and CheckedOutDate
            ' the lease time, so alice's row reads 10:00 then 09:00. The "Studio" feature is
            ' written as "Ranorex Studio".
            Dim firstRun = {"Ranorex|alice|host-alice|Ranorex Studio|2024-03-04 10:00|2024-03-04 09:00|0|1",
                            "Ranorex|bob|host-bob|Ranorex Studio|2024-03-04 11:00|2024-03-04 09:10|0|1"}
            Assert.Equal(firstRun, Sessions(run))
            ' alice's 10:30 lease has no release yet, so it is kept in tblUserDetailedLogPrev
            ' instead of tblUserDetailedLog.
            Assert.Equal({"Ranorex|alice|host-alice|Ranorex Studio|2024-03-04 10:30|Ranorex"}, OpenLeases(run))
            Assert.Equal({"alice", "bob"}, run.Rows("SELECT UserName FROM tblUserDetails ORDER BY UserName"))
            Assert.Equal({"host-alice", "host-bob"}, run.Rows("SELECT HostName FROM tblHostDetails ORDER BY HostName"))
            Assert.Equal({"Ranorex Studio"}, run.Rows("SELECT AppName FROM tblAppName"))
            Assert.Equal({"Ranorex"}, run.Rows("SELECT ServerName FROM tblServerNames"))

            ' The log grows: alice's second lease ends and carol's begins.
            File.AppendAllLines(log, {Line("Release", "alice", "10.0.0.1", "3", "12:00:00"), Line("Lease", "carol", "10.0.0.3", "4", "12:30:00")})
            Assert.Equal(0, run.Run("IMPORT", log))
            ' The second import adds only the row for the lease left open by the first run, closed
            ' at 12:00. The first two rows are not written again, and carol's lease replaces
            ' alice's as the open one.
            Assert.Equal(firstRun.Concat({"Ranorex|alice|host-alice|Ranorex Studio|2024-03-04 12:00|2024-03-04 10:30|0|1"}), Sessions(run))
            Assert.Equal({"Ranorex|carol|host-carol|Ranorex Studio|2024-03-04 12:30|Ranorex"}, OpenLeases(run))
            Assert.Equal("", run.ErrorLog())

            ' A blank line and a line with too few fields write nothing, and carol's release after them
            ' still ends her lease.
            File.AppendAllLines(log, {"", "9;Release;L1;carol", Line("Release", "carol", "10.0.0.3", "4", "13:00:00")})
            Assert.Equal(0, run.Run("IMPORT", log))
            Assert.Equal("", run.ErrorLog())
            ' Sessions is ordered by CheckedOutDate, so carol's 12:30 lease is the last row.
            Assert.Equal("Ranorex|carol|host-carol|Ranorex Studio|2024-03-04 13:00|2024-03-04 12:30|0|1", Sessions(run).Last)
            Assert.Empty(OpenLeases(run))
        End Using
    End Sub

    Private Shared Function Sessions(ByVal run As ProgramRun) As List(Of String)
        Return run.Rows("SELECT ServerName, UserName, UserHost, AppName, DateField, CheckedOutDate, LicHandle, Licenses FROM tblUserDetailedLog ORDER BY CheckedOutDate")
    End Function

    Private Shared Function OpenLeases(ByVal run As ProgramRun) As List(Of String)
        Return run.Rows("SELECT ServerName, UserName, UserHost, AppName, CheckedOutDate, LicenseSystem FROM tblUserDetailedLogPrev")
    End Function

    <Fact>
    Public Sub ALeaseEndsWithTheFirstReleaseOfTheSameIpSessionFeatureUserAndHost()
        ' Each Release before 10:00 differs from alice's lease in exactly one key: IP, session,
        ' feature, user, then host. None of them closes the lease; each becomes a row with only an
        ' in time.
        Dim ds As DataSet = Read({Header,
            Line("Lease", "alice", "10.0.0.1", "1", "09:00:00"),
            Line("Release", "alice", "10.0.0.9", "1", "09:10:00"),
            Line("Release", "alice", "10.0.0.1", "9", "09:20:00"),
            Line("Release", "alice", "10.0.0.1", "1", "09:30:00", "Spy"),
            Line("Release", "bob", "10.0.0.1", "1", "09:40:00", host:="host-alice"),
            Line("Release", "alice", "10.0.0.1", "1", "09:50:00", host:="other"),
            Line("Release", "alice", "10.0.0.1", "1", "10:00:00"),
            Line("Lease", "carol", "10.0.0.3", "2", "10:30:00")}, True, 0)
        Assert.Equal({"Ranorex Studio|alice|host-alice|09:00|10:00",
                      "Ranorex Studio|alice|host-alice||09:10",
                      "Ranorex Studio|alice|host-alice||09:20",
                      "Ranorex Spy|alice|host-alice||09:30",
                      "Ranorex Studio|bob|host-alice||09:40",
                      "Ranorex Studio|alice|other||09:50",
                      "Ranorex Studio|carol|host-carol|10:30|"}, Leases(ds))
        ' Current holds only the leases still open when the read ends.
        Assert.Equal({"Ranorex Studio|carol|10.0.0.3"}, ds.Tables("Current").Rows.Cast(Of DataRow).Select(Function(r) r("Feature").ToString & "|" & r("UserName").ToString & "|" & r("IP").ToString).ToArray)
    End Sub

    <Fact>
    Public Sub ShortLinesAndAnOpenLeaseWithAnUnreadableTimeDoNotEndTheRead()
        ' The last line's time is in a different format from Line's "dd.MM.yyyy HH:mm:ss".
        Dim ds As DataSet = Read({Header,
            Line("Lease", "alice", "10.0.0.1", "1", "09:00:00"),
            "",
            "9;Release;L1;alice",
            Line("Release", "alice", "10.0.0.1", "1", "10:00:00"),
            String.Join(";", "1", "Lease", "L1", "bob", "host-bob", "10.0.0.2", "2", "1", "5", "Studio", "2024-03-04 10:30")}, True, 0)
        ' bob's lease is still recorded, with neither time, and the read goes on to the end of the
        ' file.
        Assert.Equal({"Ranorex Studio|alice|host-alice|09:00|10:00", "Ranorex Studio|bob|host-bob||"}, Leases(ds))
        Assert.Equal({"bob|True"}, ds.Tables("Current").Rows.Cast(Of DataRow).Select(Function(r) r("UserName").ToString & "|" & IsDBNull(r("DateAndTimeOut")).ToString).ToArray)
    End Sub

    <Fact>
    Public Sub AFailedOpenLeaseWriteLeavesNoTransactionOpen()
        Using sql As SqlStandIn = SqlStandIn.Start(), conn As New SqlConnection(sql.ConnectionString(ProgramRun.Database))
            conn.Open()
            ' An older table without LicenseSystem: the delete that starts the write fails.
            Using cmd As New SqlCommand("ALTER TABLE tblUserDetailedLogPrev DROP COLUMN LicenseSystem", conn)
                cmd.ExecuteNonQuery()
            End Using
            SQLServer_PutLogTablePrev(conn, Nothing, New DataTable, "Ranorex")
            Using cmd As New SqlCommand("SELECT COUNT(*) FROM tblUserDetailedLogPrev", conn)
                ' Running the count on the same connection shows that no transaction is left open.
                ' SqlClient refuses a command without a transaction while a local transaction is
                ' pending on its connection.
                Assert.Equal(0, CInt(cmd.ExecuteScalar()))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub AnIncrementalReadStartsAtLastrowID()
        Dim ds As DataSet = Read(LogLines, False, 4)
        Assert.Equal({"Ranorex Studio|alice|host-alice||10:00", "Ranorex Studio|alice|host-alice|10:30|", "Ranorex Studio|bob|host-bob||11:00"}, Leases(ds))
        Dim lastRow As DataRow = ds.Tables("LastRow").Rows(0)
        ' 7 is the number of the file's last line, to be passed as lastRowId on the next
        ' incremental read.
        Assert.Equal(7L, lastRow("LastRowId"))
        Assert.Equal(LogLines(6), lastRow("LastRowString"))

        ' Nothing new after the last row: no tables at all.
        Assert.Equal(0, Read(LogLines, False, 7).Tables.Count)
    End Sub

End Class
