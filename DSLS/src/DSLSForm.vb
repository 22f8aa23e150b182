' Reads license-server log files and writes what it finds into a logging database, which is either
' an Access file reached over OleDb or SQL Server. In IMPORT mode it reads the one file named on
' the command line. In SERVICE and SERVICEDENIALS modes it reads the newest .log file of each
' folder listed in a registry grid. The form does no user-interface work: its Load handler reads
' registry settings and command-line arguments, calls DSLS once for the chosen mode and then ends
' the process. DSLS builds DataTables from the DataSets returned by DSLSRptLog.ReadDSLSLogFile,
' merges stored open checkouts with completed sessions, and passes the tables to AppendToMDB or
' AppendToSQLServer and to the denial writers. The fields cnn1 and sqlConn hold the connection
' that DSLS opens after parsing and closes at its end, and sPort and sServer carry the current
' entry's port and server into every row built for it.
Imports System.IO
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Net
Imports System.Xml

''' <summary>
''' The form only hosts the Load handler. Every path through DSLSForm_Load that does not throw
''' reaches End, so the window is never shown and each run of the program processes its logs once.
''' </summary>
Public Class DSLSForm

#Region "private variables"

    ''' <summary>
    ''' Log file path taken from command-line argument index 2. Only IMPORT reads it, and it stays
    ''' empty when fewer arguments are given.
    ''' </summary>
    Private sLogFileName As String
    ''' <summary>
    ''' Port text placed before "@" in the PortAtServer values built by DSLS. It starts as argument
    ''' index 3 or "5054". In the service modes each grid entry replaces it with the part of its
    ''' first column before "@".
    ''' </summary>
    Private sPort As String
    ''' <summary>
    ''' Server name written into detail rows. It starts as argument index 4 or "DSLS" and is
    ''' replaced by the second column of each grid entry in the service modes.
    ''' </summary>
    Private sServer As String
    ''' <summary>
    ''' Access connection, opened by DSLS when the configuration names an Access file. PingHosts
    ''' writes through it in preference to sqlConn whenever it is set.
    ''' </summary>
    Private cnn1 As OleDbConnection
    ''' <summary>
    ''' SQL Server connection, opened by DSLS when a SQL connection string was found. It is shared
    ''' with the append and denial writers and closed at the end of DSLS.
    ''' </summary>
    Private sqlConn As SqlConnection

#End Region

    ''' <summary>
    ''' Main body of processing
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub DSLSForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Debug logging is turned on only by the stored value -1, which is what VB's True becomes
        ' as an integer. Any other number leaves it off, and so does a missing value, which reads
        ' as the default 0. A read failure is ignored and bDebugLog keeps its earlier value.
        Try
            bDebugLog = CInt(My.Computer.Registry.GetValue(sRegLoc, "DebugLog", 0)) = -1
        Catch
        End Try
        DebugLog(Now() & " Debug log (ProcessDSLS) Load start")
        Try
            ' Every running process with the given name is moved to below-normal priority. Any
            ' exception raised while reading or changing a priority is swallowed, so this step
            ' never stops the run.
            Dim aProcess() As Process = System.Diagnostics.Process.GetProcessesByName("ELMELIA")
            For Each p As Process In aProcess
                p.PriorityClass = ProcessPriorityClass.BelowNormal
            Next
        Catch
        End Try
        ' GetCommandLineArgs puts the program path at index 0. So arguments(1) is the mode, (2)
        ' the IMPORT log file, (3) the port and (4) the server. With only the program path
        ' present, nothing is processed and the run just logs start and end.
        Dim arguments() As String = System.Environment.GetCommandLineArgs()
        DebugLog(Now() & " Debug log (ProcessDSLS) arguments.Length: " & arguments.Length.ToString)
        For Each argument As String In arguments
            DebugLog(Now() & " Debug log (ProcessDSLS) arguments: " & argument)
        Next

        If arguments.Length > 1 Then

            ' If CInt throws, the assignment inside the Try never happens, so iInterval keeps this
            ' default of 10. The error message then shows the raw registry value.
            iInterval = 10
            Try
                iInterval = CInt(My.Computer.Registry.GetValue(sRegLoc, "Interval", 10))
            Catch ex As Exception
                ErrLog(Now() & " DSLS Error Interval (" & My.Computer.Registry.GetValue(sRegLoc, "Interval", 10).ToString & "): " & ex.Message)
            End Try

            ' Text settings are read straight from the registry, with "" as the default when a
            ' value is missing.
            EmailFrom = My.Computer.Registry.GetValue(sRegLoc, "EmailFrom", "").ToString
            EmailTo = My.Computer.Registry.GetValue(sRegLoc, "EmailTo", "").ToString
            EmailSubject = My.Computer.Registry.GetValue(sRegLoc, "EmailSubject", "").ToString
            EmailSubjectUrgent = My.Computer.Registry.GetValue(sRegLoc, "EmailSubjectUrgent", "").ToString
            EmailSMTP = My.Computer.Registry.GetValue(sRegLoc, "EmailSMTP", "").ToString
            EmailSMTPUserName = My.Computer.Registry.GetValue(sRegLoc, "EmailSMTPUserName", "").ToString
            ' SimpleCrypt is its own inverse, so a password that was stored after passing through
            ' SimpleCrypt comes back here as the original text.
            EmailSMTPPW = SimpleCrypt(My.Computer.Registry.GetValue(sRegLoc, "EmailSMTPPW", "").ToString)
            Try
                ' Numeric settings follow one pattern: CInt on the registry value, and on a
                ' conversion failure an error-log entry plus a fallback to 0.
                EmailSMTPCredentials = CInt(My.Computer.Registry.GetValue(sRegLoc, "EmailSMTPCredentials", 0))
            Catch ex As Exception
                ErrLog(Now() & " Error EmailSMTPCredentials (" & My.Computer.Registry.GetValue(sRegLoc, "EmailSMTPCredentials", 0).ToString & "): " & ex.Message)
                EmailSMTPCredentials = 0
            End Try
            Try
                ' Any non-zero integer turns SSL on. A value that cannot be converted to an
                ' integer turns it off without logging.
                EmailSSL = CInt(My.Computer.Registry.GetValue(sRegLoc, "EmailSSL", 0)) <> 0
            Catch ex As Exception
                EmailSSL = False
            End Try

            Try
                iPing = CInt(My.Computer.Registry.GetValue(sRegLoc, "Ping", 0))
            Catch ex As Exception
                ErrLog(Now() & " Error Ping (" & My.Computer.Registry.GetValue(sRegLoc, "Ping", 0).ToString & "): " & ex.Message)
                iPing = 0
            End Try
            Try
                EmailSMTPport = CInt(My.Computer.Registry.GetValue(sRegLoc, "EmailSMTPport", 0))
            Catch ex As Exception
                ErrLog(Now() & " Error EmailSMTPport (" & My.Computer.Registry.GetValue(sRegLoc, "EmailSMTPport", 0).ToString & "): " & ex.Message)
                EmailSMTPport = 0
            End Try
            Try
                EmailInterval = CInt(My.Computer.Registry.GetValue(sRegLoc, "EmailInterval", 0))
            Catch ex As Exception
                ' The interval settings log a conversion failure only when the raw value is
                ' non-empty text. An empty string makes CInt throw, but nothing is logged and the
                ' setting falls back to 0. A value such as "abc" is logged.
                If My.Computer.Registry.GetValue(sRegLoc, "EmailInterval", 0).ToString <> "" Then ErrLog(Now() & " Error EmailInterval (" & My.Computer.Registry.GetValue(sRegLoc, "EmailInterval", 0).ToString & "): " & ex.Message)
                EmailInterval = 0
            End Try
            Try
                EmailIntervalEnabled = CInt(My.Computer.Registry.GetValue(sRegLoc, "EmailIntervalEnabled", 0))
            Catch ex As Exception
                If My.Computer.Registry.GetValue(sRegLoc, "EmailIntervalEnabled", 0).ToString <> "" Then ErrLog(Now() & " Error EmailIntervalEnabled (" & My.Computer.Registry.GetValue(sRegLoc, "EmailIntervalEnabled", 0).ToString & "): " & ex.Message)
                EmailIntervalEnabled = 0
            End Try
            Try
                EmailIntervalUrgent = CInt(My.Computer.Registry.GetValue(sRegLoc, "EmailIntervalUrgent", 0))
            Catch ex As Exception
                If My.Computer.Registry.GetValue(sRegLoc, "EmailIntervalUrgent", 0).ToString <> "" Then ErrLog(Now() & " Error EmailIntervalUrgent (" & My.Computer.Registry.GetValue(sRegLoc, "EmailIntervalUrgent", 0).ToString & "): " & ex.Message)
                EmailIntervalUrgent = 0
            End Try
            Try
                EmailIntervalUrgentEnabled = CInt(My.Computer.Registry.GetValue(sRegLoc, "EmailIntervalUrgentEnabled", 0))
            Catch ex As Exception
                If My.Computer.Registry.GetValue(sRegLoc, "EmailIntervalUrgentEnabled", 0).ToString <> "" Then ErrLog(Now() & " Error EmailIntervalUrgentEnabled (" & My.Computer.Registry.GetValue(sRegLoc, "EmailIntervalUrgentEnabled", 0).ToString & "): " & ex.Message)
                EmailIntervalUrgentEnabled = 0
            End Try

            ' Commas become semicolons so that both separators are accepted. For example,
            ' "hostA,hostB;hostC" is stored as "hostA;hostB;hostC".
            sPingHosts = My.Computer.Registry.GetValue(sRegLoc, "PingHosts", "").ToString.Replace(",", ";")
            sHostIPtimes = My.Computer.Registry.GetValue(sRegLoc, "HostIPtimes", "").ToString.Replace(",", ";")
            Try
                iHostIPday = CInt(My.Computer.Registry.GetValue(sRegLoc, "HostIPday", 0))
            Catch ex As Exception
                If My.Computer.Registry.GetValue(sRegLoc, "HostIPday", 0).ToString <> "" Then ErrLog(Now() & " Error HostIPday: " & ex.Message)
                iHostIPday = 0
            End Try

            sHostIPtime = My.Computer.Registry.GetValue(sRegLoc, "HostIPtime", "").ToString.Replace(",", ";")

            ' Missing optional arguments fall back to defaults: port "5054", server "DSLS" and an
            ' empty log file name.
            If arguments.Length > 2 Then sLogFileName = arguments(2) Else sLogFileName = ""
            DebugLog(Now() & " Debug log (ProcessDSLS) sLogFileName: " & sLogFileName)
            If arguments.Length > 3 Then sPort = arguments(3) Else sPort = "5054"
            If arguments.Length > 4 Then sServer = arguments(4) Else sServer = "DSLS"

            DebugLog(Now() & " Debug log (ProcessDSLS) sPort: " & sPort)
            DebugLog(Now() & " Debug log (ProcessDSLS) sServer: " & sServer)
            DebugLog(Now() & " Debug log (ProcessDSLS) arguments(1): " & arguments(1))

            ' The mode is compared case-insensitively, so "import" selects IMPORT. Any unknown
            ' mode ends the process before DSLS runs.
            If arguments(1).ToUpper = "IMPORT" Then
                DSLS("IMPORT")
            ElseIf arguments(1).ToUpper = "SERVICE" Then
                DSLS("SERVICE")
            ElseIf arguments(1).ToUpper = "SERVICEDENIALS" Then
                DSLS("SERVICEDENIALS")
            Else
                End
            End If
        End If
        DebugLog(Now() & " Debug log (ProcessDSLS) Load end")
        End
    End Sub

    ''' <summary>
    ''' Reads the DSLS log files and writes usage, checkouts and denials to the logging database.
    ''' </summary>
    ''' <param name="arg">program argument</param>
    ''' <remarks></remarks>
    Public Sub DSLS(ByVal arg As String)

        Try
            ' dtFeatureUsage collects one row per entry of the "Log" table returned by
            ' ReadDSLSLogFile. Each row holds port@server, product plus version, time, available
            ' licences and used licences.
            Dim dtFeatureUsage As New DataTable("FeatureUsage")
            Dim dtFeatureUsagePrev As New DataTable("FeatureUsage")
            dtFeatureUsage.Columns.Add("PortAtServer")
            dtFeatureUsage.Columns.Add("Feature")
            dtFeatureUsage.Columns.Add("DateTime", Type.GetType("System.DateTime"))
            dtFeatureUsage.Columns.Add("AvailableLicences", Type.GetType("System.Int32"))
            dtFeatureUsage.Columns.Add("UsedLicences", Type.GetType("System.Int32"))
            dtFeatureUsage.Columns.Add("FeatureStatus")
            dtFeatureUsagePrev = dtFeatureUsage.Clone()

            ' All holds completed sessions plus merged linger rows and is what gets written. Prev
            ' holds rows with an Out time but no In time. Tmp holds rows with an In time but no
            ' Out time. LingerTmp holds open checkouts loaded back from the database. Prev and its
            ' clones add CheckedOutDateOrg, which the merge compares with All's CheckedOutDate.
            Dim dtDetailedLogTableAll As New DataTable("DetailedLogTable")
            Dim dtDetailedLogTablePrev As New DataTable("DetailedLogTable")
            Dim dtDetailedLogTableTmp As New DataTable("DetailedLogTable")
            Dim dtDetailedLogTableLingerTmp As New DataTable("DetailedLogTable")
            dtDetailedLogTableAll.Columns.Add("PortAtServer")
            dtDetailedLogTableAll.Columns.Add("Server")
            dtDetailedLogTableAll.Columns.Add("Port")
            dtDetailedLogTableAll.Columns.Add("UserName")
            dtDetailedLogTableAll.Columns.Add("UserHost")
            dtDetailedLogTableAll.Columns.Add("Display")
            dtDetailedLogTableAll.Columns.Add("Feature")
            dtDetailedLogTableAll.Columns.Add("SnapShotDate", Type.GetType("System.DateTime"))
            dtDetailedLogTableAll.Columns.Add("LingerDate", Type.GetType("System.DateTime"))
            dtDetailedLogTableAll.Columns.Add("CheckedOutDate", Type.GetType("System.DateTime"))
            dtDetailedLogTableAll.Columns.Add("LicHandle", Type.GetType("System.Int32"))
            dtDetailedLogTableAll.Columns.Add("Reserved")
            dtDetailedLogTableAll.Columns.Add("LicenseType")
            dtDetailedLogTableAll.Columns.Add("Licenses")
            dtDetailedLogTableAll.Columns.Add("LicenseSystem")
            dtDetailedLogTablePrev.Columns.Add("PortAtServer")
            dtDetailedLogTablePrev.Columns.Add("Server")
            dtDetailedLogTablePrev.Columns.Add("Port")
            dtDetailedLogTablePrev.Columns.Add("UserName")
            dtDetailedLogTablePrev.Columns.Add("UserHost")
            dtDetailedLogTablePrev.Columns.Add("Display")
            dtDetailedLogTablePrev.Columns.Add("Feature")
            dtDetailedLogTablePrev.Columns.Add("SnapShotDate", Type.GetType("System.DateTime"))
            dtDetailedLogTablePrev.Columns.Add("LingerDate", Type.GetType("System.DateTime"))
            dtDetailedLogTablePrev.Columns.Add("CheckedOutDate", Type.GetType("System.DateTime"))
            dtDetailedLogTablePrev.Columns.Add("LicHandle", Type.GetType("System.Int32"))
            dtDetailedLogTablePrev.Columns.Add("Reserved")
            dtDetailedLogTablePrev.Columns.Add("LicenseType")
            dtDetailedLogTablePrev.Columns.Add("Licenses")
            dtDetailedLogTablePrev.Columns.Add("CheckedOutDateOrg", Type.GetType("System.DateTime"))
            dtDetailedLogTablePrev.Columns.Add("LicenseSystem")
            ' Clone copies only Prev's column layout, including CheckedOutDateOrg, so Tmp and
            ' LingerTmp start empty with the same schema.
            dtDetailedLogTableTmp = dtDetailedLogTablePrev.Clone()
            dtDetailedLogTableLingerTmp = dtDetailedLogTablePrev.Clone()

            Dim lmstatError() As String = Nothing
            Dim sqlConnStr As String
            Dim winConnStr As String
            Dim sMDBFile As String
            Dim SQLtrans As SqlTransaction = Nothing
            Dim dTimeStamp As Date
            Dim sDSLSPortServer As String
            Dim sDSLSServer As String
            Dim sDSLSFullPath As String
            Dim bDSLSignore As Boolean
            Dim bFromStart As Boolean
            ' Read position handed to ReadDSLSLogFile. While it is 0, bFromStart is set to True
            ' before each read.
            Dim iFilePos As Long
            ' Status text checked after the first ReadDSLSLogFile call. A fixed marker value in it
            ' makes DSLS read the same file again from position 0.
            Dim ErrLogComplete As String = ""

            Dim datarowLog As DataRow
            Dim datarowFeature As DataRow
            Dim datarowDetailed As DataRow
            Dim ds As DataSet
            Dim DSLSRptLog As New DSLSRptLog

            ' One row per denial entry. FirstDenial and LastDenial both receive the entry's single
            ' time, OUT receives a fixed date, and Denials receives the entry's Count.
            Dim dtDeniedUserLog As New DataTable("DeniedLogTable")
            dtDeniedUserLog.Columns.Add("Feature")
            dtDeniedUserLog.Columns.Add("UserName")
            dtDeniedUserLog.Columns.Add("UserHost")
            dtDeniedUserLog.Columns.Add("Denials", Type.GetType("System.Int32"))
            dtDeniedUserLog.Columns.Add("FirstDenial", Type.GetType("System.DateTime"))
            dtDeniedUserLog.Columns.Add("LastDenial", Type.GetType("System.DateTime"))
            dtDeniedUserLog.Columns.Add("OUT", Type.GetType("System.DateTime"))

            Dim data1 As DataTable = New DataTable
            Dim data2 As DataTable = New DataTable
            data1.Columns.Add("Feature")
            data1.Columns.Add("UserName")
            data1.Columns.Add("HostName")
            data1.Columns.Add("Data_In", Type.GetType("System.DateTime"))

            data2.Columns.Add("Feature")
            data2.Columns.Add("UserName")
            data2.Columns.Add("HostName")
            data2.Columns.Add("Data_Out", Type.GetType("System.DateTime"))
            data2.Columns.Add("Data_In", Type.GetType("System.DateTime"))

            Dim datarowDenial As DataRow
            Dim deniedRow As DataRow

            Dim xmldoc As New XmlDocument
            Dim xmlConnNode As XmlNode
            Dim clsConfig As New clsConfigurationSettings

            ' loadConfigDoc fills xmldoc, and its connectionStrings section is searched for the
            ' entry named by ReadDefaultConnectionString. Only the named default is read, so at
            ' most one of sMDBFile, sqlConnStr and winConnStr gets a value.
            clsConfig.loadConfigDoc(xmldoc)
            xmlConnNode = xmldoc.SelectSingleNode("configuration/connectionStrings")

            Dim sDefaultDatabase As String = clsConfig.ReadDefaultConnectionString

            If sDefaultDatabase = "FENROTOR_FlexReport_Config.My.MySettings.FENROTORFlexReport_NET_ConnectionString" Then
                For Each connNode As XmlNode In xmlConnNode
                    If connNode.Attributes("name").Value = "FENROTOR_FlexReport_Config.My.MySettings.FENROTORFlexReport_NET_ConnectionString" Then
                        sMDBFile = connNode.Attributes("connectionString").Value
                        sMDBFile = sMDBFile.Substring(sMDBFile.IndexOf(";Data Source=") + 13).Trim(""""c)
                        Exit For
                    End If
                Next
            ElseIf sDefaultDatabase = "ConnectionStringServer" Then
                For Each connNode As XmlNode In xmlConnNode
                    If connNode.Attributes("name").Value = "ConnectionStringServer" Then
                        sqlConnStr = connNode.Attributes("connectionString").Value
                        ' Forces Multiple Active Result Sets on. An explicit
                        ' "MultipleActiveResultSets=True;" is removed, then re-added at the end
                        ' unless another MultipleActiveResultSets setting remains. For example,
                        ' "Server=s;Database=d;" becomes
                        ' "Server=s;Database=d;MultipleActiveResultSets=True;", while
                        ' "MultipleActiveResultSets=False" is left as it is.
                        sqlConnStr = sqlConnStr.Replace("MultipleActiveResultSets=True;", "")
                        If Not sqlConnStr.Contains("MultipleActiveResultSets") Then sqlConnStr = sqlConnStr.TrimEnd(";"c) & ";MultipleActiveResultSets=True;"
                        Try
                            ' This connection is only a probe: it is opened and disposed at once,
                            ' and the working connection is opened later by SQLServer_OpenDB. A
                            ' failure becomes an ApplicationException that the outer Catch of DSLS
                            ' logs, so no log is read and nothing is written.
                            Using sqlConn As SqlConnection = New SqlConnection(sqlConnStr)
                                sqlConn.Open()
                            End Using
                        Catch ex As Exception
                            Throw New ApplicationException("Exception Occured: " & ex.Message)
                        End Try
                    End If
                Next
            ElseIf sDefaultDatabase = "Connectionstring" Then
                For Each connNode As XmlNode In xmlConnNode
                    If connNode.Attributes("name").Value = "Connectionstring" Then
                        winConnStr = connNode.Attributes("connectionString").Value
                        ' Same MARS adjustment and probe as for ConnectionStringServer, applied to
                        ' the "Connectionstring" entry.
                        winConnStr = winConnStr.Replace("MultipleActiveResultSets=True;", "")
                        If Not winConnStr.Contains("MultipleActiveResultSets") Then winConnStr = winConnStr.TrimEnd(";"c) & ";MultipleActiveResultSets=True;"
                        Try
                            Using sqlConn As SqlConnection = New SqlConnection(winConnStr)
                                sqlConn.Open()
                            End Using
                        Catch ex As Exception
                            Throw New ApplicationException("Exception Occured: " & ex.Message)
                        End Try
                    End If
                Next
            End If

            Dim sqlCmd As New SqlCommand
            ' Taken once before reading. The append methods replace their own copy with each usage
            ' row's DateTime, so this value only acts as their starting time stamp.
            dTimeStamp = Now()
            DebugLog(Now() & " DSLS arg: " & arg)
            Try
                Dim gridEntries As String() = Nothing
                Dim entryCount As Integer = 1
                If arg = "SERVICE" Or arg = "SERVICEDENIALS" Then
                    ' In the service modes the grid is a registry multi-string, one element per
                    ' monitored server. A value of another type makes the cast throw into the
                    ' "inner" Catch. A missing value leaves gridEntries Nothing, so nothing is
                    ' read, but the database steps below still run with empty tables.
                    gridEntries = CType(My.Computer.Registry.GetValue(sRegLoc, "DSLSGrid", Nothing), String())
                    If IsNothing(gridEntries) = False Then
                        entryCount = gridEntries.Length
                        DebugLog(Now() & " DSLS sl: " & entryCount.ToString)
                    End If
                End If
                ' IMPORT runs the loop once with entryCount = 1. The service modes run it once per grid
                ' entry.
                If arg = "IMPORT" OrElse ((arg = "SERVICE" Or arg = "SERVICEDENIALS") And IsNothing(gridEntries) = False And entryCount > 0) Then
                    ' For each row in the grid
                    For j As Integer = 0 To entryCount - 1
                        Try
                            ' Making parameters for this row from the grid
                            Dim gridEntry As String
                            Dim DSLSeSW As String
                            Dim rowValues() As String
                            ' Each grid entry is tab-separated: column 0 is port@server, 1 the
                            ' server, 2 a value kept in DSLSeSW, 3 the ignore flag, 4 the log
                            ' folder, and 5 an optional replacement for column 2. For example,
                            ' "5054@lic1", "lic1", "x", "FALSE", "D:\Logs" sets sPort to "5054"
                            ' and sServer to "lic1" and reads the newest log in D:\Logs.
                            If arg = "SERVICE" Or arg = "SERVICEDENIALS" Then
                                gridEntry = gridEntries(j)
                                rowValues = gridEntry.Split(vbTab)
                                sDSLSPortServer = rowValues(0)
                                ' This overwrites sPort with the part before "@" and sServer with
                                ' the entry's server. From here on, the detail rows of this entry
                                ' use this port and server.
                                sPort = (sDSLSPortServer.Split("@"c)(0))
                                sDSLSServer = rowValues(1)
                                sServer = sDSLSServer
                                DSLSeSW = rowValues(2)
                                ' Only the text "TRUE", in any letter case, marks the server as
                                ' ignored. Any other value, including "1" or "yes", keeps it
                                ' monitored.
                                If rowValues(3).ToUpper = "TRUE" Then
                                    bDSLSignore = True
                                Else
                                    bDSLSignore = False
                                End If
                                sDSLSFullPath = ""
                                If rowValues.Length > 4 Then sDSLSFullPath = rowValues(4)
                                If rowValues.Length > 5 Then DSLSeSW = rowValues(5)
                                ' Only .log files directly inside the folder are considered. A
                                ' folder that does not exist makes GetFiles throw, which the
                                ' per-entry Catch logs with the entry index.
                                Dim logFolder As DirectoryInfo = New DirectoryInfo(sDSLSFullPath)
                                Dim logFiles As FileInfo() = logFolder.GetFiles("*.log")
                                ' New Date(1000) is 1000 ticks after 1 January year 1, so any real
                                ' file is newer. If the folder has no .log files, newestFile stays empty
                                ' and the path ends in "\". File.Exists then fails and a "file not
                                ' found" error is logged.
                                Dim newestTime As Date = New Date(1000)
                                Dim newestFile As String = String.Empty

                                ' Get the last modified log in the folder
                                For Each logFile As FileInfo In logFiles
                                    ' The strict comparison keeps the first file met among several
                                    ' with the same last write time.
                                    If logFile.LastWriteTime > newestTime Then
                                        newestFile = logFile.Name
                                        newestTime = logFile.LastWriteTime
                                    End If
                                Next
                                ' TrimEnd removes trailing backslashes so exactly one separator
                                ' precedes the file name: "D:\Logs\" and "D:\Logs" both give
                                ' "D:\Logs\newest.log".
                                sDSLSFullPath = sDSLSFullPath.TrimEnd("\") & "\" & newestFile
                                DebugLog(Now() & " Debug log (ProcessDSLS) DSLSPortServer=" & sDSLSPortServer)
                                DebugLog(Now() & " Debug log (ProcessDSLS) DSLSServer=" & sDSLSServer)
                                DebugLog(Now() & " Debug log (ProcessDSLS) DSLSFullPath=" & sDSLSFullPath)
                                DebugLog(Now() & " Debug log (ProcessDSLS) bDSLSignore=" & bDSLSignore.ToString)
                            Else
                                ' IMPORT reads its single file from position 0 and never applies
                                ' an ignore flag.
                                iFilePos = 0
                                bDSLSignore = False
                                sDSLSFullPath = sLogFileName
                            End If

                            ' bFromStart mirrors whether iFilePos is 0, so in IMPORT it is always
                            ' True.
                            If iFilePos = 0 Then bFromStart = True Else bFromStart = False

                            ' If user does not want specific DSLS server to be monitored
                            If Not bDSLSignore Then
                                If IO.File.Exists(sDSLSFullPath) Then
                                    ' The registry "temp" value chooses where the working copy
                                    ' goes. An empty or missing value compares equal to Nothing in
                                    ' VB string comparison, so the system temp folder is used.
                                    ' Otherwise environment variables are expanded, the path is
                                    ' made absolute and it is given exactly one trailing
                                    ' backslash.
                                    Dim tempPath As String = My.Computer.Registry.GetValue(sRegLoc, "temp", "").ToString
                                    If tempPath = Nothing Then
                                        tempPath = System.IO.Path.GetTempPath()
                                    Else
                                        tempPath = System.IO.Path.GetFullPath(Environment.ExpandEnvironmentVariables(tempPath)).TrimEnd("\") & "\"
                                    End If
                                    tempPath = tempPath & "DSLSdata.log"
                                    ' The log is copied over any earlier DSLSdata.log, and all
                                    ' reads below use the copy. Every grid entry reuses the same
                                    ' name, so each entry's copy replaces the previous one. If the
                                    ' copy is missing afterwards, the original file is read
                                    ' instead.
                                    My.Computer.FileSystem.CopyFile(sDSLSFullPath, tempPath, True)
                                    If IO.File.Exists(tempPath) = False Then tempPath = sDSLSFullPath
                                    DebugLog(Now() & " Debug log (ProcessDSLS) tempPath=" & tempPath)
                                    If arg = "SERVICE" Or arg = "IMPORT" Then
                                        ' The first read starts at iFilePos. When ErrLogComplete
                                        ' comes back as the fixed re-read marker, the position is
                                        ' reset to 0, the marker is cleared and the whole file is
                                        ' read again, replacing ds.
                                        ds = DSLSRptLog.ReadDSLSLogFile(tempPath, bFromStart, iFilePos, ErrLogComplete, False)
                                        If ErrLogComplete = "FENROTOR World Re-read this log" Then
                                            bFromStart = True
                                            iFilePos = 0
                                            ErrLogComplete = ""
                                            ds = DSLSRptLog.ReadDSLSLogFile(tempPath, bFromStart, iFilePos, ErrLogComplete, False)
                                        End If
                                        If Not ds Is Nothing Then
                                            If ds.Tables.Count > 0 Then
                                                If Not ds.Tables("Detailed") Is Nothing Then
                                                    DebugLog(Now() & " Debug log (ProcessDSLS) Row Count2=" & ds.Tables("Detailed").Rows.Count)
                                                    For Each datarowDetailed In ds.Tables("Detailed").Rows
                                                        ' Rows are sorted by which times are present. Both
                                                        ' In and Out give a completed session in All, with
                                                        ' SnapShotDate taken from the In time. In without
                                                        ' Out goes to Tmp. Any other row is skipped here.
                                                        ' Port and server come from the current entry. A
                                                        ' handle that CInt cannot convert fails the whole
                                                        ' entry into the per-entry Catch.
                                                        If Not IsDBNull(datarowDetailed("DateAndTimeIn")) And Not IsDBNull(datarowDetailed("DateAndTimeOut")) Then
                                                            Dim detailRow As DataRow = dtDetailedLogTableAll.NewRow()
                                                            detailRow("PortAtServer") = sPort & "@" & sServer
                                                            detailRow("Port") = sPort
                                                            detailRow("Server") = sServer
                                                            detailRow("Feature") = datarowDetailed("Product").ToString
                                                            detailRow("SnapShotDate") = CDate(datarowDetailed("DateAndTimeIn"))
                                                            detailRow("UserName") = datarowDetailed("User").ToString
                                                            detailRow("UserHost") = datarowDetailed("Host").ToString
                                                            detailRow("LicHandle") = CInt(datarowDetailed("Handle").ToString)
                                                            detailRow("Display") = ""
                                                            detailRow("CheckedOutDate") = CDate(datarowDetailed("DateAndTimeOut"))
                                                            detailRow("Licenses") = CInt(datarowDetailed("Licenses"))
                                                            detailRow("LicenseSystem") = "DSLS"
                                                            dtDetailedLogTableAll.Rows.Add(detailRow)
                                                        ElseIf Not IsDBNull(datarowDetailed("DateAndTimeIn")) And IsDBNull(datarowDetailed("DateAndTimeOut")) Then
                                                            Dim detailRow As DataRow = dtDetailedLogTableTmp.NewRow()
                                                            detailRow("PortAtServer") = sPort & "@" & sServer
                                                            detailRow("Port") = sPort
                                                            detailRow("Server") = sServer
                                                            detailRow("Feature") = datarowDetailed("Product").ToString
                                                            detailRow("SnapShotDate") = CDate(datarowDetailed("DateAndTimeIn"))
                                                            detailRow("UserName") = datarowDetailed("User").ToString
                                                            detailRow("UserHost") = datarowDetailed("Host").ToString
                                                            detailRow("LicHandle") = CInt(datarowDetailed("Handle").ToString)
                                                            detailRow("Display") = ""
                                                            detailRow("Licenses") = CInt(datarowDetailed("Licenses"))
                                                            detailRow("LicenseSystem") = "DSLS"
                                                            dtDetailedLogTableTmp.Rows.Add(detailRow)
                                                        End If
                                                    Next
                                                End If
                                                If Not ds.Tables("Log") Is Nothing Then
                                                    For Each datarowLog In ds.Tables("Log").Rows
                                                        datarowFeature = dtFeatureUsage.NewRow()
                                                        ' PortAtServer here uses the server named in the log
                                                        ' row, not sServer. Feature joins product and
                                                        ' version with a space, so "ABC" and "5.1" give "ABC
                                                        ' 5.1". A missing Count is stored as 0 available
                                                        ' licences.
                                                        datarowFeature("PortAtServer") = sPort & "@" & datarowLog("Server").ToString
                                                        datarowFeature("Feature") = datarowLog("Product").ToString & " " & datarowLog("Version").ToString
                                                        datarowFeature("DateTime") = datarowLog("DateAndTime")
                                                        If Not IsDBNull(datarowLog("Count")) Then
                                                            datarowFeature("AvailableLicences") = datarowLog("Count")
                                                        Else
                                                            datarowFeature("AvailableLicences") = 0
                                                        End If
                                                        datarowFeature("UsedLicences") = datarowLog("Cur_Use")
                                                        datarowFeature("FeatureStatus") = ""
                                                        dtFeatureUsage.Rows.Add(datarowFeature)
                                                    Next
                                                End If
                                            End If
                                        End If
                                        ' New flkexrept code
                                        ds = DSLSRptLog.ReadDSLSLogFile(tempPath, True, 0, "", False)
                                        If Not ds Is Nothing Then
                                            If ds.Tables.Count > 0 Then
                                                If Not ds.Tables("Detailed") Is Nothing Then
                                                    DebugLog(Now() & " Debug log (ProcessDSLS) Row Count2=" & ds.Tables("Detailed").Rows.Count)
                                                    For Each datarowDetailed In ds.Tables("Detailed").Rows
                                                        ' This read always starts at position 0, so every
                                                        ' row with an Out time but no In time is found, not
                                                        ' only those after iFilePos. These rows go to Prev
                                                        ' with the log row's server in PortAtServer, sServer
                                                        ' in Server, and no SnapShotDate.
                                                        If IsDBNull(datarowDetailed("DateAndTimeIn")) And Not IsDBNull(datarowDetailed("DateAndTimeOut")) Then
                                                            Dim detailRow As DataRow = dtDetailedLogTablePrev.NewRow()
                                                            detailRow("PortAtServer") = sPort & "@" & datarowDetailed("Server").ToString
                                                            detailRow("Port") = sPort
                                                            detailRow("Server") = sServer
                                                            detailRow("Feature") = datarowDetailed("Product").ToString
                                                            detailRow("UserName") = datarowDetailed("User").ToString
                                                            detailRow("UserHost") = datarowDetailed("Host").ToString
                                                            detailRow("LicHandle") = CInt(datarowDetailed("Handle").ToString)
                                                            detailRow("Display") = ""
                                                            detailRow("CheckedOutDate") = CDate(datarowDetailed("DateAndTimeOut"))
                                                            detailRow("Licenses") = CInt(datarowDetailed("Licenses"))
                                                            detailRow("LicenseSystem") = "DSLS"
                                                            dtDetailedLogTablePrev.Rows.Add(detailRow)
                                                        End If
                                                    Next
                                                End If
                                            End If
                                        End If
                                    End If

                                    ' Denials are collected only in IMPORT and SERVICEDENIALS,
                                    ' through a separate full read whose last argument is True.
                                    ' SERVICE never collects denials, and SERVICEDENIALS never
                                    ' collects usage or sessions.
                                    If arg = "SERVICEDENIALS" Or arg = "IMPORT" Then
                                        ds = DSLSRptLog.ReadDSLSLogFile(tempPath, True, 0, "", True)
                                        If Not ds Is Nothing Then
                                            ''Code Added for DSLS Service
                                            If ds.Tables.Count > 0 Then
                                                If Not ds.Tables("Denials") Is Nothing Then
                                                    DebugLog(Now() & " Debug log (ProcessDSLS) Denials Row Count=" & ds.Tables("Denials").Rows.Count)
                                                    For Each datarowDenial In ds.Tables("Denials").Rows
                                                        deniedRow = dtDeniedUserLog.NewRow()
                                                        deniedRow("Feature") = datarowDenial("Product").ToString
                                                        deniedRow("UserName") = datarowDenial("User").ToString
                                                        deniedRow("UserHost") = datarowDenial("Host").ToString
                                                        deniedRow("Denials") = CInt(datarowDenial("Count").ToString)
                                                        deniedRow("FirstDenial") = CDate(datarowDenial("DateAndTime"))
                                                        deniedRow("LastDenial") = CDate(datarowDenial("DateAndTime"))
                                                        ' OUT gets the same fixed date for every denial row.
                                                        deniedRow("OUT") = New Date(2001, 1, 1)
                                                        dtDeniedUserLog.Rows.Add(deniedRow)
                                                    Next
                                                End If
                                            End If
                                        End If
                                    End If
                                    Try
                                        ' The working copy is removed once the entry has been
                                        ' read. A failed delete is ignored, and the next entry's
                                        ' copy overwrites the file anyway.
                                        My.Computer.FileSystem.DeleteFile(tempPath)
                                    Catch ex As Exception
                                    End Try

                                    Try
                                        DebugLog(Now() & " Debug log (ProcessDSLS) dtFeatureUsage.Rows.Count: " & dtFeatureUsage.Rows.Count.ToString)
                                        DebugLog(Now() & " Debug log (ProcessDSLS) dtDetailedLogTablePrev.Rows.Count: " & dtDetailedLogTablePrev.Rows.Count.ToString)
                                    Catch
                                    End Try
                                Else
                                    ' The entry is skipped with an error-log line, and the
                                    ' remaining grid entries still run.
                                    ErrLog(Now() & " Error in ProcessDSLS: file not found: " & sDSLSFullPath)
                                End If
                            End If
                        Catch ex As Exception
                            ' A failure in one grid entry, such as too few columns, a missing
                            ' folder or an unconvertible value, is logged with its index and the
                            ' loop moves on. Rows already added from that entry stay in the
                            ' tables.
                            ErrLog(Now() & " Error in ProcessDSLS inner2 (i=" & j.ToString & "): " & ex.Message)
                        End Try
                    Next

                End If
            Catch ex As Exception
                ErrLog(Now() & " Error in ProcessDSLS inner: " & ex.Message)
            End Try

            ' In VB an unassigned String compares equal to String.Empty. So Access is chosen only
            ' when a Data Source path was found; otherwise whichever SQL connection string was
            ' found is opened.
            If sMDBFile <> String.Empty Then
                cnn1 = MDB_OpenDB(sMDBFile)
                Dim sqlOleDBCommand As New OleDbCommand
                sqlOleDBCommand.Connection = cnn1
            Else
                If sqlConnStr <> String.Empty Then
                    sqlConn = SQLServer_OpenDB(sqlConnStr)
                ElseIf winConnStr <> String.Empty Then
                    sqlConn = SQLServer_OpenDB(winConnStr)
                End If
                sqlCmd.Connection = sqlConn
            End If

            ' The linger merge runs only when this run saw rows with an In time but no Out time.
            ' The Nothing tests in the conditions below hold for these tables, which are created
            ' at the start of DSLS, so the branch is chosen only by which connection is
            ' configured.
            If dtDetailedLogTableTmp IsNot Nothing Then
                If dtDetailedLogTableTmp.Rows.Count > 0 Then
                    DebugLog(Now() & " DSLS AppendToMDB 2a")
                    Try
                        If sMDBFile <> String.Empty And (Not dtDetailedLogTableAll Is Nothing Or Not dtFeatureUsage Is Nothing) Then
                            ' The stored open checkouts are loaded before PutLogTablePrev below
                            ' receives this run's Prev rows, so the merge cannot see the Prev rows
                            ' of the current run.
                            dtDetailedLogTableLingerTmp = MDBGetLogTablePrev(cnn1)
                        ElseIf sqlConnStr <> String.Empty And (Not dtDetailedLogTableAll Is Nothing Or Not dtFeatureUsage Is Nothing) Then
                            dtDetailedLogTableLingerTmp = SQLServer_GetLogTablePrev(sqlConn)
                        ElseIf winConnStr <> String.Empty And (Not dtDetailedLogTableAll Is Nothing Or Not dtFeatureUsage Is Nothing) Then
                            dtDetailedLogTableLingerTmp = SQLServer_GetLogTablePrev(sqlConn)
                        End If
                    Catch ex As Exception
                        ErrLog(Now() & " Error in DSLS GetLogTablePrev: " & ex.ToString)
                    End Try

                    DebugLog(Now() & " DSLS AppendToMDB 2b")

                    Try
                        ' For each stored row, All is searched for a session with the same server,
                        ' feature, user, host and handle. If the stored CheckedOutDateOrg text
                        ' equals that session's CheckedOutDate, nothing is added. Otherwise one
                        ' All row is added with the stored checkout and linger dates and the
                        ' session's SnapShotDate. The search stops at the first match, so each
                        ' stored row adds at most one row.
                        For iLinger As Integer = 0 To dtDetailedLogTableLingerTmp.Rows.Count - 1
                            For iAll As Integer = 0 To dtDetailedLogTableAll.Rows.Count - 1
                                ' Rows with a null Server are passed over. All comparisons use
                                ' ToString, so an Int32 handle and its stored text compare as
                                ' strings.
                                If Not IsDBNull(dtDetailedLogTableAll.Rows(iAll)("Server")) Then
                                    If dtDetailedLogTableLingerTmp.Rows(iLinger)("Server").ToString = dtDetailedLogTableAll.Rows(iAll)("Server").ToString And dtDetailedLogTableLingerTmp.Rows(iLinger)("Feature").ToString = dtDetailedLogTableAll.Rows(iAll)("Feature").ToString And dtDetailedLogTableLingerTmp.Rows(iLinger)("UserName").ToString = dtDetailedLogTableAll.Rows(iAll)("UserName").ToString And dtDetailedLogTableLingerTmp.Rows(iLinger)("UserHost").ToString = dtDetailedLogTableAll.Rows(iAll)("UserHost").ToString And dtDetailedLogTableLingerTmp.Rows(iLinger)("LicHandle").ToString = dtDetailedLogTableAll.Rows(iAll)("LicHandle").ToString Then
                                        If dtDetailedLogTableLingerTmp.Rows(iLinger)("CheckedOutDateOrg").ToString() = dtDetailedLogTableAll.Rows(iAll)("CheckedOutDate").ToString() Then
                                            Exit For
                                        End If
                                        Dim dataLingerRow As DataRow
                                        dataLingerRow = dtDetailedLogTableAll.NewRow()
                                        dataLingerRow("PortAtServer") = dtDetailedLogTableLingerTmp.Rows(iLinger)("PortAtServer")
                                        dataLingerRow("Port") = dtDetailedLogTableLingerTmp.Rows(iLinger)("Port")
                                        dataLingerRow("Server") = dtDetailedLogTableLingerTmp.Rows(iLinger)("Server")
                                        dataLingerRow("Feature") = dtDetailedLogTableLingerTmp.Rows(iLinger)("Feature")
                                        dataLingerRow("SnapShotDate") = dtDetailedLogTableAll.Rows(iAll)("SnapShotDate")
                                        dataLingerRow("UserName") = dtDetailedLogTableLingerTmp.Rows(iLinger)("UserName")
                                        dataLingerRow("UserHost") = dtDetailedLogTableLingerTmp.Rows(iLinger)("UserHost")
                                        dataLingerRow("Display") = ""
                                        dataLingerRow("CheckedOutDate") = dtDetailedLogTableLingerTmp.Rows(iLinger)("CheckedOutDate")
                                        dataLingerRow("LingerDate") = dtDetailedLogTableLingerTmp.Rows(iLinger)("LingerDate")
                                        dataLingerRow("LicHandle") = dtDetailedLogTableLingerTmp.Rows(iLinger)("LicHandle")
                                        dataLingerRow("LicenseType") = ""
                                        dataLingerRow("Licenses") = CInt(dtDetailedLogTableLingerTmp.Rows(iLinger)("Licenses"))
                                        dataLingerRow("LicenseSystem") = dtDetailedLogTableLingerTmp.Rows(iLinger)("LicenseSystem")
                                        dtDetailedLogTableAll.Rows.Add(dataLingerRow)
                                        Exit For
                                    End If
                                End If
                            Next

                            Try
                                DebugLog(Now() & " Debug log (ProcessDSLS) dtDetailedLogTable.Rows.Count: " & dtDetailedLogTableAll.Rows.Count.ToString)
                            Catch
                            End Try
                        Next
                    Catch ex As Exception
                        ErrLog(Now() & " Error in DSLS: comp " & ex.ToString)
                    End Try
                End If
            End If

            DebugLog(Now() & " DSLS AppendToMDB 2c")

            Try
                ' Prev rows are passed to the PutLogTablePrev that matches the configured
                ' database, with the system label "DSLS". An empty Prev table skips the call.
                If Not dtDetailedLogTablePrev Is Nothing Then
                    If dtDetailedLogTablePrev.Rows.Count > 0 Then
                        DebugLog(Now() & " DSLS PutLogTablePrev append count: " & dtDetailedLogTablePrev.Rows.Count.ToString)
                        If sMDBFile <> String.Empty Then
                            MDBPutLogTablePrev(cnn1, dtDetailedLogTablePrev, "DSLS")
                        ElseIf sqlConnStr <> String.Empty Then
                            SQLServer_PutLogTablePrev(sqlConn, SQLtrans, dtDetailedLogTablePrev, "DSLS")
                        ElseIf winConnStr <> String.Empty Then
                            SQLServer_PutLogTablePrev(sqlConn, SQLtrans, dtDetailedLogTablePrev, "DSLS")
                        End If
                    End If
                End If
            Catch ex As Exception
                ErrLog(Now() & " Error in DSLS PutLogTablePrev: " & ex.ToString)
            End Try
            DebugLog(Now() & " DSLS PutLogTablePrev ready")
            If Not dtDetailedLogTableAll Is Nothing Then
                If dtDetailedLogTableAll.Rows.Count > 0 Then DebugLog(Now() & " DSLS dtDetailedLogTable count: " & dtDetailedLogTableAll.Rows.Count.ToString)
            End If
            If Not dtFeatureUsage Is Nothing Then
                If dtFeatureUsage.Rows.Count > 0 Then DebugLog(Now() & " DSLS dtFeatureUsage count: " & dtFeatureUsage.Rows.Count.ToString)
            End If
            Try
                If sMDBFile <> String.Empty Then
                    ' All is passed both as the full table and as the table of rows to insert. So
                    ' linger counting and the detailed inserts work on the same rows: completed
                    ' sessions plus merged linger rows.
                    AppendToMDB(cnn1, dTimeStamp, lmstatError, dtDetailedLogTableAll, dtDetailedLogTableAll, dtFeatureUsage)
                ElseIf sqlConnStr <> String.Empty Then
                    AppendToSQLServer(sqlConn, dTimeStamp, lmstatError, dtDetailedLogTableAll, dtDetailedLogTableAll, dtFeatureUsage)
                ElseIf winConnStr <> String.Empty Then
                    AppendToSQLServer(sqlConn, dTimeStamp, lmstatError, dtDetailedLogTableAll, dtDetailedLogTableAll, dtFeatureUsage)
                End If
            Catch ex As Exception
                ErrLog(Now() & " Error in DSLS AppendTo1: " & ex.ToString)
            End Try

            Try
                If sMDBFile <> String.Empty Then
                    ' Each denial is written with its own insert. Both writers catch their own
                    ' errors, so a failing row does not stop the remaining rows.
                    For Each rowOleDBDenials As DataRow In dtDeniedUserLog.Rows
                        MDB_AddDeniedUserLog(cnn1, rowOleDBDenials("UserName").ToString, rowOleDBDenials("UserHost").ToString, rowOleDBDenials("Feature").ToString, CDate(rowOleDBDenials("FirstDenial")), CDate(rowOleDBDenials("LastDenial")), CDate(rowOleDBDenials("OUT")), CInt(rowOleDBDenials("Denials")))
                    Next
                ElseIf sqlConnStr <> String.Empty Or winConnStr <> String.Empty Then
                    For Each rowDenials As DataRow In dtDeniedUserLog.Rows
                        SQLServer_AddDeniedUserLog(sqlConn, rowDenials("UserName").ToString, rowDenials("UserHost").ToString, rowDenials("Feature").ToString, CDate(rowDenials("FirstDenial")), CDate(rowDenials("LastDenial")), CDate(rowDenials("OUT")), CInt(rowDenials("Denials")))
                    Next
                End If
            Catch ex As Exception
                ErrLog(Now() & " Error in DSLS Denials: " & ex.ToString)
            End Try

            ' Closes whichever connection was opened, chosen by the same precedence as the opening
            ' step: Access path first, then sqlConnStr, then winConnStr.
            If sMDBFile <> String.Empty Then
                MDB_CloseDB(cnn1)
            ElseIf sqlConnStr <> String.Empty Then
                SQLServer_CloseDB(sqlConn)
            ElseIf winConnStr <> String.Empty Then
                SQLServer_CloseDB(sqlConn)
            End If
            dtFeatureUsage = Nothing
            dtDetailedLogTableAll = Nothing
            lmstatError = Nothing
        Catch ex As Exception
            ErrLog(Now() & " Error in DSLS: " & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Appends a rows to the Microsoft Access logging database.
    ''' </summary>
    ''' <param name="cnn1">database connection</param>
    ''' <param name="dTimeStamp">Time stamp</param>
    ''' <param name="lmstatError">Lmstat error messages</param>
    ''' <param name="dtDetailedLogTableAll">All Log attributes</param>
    ''' <param name="dtDetailedLogTableTmp">New rows attributes</param>
    ''' <param name="dtFeatureUsage">Feature availability and usage</param>
    ''' <remarks></remarks>
    Private Sub AppendToMDB(ByVal cnn1 As OleDbConnection, ByVal dTimeStamp As Date, ByVal lmstatError() As String, ByVal dtDetailedLogTableAll As DataTable, ByVal dtDetailedLogTableTmp As DataTable, ByVal dtFeatureUsage As DataTable)
        ' Writes in two phases: first one log row per usage entry in PortAtServer, Feature order,
        ' then the detailed session rows inside a transaction.
        Try
            Dim dvFeatureUsage As DataView
            Dim drvFeatureUsage As DataRowView
            Dim drTmp As DataRowView
            dvFeatureUsage = New DataView(dtFeatureUsage)
            dvFeatureUsage.Sort = "PortAtServer,Feature"

            Dim dvTmp As DataView
            dvTmp = New DataView(dtDetailedLogTableTmp)

            Dim dvAll As DataView
            dvAll = New DataView(dtDetailedLogTableAll)

            For Each drvFeatureUsage In dvFeatureUsage
                ' Usage rows with an empty Feature are skipped here. AppendToSQLServer has no such
                ' check.
                If drvFeatureUsage("Feature").ToString <> "" Then
                    ' Add Feature Usage to "tblLog"
                    Dim iLingerCount As Integer = 0
                    ' Lingering licences are counted only for feature names without " @ " that
                    ' have an available count. The filter matches rows with the same PortAtServer
                    ' whose Feature is the name itself or the name followed by " @ ". Single
                    ' quotes are doubled to keep the filter literal valid. For example, "ABC 5.1"
                    ' counts rows named "ABC 5.1" or "ABC 5.1 @ host1" that have a LingerDate.
                    If InStr(drvFeatureUsage("Feature").ToString, " @ ") = 0 And drvFeatureUsage("AvailableLicences").ToString <> "" Then
                        dvAll.RowFilter = "PortAtServer LIKE '" & drvFeatureUsage("PortAtServer").ToString & "' AND (Feature LIKE '" & drvFeatureUsage("Feature").ToString.Replace("'", "''") & "' OR Feature LIKE '" & drvFeatureUsage("Feature").ToString.Replace("'", "''") & " @ *')"
                        For Each drTmp In dvAll
                            If IsDate(drTmp("LingerDate")) Then
                                iLingerCount = iLingerCount + 1
                            End If
                        Next
                    End If
                    ' For example, "5054@srv1,srv2" splits into "5054" and "srv1,srv2", and only
                    ' the first server, "srv1", is written.
                    Dim PortAtServer() As String = drvFeatureUsage("PortAtServer").ToString.Split("@")
                    Dim Server() As String = PortAtServer(1).Split(",")
                    ' Each usage row is logged with its own DateTime, not the time stamp passed
                    ' in.
                    dTimeStamp = CDate(drvFeatureUsage("DateTime"))
                    ' A row with no available count is written with 0 available and 0 lingering.
                    If drvFeatureUsage("AvailableLicences").ToString <> "" Then
                        MDB_AddToLog(cnn1, Server(0), dTimeStamp, drvFeatureUsage("Feature").ToString, CInt(drvFeatureUsage("AvailableLicences")), CInt(drvFeatureUsage("UsedLicences")), iLingerCount)
                    Else
                        MDB_AddToLog(cnn1, Server(0), dTimeStamp, drvFeatureUsage("Feature").ToString, 0, CInt(drvFeatureUsage("UsedLicences")), 0)
                    End If
                End If
            Next

            ' Only the detailed rows share a transaction. Feature-usage rows above are written
            ' without one. Any failure is logged and rolls back all detailed rows of this call.
            Dim oleTrans As OleDbTransaction = cnn1.BeginTransaction()
            Try
                For Each drTmp In dvTmp
                    ' A missing licence count is set to 0 in the underlying row before CInt reads
                    ' it.
                    If IsDBNull(drTmp("Licenses")) Or drTmp("Licenses").ToString = "" Then
                        drTmp("Licenses") = 0
                    End If
                    If drTmp("LicenseSystem").ToString = "DSLS" Then
                        dTimeStamp = CDate(drTmp("SnapShotDate"))
                    End If
                    ' Only rows with an empty Reserved value are written, and the rows DSLS builds
                    ' leave Reserved unset. A row without a LingerDate is written with 1 January
                    ' 1970 as its linger date.
                    If drTmp("Reserved").ToString = "" Then
                        If drTmp("LingerDate").ToString = "" Then
                            MDB_AddDetailedUserLog(cnn1, oleTrans, drTmp("Server").ToString, drTmp("Feature").ToString, drTmp("UserName").ToString, drTmp("UserHost").ToString, CDate(drTmp("SnapShotDate")), #1/1/1970#, CDate(drTmp("CheckedOutDate")), drTmp("LicHandle").ToString, CInt(drTmp("Licenses")))
                        Else
                            MDB_AddDetailedUserLog(cnn1, oleTrans, drTmp("Server").ToString, drTmp("Feature").ToString, drTmp("UserName").ToString, drTmp("UserHost").ToString, CDate(drTmp("SnapShotDate")), CDate(drTmp("LingerDate")), CDate(drTmp("CheckedOutDate")), drTmp("LicHandle").ToString, CInt(drTmp("Licenses")))
                        End If
                    End If
                Next
                ' Commit happens only after every detailed row is written. The first failure rolls
                ' back all detailed rows of this call, while the usage rows written earlier
                ' remain.
                oleTrans.Commit()
            Catch ex As Exception
                ErrLog(Now() & " Error in DSLS AppendToMDB: " & ex.ToString)
                oleTrans.Rollback()
            End Try
        Catch ex As Exception
            ErrLog(Now() & " Error in DSLS AppendToMDB: " & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Appends to SQL Server database
    ''' </summary>
    ''' <param name="sqlConn">database connection</param>
    ''' <param name="dTimeStamp">Time stamp</param>
    ''' <param name="lmstatError">Errors</param>
    ''' <param name="dtDetailedLogTableAll">All Log attributes</param>
    ''' <param name="dtDetailedLogTableTmp">New rows attributes</param>
    ''' <param name="dtFeatureUsage">Feature availability and usage</param>
    ''' <remarks></remarks>
    Private Sub AppendToSQLServer(ByVal sqlConn As SqlConnection, ByVal dTimeStamp As Date, ByVal lmstatError() As String, ByVal dtDetailedLogTableAll As DataTable, ByVal dtDetailedLogTableTmp As DataTable, ByVal dtFeatureUsage As DataTable)
        ' Same two phases as AppendToMDB, except that usage rows are not skipped for an empty
        ' Feature and the detailed phase first checks which lookup tables are empty.
        Try
            Dim dvFeatureUsage As DataView
            Dim drvFeatureUsage As DataRowView
            Dim drTmp As DataRowView
            dvFeatureUsage = New DataView(dtFeatureUsage)
            dvFeatureUsage.Sort = "PortAtServer,Feature"

            Dim dvTmp As DataView
            dvTmp = New DataView(dtDetailedLogTableTmp)

            Dim dvAll As DataView
            dvAll = New DataView(dtDetailedLogTableAll)

            For Each drvFeatureUsage In dvFeatureUsage
                ' Add Feature Usage to "tblLog"
                Dim iLingerCount As Integer = 0
                ' Same linger filter as in AppendToMDB: the exact feature name or the name
                ' followed by " @ ", on the same PortAtServer, counting rows that have a
                ' LingerDate.
                If InStr(drvFeatureUsage("Feature").ToString, " @ ") = 0 And drvFeatureUsage("AvailableLicences").ToString <> "" Then
                    dvAll.RowFilter = "PortAtServer LIKE '" & drvFeatureUsage("PortAtServer").ToString & "' AND (Feature LIKE '" & drvFeatureUsage("Feature").ToString.Replace("'", "''") & "' OR Feature LIKE '" & drvFeatureUsage("Feature").ToString.Replace("'", "''") & " @ *')"
                    For Each drTmp In dvAll
                        If IsDate(drTmp("LingerDate")) Then
                            iLingerCount = iLingerCount + 1
                        End If
                    Next
                End If
                ' Only the first comma-separated server after "@" is logged.
                Dim PortAtServer() As String = drvFeatureUsage("PortAtServer").ToString.Split("@")
                Dim Server() As String = PortAtServer(1).Split(",")
                dTimeStamp = CDate(drvFeatureUsage("DateTime"))
                If drvFeatureUsage("AvailableLicences").ToString <> "" Then
                    SQLServer_AddToLog(sqlConn, Server(0), dTimeStamp, drvFeatureUsage("Feature").ToString, CInt(drvFeatureUsage("AvailableLicences")), CInt(drvFeatureUsage("UsedLicences")), iLingerCount)
                Else
                    SQLServer_AddToLog(sqlConn, Server(0), dTimeStamp, drvFeatureUsage("Feature").ToString, 0, CInt(drvFeatureUsage("UsedLicences")), 0)
                End If
            Next

            Dim sqlCmd As New SqlCommand
            ' The emptiness probes and all detailed inserts run in one ReadUncommitted
            ' transaction. Any failure is logged and rolls back all detailed rows.
            Dim SQLtrans As SqlTransaction = sqlConn.BeginTransaction(IsolationLevel.ReadUncommitted)
            Dim bUserEmpty As Boolean
            Dim bHostEmpty As Boolean
            Dim bAppEmpty As Boolean
            Dim bServerEmpty As Boolean
            sqlCmd.Transaction = SQLtrans
            sqlCmd.Connection = sqlConn
            Try
                ' ExecuteScalar returns Nothing when the query yields no row, so each flag is True
                ' exactly when that table was empty at the start of this batch. The flags are
                ' passed unchanged to every SQLServer_AddDetailedUserLog call. The command carries
                ' the transaction, because SqlClient refuses commands without it while the
                ' connection has an open transaction.
                sqlCmd.CommandText = "SELECT TOP(1) * FROM tblUserDetails"
                bUserEmpty = sqlCmd.ExecuteScalar Is Nothing
                sqlCmd.CommandText = "SELECT TOP(1) * FROM tblHostDetails"
                bHostEmpty = sqlCmd.ExecuteScalar Is Nothing
                sqlCmd.CommandText = "SELECT TOP(1) * FROM tblAppName"
                bAppEmpty = sqlCmd.ExecuteScalar Is Nothing
                sqlCmd.CommandText = "SELECT TOP(1) * FROM tblServerNames"
                bServerEmpty = sqlCmd.ExecuteScalar Is Nothing

                For Each drTmp In dvTmp
                    If IsDBNull(drTmp("Licenses")) Or drTmp("Licenses").ToString = "" Then
                        drTmp("Licenses") = 0
                    End If
                    ' For DSLS rows, dTimeStamp becomes the row's SnapShotDate and is passed as
                    ' the snapshot time. For other rows it keeps its previous value, which after
                    ' the usage loop is the last usage row's DateTime, or the passed-in value when
                    ' there were no usage rows.
                    If drTmp("LicenseSystem").ToString = "DSLS" Then
                        dTimeStamp = CDate(drTmp("SnapShotDate"))
                    End If
                    If drTmp("Reserved").ToString = "" Then
                        ' Rows without a LingerDate are written with 1 January 1970 as the linger
                        ' date, as in AppendToMDB.
                        If drTmp("LingerDate").ToString = "" Then
                            SQLServer_AddDetailedUserLog(sqlConn, sqlCmd, drTmp("Server").ToString, drTmp("Feature").ToString, drTmp("UserName").ToString, drTmp("UserHost").ToString, dTimeStamp, #1/1/1970#, CDate(drTmp("CheckedOutDate")), drTmp("LicHandle").ToString, CInt(drTmp("Licenses")), bUserEmpty, bHostEmpty, bAppEmpty, bServerEmpty)
                        Else
                            SQLServer_AddDetailedUserLog(sqlConn, sqlCmd, drTmp("Server").ToString, drTmp("Feature").ToString, drTmp("UserName").ToString, drTmp("UserHost").ToString, dTimeStamp, CDate(drTmp("LingerDate")), CDate(drTmp("CheckedOutDate")), drTmp("LicHandle").ToString, CInt(drTmp("Licenses")), bUserEmpty, bHostEmpty, bAppEmpty, bServerEmpty)
                        End If
                    End If
                Next
                ' Commit comes after the probes and all inserts. The first failure rolls back
                ' every detailed row, while the usage rows written earlier remain.
                SQLtrans.Commit()
            Catch ex As Exception
                ErrLog(Now() & " Error in DSLS AppendToSQLServer: " & ex.ToString)
                SQLtrans.Rollback()
            End Try
        Catch ex As Exception
            ErrLog(Now() & " Error in DSLS AppendToSQLServer: " & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Encoding or decoding a text string.
    ''' Simply flips the first bit for each byte.
    '''
    ''' In DSLS the email password is stored encoded. The password is decoded before it is used for sending emails.
    ''' (keep program unchanged for backward compatibility)
    ''' </summary>
    ''' <param name="Text">The text to be encoded or decoded.</param>
    ''' <returns>Returns the encoded or decoded password.</returns>
    ''' <remarks></remarks>
    Private Function SimpleCrypt(ByVal Text As String) As String
        'Input Vars:
        '-Text - Text to be encoded/decoded
        'Return Vars:
        '-Text - Processed text

        Dim Temp As String = "" 'Used to Convert Text
        ' Each character below 128 gets 128 added and each above 128 gets 128 subtracted, so
        ' applying the function twice restores the text. For example, "A" (65) becomes character
        ' 193, and 193 becomes 65 again. Asc and Chr use the system ANSI code page, so the
        ' characters produced depend on it.
        For i = 1 To Len(Text)

            'Convert each byte to an ASC value, change first bit, re-convert to character*
            If Asc(Mid$(Text, i, 1)) < 128 Then
                Temp = Asc(Mid$(Text, i, 1)) + 128
            ElseIf Asc(Mid$(Text, i, 1)) > 128 Then
                Temp = Asc(Mid$(Text, i, 1)) - 128
            End If
            ' Mid$ used as a statement replaces the character in place within Text. Text is a
            ' ByVal copy, so the caller's string is unchanged.
            Mid$(Text, i, 1) = Chr(Temp)

        Next i

        SimpleCrypt = Text  'Return data
    End Function

    Public Function GetIPv4(ByVal host As String) As String
        ' Returns the first IPv4 address that DNS lists for the host. It returns "" when there is
        ' none or the lookup raises a SocketException; other exception types are not caught here.
        Try
            For Each ip In Dns.GetHostEntry(host).AddressList
                If ip.AddressFamily.ToString() = "InterNetwork" Then
                    Return ip.ToString()
                End If
            Next
        Catch sockEx As Sockets.SocketException
            Return ""
        End Try
        Return ""
    End Function

    Public Function GetIPv6(ByVal host As String) As String
        ' Same as GetIPv4 but for the first IPv6 address, and here every exception yields "".
        Try
            For Each ip In Dns.GetHostEntry(host).AddressList
                If ip.AddressFamily.ToString() = "InterNetworkV6" Then
                    Return ip.ToString()
                End If
            Next
        Catch
            Return ""
        End Try
        Return ""
    End Function

    Private Sub PingHosts(ByVal dtDetailedLogTable As DataTable)
        ' For every detail row that has a LingerDate, pings the row's host and records OK or ERR
        ' together with the row's checkout data and the current time. The Access connection is
        ' used when set, otherwise the SQL one. With neither open, nothing is written.
        Try
            Dim drvLinger As DataRowView
            Dim dvLinger As DataView
            dvLinger = New DataView(dtDetailedLogTable)
            dvLinger.RowFilter = "LingerDate Is Not Null"
            DebugLog(Now() & " Number of rows with borrowed licenses: " & dvLinger.Count)
            For Each drvLinger In dvLinger
                Dim Status As String
                Dim iRetry As Integer
                Dim bPingable As Boolean = False
                Dim sHost As String = drvLinger("UserHost").ToString
                ' The loop runs exactly once. A Ping that throws counts as not reachable.
                For iRetry = 1 To 1
                    Try
                        bPingable = My.Computer.Network.Ping(sHost)
                    Catch
                    End Try
                    If bPingable Then Exit For
                Next
                If bPingable Then Status = "OK" Else Status = "ERR"
                If Not IsNothing(cnn1) Then
                    MDB_AddTo_tblPingedHosts(cnn1, drvLinger("Server").ToString, drvLinger("Feature").ToString, drvLinger("UserName").ToString, drvLinger("UserHost").ToString, CDate(drvLinger("CheckedOutDate")), CDate(drvLinger("LingerDate")), CInt(drvLinger("LicHandle")), Now(), Status)
                ElseIf Not IsNothing(sqlConn) Then
                    SQLServer_AddTo_tblPingedHosts(sqlConn, drvLinger("Server").ToString, drvLinger("Feature").ToString, drvLinger("UserName").ToString, drvLinger("UserHost").ToString, CDate(drvLinger("CheckedOutDate")), CDate(drvLinger("LingerDate")), CInt(drvLinger("LicHandle")), Now(), Status)
                End If
            Next
            ' Setting the parameter to Nothing clears only this local reference; the caller's
            ' table is untouched.
            dtDetailedLogTable = Nothing
        Catch ex As Exception
            ErrLog(Now() & " Error in DSLS PingHosts: " & ex.ToString)
        End Try
        DebugLog(Now() & " DSLS PingHosts output ready")
    End Sub

    ''' <summary>
    ''' Adding denied user data to Microsoft Access database
    ''' </summary>
    ''' <param name="cnn1">database connection</param>
    ''' <param name="sUserName">User name</param>
    ''' <param name="sUserHost">Host name</param>
    ''' <param name="sFeature">Feature name</param>
    ''' <param name="dFirstDenial">First denial time stamp</param>
    ''' <param name="dLastDenial">Last denial time stamp</param>
    ''' <param name="dOUT">Dummy value</param>
    ''' <param name="iDenied">Number of denials</param>
    ''' <returns>Function returns True in case of success and False in case of failure</returns>
    ''' <remarks></remarks>
    Public Function MDB_AddDeniedUserLog(ByVal cnn1 As OleDbConnection, ByVal sUserName As String, ByVal sUserHost As String, ByVal sFeature As String, ByVal dFirstDenial As Date, ByVal dLastDenial As Date, ByVal dOUT As Date, ByVal iDenied As Integer) As Boolean
        ' OleDb binds "?" placeholders by position, so the parameters must be added in the
        ' INSERT's column order. Their names are only labels.
        Dim oleCommand As New OleDbCommand
        oleCommand.Connection = cnn1

        MDB_AddDeniedUserLog = False

        Try
            oleCommand.CommandText = "INSERT INTO tblDeniedUserLog (UserName,HostName,AppName,FirstDenial,LastDenial,OUT,Denials) Values (?,?,?,?,?,?,?)"
            oleCommand.Parameters.AddWithValue("UserName", sUserName)
            oleCommand.Parameters.AddWithValue("HostName", sUserHost)
            oleCommand.Parameters.AddWithValue("AppName", sFeature)
            ' Seconds and fractions are cut off. Ticks Mod TicksPerMinute is the part beyond the
            ' last whole minute, so 10:15:42.5 is stored as 10:15:00.
            oleCommand.Parameters.Add("FirstDenial", OleDbType.Date).Value = dFirstDenial.AddTicks(-(dFirstDenial.Ticks Mod TimeSpan.TicksPerMinute))
            oleCommand.Parameters.Add("LastDenial", OleDbType.Date).Value = dLastDenial.AddTicks(-(dLastDenial.Ticks Mod TimeSpan.TicksPerMinute))
            oleCommand.Parameters.Add("OUT", OleDbType.Date).Value = dOUT.AddTicks(-(dOUT.Ticks Mod TimeSpan.TicksPerMinute))
            oleCommand.Parameters.AddWithValue("Denials", iDenied)
            oleCommand.ExecuteNonQuery()
            Return True
        Catch ex As Exception
            ' On any failure the function returns False, and the error and the command text go
            ' only to the debug log.
            DebugLog(Now() & " Error 3 in MDB_AddDeniedUserLog: " & ex.ToString)
            DebugLog(Now() & " Error 3 in MDB_AddDeniedUserLog: " & oleCommand.CommandText)
        End Try
    End Function

    ''' <summary>
    ''' Adding denied user data to SQL Server database
    ''' </summary>
    ''' <param name="sqlConn">database connection</param>
    ''' <param name="sUserName">User name</param>
    ''' <param name="sUserHost">Host name</param>
    ''' <param name="sFeature">Feature name</param>
    ''' <param name="dFirstDenial">First denial time stamp</param>
    ''' <param name="dLastDenial">Last denial time stamp</param>
    ''' <param name="dOUT">Dummy value</param>
    ''' <param name="iDenied">Number of denials</param>
    ''' <returns>Function returns True in case of success and False in case of failure</returns>
    ''' <remarks></remarks>
    Public Function SQLServer_AddDeniedUserLog(ByVal sqlConn As SqlConnection, ByVal sUserName As String, ByVal sUserHost As String, ByVal sFeature As String, ByVal dFirstDenial As Date, ByVal dLastDenial As Date, ByVal dOUT As Date, ByVal iDenied As Integer) As Boolean
        Dim sqlCmd As New SqlCommand
        sqlCmd.Connection = sqlConn

        ' Check if Date time value is less than the minimum value of 1/1/1753.
        If dFirstDenial < #1/1/1753# Then
            dFirstDenial = #1/1/1753#
        End If
        If dLastDenial < #1/1/1753# Then
            dLastDenial = #1/1/1753#
        End If
        If dOUT < #1/1/1753# Then
            dOUT = #1/1/1753#
        End If

        SQLServer_AddDeniedUserLog = False

        Try
            ' The batch sets the session language to us_english before the insert, and all values
            ' are passed as named parameters.
            sqlCmd.CommandText = "SET LANGUAGE us_english; INSERT INTO tblDeniedUserLog (UserName,HostName,AppName,FirstDenial,LastDenial,OUT,Denials) Values (@UserName,@HostName,@AppName,@FirstDenial,@LastDenial,@OUT,@Denials)"
            sqlCmd.Parameters.AddWithValue("@UserName", sUserName)
            sqlCmd.Parameters.AddWithValue("@HostName", sUserHost)
            sqlCmd.Parameters.AddWithValue("@AppName", sFeature)
            ' Each date is cut to the whole minute in the same way as in MDB_AddDeniedUserLog.
            sqlCmd.Parameters.AddWithValue("@FirstDenial", dFirstDenial.AddTicks(-(dFirstDenial.Ticks Mod TimeSpan.TicksPerMinute)))
            sqlCmd.Parameters.AddWithValue("@LastDenial", dLastDenial.AddTicks(-(dLastDenial.Ticks Mod TimeSpan.TicksPerMinute)))
            sqlCmd.Parameters.AddWithValue("@OUT", dOUT.AddTicks(-(dOUT.Ticks Mod TimeSpan.TicksPerMinute)))
            sqlCmd.Parameters.AddWithValue("@Denials", iDenied)
            sqlCmd.ExecuteNonQuery()
            Return True
        Catch ex As SqlException
            ' Errors 2627 and 2601 are SQL Server's duplicate-key errors for a unique constraint
            ' and a unique index, so a denial row that is already stored is skipped without
            ' logging. Other SQL errors go to the error log, and non-SQL exceptions go only to the
            ' debug log. Every failure returns False.
            If ex.Number <> 2627 And ex.Number <> 2601 Then ErrLog(Now() & " Error in SQLServer_AddDeniedUserLog: " & ex.ToString)
        Catch ex As Exception
            DebugLog(Now() & " Error 3 in SQLServer_AddDeniedUserLog: " & ex.ToString)
            DebugLog(Now() & " Error 3 in SQLServer_AddDeniedUserLog: " & sqlCmd.CommandText)
        End Try
    End Function

End Class
