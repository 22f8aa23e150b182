''' <summary>
''' The configurator's settings round trip and the other parts reading them, then the form's jobs clicked through
''' its own handlers against the SQL Server stand-in. The master config is the one beside the tests, as it is
''' beside the program when installed.
''' </summary>
Public Class ServiceConfiguratorTests
    ''' <summary>
    ''' Name that ReadDefaultConnectionString reports once UpdateInstancemdb has made the Access
    ''' file the default. The SQL login backend reports "ConnectionStringServer" and the Windows
    ''' backend reports "Connectionstring".
    ''' </summary>
    Private Const AccessName As String = "FENROTOR_FlexReport_Config.My.MySettings.FENROTORFlexReport_NET_ConnectionString"
    ''' <summary>
    ''' The test assembly's folder holds shipped.config and, after Configure, the three program
    ''' configs that are compared with the master config.
    ''' </summary>
    Private ReadOnly folder As String = AppDomain.CurrentDomain.BaseDirectory
    Private ReadOnly masterConfig As String = clsConfigurationSettings.MasterConfigPath()

    Public Sub New()
        ' xunit builds a new instance for each fact, so every test starts from shipped.config; the
        ' True overwrites whatever an earlier test wrote.
        File.Copy(Path.Combine(folder, "shipped.config"), masterConfig, True)
    End Sub

    <Fact>
    Public Sub Settings_of_each_backend_read_back_and_become_the_default()
        Dim conf As New clsServiceConfigurator
        ' The password holds a semicolon and a double quote (p;w"x), so the read-back shows the
        ' value survives connection-string quoting.
        conf.UpdateInstance("sa", "p;w""x", "127.0.0.1,1433", "Suite", String.Empty, "SQL")
        conf.ReadConfigValue(String.Empty)
        Assert.Equal({"127.0.0.1,1433", "Suite", "sa", "p;w""x"}, {conf.strSqlServerName, conf.strSqlDatabase, conf.strSqlUserId, conf.strSqlPassword})
        Assert.Equal("ConnectionStringServer", conf.ReadDefaultConnectionString())

        ' The user id is blank here, yet "sa" still reads back, so writing the Windows backend
        ' leaves the stored SQL login alone.
        conf.UpdateInstance(String.Empty, String.Empty, "host\inst", "Other", String.Empty, "Windows")
        conf.ReadConfigValue(String.Empty)
        Assert.Equal({"host\inst", "Other", "sa"}, {conf.strSqlWindowServerName, conf.strSqlWindowDatabase, conf.strSqlUserId})
        Assert.Equal("Connectionstring", conf.ReadDefaultConnectionString())

        conf.UpdateInstancemdb("/data/My Suite.mdb", String.Empty)
        ' A different Access path is passed here, and the path written by UpdateInstancemdb is the
        ' one read back.
        conf.ReadConfigValue("/elsewhere.mdb")
        Assert.Equal("/data/My Suite.mdb", conf.strAccessDbPath)
        Assert.Equal(AccessName, conf.ReadDefaultConnectionString())

        ' DSLS and RLM take the name of every child of connectionStrings.
        Dim doc As New XmlDocument
        doc.Load(masterConfig)
        ' After all three backends were written, the section must hold exactly three add elements,
        ' because DSLS and RLM treat every child as a connection.
        Dim children = doc.SelectSingleNode("configuration/connectionStrings").ChildNodes.OfType(Of XmlNode)().Where(Function(n) n.NodeType <> XmlNodeType.Whitespace)
        Assert.Equal({"add", "add", "add"}, children.Select(Function(n) n.Name))
    End Sub

    <Fact>
    Public Sub Other_parts_open_the_default_connection_the_configurator_wrote()
        ' Call is needed because VB cannot start a statement with a member call on a New
        ' expression.
        Call New clsServiceConfigurator().UpdateInstance(String.Empty, String.Empty, "127.0.0.1,1433", "Suite", String.Empty, "Windows")

        Dim settings As New clsConfigurationSettings
        Dim doc As New XmlDocument
        settings.loadConfigDoc(doc)
        Dim name As String = settings.ReadDefaultConnectionString()
        ' The XPath is built by concatenation; the default names read back in these tests contain
        ' no apostrophe.
        Dim written As New SqlConnectionStringBuilder(doc.SelectSingleNode("configuration/connectionStrings/add[@name='" & name & "']/@connectionString").Value)
        Assert.Equal({"127.0.0.1,1433", "Suite"}, {written.DataSource, written.InitialCatalog})
        Assert.True(written.IntegratedSecurity)

        ' The copies become the other programs' own configs: System.Configuration must accept the file.
        Dim map As New System.Configuration.ExeConfigurationFileMap With {.ExeConfigFilename = masterConfig}
        Dim config = System.Configuration.ConfigurationManager.OpenMappedExeConfiguration(map, System.Configuration.ConfigurationUserLevel.None)
        ' System.Configuration keeps the written string, which ends in ";", while the builder's
        ' normalised form has no trailing separator, so one is appended before comparing.
        Assert.Equal(written.ConnectionString & ";", config.ConnectionStrings.ConnectionStrings(name).ConnectionString)
    End Sub

    <Fact>
    Public Sub Sql_login_opens_configures_tests_and_exits()
        RunLikeTheProgram(AddressOf FormJobs.SqlLogin)
    End Sub

    <Fact>
    Public Sub Server_and_database_lists_come_from_the_server_and_a_refused_database_shows_the_servers_message()
        RunLikeTheProgram(AddressOf FormJobs.ServerLists)
    End Sub

    ''' <summary>
    ''' Runs a job of the form in an AppDomain laid out like the started program: its base folder ends with a
    ''' separator (the form appends file names to it) and its config file is the master config. The test runner's
    ''' domain has neither.
    ''' </summary>
    Private Sub RunLikeTheProgram(ByVal job As Action)
        ' TrimEnd and then append gives exactly one trailing separator, for example "/t/bin" and
        ' "/t/bin/" both become "/t/bin/".
        Dim setup As New AppDomainSetup With {
            .ApplicationBase = folder.TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar,
            .ConfigurationFile = masterConfig}
        Dim domain As AppDomain = AppDomain.CreateDomain("configurator", Nothing, setup)
        Try
            ' FormJobs is a MarshalByRefObject, so this is a proxy and Run executes inside the new
            ' domain.
            Dim jobs = CType(domain.CreateInstanceAndUnwrap(GetType(FormJobs).Assembly.FullName, GetType(FormJobs).FullName), FormJobs)
            Dim failure As String = jobs.Run(job)
            ' The failure comes back as text and is thrown again here, in the runner's domain.
            If failure IsNot Nothing Then Throw New Xunit.Sdk.XunitException(failure)
        Finally
            ' The domain is unloaded in Finally, so a failed job does not leave it alive.
            AppDomain.Unload(domain)
        End Try
    End Sub
End Class

''' <summary>The form's jobs, clicked through its own handlers on the shown form, in the program's domain.</summary>
Public NotInheritable Class FormJobs
    Inherits MarshalByRefObject

    ''' <summary>Runs the job in this domain; returns what went wrong, or Nothing (xunit's exceptions do not cross
    ''' domains).</summary>
    Public Function Run(ByVal job As Action) As String
        Try
            job()
            Return Nothing
        Catch ex As Exception
            ' ToString carries the type, message and stack trace back across the domain boundary
            ' as plain text.
            Return ex.ToString()
        End Try
    End Function
    ''' <summary>
    ''' These shared fields are set inside the new domain, so folder carries its trailing separator
    ''' and masterConfig follows that domain's layout.
    ''' </summary>
    Private Shared ReadOnly folder As String = AppDomain.CurrentDomain.BaseDirectory
    Private Shared ReadOnly masterConfig As String = clsConfigurationSettings.MasterConfigPath()

    ''' <summary>The form's control of that name (the form keeps its controls to itself).</summary>
    Private Shared Function Find(Of T As Control)(ByVal form As Form, ByVal name As String) As T
        ' Searches nested controls; Single throws if the name is missing or appears twice.
        Return CType(form.Controls.Find(name, True).Single(), T)
    End Function

    Public Shared Sub SqlLogin()
        Using sql As SqlStandIn = SqlStandIn.Start(), boxes As New MessageBoxes, form As New frmServiceConfigurator
            ' The form already exists but has not loaded; the config must be written before Show,
            ' whose Load reads it.
            sql.WriteSuiteConfig(masterConfig, "Suite")
            form.Show()
            Application.DoEvents()
            Dim database = Find(Of ComboBox)(form, "CmbDBName"), exitButton = Find(Of Button)(form, "btn_Cancel")
            Assert.True(Find(Of RadioButton)(form, "RdbSQLServer").Checked And Find(Of RadioButton)(form, "rdbSQL").Checked)
            Assert.Equal({sql.Server, "Suite", "flexreport", "flexreport"},
                         {Find(Of ComboBox)(form, "cmbDataServer").Text, database.Text, Find(Of TextBox)(form, "txtUserID").Text, Find(Of TextBox)(form, "txtPswd").Text})

            ' Answering No to the exit question must leave the form open.
            boxes.Answer = "No"
            Assert.Equal({"Do you want to Exit without Configure and Test DB Connection?"}, boxes.Click(exitButton))
            Assert.False(form.IsDisposed)

            boxes.Answer = "OK"
            database.Text = "Other"
            Assert.Equal({"Configured Successfully."}, boxes.Click(Find(Of Button)(form, "btnConfigure")))
            Dim written As String = File.ReadAllText(masterConfig)
            Assert.Contains("Initial Catalog=Other;", written)
            ' Configure copies the master config to each program's config, byte for byte.
            For Each copy As String In {"FENROTORFlexReport.exe.config", "Group Administrator.exe.config", "WildcardProcessing.exe.config"}
                Assert.Equal(written, File.ReadAllText(Path.Combine(folder, copy)))
            Next

            Assert.Equal({"Database Connection Succeeded"}, boxes.Click(Find(Of Button)(form, "btnTestConnection")))
            ' After a configure and a successful test, exit asks nothing and closes the form.
            Assert.Empty(boxes.Click(exitButton))
            Assert.True(form.IsDisposed)
        End Using
    End Sub

    Public Shared Sub ServerLists()
        Using sql As SqlStandIn = SqlStandIn.Start(), boxes As New MessageBoxes, form As New frmServiceConfigurator
            sql.WriteSuiteConfig(masterConfig, "Suite")
            ' Opening Suite first makes the test fail early if the database cannot be reached,
            ' before the list checks depend on it.
            Using con As New SqlConnection(sql.ConnectionString("Suite"))
                con.Open()
            End Using
            form.Show()
            Application.DoEvents()
            Dim server = Find(Of ComboBox)(form, "cmbDataServer"), database = Find(Of ComboBox)(form, "CmbDBName")
            Dim loadDatabases = Find(Of Button)(form, "btnConnectServer")

            Assert.Empty(boxes.Click(Find(Of Button)(form, "btnRefreshServer")))
            Assert.Equal({sql.Server}, CType(server.DataSource, DataTable).Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("Name"))))
            Assert.Empty(boxes.Click(loadDatabases))
            Assert.Equal({"Suite"}, database.Items.Cast(Of String)())

            server.DataSource = Nothing
            server.Text = String.Empty
            ' With the list unbound and the text empty, loading databases is refused with this
            ' message.
            Assert.Equal({"Please select a server first"}, boxes.Click(loadDatabases))

            server.Text = sql.Server
            database.Text = "no/such"
            ' Configure does not check the database name, so the refusal only shows up when the
            ' connection is tested.
            Assert.Equal({"Configured Successfully."}, boxes.Click(Find(Of Button)(form, "btnConfigure")))
            Dim refused As List(Of String) = boxes.Click(Find(Of Button)(form, "btnTestConnection"))
            Assert.Equal(1, refused.Count)
            Assert.StartsWith("Cannot open database ""no/such""", refused(0))
        End Using
    End Sub
End Class
