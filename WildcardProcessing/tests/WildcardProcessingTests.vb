''' <summary>
''' Runs WildcardProcessing.exe under mono against a SQL database and checks that its wildcard rules
''' add exactly the matching rows to four junction tables, that a second run adds none, and that
''' registry DebugLog values send error and debug logs to the temp folder. StandInFixture starts one
''' SqlStandIn that every test in the class shares through IClassFixture, and disposes it
''' afterwards. Each test instance makes a fresh work folder with install, temp and registry
''' subfolders, then copies three files into install from the folder named by the InstallDir
''' assembly metadata. A test seeds rows with Exec, writes the program's config, and may write a
''' registry values.xml. RunProgram then starts the process, and Rows reads the results back as
''' sorted strings.
''' </summary>
Public NotInheritable Class StandInFixture
    Implements IDisposable

    Public ReadOnly Sql As SqlStandIn = SqlStandIn.Start()

    Public Sub Dispose() Implements IDisposable.Dispose
        Sql.Dispose()
    End Sub
End Class

''' <summary>
''' Runs WildcardProcessing.exe as a user would (MainForm_Load ends the process with End), from a temporary copy
''' of the install folder with its WildcardProcessing.exe.config beside it, under Mono with its own temp folder and
''' its own (empty) registry.
''' </summary>
Public Class WildcardProcessingTests
    Implements IClassFixture(Of StandInFixture), IDisposable

    Private ReadOnly sql As SqlStandIn
    ''' <summary>
    ''' The GUID keeps each test's files apart from every other instance's.
    ''' </summary>
    Private ReadOnly work As String = Path.Combine(Path.GetTempPath(), "wildcardprocessing-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly install As String = Path.Combine(work, "install")
    Private ReadOnly temp As String = Path.Combine(work, "temp")
    Private ReadOnly registry As String = Path.Combine(work, "registry")

    Public Sub New(fixture As StandInFixture)
        sql = fixture.Sql
        Directory.CreateDirectory(install)
        Directory.CreateDirectory(temp)
        Directory.CreateDirectory(registry)
        ' First throws if the test assembly carries no InstallDir metadata.
        Dim installDir = GetType(WildcardProcessingTests).Assembly.GetCustomAttributes(Of AssemblyMetadataAttribute)().First(Function(a) a.Key = "InstallDir").Value
        For Each file In {"WildcardProcessing.exe", "GroupAdminWildCard_DLL.dll", "Microsoft.Practices.EnterpriseLibrary.Data.dll"}
            System.IO.File.Copy(Path.Combine(installDir, file), Path.Combine(install, file))
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            ' An IOException during cleanup is ignored, so deleting the folder cannot fail a test
            ' that passed.
            Directory.Delete(work, True)
        Catch ex As IOException
        End Try
    End Sub

    <Fact>
    Public Sub Run_AddsExactlyTheMatchingRows_AndASecondRunAddsNothing()
        ' A fresh name of "wp" plus 12 hex digits keeps rows from other runs out of this test.
        Dim db = "wp" & Guid.NewGuid().ToString("N").Substring(0, 12)
        Exec(db, "INSERT INTO tblGroups (GroupName) VALUES (@p0)", "Engineers")
        Exec(db, "INSERT INTO tblHostGroups (HostGroupName) VALUES (@p0)", "Lab")
        Exec(db, "INSERT INTO tblAppName (AppName) VALUES (@p0)", "CADRA")
        Exec(db, "INSERT INTO tblAppName (AppName) VALUES (@p0)", "ACAD")
        Exec(db, "INSERT INTO tblUserDetails (UserName) VALUES (@p0)", "john")
        Exec(db, "INSERT INTO tblUserDetails (UserName) VALUES (@p0)", "joan")
        Exec(db, "INSERT INTO tblHostDetails (HostName, HostIPv4) VALUES (@p0, @p1)", "ws1", "10.0.0.7")
        Exec(db, "INSERT INTO tblHostDetails (HostName, HostIPv4) VALUES (@p0, @p1)", "ws2", "10.0.1.7")
        Exec(db, "INSERT INTO tblServerNames (ServerName) VALUES (@p0)", "flicserver")
        Exec(db, "INSERT INTO tblServerNames (ServerName) VALUES (@p0)", "db01")
        Exec(db, "INSERT INTO tblWildcard (ItemType, Wildcard, ItemGroup) VALUES (@p0, @p1, @p2)", "Feature", "CAD*", "CAD tools")
        Exec(db, "INSERT INTO tblWildcard (ItemType, Wildcard, ItemGroup) VALUES (@p0, @p1, @p2)", "User", "j?hn", "Engineers")
        Exec(db, "INSERT INTO tblWildcard (ItemType, Wildcard, ItemGroup) VALUES (@p0, @p1, @p2)", "HostIPv4", "10.0.0.*", "Lab")
        Exec(db, "INSERT INTO tblWildcard (ItemType, Wildcard, ItemGroup) VALUES (@p0, @p1, @p2)", "Server", "*lic*", "Licence servers")
        ' User and host junctions store group ids, so the ids are read back; the app and server
        ' junctions store group names instead.
        Dim groupId = Rows(db, "SELECT GroupId FROM tblGroups").Single()
        Dim hostGroupId = Rows(db, "SELECT HostGroupId FROM tblHostGroups").Single()
        sql.WriteSuiteConfig(Path.Combine(install, "WildcardProcessing.exe.config"), db)

        ' The second run must leave exactly the same single rows, so re-running must not insert
        ' duplicates.
        For run = 1 To 2
            RunProgram()

            Assert.Equal({"CADRA|CAD tools"}, Rows(db, "SELECT AppName, AppGroupName FROM tblAppGroupsJunction"))
            Assert.Equal({"john|" & groupId}, Rows(db, "SELECT UserName, GroupId FROM tblUserNameGroup"))
            Assert.Equal({"ws1|" & hostGroupId}, Rows(db, "SELECT HostName, HostGroupId FROM tblUserNameHostGroup"))
            Assert.Equal({"flicserver|Licence servers"}, Rows(db, "SELECT ServerName, ServerGroupName FROM tblServerGroupsJunction"))
        Next
        ' A successful run writes no error log.
        Assert.False(System.IO.File.Exists(Path.Combine(temp, "FENROTORFlexReport.log")))
    End Sub

    <Fact>
    Public Sub Run_WithTheDatabaseUnreachable_LogsTheErrorToTheTempFolderAndEnds()
        ' A port nobody listens on.
        Dim probe = New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        ' Port 0 lets the OS pick a free port; stopping the listener leaves nothing on it.
        Dim closedPort = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Dim config = Path.Combine(install, "WildcardProcessing.exe.config")
        sql.WriteSuiteConfig(config, "FlexReport")
        ' The server address is swapped for the closed port, with Connect Timeout=3 so the failure
        ' comes within seconds.
        System.IO.File.WriteAllText(config, System.IO.File.ReadAllText(config).Replace(sql.Server, "127.0.0.1," & closedPort & ";Connect Timeout=3"))
        ' DebugLog on and no temp value: both logs go to the temp folder.
        Dim key = Path.Combine(registry, "LocalMachine", "software", "fenrotor world", "fenrotor flexreport core")
        Directory.CreateDirectory(key)
        System.IO.File.WriteAllText(Path.Combine(key, "values.xml"), "<values>" & vbLf & "<value name=""DebugLog""" & vbLf & "type=""int"">-1</value>" & vbLf & "</values>" & vbLf)

        RunProgram()

        Assert.Contains("Error WildcardProcessing: ", System.IO.File.ReadAllText(Path.Combine(temp, "FENROTORFlexReport.log")))
        ' The DLL's own debug lines land there as well.
        Assert.Contains("GroupAdminWildcardProcess started", System.IO.File.ReadAllText(Path.Combine(temp, "FENROTORFlexReportDebug.log")))
        Assert.Contains(" WildcardProcessing started", System.IO.File.ReadAllText(Path.Combine(temp, "FENROTORFlexReportDebug.log")))
    End Sub

    <Fact>
    Public Sub Run_WithDebugLogOne_WritesTheProgramsOwnDebugLines()
        ' DebugLog 1 turns the DLL's debug log on; the program's own lines come with it.
        sql.WriteSuiteConfig(Path.Combine(install, "WildcardProcessing.exe.config"), "wp" & Guid.NewGuid().ToString("N").Substring(0, 12))
        Dim key = Path.Combine(registry, "LocalMachine", "software", "fenrotor world", "fenrotor flexreport core")
        Directory.CreateDirectory(key)
        ' Same key layout as above, this time with DebugLog 1.
        System.IO.File.WriteAllText(Path.Combine(key, "values.xml"), "<values>" & vbLf & "<value name=""DebugLog""" & vbLf & "type=""int"">1</value>" & vbLf & "</values>" & vbLf)

        RunProgram()

        Dim debugLog = System.IO.File.ReadAllText(Path.Combine(temp, "FENROTORFlexReportDebug.log"))
        Assert.Contains("GroupAdminWildcardProcess ended", debugLog)
        Assert.Contains(" WildcardProcessing started", debugLog)
        Assert.Contains(" WildcardProcessing ended", debugLog)
    End Sub

    ''' <summary>Starts the program and waits for it to end by itself.</summary>
    Private Sub RunProgram()
        ' The working directory is install, so the program finds WildcardProcessing.exe.config
        ' beside it.
        Dim psi = New ProcessStartInfo("mono", "WildcardProcessing.exe") With {
            .WorkingDirectory = install,
            .UseShellExecute = False
        }
        psi.EnvironmentVariables("TMPDIR") = temp
        psi.EnvironmentVariables("MONO_REGISTRY_PATH") = registry
        ' TMPDIR redirects the program's temp folder, and MONO_REGISTRY_PATH its registry, into
        ' this test's work folder.
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        Using program = Process.Start(psi)
            ' Waits at most 120000 ms (two minutes); a hung process is killed before the assertion
            ' fails.
            Dim ended = program.WaitForExit(120000)
            If Not ended Then program.Kill()
            Assert.True(ended, "WildcardProcessing did not end")
        End Using
    End Sub

    Private Sub Exec(db As String, text As String, ParamArray values As Object())
        Using connection = New SqlConnection(sql.ConnectionString(db)), command = New SqlCommand(text, connection)
            For i = 0 To values.Length - 1
                ' The values bind to @p0, @p1 and so on in order, with AddWithValue inferring each
                ' SQL type.
                command.Parameters.AddWithValue("@p" & i, values(i))
            Next
            connection.Open()
            command.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>The rows of a query, each as its columns joined by "|", sorted.</summary>
    Private Function Rows(db As String, query As String) As List(Of String)
        Dim result = New List(Of String)
        Using connection = New SqlConnection(sql.ConnectionString(db)), command = New SqlCommand(query, connection)
            connection.Open()
            Using reader = command.ExecuteReader()
                While reader.Read()
                    ' Convert.ToString turns DBNull into "" and numbers into text, so a row such
                    ' as ("john", 5) becomes "john|5".
                    result.Add(String.Join("|", Enumerable.Range(0, reader.FieldCount).Select(Function(i) Convert.ToString(reader.GetValue(i)))))
                End While
            End Using
        End Using
        ' An ordinal sort makes the comparison independent of the order the query returns rows in.
        result.Sort(StringComparer.Ordinal)
        Return result
    End Function
End Class
