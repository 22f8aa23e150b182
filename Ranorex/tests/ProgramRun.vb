''' <summary>
''' Runs one of the log importers (DSLS, RLM, Ranorex) as a user does: the built exe under Mono, from a
''' temp folder holding a copy of it and a master config that points at a fresh SQL Server stand-in.
''' The run gets a registry of its own (MONO_REGISTRY_PATH); its "temp" value sends the programs' logs
''' and work copies into the run's folder. Linked into the three parts' test projects.
''' </summary>
Public NotInheritable Class ProgramRun
    Implements IDisposable

    Public Const Database As String = "FlexReport"
    Public ReadOnly Sql As SqlStandIn
    Public ReadOnly Folder As String
    Private ReadOnly sExe As String
    Private ReadOnly regValues As New Dictionary(Of String, Object)

    Public Sub New(ByVal program As Reflection.Assembly)
        Folder = Path.Combine(Path.GetTempPath(), "flexreport-run-" & Guid.NewGuid().ToString("N")) & "/"
        Directory.CreateDirectory(Folder)
        sExe = Path.Combine(Folder, Path.GetFileName(program.Location))
        File.Copy(program.Location, sExe)
        Sql = SqlStandIn.Start()
        Sql.WriteSuiteConfig(Path.Combine(Folder, "FENROTOR FlexReport Config.exe.config"), Database)
        SetRegistry("temp", Folder)
    End Sub

    ''' <summary>Writes a value of HKLM\SOFTWARE\FENROTOR World\FENROTOR FlexReport Core in Mono's file format.</summary>
    Public Sub SetRegistry(ByVal name As String, ByVal value As Object)
        regValues(name) = value
        Dim values As New XElement("values")
        For Each kv In regValues
            If TypeOf kv.Value Is String() Then
                values.Add(New XElement("value", New XAttribute("name", kv.Key), New XAttribute("type", "string-array"),
                                        CType(kv.Value, String()).Select(Function(s) New XElement("string", s))))
            Else
                values.Add(New XElement("value", New XAttribute("name", kv.Key), New XAttribute("type", "string"), kv.Value.ToString))
            End If
        Next
        Directory.CreateDirectory(RegistryKeyFolder)
        values.Save(Path.Combine(RegistryKeyFolder, "values.xml"))
    End Sub

    ''' <summary>A string-array value as the program left it in the registry.</summary>
    Public Function RegistryArray(ByVal name As String) As String()
        Return XElement.Load(Path.Combine(RegistryKeyFolder, "values.xml")).Elements("value").
            Single(Function(v) v.@name = name).Elements("string").Select(Function(s) s.Value).ToArray
    End Function

    Private ReadOnly Property RegistryKeyFolder As String
        Get
            Return Path.Combine(Folder, "registry", "LocalMachine", "software", "fenrotor world", "fenrotor flexreport core")
        End Get
    End Property

    ''' <summary>Runs the program with these arguments and returns its exit code.</summary>
    Public Function Run(ByVal ParamArray args() As String) As Integer
        Dim psi As New ProcessStartInfo("mono", String.Join(" ", {sExe}.Concat(args).Select(Function(a) """" & a & """")))
        psi.UseShellExecute = False
        psi.WorkingDirectory = Folder
        psi.EnvironmentVariables("MONO_REGISTRY_PATH") = Path.Combine(Folder, "registry")
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        Using p As Process = Process.Start(psi)
            If Not p.WaitForExit(120000) Then p.Kill() : Throw New TimeoutException(sExe & " did not end")
            Return p.ExitCode
        End Using
    End Function

    ''' <summary>The program's error log (FENROTORFlexReport.log), or "" when nothing was logged.</summary>
    Public Function ErrorLog() As String
        Dim f As String = Path.Combine(Folder, "FENROTORFlexReport.log")
        Return If(File.Exists(f), File.ReadAllText(f), "")
    End Function

    ''' <summary>The rows of a query on the stand-in's database, each row's values joined with "|".</summary>
    Public Function Rows(ByVal query As String) As List(Of String)
        Dim result As New List(Of String)
        Using conn As New SqlConnection(Sql.ConnectionString(Database))
            conn.Open()
            Using cmd As New SqlCommand(query, conn), reader As SqlDataReader = cmd.ExecuteReader()
                While reader.Read()
                    result.Add(String.Join("|", Enumerable.Range(0, reader.FieldCount).Select(Function(i) Format(reader(i)))))
                End While
            End Using
        End Using
        Return result
    End Function

    Private Shared Function Format(ByVal value As Object) As String
        If TypeOf value Is Date Then Return CDate(value).ToString("yyyy-MM-dd HH:mm")
        Return value.ToString
    End Function

    ''' <summary>Writes a text file in the run's folder and returns its path.</summary>
    Public Function WriteFile(ByVal name As String, ByVal ParamArray lines() As String) As String
        Dim f As String = Path.Combine(Folder, name)
        Directory.CreateDirectory(Path.GetDirectoryName(f))
        File.WriteAllLines(f, lines)
        Return f
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Sql.Dispose()
        Try
            Directory.Delete(Folder, True)
        Catch
        End Try
    End Sub
End Class
