''' <summary>
''' Tests that the RLM report-log reader and the program's IMPORT and SERVICE runs turn RLM log
''' lines into checkout, denial and feature-usage rows. Small builders compose OUT, IN and DENY
''' lines around a fixed header, START and PRODUCT line. Read parses lines directly through
''' RlmRptLog, and Checkouts flattens the resulting Detailed table into comparable strings. Tests
''' using ProgramRun instead run the whole program against a database and a registry entry, then
''' query the written tables. The incremental tests depend on lastRow and lastRowString being handed
''' back ByRef after each read.
''' </summary>
Public Class RLMTests

    Private Const Header As String = "RLM Report Log Format 2, version 9.4 authentication flag 0"
    Private Const Start As String = "START srv1 03/04/2024 08:00:00"
    Private Const Product As String = "PRODUCT solver 2.1 0 5 0 0 hostid contract"

    ' An OUT line of format 2: product, version, pool, user, host, isv_def, count, cur_use,
    ' cur_resuse, handle, share handle, process id, project, original product and version, date,
    ' time, two more fields, roam days and roam handle.
    Private Shared Function OutLine(ByVal user As String, ByVal handle As String, ByVal time As String, Optional ByVal roamDays As Integer = 0, Optional ByVal roamHandle As Integer = 0) As String
        ' The date field carries no year. The expected rows show 2024, the year of the START line,
        ' so for example alice at 09:00:00 is expected as 2024-03-04 09:00.
        Return "OUT solver 2.1 1 " & user & " host-" & user & " """" 1 1 0 " & handle & " 0 1234 """" """" """" 03/04 " & time & " x y " & roamDays & " " & roamHandle
    End Function

    Private Shared Function InLine(ByVal user As String, ByVal handle As String, ByVal time As String) As String
        Return "IN inactive solver 2.1 " & user & " host-" & user & " """" 1 0 0 " & handle & " 03/04 " & time
    End Function

    Private Shared Function DenyLine(ByVal user As String, ByVal lastAttempt As String) As String
        Return "DENY solver 2.1 " & user & " host-" & user & " """" 1 too_many " & lastAttempt & " 03/04 09:30:00"
    End Function

    ''' <summary>
    ''' lastRow and lastRowString are ByRef and passed straight through, so a caller sees the
    ''' position the reader stores after parsing. A temp file is needed because the reader takes a
    ''' path, not lines.
    ''' </summary>
    Private Shared Function Read(ByVal lines() As String, Optional ByVal complete As Boolean = True, Optional ByRef lastRow As Long = 0, Optional ByRef lastRowString As String = "") As DataSet
        Dim log As String = Path.GetTempFileName()
        File.WriteAllLines(log, lines)
        Dim ds As DataSet = New RlmRptLog().GetFeatureUsageAndDetailedLogTable(log, complete, lastRow, lastRowString)
        File.Delete(log)
        Return ds
    End Function

    ' User, handle, out and in time of each Detailed row.
    Private Shared Function Checkouts(ByVal ds As DataSet) As String()
        Return ds.Tables("Detailed").Rows.Cast(Of DataRow).Select(Function(r) r("User").ToString & "|" & r("Handle").ToString & "|" & Time(r("DateAndTimeOut")) & "|" & Time(r("DateAndTimeIn"))).ToArray
    End Function

    ''' <summary>
    ''' An open checkout has a DBNull out or in time, which becomes an empty segment in the
    ''' Checkouts string.
    ''' </summary>
    Private Shared Function Time(ByVal value As Object) As String
        Return If(IsDBNull(value), "", CDate(value).ToString("MM-dd HH:mm"))
    End Function

    <Fact>
    Public Sub ImportWritesFeatureUsageSessionsAndOpenCheckouts()
        Using run As New ProgramRun(GetType(RLMForm).Assembly)
            Dim log As String = run.WriteFile("rlm.log", Header, Start, Product, OutLine("alice", "1a", "09:00:00"),
                                              InLine("alice", "1a", "10:00:00"), OutLine("carol", "2b", "10:15:00"))
            Assert.Equal(0, run.Run("IMPORT", log))
            ' Each OUT and IN adds a usage row with the running count: 1 at 09:00, 0 after alice's
            ' IN at 10:00, and 1 again at 10:15. MaxLic 5 matches the 5 in the PRODUCT line.
            Assert.Equal({"srv1|2024-03-04 09:00|solver 2.1|5|1", "srv1|2024-03-04 10:00|solver 2.1|5|0", "srv1|2024-03-04 10:15|solver 2.1|5|1"},
                         run.Rows("SELECT ServerName, [DateTime], AppName, MaxLic, UsedLic FROM log ORDER BY [DateTime]"))
            ' The handle 1a is stored as 26, its value read as hexadecimal. Only alice's completed
            ' checkout reaches the detailed log.
            Assert.Equal({"srv1|alice|host-alice|solver 2.1|2024-03-04 10:00|2024-03-04 09:00|26|1"},
                         run.Rows("SELECT ServerName, UserName, UserHost, AppName, DateField, CheckedOutDate, LicHandle, Licenses FROM tblUserDetailedLog"))
            ' carol has no IN line, so her checkout stays in the table of open checkouts, tagged
            ' RLM, with handle 2b stored as 43.
            Assert.Equal({"srv1|carol|host-carol|solver 2.1|2024-03-04 10:15|43|RLM"},
                         run.Rows("SELECT ServerName, UserName, UserHost, AppName, CheckedOutDate, LicHandle, LicenseSystem FROM tblUserDetailedLogPrev"))
            Assert.Equal("", run.ErrorLog())
        End Using
    End Sub

    <Fact>
    Public Sub ServiceReadsOnFromTheStoredRowAndClosesASessionOpenedInAnEarlierRun()
        Using run As New ProgramRun(GetType(RLMForm).Assembly)
            Dim lines As New List(Of String) From {Header, Start, Product, OutLine("alice", "1a", "09:00:00")}
            Dim log As String = run.WriteFile("rlm.log", lines.ToArray)
            ' The tab-separated registry value ends with the number of lines already read and the
            ' last line read. Both start at 0 and empty, so the first run reads the whole log.
            run.SetRegistry("RLMlicenses", {String.Join(vbTab, "5054@srv1", "lic1", "5054", log, "False", "0", "")})

            Assert.Equal(0, run.Run("SERVICE"))
            ' After four lines the stored position becomes 4, and the stored line becomes the OUT
            ' line, which is the fourth line.
            Assert.Equal({String.Join(vbTab, "5054@srv1", "lic1", "5054", log, "False", "4", lines(3))}, run.RegistryArray("RLMlicenses"))
            Assert.Equal({"lic1|alice|2024-03-04 09:00|RLM"}, run.Rows("SELECT ServerName, UserName, CheckedOutDate, LicenseSystem FROM tblUserDetailedLogPrev"))
            Assert.Empty(run.Rows("SELECT UserName FROM tblUserDetailedLog"))

            lines.Add(InLine("alice", "1a", "10:00:00"))
            File.WriteAllLines(log, lines)
            Assert.Equal(0, run.Run("SERVICE"))
            Assert.Equal({String.Join(vbTab, "5054@srv1", "lic1", "5054", log, "False", "5", lines(4))}, run.RegistryArray("RLMlicenses"))
            Assert.Equal({"lic1|alice|2024-03-04 10:00|2024-03-04 09:00|26"}, run.Rows("SELECT ServerName, UserName, DateField, CheckedOutDate, LicHandle FROM tblUserDetailedLog"))
            Assert.Empty(run.Rows("SELECT UserName FROM tblUserDetailedLogPrev"))
            ' Only the new line adds feature usage: the OUT of the first run is not read again.
            Assert.Equal({"2024-03-04 09:00|1", "2024-03-04 10:00|0"}, run.Rows("SELECT [DateTime], UsedLic FROM log ORDER BY [DateTime]"))
            Assert.Equal("", run.ErrorLog())
        End Using
    End Sub

    <Fact>
    Public Sub AFailedDetailedWriteIsLogged()
        Using run As New ProgramRun(GetType(RLMForm).Assembly)
            Dim log As String = run.WriteFile("rlm.log", Header, Start, Product, OutLine("alice", "1a", "09:00:00"), InLine("alice", "1a", "10:00:00"))
            ' Without the user lookup table the detailed rows' transaction fails and is rolled back.
            run.Sql.Exec(ProgramRun.Database, "DROP TABLE tblUserDetails")
            ' The run still exits with 0. The failure shows only in the error log and in the empty
            ' table.
            Assert.Equal(0, run.Run("IMPORT", log))
            Assert.Empty(run.Rows("SELECT UserName FROM tblUserDetailedLog"))
            Assert.Contains("Error in RLM AppendToSQLServer, detailed rows rolled back: ", run.ErrorLog())
        End Using
    End Sub

    <Fact>
    Public Sub ARunWithoutAKnownModeEndsQuietlyAndAMissingLogIsLogged()
        Using run As New ProgramRun(GetType(RLMForm).Assembly)
            ' Neither an empty command line nor an unknown mode writes anything to the error log.
            Assert.Equal(0, run.Run())
            Assert.Equal(0, run.Run("EXPORT"))
            Assert.Equal("", run.ErrorLog())
            Assert.Equal(0, run.Run("IMPORT", run.Folder & "missing.log"))
            Assert.Contains("file not found: " & run.Folder & "missing.log", run.ErrorLog())
        End Using
    End Sub

    <Fact>
    Public Sub OutAndInPairByHandle()
        Dim ds As DataSet = Read({Header, Start, Product, OutLine("alice", "1a", "09:00:00"), OutLine("alice", "2b", "09:05:00"),
                                  InLine("alice", "2b", "09:30:00"), InLine("alice", "1a", "10:00:00"), InLine("alice", "3c", "10:30:00")})
        ' Pairing follows the handle, not the order of lines, so 2b closes before 1a. The IN for
        ' 3c has no matching OUT and gives a row with only an in time.
        Assert.Equal({"alice|1a|03-04 09:00|03-04 10:00", "alice|2b|03-04 09:05|03-04 09:30", "alice|3c||03-04 10:30"}, Checkouts(ds))
    End Sub

    <Fact>
    Public Sub AOneCharacterLineIsSkipped()
        ' The one-character line between the OUT and the IN does not break their pairing.
        Dim ds As DataSet = Read({Header, Start, Product, OutLine("alice", "1a", "09:00:00"), "x", InLine("alice", "1a", "10:00:00")})
        Assert.Equal({"alice|1a|03-04 09:00|03-04 10:00"}, Checkouts(ds))
    End Sub

    <Fact>
    Public Sub RoamingCheckoutsEndAfterTheirRoamDaysAndRoamHandlesMakeNoRow()
        Dim ds As DataSet = Read({Header, Start, Product, OutLine("alice", "1a", "14:30:00", 3), OutLine("bob", "2b", "15:00:00", 3, 7)})
        ' The roam ends at midnight closing the third day after the checkout day: 03-04 plus 3
        ' days is 03-07, so the end is 03-08 00:00. bob's checkout with roam handle 7 produces no
        ' row.
        Assert.Equal({"alice|1a|03-04 14:30|03-08 00:00"}, Checkouts(ds))
        ' Feature usage counts the roaming checkout (Cur_roam 1); its end lies past the log, so no return yet.
        Assert.Equal({"03-04 14:30|1"}, ds.Tables("Log").Rows.Cast(Of DataRow).Select(Function(r) Time(r("DateAndTime")) & "|" & r("Cur_roam").ToString).ToArray)
    End Sub

    <Fact>
    Public Sub DenyLinesWithALastAttemptAreDenialsAndMakeNoCheckout()
        Dim ds As DataSet = Read({Header, Start, Product, OutLine("alice", "1a", "09:00:00"), DenyLine("bob", "0"), DenyLine("carol", "1"),
                                  InLine("alice", "1a", "10:00:00")})
        Assert.Equal({"alice|1a|03-04 09:00|03-04 10:00"}, Checkouts(ds))
        ' Only carol's DENY, whose last-attempt field is 1, becomes a denial. Product holds the
        ' name without its version.
        Assert.Equal({"carol|host-carol|solver"}, ds.Tables("Denials").Rows.Cast(Of DataRow).Select(Function(r) r("User").ToString & "|" & r("Host").ToString & "|" & r("Product").ToString).ToArray)
    End Sub

    <Fact>
    Public Sub IncrementalReadTakesOnlyCheckoutsAfterTheStoredRow()
        Dim lines() As String = {Header, Start, Product, OutLine("alice", "1a", "09:00:00"), InLine("alice", "1a", "10:00:00"), OutLine("carol", "2b", "10:15:00")}
        Dim lastRow As Long = 4
        Dim lastRowString As String = lines(3)
        ' complete is False and the stored row 4 matches lines(3), so reading resumes after the
        ' fourth line. alice's OUT is therefore not seen, and her IN yields a row with no out
        ' time.
        Dim ds As DataSet = Read(lines, False, lastRow, lastRowString)
        Assert.Equal({"alice|1a||03-04 10:00", "carol|2b|03-04 10:15|"}, Checkouts(ds))

        ' A stored row the log does not hold any more asks the caller to read the log again.
        Assert.Equal(6L, lastRow)
        Assert.Equal(lines(5), lastRowString)

        ' A stored row the log does not hold any more asks the caller to read the log again.
        lastRow = 4 : lastRowString = "OUT gone"
        Read(lines, False, lastRow, lastRowString)
        ' The position drops back to 0, and the returned marker string is stored in place of the
        ' last line read.
        Assert.Equal(0L, lastRow)
        Assert.Equal("FENROTOR World Re-read this log", lastRowString)
    End Sub

End Class
