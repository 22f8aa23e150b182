' Stand-in for SQL Server Management Objects (SMO), Microsoft.SqlServer.Management.Smo.SmoApplication: network
' browsing for SQL Servers is replaced by the servers this machine is set up with. They come from the environment
' variable SMO_STANDIN_SERVERS (names separated by ';') or, without it, from the Data Source of every SqlClient
' connection string in the running program's own config file.
Namespace Global.Microsoft.SqlServer.Management.Smo
    Public NotInheritable Class SmoApplication
        Private Sub New()
        End Sub

        ''' <summary>A table with one row per server and its name in the "Name" column.</summary>
        Public Shared Function EnumAvailableSqlServers(ByVal localOnly As Boolean) As System.Data.DataTable
            Dim table As New System.Data.DataTable("SqlServers")
            table.Columns.Add("Name", GetType(String))
            For Each name As String In ServerNames()
                If table.Select("Name = '" & name.Replace("'", "''") & "'").Length = 0 Then table.Rows.Add(name)
            Next
            Return table
        End Function

        Private Shared Function ServerNames() As IEnumerable(Of String)
            Dim names As New List(Of String)
            Dim setting As String = Environment.GetEnvironmentVariable("SMO_STANDIN_SERVERS")
            If Not String.IsNullOrEmpty(setting) Then
                For Each name As String In setting.Split(";"c)
                    If name.Trim() <> String.Empty Then names.Add(name.Trim())
                Next
                Return names
            End If
            Dim path As String = AppDomain.CurrentDomain.SetupInformation.ConfigurationFile
            If String.IsNullOrEmpty(path) OrElse Not System.IO.File.Exists(path) Then Return names
            Dim doc As New System.Xml.XmlDocument
            doc.Load(path)
            For Each add As System.Xml.XmlElement In doc.SelectNodes("configuration/connectionStrings/add[@providerName='System.Data.SqlClient']")
                Dim b As New System.Data.SqlClient.SqlConnectionStringBuilder(add.GetAttribute("connectionString"))
                If b.DataSource <> String.Empty Then names.Add(b.DataSource)
            Next
            Return names
        End Function
    End Class
End Namespace
