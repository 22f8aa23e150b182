''' <summary>
''' Reads and writes the suite's master config, "FENROTOR FlexReport Config.exe.config", for the
''' configurator's form: the three connection strings and the name of the default one
''' (dataConfiguration/@defaultDatabase). Loading the file and reading the default name come from
''' clsConfigurationSettings.
''' </summary>
Public Class clsServiceConfigurator
    Inherits clsConfigurationSettings

    Private Const AccessName As String = "FENROTOR_FlexReport_Config.My.MySettings.FENROTORFlexReport_NET_ConnectionString"
    Private Const SqlLoginName As String = "ConnectionStringServer"
    Private Const WindowsLoginName As String = "Connectionstring"

    ' Filled by ReadConfigValue; none is ever Nothing.
    Public strSqlServerName As String = String.Empty
    Public strSqlDatabase As String = String.Empty
    Public strSqlUserId As String = String.Empty
    Public strSqlPassword As String = String.Empty
    Public strSqlWindowServerName As String = String.Empty
    Public strSqlWindowDatabase As String = String.Empty
    ''' <summary>The Access database path, without quotes.</summary>
    Public strAccessDbPath As String = String.Empty

    ''' <summary>
    ''' Re-reads the master config into the strSql* fields and strAccessDbPath. strAccessPath (the form's
    ''' current Access path) is kept in strAccessDbPath when the config holds no Access path.
    ''' </summary>
    Public Sub ReadConfigValue(ByVal strAccessPath As String)
        Dim doc As New System.Xml.XmlDocument
        loadConfigDoc(doc)

        Dim sql As New System.Data.SqlClient.SqlConnectionStringBuilder(ConnectionStringOf(doc, SqlLoginName))
        strSqlServerName = sql.DataSource
        strSqlDatabase = sql.InitialCatalog
        strSqlUserId = sql.UserID
        strSqlPassword = sql.Password

        Dim windows As New System.Data.SqlClient.SqlConnectionStringBuilder(ConnectionStringOf(doc, WindowsLoginName))
        strSqlWindowServerName = windows.DataSource
        strSqlWindowDatabase = windows.InitialCatalog

        strAccessDbPath = AccessPathOf(ConnectionStringOf(doc, AccessName))
        If strAccessDbPath = String.Empty AndAlso strAccessPath IsNot Nothing Then strAccessDbPath = strAccessPath
    End Sub

    ''' <summary>
    ''' Writes a SQL Server connection string, SQL login ("SQL") or Windows login (any other mode),
    ''' makes it the default and saves the master config.
    ''' </summary>
    Public Sub UpdateInstance(ByVal strUserId As String, ByVal strPassword As String, ByVal strServer As String, ByVal strDatabase As String, ByVal strUnused As String, ByVal strMode As String)
        Dim cs As New System.Text.StringBuilder
        System.Data.Common.DbConnectionStringBuilder.AppendKeyValuePair(cs, "Data Source", strServer)
        System.Data.Common.DbConnectionStringBuilder.AppendKeyValuePair(cs, "Initial Catalog", strDatabase)
        If strMode = "SQL" Then
            System.Data.Common.DbConnectionStringBuilder.AppendKeyValuePair(cs, "User ID", strUserId)
            System.Data.Common.DbConnectionStringBuilder.AppendKeyValuePair(cs, "Password", strPassword)
            WriteDefault(SqlLoginName, cs.ToString() & ";", "System.Data.SqlClient")
        Else
            System.Data.Common.DbConnectionStringBuilder.AppendKeyValuePair(cs, "Integrated Security", "True")
            WriteDefault(WindowsLoginName, cs.ToString() & ";", "System.Data.SqlClient")
        End If
    End Sub

    ''' <summary>
    ''' Writes the Access connection string for strPath (keeping the provider part the config already
    ''' has), makes it the default and saves the master config.
    ''' </summary>
    Public Sub UpdateInstancemdb(ByVal strPath As String, ByVal strUnused As String)
        Dim doc As New System.Xml.XmlDocument
        loadConfigDoc(doc)
        Dim strProvider As String = ConnectionStringOf(doc, AccessName)
        Dim i As Integer = strProvider.IndexOf(";Data Source=", StringComparison.OrdinalIgnoreCase)
        If i < 0 Then strProvider = "Provider=Microsoft.Jet.OLEDB.4.0" Else strProvider = strProvider.Substring(0, i)
        WriteDefault(AccessName, strProvider & ";Data Source=""" & strPath.Trim(""""c) & """", "System.Data.OleDb")
    End Sub

    ''' <summary>Sets the named add element's connection string and the default name, then saves.</summary>
    Private Sub WriteDefault(ByVal strName As String, ByVal strConnectionString As String, ByVal strProvider As String)
        Dim doc As New System.Xml.XmlDocument
        doc.PreserveWhitespace = True
        loadConfigDoc(doc)
        Dim root As System.Xml.XmlElement = doc.DocumentElement

        Dim strings As System.Xml.XmlElement = CType(root.SelectSingleNode("connectionStrings"), System.Xml.XmlElement)
        If strings Is Nothing Then strings = CType(root.AppendChild(doc.CreateElement("connectionStrings")), System.Xml.XmlElement)
        Dim add As System.Xml.XmlElement = CType(strings.SelectSingleNode("add[@name='" & strName & "']"), System.Xml.XmlElement)
        If add Is Nothing Then
            add = CType(strings.AppendChild(doc.CreateElement("add")), System.Xml.XmlElement)
            add.SetAttribute("name", strName)
            add.SetAttribute("providerName", strProvider)
        End If
        add.SetAttribute("connectionString", strConnectionString)

        Dim data As System.Xml.XmlElement = CType(root.SelectSingleNode("dataConfiguration"), System.Xml.XmlElement)
        If data Is Nothing Then data = CType(root.AppendChild(doc.CreateElement("dataConfiguration")), System.Xml.XmlElement)
        data.SetAttribute("defaultDatabase", strName)

        doc.Save(MasterConfigPath())
    End Sub

    ''' <summary>The named connection string, or "" when the config has none.</summary>
    Private Shared Function ConnectionStringOf(ByVal doc As System.Xml.XmlDocument, ByVal strName As String) As String
        Dim node As System.Xml.XmlNode = doc.SelectSingleNode("configuration/connectionStrings/add[@name='" & strName & "']/@connectionString")
        If node Is Nothing Then Return String.Empty
        Return node.Value
    End Function

    ''' <summary>What follows ";Data Source=" in an Access connection string, without quotes.</summary>
    Private Shared Function AccessPathOf(ByVal strConnectionString As String) As String
        Dim i As Integer = strConnectionString.IndexOf(";Data Source=", StringComparison.OrdinalIgnoreCase)
        If i < 0 Then Return String.Empty
        Return strConnectionString.Substring(i + ";Data Source=".Length).Trim().Trim(""""c)
    End Function
End Class
