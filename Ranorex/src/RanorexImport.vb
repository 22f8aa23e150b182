''' <summary>
''' The Ranorex part's start, in the style of DSLS and RLM: "Ranorex IMPORT &lt;log&gt;" reads a
''' Ranorex licence log with RanorexReader and writes it into the database that the master config
''' names. Completed leases go to tblUserDetailedLog, leases still open replace the stored open
''' checkouts of LicenseSystem "Ranorex". Any other command line does nothing.
''' </summary>
Module RanorexImport

    Sub Main()
        Try
            bDebugLog = CInt(My.Computer.Registry.GetValue(sRegLoc, "DebugLog", 0)) = -1
        Catch
        End Try
        Dim arguments() As String = Environment.GetCommandLineArgs()
        If arguments.Length > 2 AndAlso arguments(1).ToUpper = "IMPORT" Then
            Try
                Import(arguments(2))
            Catch ex As Exception
                ErrLog(Now() & " Error in Ranorex IMPORT: " & ex.ToString)
            End Try
        End If
    End Sub

    Private Sub Import(ByVal sLogFile As String)
        DebugLog(Now() & " Debug log (Ranorex) IMPORT " & sLogFile)
        ' The log is read before the database is opened, so a log the reader rejects writes nothing.
        Dim ds As DataSet = New RanorexReader.RanorexReader().ReadData(sLogFile, True, 0, "")
        Dim completed() As DataRow = ds.Tables("Detailed").Select("DateAndTimeOut IS NOT NULL AND DateAndTimeIn IS NOT NULL")

        ' Open leases in the column names *PutLogTablePrev reads. The log names no licence server,
        ' so "Ranorex" stands for it, as "DSLS" does in DSLS. Each lease is one licence, handle 0.
        Dim dtPrev As New DataTable("LogTablePrev")
        dtPrev.Columns.Add("Server")
        dtPrev.Columns.Add("UserName")
        dtPrev.Columns.Add("UserHost")
        dtPrev.Columns.Add("Feature")
        dtPrev.Columns.Add("SnapShotDate", GetType(Date))
        dtPrev.Columns.Add("LingerDate", GetType(Date))
        dtPrev.Columns.Add("CheckedOutDate", GetType(Date))
        dtPrev.Columns.Add("LicHandle", GetType(Integer))
        dtPrev.Columns.Add("Licenses")
        dtPrev.Columns.Add("LicenseSystem")
        For Each dr As DataRow In ds.Tables("Current").Rows
            dtPrev.Rows.Add("Ranorex", dr("UserName"), dr("HostName"), dr("Feature"), DBNull.Value, DBNull.Value, dr("DateAndTimeOut"), 0, 1, "Ranorex")
        Next
        DebugLog(Now() & " Debug log (Ranorex) completed: " & completed.Length & ", open: " & dtPrev.Rows.Count)

        ' The default connection of the master config picks the backend, as in DSLS and RLM.
        Dim xmldoc As New System.Xml.XmlDocument
        Dim clsConfig As New clsConfigurationSettings
        clsConfig.loadConfigDoc(xmldoc)
        Dim sDefaultString As String = clsConfig.ReadDefaultConnectionString
        Dim sConnStr As String = ""
        For Each xmlConnNode As System.Xml.XmlNode In xmldoc.SelectSingleNode("configuration/connectionStrings")
            If xmlConnNode.Attributes("name").Value = sDefaultString Then sConnStr = xmlConnNode.Attributes("connectionString").Value
        Next

        If sDefaultString = "FENROTOR_FlexReport_Config.My.MySettings.FENROTORFlexReport_NET_ConnectionString" Then
            ' Access: the .mdb path is the text after ";Data Source=", without quotes.
            Dim cnn1 As OleDbConnection = MDB_OpenDB(sConnStr.Substring(sConnStr.IndexOf(";Data Source=") + 13).Trim(""""c))
            Dim oleTrans As OleDbTransaction = cnn1.BeginTransaction()
            Try
                For Each dr As DataRow In completed
                    MDB_AddDetailedUserLog(cnn1, oleTrans, "Ranorex", dr("Feature").ToString, dr("UserName").ToString, dr("HostName").ToString, CDate(dr("DateAndTimeIn")), #1/1/1970#, CDate(dr("DateAndTimeOut")), "0", 1)
                Next
                oleTrans.Commit()
            Catch
                oleTrans.Rollback()
            End Try
            MDBPutLogTablePrev(cnn1, dtPrev, "Ranorex")
            MDB_CloseDB(cnn1)
        ElseIf sConnStr <> "" Then
            Dim sqlConn As SqlConnection = SQLServer_OpenDB(sConnStr)
            Dim sqlCmd As New SqlCommand
            Dim sqlTrans As SqlTransaction = sqlConn.BeginTransaction(IsolationLevel.ReadUncommitted)
            sqlCmd.Connection = sqlConn
            sqlCmd.Transaction = sqlTrans
            Try
                ' Whether each name table starts out empty, as the AppendTo functions of DSLS and RLM
                ' find it.
                sqlCmd.CommandText = "SELECT TOP(1) * FROM tblUserDetails"
                Dim bUserEmpty As Boolean = sqlCmd.ExecuteScalar Is Nothing
                sqlCmd.CommandText = "SELECT TOP(1) * FROM tblHostDetails"
                Dim bHostEmpty As Boolean = sqlCmd.ExecuteScalar Is Nothing
                sqlCmd.CommandText = "SELECT TOP(1) * FROM tblAppName"
                Dim bAppEmpty As Boolean = sqlCmd.ExecuteScalar Is Nothing
                sqlCmd.CommandText = "SELECT TOP(1) * FROM tblServerNames"
                Dim bServerEmpty As Boolean = sqlCmd.ExecuteScalar Is Nothing
                For Each dr As DataRow In completed
                    SQLServer_AddDetailedUserLog(sqlConn, sqlCmd, "Ranorex", dr("Feature").ToString, dr("UserName").ToString, dr("HostName").ToString, CDate(dr("DateAndTimeIn")), #1/1/1970#, CDate(dr("DateAndTimeOut")), "0", 1, bUserEmpty, bHostEmpty, bAppEmpty, bServerEmpty)
                Next
                sqlTrans.Commit()
            Catch
                sqlTrans.Rollback()
            End Try
            SQLServer_PutLogTablePrev(sqlConn, Nothing, dtPrev, "Ranorex")
            SQLServer_CloseDB(sqlConn)
        End If
    End Sub

End Module
