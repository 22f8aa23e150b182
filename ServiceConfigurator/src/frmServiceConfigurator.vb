' Lets a user choose between an Access database file and a SQL Server database (SQL or Windows
' login), store that choice through clsServiceConfigurator, and prove it by opening a connection.
' The radio handlers call ReadConfigValue and then reload the server, database and credential
' fields from the configurator object. SMO supplies the list of visible SQL Server instances and,
' once connected, the user databases on the chosen one. Configure writes the settings, copies the
' configurator's config file over three other executables' config files, and records success in
' blnConfigure and in a Configure value under HKEY_CURRENT_USER. Editing the path or reloading the
' server list sets both back to false, and Test Connection and the close handlers read that
' registry value, so Configure must come before a test.
Imports Microsoft.Win32
Imports System.Xml
Imports System.Data.sqlclient
Imports System.Data.oledb
Imports System.IO
Imports System.Data.SqlTypes
Imports System.Data.DataTable
Imports System.Windows.Forms
Imports Microsoft.SqlServer.Management.Smo
Imports Microsoft.SqlServer.Management.Common
Imports System.ServiceProcess
Imports System.Text.RegularExpressions
''' <summary>
''' Form that drives the whole configuration; the Boolean fields below carry progress between button
''' clicks, because each step is a separate event.
''' </summary>
Public Class frmServiceConfigurator
    ''' <summary>
    ''' Holds the settings the form reads back through its strSql* and strAccessDbPath fields.
    ''' </summary>
    Dim objServiceConfigurator As New clsServiceConfigurator
    Dim iProcPriority As Int32
    ''' <summary>
    ''' Replaced on each connect by ConnectDatabase; ListDatabasesInServer enumerates m_Server, so
    ''' it must run after a successful ConnectDatabase.
    ''' </summary>
    Dim m_ServerConnection As New ServerConnection
    Dim m_Server As New Server
    ''' <summary>
    ''' True only after btnConfigure_Click or a successful test in this session; any edit that
    ''' writes "false" to the registry also clears it.
    ''' </summary>
    Dim blnConfigure As Boolean = False
    ''' <summary>
    ''' Mirror of the registry value Configure, re-read at the start of each handler that needs it
    ''' rather than cached.
    ''' </summary>
    Dim strConfiguredOrNot As String = String.Empty
    Dim blnStartService As Boolean = False
    Dim _connectionString As String = String.Empty
    ''' <summary>
    ''' Set only by a successful btnTestConnection_Click; the close prompts depend on it.
    ''' </summary>
    Dim blnTestDBCon As Boolean = False
    Dim blnTestServiceConnection As Boolean = False

    Private Sub frmServiceConfigurator_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Holds the name of a connection-string entry; each of the three names below selects a
        ' provider mode, and btnTestConnection_Click looks up the same three names. Any other name
        ' leaves the radio buttons as set on the next line.
        Dim strDefaultConnection As String = objServiceConfigurator.ReadDefaultConnectionString

        ' Checking this raises rdbWindows_CheckedChanged, which fills the server and database
        ' boxes before the branches below may overwrite them.
        rdbWindows.Checked = True


        If strDefaultConnection = "FENROTOR_FlexReport_Config.My.MySettings.FENROTORFlexReport_NET_ConnectionString" Then

            Dim strDefaultAccessPath As String = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles) + "\FENROTOR World\FENROTOR FlexReport\FENROTORFlexReport.NET.mdb"
            rdbMsAccess.Checked = True
            objServiceConfigurator.ReadConfigValue(txtDBName.Text)

            Dim strAccessDb As String = txtDBName.Text
            ' An empty stored path or a file that no longer exists falls back to the fixed file
            ' under Program Files, e.g. an empty value gives the ProgramFiles folder joined with
            ' the fixed relative path.
            If Not String.IsNullOrEmpty(strAccessDb) Then
                If File.Exists(strAccessDb) = True Then
                    txtDBName.Text = strAccessDb
                Else
                    strAccessDb = strDefaultAccessPath
                End If
            Else
                strAccessDb = strDefaultAccessPath

            End If

            txtDBName.Text = strAccessDb

        ElseIf strDefaultConnection = "ConnectionStringServer" Then
            ' rdbSQL selects SQL login, so the user ID and password boxes are filled from the
            ' configurator's strSql* values.
            RdbSQLServer.Checked = True
            rdbSQL.Checked = True
            txtDBName.Text = String.Empty
            cmbDataServer.Text = objServiceConfigurator.strSqlServerName
            CmbDBName.Text = objServiceConfigurator.strSqlDatabase
            txtUserID.Text = objServiceConfigurator.strSqlUserId
            txtPswd.Text = objServiceConfigurator.strSqlPassword


        ElseIf strDefaultConnection = "Connectionstring" Then
            RdbSQLServer.Checked = True
            ' Windows login keeps the credential boxes empty and reads the separate strSqlWindow*
            ' server and database values.
            rdbWindows.Checked = True
            txtDBName.Text = String.Empty
            cmbDataServer.Text = objServiceConfigurator.strSqlWindowServerName
            CmbDBName.Text = objServiceConfigurator.strSqlWindowDatabase


        End If
        'Remove enclosing "" from the path, otherwise the access db connection fails.
        txtDBName.Text = txtDBName.Text.Trim(""""c)

    End Sub

    Private Sub rdbSQL_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdbSQL.CheckedChanged
        ' Tests rdbWindows rather than rdbSQL, so this handler and rdbWindows_CheckedChanged run
        ' the same branch. When the pair toggles, both events fire and the fields are loaded twice
        ' with the same result.
        If rdbWindows.Checked.Equals(True) Then
            ' Integrated login uses the current Windows account, so the credential boxes are
            ' disabled and cleared. Server and database come from the strSqlWindow* values, which
            ' are kept apart from the strSqlServerName/strSqlDatabase pair used for SQL login.
            txtUserID.Enabled = False
            txtPswd.Enabled = False
            objServiceConfigurator.ReadConfigValue(txtDBName.Text)
            txtUserID.Text = String.Empty
            txtPswd.Text = String.Empty
            txtDBName.Text = String.Empty
            cmbDataServer.Text = objServiceConfigurator.strSqlWindowServerName
            CmbDBName.Text = objServiceConfigurator.strSqlWindowDatabase
        Else
            txtUserID.Enabled = True
            txtPswd.Enabled = True
            objServiceConfigurator.ReadConfigValue(txtDBName.Text)
            txtDBName.Text = String.Empty
            cmbDataServer.Text = objServiceConfigurator.strSqlServerName
            CmbDBName.Text = objServiceConfigurator.strSqlDatabase
            txtUserID.Text = objServiceConfigurator.strSqlUserId
            txtPswd.Text = objServiceConfigurator.strSqlPassword
        End If

    End Sub


    Private Sub rdbWindows_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdbWindows.CheckedChanged
        ' Same body as rdbSQL_CheckedChanged; a change to one must be made in both.
        If rdbWindows.Checked.Equals(True) Then
            txtUserID.Enabled = False
            txtPswd.Enabled = False
            objServiceConfigurator.ReadConfigValue(txtDBName.Text)
            txtUserID.Text = String.Empty
            txtPswd.Text = String.Empty
            txtDBName.Text = String.Empty
            cmbDataServer.Text = objServiceConfigurator.strSqlWindowServerName
            CmbDBName.Text = objServiceConfigurator.strSqlWindowDatabase
        Else
            txtUserID.Enabled = True
            txtPswd.Enabled = True
            objServiceConfigurator.ReadConfigValue(txtDBName.Text)
            txtDBName.Text = String.Empty
            cmbDataServer.Text = objServiceConfigurator.strSqlServerName
            CmbDBName.Text = objServiceConfigurator.strSqlDatabase
            txtUserID.Text = objServiceConfigurator.strSqlUserId
            txtPswd.Text = objServiceConfigurator.strSqlPassword
        End If

    End Sub

    Private Sub RdbSQLServer_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RdbSQLServer.CheckedChanged

        ' Runs on both check and uncheck of this radio, because only the field loading below tests
        ' Checked.
        GrpAccess.Enabled = False
        GrpSql.Enabled = True
        txtDBName.Text = String.Empty
        If RdbSQLServer.Checked = True Then
            txtUserID.Enabled = True
            txtPswd.Enabled = True
            objServiceConfigurator.ReadConfigValue(txtDBName.Text)
            txtDBName.Text = String.Empty
            cmbDataServer.Text = objServiceConfigurator.strSqlServerName
            CmbDBName.Text = objServiceConfigurator.strSqlDatabase
            txtUserID.Text = objServiceConfigurator.strSqlUserId
            txtPswd.Text = objServiceConfigurator.strSqlPassword
        End If

        ' Runs after the SQL-login block, so when Windows login is selected it overwrites the
        ' server and database just loaded and clears the credentials again.
        If rdbWindows.Checked = True Then
            txtUserID.Enabled = False
            txtPswd.Enabled = False
            objServiceConfigurator.ReadConfigValue(txtDBName.Text)
            txtUserID.Text = String.Empty
            txtPswd.Text = String.Empty
            txtDBName.Text = String.Empty
            cmbDataServer.Text = objServiceConfigurator.strSqlWindowServerName
            CmbDBName.Text = objServiceConfigurator.strSqlWindowDatabase
        End If
    End Sub

    Private Sub rdbMsAccess_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdbMsAccess.CheckedChanged
        ' Also runs when this radio is unchecked, because Checked is not tested here.
        GrpAccess.Enabled = True
        GrpSql.Enabled = False
        objServiceConfigurator.ReadConfigValue(txtDBName.Text)
        ' Setting the path raises txtDBName_TextChanged, which marks the configuration stale.
        txtDBName.Text = objServiceConfigurator.strAccessDbPath
        cmbDataServer.Text = String.Empty
        CmbDBName.Text = String.Empty
        txtUserID.Text = String.Empty
        txtPswd.Text = String.Empty
    End Sub

    Private Sub cmbDataServer_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbDataServer.SelectedIndexChanged
        ' The database names belong to the previously selected server; the list is rebuilt by
        ' ConnectToServer when the database drop-down opens.
        CmbDBName.Items.Clear()
    End Sub

    Private Sub Btn_BrowseFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Btn_BrowseFile.Click
        Cursor.Current = Cursors.WaitCursor
        OpenFileDialog1.Filter = "mdb Files(*.mdb)|*.mdb|accdb Files(*.accdb)|*.accdb"
        ' Allows a path to a file that does not exist yet to be entered.
        OpenFileDialog1.CheckFileExists = False
        OpenFileDialog1.FileName = ""
        OpenFileDialog1.Title = "Database selection"

        Try
            ' The current path's folder is used only when the text names an .mdb or .accdb file;
            ' otherwise the dialog opens in the executable's folder. Path.GetDirectoryName throws
            ' on invalid characters, which the outer Catch reports.
            If txtDBName.Text.Contains(".mdb") = True Or txtDBName.Text.Contains(".accdb") = True Then
                OpenFileDialog1.InitialDirectory = Path.GetDirectoryName(txtDBName.Text)
            Else
                OpenFileDialog1.InitialDirectory = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location)

            End If

            If OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
                txtDBName.Text = OpenFileDialog1.FileName
            End If
            ' Runs even when the dialog is cancelled, so Test Connection will ask for Configure
            ' again.
            blnConfigure = False
            Try
                Dim regKey As RegistryKey
                regKey = Registry.CurrentUser
                Dim addSubKey As RegistryKey = regKey.CreateSubKey("SOFTWARE\\FENROTOR World\\FENROTOR FlexReport\\Configured")
                addSubKey.SetValue("Configure", "false")
            Catch ex As Exception
                MessageBox.Show(Me, ex.Message, "FENROTOR FlexReport", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

        Catch ex As Exception
            MessageBox.Show(Me, ex.Message, "FENROTOR FlexReport", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub


    Private Sub txtDBName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDBName.TextChanged
        ' Any change to the path, including those made by Load and the radio handlers, marks the
        ' configuration stale in memory and in the Configure registry value that
        ' btnTestConnection_Click and the close handlers read.
        blnConfigure = False
        Try
            Dim regKey As RegistryKey
            regKey = Registry.CurrentUser
            Dim addSubKey As RegistryKey = regKey.CreateSubKey("SOFTWARE\\FENROTOR World\\FENROTOR FlexReport\\Configured")
            addSubKey.SetValue("Configure", "false")
            addSubKey.Close()
        Catch ex As Exception
            MessageBox.Show(Me, ex.Message, "FENROTOR FlexReport", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnRefreshServer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRefreshServer.Click
        Try

            Me.Cursor = Cursors.WaitCursor
            ' EnumAvailableSqlServers(False) searches the network, not only the local machine, and
            ' returns a table whose Name column serves as both display and value. The search can
            ' be slow, hence the wait cursor.
            Dim dataTable As DataTable = SmoApplication.EnumAvailableSqlServers(False)
            cmbDataServer.DataSource = dataTable
            cmbDataServer.DisplayMember = "Name"
            cmbDataServer.ValueMember = "Name"
            ' A new server list means the stored configuration may no longer match, so it is
            ' marked unconfigured.
            blnConfigure = False
            Try
                Dim regKey As RegistryKey
                regKey = Registry.CurrentUser
                Dim addSubKey As RegistryKey = regKey.CreateSubKey("SOFTWARE\\FENROTOR World\\FENROTOR FlexReport\\Configured")
                addSubKey.SetValue("Configure", "false")
            Catch ex As Exception
                MessageBox.Show(Me, ex.Message, "FENROTOR FlexReport", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

            Me.Cursor = Cursors.Default

        Catch ex As Exception
            Me.Cursor = Cursors.Default
            MessageBox.Show(Me, ex.Message, "FENROTOR FlexReport", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnConnectServer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConnectServer.Click
        Call ConnectToServer()

    End Sub
    ''' <summary>
    ''' Builds the SMO server through ConnectDatabase and then fills the database list. An empty
    ''' result string means continue, and any other string is shown to the user. It is called from
    ''' the Connect button and from each opening of the database drop-down.
    ''' </summary>
    Private Sub ConnectToServer()
        Me.Cursor = Cursors.WaitCursor
        Try
            If Not String.IsNullOrEmpty(cmbDataServer.Text) Then
                Dim strResult As String = ConnectDatabase()

                If String.IsNullOrEmpty(strResult) Then
                    ' SMO connects only when Databases is first enumerated, so a wrong server name
                    ' or login shows up here as an exception, which the Catch below reports.
                    ListDatabasesInServer()
                Else
                    MessageBox.Show(Me, strResult, "SQL Authetication", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Me.Cursor = Cursors.Default
                    Exit Sub
                End If
            Else
                Me.Cursor = Cursors.Default
                MessageBox.Show(Me, "Please select a server first", "Server not selected", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

        Catch ex As Exception
            Me.Cursor = Cursors.Default
            MessageBox.Show(Me, ex.Message, "SQL Authetication", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
        Me.Cursor = Cursors.Default
    End Sub
    ''' <summary>
    ''' Returns an empty string when a server name is present and a message only when it is empty.
    ''' Creating the Server object does not open a connection, so an empty result does not mean the
    ''' login works.
    ''' </summary>
    Private Function ConnectDatabase() As String
        Dim strResult As String = String.Empty
        If cmbDataServer.Text <> String.Empty Then
            Try
                m_ServerConnection = New ServerConnection(cmbDataServer.Text)
                If rdbWindows.Checked = True Then
                    ' LoginSecure True uses the current Windows account; the other branch sends
                    ' the typed login and password.
                    m_ServerConnection.LoginSecure = True
                    m_Server = New Server(m_ServerConnection)
                Else
                    m_ServerConnection.LoginSecure = False
                    m_ServerConnection.Login = txtUserID.Text
                    m_ServerConnection.Password = txtPswd.Text
                    m_Server = New Server(m_ServerConnection)
                    strResult = String.Empty
                End If
            Catch ex As Exception
            End Try
        Else
            strResult = "No server selected"
        End If
        Return (strResult)
    End Function
    Sub ListDatabasesInServer()
        'Populate the database combo box with the database names
        Me.CmbDBName.Items.Clear()
        For Each db As Database In m_Server.Databases
            ' Skips system databases, so only user databases can be chosen.
            If Not db.IsSystemObject Then
                CmbDBName.Items.Add(db.Name)
            End If
        Next db
        'Select the first item automatically
        If CmbDBName.Items.Count > 0 Then
            ' Selecting index 0 fills CmbDBName.Text, which btnConfigure_Click passes to
            ' UpdateInstance.
            CmbDBName.SelectedIndex = 0
        End If
    End Sub

    Private Sub btnConfigure_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConfigure.Click
        Dim strConfigFileName As String = String.Empty

        Try
            ' A failure here is reported, but Configure still goes on with the values on screen.
            objServiceConfigurator.ReadConfigValue(txtDBName.Text)
        Catch ex As Exception
            MessageBox.Show(Me, ex.Message, "FENROTOR FlexReport", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
        ' GrpSql.Enabled, not a radio button, decides between SQL Server and Access. The last
        ' argument, "SQL" or "Windows", tells UpdateInstance which login type to store.
        If GrpSql.Enabled = True Then
            If rdbSQL.Checked = True Then
                objServiceConfigurator.UpdateInstance(txtUserID.Text, txtPswd.Text, cmbDataServer.Text, CmbDBName.Text, String.Empty, "SQL")
            Else
                objServiceConfigurator.UpdateInstance(txtUserID.Text, txtPswd.Text, cmbDataServer.Text, CmbDBName.Text, String.Empty, "Windows")
            End If
        ElseIf txtDBName.Text <> String.Empty Then
            Try
                objServiceConfigurator.UpdateInstancemdb(txtDBName.Text, String.Empty)
            Catch ex As Exception
                MessageBox.Show(Me, ex.Message, "FENROTOR FlexReport", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Try
        Else
            MessageBox.Show(Me, "Select Access Database", "FENROTOR FlexReport", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        ' Copies the configurator's own config file over the config files of three other
        ' executables in the same folder, overwriting them, so they all read the connection
        ' strings just written. An exception from these copies is not caught in this handler.
        My.Computer.FileSystem.CopyFile( _
            System.AppDomain.CurrentDomain.BaseDirectory & "FENROTOR FlexReport Config.exe.config", _
            System.AppDomain.CurrentDomain.BaseDirectory & "FENROTORFlexReport.exe.config", True)
        My.Computer.FileSystem.CopyFile( _
            System.AppDomain.CurrentDomain.BaseDirectory & "FENROTOR FlexReport Config.exe.config", _
            System.AppDomain.CurrentDomain.BaseDirectory & "Group Administrator.exe.config", True)
        My.Computer.FileSystem.CopyFile( _
            System.AppDomain.CurrentDomain.BaseDirectory & "FENROTOR FlexReport Config.exe.config", _
            System.AppDomain.CurrentDomain.BaseDirectory & "WildcardProcessing.exe.config", True)

        ' The in-memory flag serves this session. The registry value lets a later session pass the
        ' Configure check in btnTestConnection_Click.
        blnConfigure = True
        Try
            Dim regKey As RegistryKey
            regKey = Registry.CurrentUser
            Dim addSubKey As RegistryKey = regKey.CreateSubKey("SOFTWARE\\FENROTOR World\\FENROTOR FlexReport\\Configured")
            addSubKey.SetValue("Configure", "true")
        Catch ex As Exception
            MessageBox.Show(Me, ex.Message, "FENROTOR FlexReport", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        MessageBox.Show(Me, "Configured Successfully.", "FENROTOR FlexReport", MessageBoxButtons.OK, MessageBoxIcon.Information)

    End Sub

    Private Sub btnTestConnection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTestConnection.Click
        strConfiguredOrNot = String.Empty
        ' OpenSubKey returns Nothing when the key is absent. GetValue then throws, and the empty
        ' Catch leaves strConfiguredOrNot empty, which counts as not configured.
        Dim configuredKey As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\\FENROTOR World\\FENROTOR FlexReport\\Configured")
        If Not IsDBNull(configuredKey) Then
            Try

                strConfiguredOrNot = configuredKey.GetValue("Configure").ToString()

            Catch

            End Try
        End If
        ' Either condition is enough. For example, if Configure was pressed in an earlier run and
        ' nothing has been edited since, the stored value is "true" even though blnConfigure is
        ' False.
        If (blnConfigure = True) Or (strConfiguredOrNot = "true") Then
            ' Each branch loads the configurator's config file and opens the entry that matches
            ' the radio state. ConnectionStringServer is used for SQL login, the settings entry
            ' for Access, and Connectionstring for Windows login; Load matches the same names.
            If RdbSQLServer.Checked = True And rdbSQL.Checked = True Then

                txtDBName.Text = String.Empty
                Try

                    Dim xmlDoc As New XmlDocument

                    xmlDoc.Load(System.AppDomain.CurrentDomain.BaseDirectory & "//FENROTOR FlexReport Config.exe.config")
                    Dim ConfigConnNode As XmlNode

                    ConfigConnNode = xmlDoc.SelectSingleNode("configuration//connectionStrings//add[@name='ConnectionStringServer']")

                    ' When the entry is missing, SelectSingleNode returns Nothing and this line
                    ' throws; the Catch shows the message and leaves the flags unchanged.
                    _connectionString = ConfigConnNode.Attributes("connectionString").Value
                    Dim dbConnection As New SqlConnection(_connectionString)
                    dbConnection.Open()
                    dbConnection.Close()
                    MessageBox.Show(Me, "Database Connection Succeeded", "FENROTOR FlexReport", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    ' Only a successful open reaches these assignments, which the close prompts
                    ' and the service check read.
                    blnConfigure = True
                    blnStartService = True
                    blnTestDBCon = True
                Catch ex As Exception
                    MessageBox.Show(Me, ex.Message, "FENROTOR FlexReport", MessageBoxButtons.OK, MessageBoxIcon.Information)

                End Try
            ElseIf rdbMsAccess.Checked = True Then
                Try

                    Dim xmlDoc As New XmlDocument

                    xmlDoc.Load(System.AppDomain.CurrentDomain.BaseDirectory & "//FENROTOR FlexReport Config.exe.config")
                    Dim ConfigConnNode As XmlNode

                    ' Access mode reads the settings entry and opens it through OLE DB rather than
                    ' SqlClient.
                    ConfigConnNode = xmlDoc.SelectSingleNode("configuration//connectionStrings//add[@name='FENROTOR_FlexReport_Config.My.MySettings.FENROTORFlexReport_NET_ConnectionString']")

                    _connectionString = ConfigConnNode.Attributes("connectionString").Value

                    Dim dbConnection As New OleDbConnection(_connectionString)
                    dbConnection.Open()
                    MessageBox.Show(Me, "Database Connection Succeeded.", "FENROTOR FlexReport", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    blnConfigure = True
                    blnStartService = True
                    blnTestDBCon = True
                Catch ex As Exception
                    MessageBox.Show(Me, ex.Message, "FENROTOR FlexReport", MessageBoxButtons.OK, MessageBoxIcon.Information)

                End Try
            ElseIf RdbSQLServer.Checked = True And Not rdbMsAccess.Checked = True Then
                txtDBName.Text = String.Empty
                Try

                    Dim xmlDoc As New XmlDocument

                    xmlDoc.Load(System.AppDomain.CurrentDomain.BaseDirectory & "//FENROTOR FlexReport Config.exe.config")
                    Dim ConfigConnNode As Xml.XmlNode

                    ConfigConnNode = xmlDoc.SelectSingleNode("configuration//connectionStrings//add[@name='Connectionstring']")

                    _connectionString = ConfigConnNode.Attributes("connectionString").Value
                    Dim dbConnection As New SqlConnection(_connectionString)
                    dbConnection.Open()
                    dbConnection.Close()
                    MessageBox.Show(Me, "Database Connection Succeeded", "FENROTOR FlexReport", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    blnConfigure = True
                    blnStartService = True
                    blnTestDBCon = True
                Catch ex As Exception
                    MessageBox.Show(Me, ex.Message, "FENROTOR FlexReport", MessageBoxButtons.OK, MessageBoxIcon.Information)

                End Try
            End If
        Else
            MessageBox.Show(Me, "Press Configure first", "FENROTOR FlexReport", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    Private Sub btntestService_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        strConfiguredOrNot = String.Empty
        Dim objMyService As New ServiceController
        Dim configuredKey As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\\FENROTOR World\\FENROTOR FlexReport\\Configured")
        If Not IsDBNull(configuredKey) Then
            Try

                strConfiguredOrNot = configuredKey.GetValue("Configure").ToString()
            Catch

            End Try
        End If
        blnTestServiceConnection = True

        If blnConfigure = True And strConfiguredOrNot = "true" Then

            If blnStartService = True Then
                If blnTestDBCon = True Then
                    Try
                        objMyService.ServiceName = "FENROTOR FlexReport Core Service"
                        If objMyService.Status = ServiceProcess.ServiceControllerStatus.Running Then
                            MessageBox.Show(Me, "Service Connection Succeeded", "FENROTOR FlexReport", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        End If
                    Catch ex As Exception
                        MessageBox.Show(Me, "Please start the Service before testing. The remote name could not be resolved: 'localHost'", "FENROTOR FlexReport", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End Try
                Else
                    MessageBox.Show(Me, "Please test the connection before start the service engine ", "FENROTOR FlexReport", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
            Else
                MessageBox.Show(Me, "Please start the service before testing the connection", "FENROTOR FlexReport", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If



        Else
            MessageBox.Show(Me, "Press Configure first", "FENROTOR FlexReport", MessageBoxButtons.OK, MessageBoxIcon.Information)

        End If
    End Sub

    Private Sub btn_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_Cancel.Click
        strConfiguredOrNot = String.Empty
        Dim configuredKey As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\\FENROTOR World\\FENROTOR FlexReport\\Configured")
        If Not IsDBNull(configuredKey) Then
            Try

                strConfiguredOrNot = configuredKey.GetValue("Configure").ToString()
            Catch

            End Try
        End If
        ' The prompt is chosen from blnConfigure, the stored value and blnTestDBCon. For example,
        ' blnConfigure False and blnTestDBCon True gives "exit without Configure", and both True
        ' closes without asking. This first test uses only the in-memory flag, so a stored "true"
        ' with no test in this session still gets the first prompt.
        If blnConfigure = False And blnTestDBCon = False Then
            If MessageBox.Show("Do you want to Exit without Configure and Test DB Connection?", "FENROTOR FlexReport", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                ' Disposing the form closes it only when the user answers Yes; No leaves it open.
                Me.Dispose()
            End If
        ElseIf (blnConfigure = True Or strConfiguredOrNot = "true") And blnTestDBCon = False Then
            If MessageBox.Show("Do you want to Exit without Test DB Connection?", "FENROTOR FlexReport", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                Me.Dispose()
            End If
        ElseIf blnConfigure = True And blnTestDBCon = False Then
            If MessageBox.Show("Do you want to Exit without Test DB Connection?", "FENROTOR FlexReport", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                Me.Dispose()
            End If
        ElseIf (blnConfigure = False Or strConfiguredOrNot = "false") And blnTestDBCon = True Then
            If MessageBox.Show("Do you want to Exit without Configure?", "FENROTOR FlexReport", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                Me.Dispose()
            End If
        ElseIf (blnConfigure = True Or strConfiguredOrNot = "true") And blnTestDBCon = True Then
            Me.Dispose()
        Else
            If MessageBox.Show("Do you want to Exit?", "FENROTOR FlexReport", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then

                Me.Dispose()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Uses the same decision table as btn_Cancel_Click. Answering No sets e.Cancel, so the window
    ''' stays open.
    ''' </summary>
    Private Sub frmServiceConfigurator_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        strConfiguredOrNot = String.Empty
        Dim configuredKey As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\\FENROTOR World\\FENROTOR FlexReport\\Configured")
        If Not IsDBNull(configuredKey) Then
            Try

                strConfiguredOrNot = configuredKey.GetValue("Configure").ToString()
            Catch

            End Try
        End If
        If blnConfigure = False And blnTestDBCon = False Then
            If MessageBox.Show("Do you want to Exit without Configure and Test DB Connection?", "FENROTOR FlexReport", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                Me.Dispose()
            Else
                ' Cancelling the close keeps the form open so the missing step can still be done.
                e.Cancel = True
            End If
        ElseIf (blnConfigure = True Or strConfiguredOrNot = "true") And blnTestDBCon = False Then
            If MessageBox.Show("Do you want to Exit without Test DB Connection?", "FENROTOR FlexReport", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                Me.Dispose()
            Else
                e.Cancel = True
            End If
        ElseIf blnConfigure = True And blnTestDBCon = False Then
            If MessageBox.Show("Do you want to Exit without Test DB Connection?", "FENROTOR FlexReport", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                Me.Dispose()
            Else
                e.Cancel = True
            End If
        ElseIf (blnConfigure = False Or strConfiguredOrNot = "false") And blnTestDBCon = True Then
            If MessageBox.Show("Do you want to Exit without Configure?", "FENROTOR FlexReport", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                Me.Dispose()
            Else
                e.Cancel = True
            End If
        ElseIf (blnConfigure = True Or strConfiguredOrNot = "true") And blnTestDBCon = True Then
            Me.Dispose()
        Else
            If MessageBox.Show("Do you want to Exit?", "FENROTOR FlexReport", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then

                Me.Dispose()
            Else
                e.Cancel = True
            End If
        End If
    End Sub

    Private Sub ToolTip1_Popup(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PopupEventArgs) Handles ToolTip1.Popup

    End Sub

    ''' <summary>
    ''' The server list is enumerated again on every opening of the drop-down, and, like Refresh,
    ''' this marks the configuration stale.
    ''' </summary>
    Private Sub cmbDataServer_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbDataServer.DropDown
        Try

            Me.Cursor = Cursors.WaitCursor
            Dim dataTable As DataTable = SmoApplication.EnumAvailableSqlServers(False)
            cmbDataServer.DataSource = dataTable
            cmbDataServer.DisplayMember = "Name"
            cmbDataServer.ValueMember = "Name"
            blnConfigure = False
            Try
                Dim regKey As RegistryKey
                regKey = Registry.CurrentUser
                Dim addSubKey As RegistryKey = regKey.CreateSubKey("SOFTWARE\\FENROTOR World\\FENROTOR FlexReport\\Configured")
                addSubKey.SetValue("Configure", "false")
            Catch ex As Exception
                MessageBox.Show(Me, ex.Message, "FENROTOR FlexReport", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

            Me.Cursor = Cursors.Default

        Catch ex As Exception
            Me.Cursor = Cursors.Default
            MessageBox.Show(Me, ex.Message, "FENROTOR FlexReport", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub CmbDBName_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles CmbDBName.DropDown
        ' Each opening of the database list reconnects to the selected server and rebuilds the
        ' list, with the wait cursor and messages from ConnectToServer.
        ConnectToServer()
    End Sub
End Class
