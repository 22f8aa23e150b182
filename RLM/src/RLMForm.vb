' Runs as a windowless batch job that turns licence-server usage logs into database rows. On load
' the form reads its settings from the registry and its mode, log path and port from the command
' line, calls ProcessRLM for the IMPORT or SERVICE mode, and then ends the process. ProcessRLM
' chooses Access or SQL Server from the application config and parses each log through RlmRptLog
' at least twice: once from the stored position and once from the top. It collects feature usage,
' completed checkouts and the open-checkout list in DataTables, matches the open list stored in
' the database against the checkouts it found, and writes the results through AppendToMDB or
' AppendToSQLServer. The form fields sPort, cnn1 and sqlConn carry state between Load, ProcessRLM
' and PingHosts.
Imports System.Text.RegularExpressions

Public Class RLMForm
    ''' <summary>
    ''' Path of the log file for IMPORT, taken from the second argument after the executable. It is
    ''' empty when that argument is missing, and then the File.Exists check in ProcessRLM fails and
    ''' the file is only reported as not found.
    ''' </summary>
    Dim sLogFileName As String
    ''' <summary>
    ''' Port prefix for the PortAtServer values. Load sets it from the third argument, or to "5054"
    ''' when that argument is missing. In SERVICE mode ProcessRLM replaces it for every entry with
    ''' the text before '@' in that entry's first field, so the last entry's port is what remains
    ''' afterwards.
    ''' </summary>
    Dim sPort As String
    ''' <summary>
    ''' Access connection opened by ProcessRLM when the config selects an .mdb path. PingHosts
    ''' checks it first, so when it is set it takes precedence over sqlConn.
    ''' </summary>
    Dim cnn1 As OleDb.OleDbConnection
    ''' <summary>
    ''' SQL Server connection opened by ProcessRLM for either the SQL-login or the Windows-login
    ''' string. PingHosts falls back to it when cnn1 is Nothing.
    ''' </summary>
    Dim sqlConn As System.Data.SqlClient.SqlConnection
    ''' <summary>
    ''' Runs the whole job during form load and then ends the process with End, so the form is never
    ''' shown, and the process closes only after ProcessRLM returns. With no argument beyond the
    ''' executable path, nothing is read or processed. With an unknown first argument, the process
    ''' ends at once.
    ''' </summary>
    Private Sub RLMForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Try
                ' Debug logging is on only when the stored value converts to -1, the value VB uses
                ' for True, so a stored 1 leaves it off. A missing value gives 0 and so off; a
                ' value that cannot be converted throws and leaves bDebugLog unchanged.
                bDebugLog = (CInt(My.Computer.Registry.GetValue(sRegLoc, "DebugLog", 0)) = -1)
            Catch
            End Try

            DebugLog(Now & " Debug log (ProcessRLM) Load start")

            Try
                ' lower the priority of all programs called BELVORIA that are running on this PC
                Dim procsBelowNormal() As Process = Process.GetProcessesByName("BELVORIA")

                ' Any failure is swallowed so that the import still runs, for example a process
                ' that exits between the lookup and the priority change, or one whose priority
                ' this account may not change.
                For i As Integer = 0 To procsBelowNormal.Length - 1
                    procsBelowNormal(i).PriorityClass = ProcessPriorityClass.BelowNormal
                Next
            Catch
            End Try
            Dim args As String() = Environment.GetCommandLineArgs
            DebugLog(Now & " Debug log (ProcessRLM) arguments.Length: " & args.Length.ToString)
            For Each sArg As String In args
                DebugLog(Now & " Debug log (ProcessRLM) arguments: " & sArg)
            Next

            ' Settings are read only when a mode argument is present. A Length of 1 means the
            ' program started without one, and control goes straight to the final End.
            If args.Length > 1 Then
                iInterval = 10
                Try
                    ' The registry value comes back as an Object and is converted on assignment. A
                    ' value that cannot be converted throws and is logged, which leaves the
                    ' default of 10 set just above.
                    iInterval = My.Computer.Registry.GetValue(sRegLoc, "Interval", 10)
                Catch ex As Exception
                    ErrLog(Now() & " rlm Error Interval (" & My.Computer.Registry.GetValue(sRegLoc, "Interval", 10).ToString & "): " & ex.Message)
                End Try
                ' Text settings use "" as their default, so an absent value becomes an empty
                ' string before ToString rather than Nothing.
                EmailFrom = My.Computer.Registry.GetValue(sRegLoc, "EmailFrom", "").ToString
                EmailTo = My.Computer.Registry.GetValue(sRegLoc, "EmailTo", "").ToString
                EmailSubject = My.Computer.Registry.GetValue(sRegLoc, "EmailSubject", "").ToString
                EmailSubjectUrgent = My.Computer.Registry.GetValue(sRegLoc, "EmailSubjectUrgent", "").ToString
                EmailSMTP = My.Computer.Registry.GetValue(sRegLoc, "EmailSMTP", "").ToString
                EmailSMTPUserName = My.Computer.Registry.GetValue(sRegLoc, "EmailSMTPUserName", "").ToString
                ' SimpleCrypt flips the top bit of characters, so the same function both produces
                ' the stored password text and turns it back.
                EmailSMTPPW = SimpleCrypt(My.Computer.Registry.GetValue(sRegLoc, "EmailSMTPPW", "").ToString)
                Try
                    ' The numeric settings follow one pattern: the default 0 applies when a value
                    ' is absent, and a value that fails conversion is logged with its raw text and
                    ' replaced by 0.
                    EmailSMTPCredentials = My.Computer.Registry.GetValue(sRegLoc, "EmailSMTPCredentials", 0)
                Catch ex As Exception
                    ErrLog(Now() & " Error EmailSMTPCredentials (" & My.Computer.Registry.GetValue(sRegLoc, "EmailSMTPCredentials", 0).ToString & "): " & ex.Message)
                    EmailSMTPCredentials = 0
                End Try
                Try
                    ' Any non-zero stored number turns SSL on. A value that cannot be converted to
                    ' an integer leaves it off and is not logged.
                    EmailSSL = (CInt(My.Computer.Registry.GetValue(sRegLoc, "EmailSSL", 0)) <> 0)
                Catch ex As Exception
                    EmailSSL = False
                End Try
                Try
                    iPing = My.Computer.Registry.GetValue(sRegLoc, "Ping", 0)
                Catch ex As Exception
                    ErrLog(Now() & " Error Ping (" & My.Computer.Registry.GetValue(sRegLoc, "Ping", 0).ToString & "): " & ex.Message)
                    iPing = 0
                End Try
                Try
                    EmailSMTPport = My.Computer.Registry.GetValue(sRegLoc, "EmailSMTPport", 0)
                Catch ex As Exception
                    ErrLog(Now() & " Error EmailSMTPport (" & My.Computer.Registry.GetValue(sRegLoc, "EmailSMTPport", 0).ToString & "): " & ex.Message)
                    EmailSMTPport = 0
                End Try
                Try
                    EmailInterval = My.Computer.Registry.GetValue(sRegLoc, "EmailInterval", 0)
                Catch ex As Exception
                    ' An empty stored string fails the conversion but is not logged, so blanking
                    ' the value in the registry quietly gives 0.
                    If My.Computer.Registry.GetValue(sRegLoc, "EmailInterval", 0).ToString <> "" Then
                        ErrLog(Now() & " Error EmailInterval (" & My.Computer.Registry.GetValue(sRegLoc, "EmailInterval", 0).ToString & "): " & ex.Message)
                    End If
                    EmailInterval = 0
                End Try
                Try
                    EmailIntervalEnabled = My.Computer.Registry.GetValue(sRegLoc, "EmailIntervalEnabled", 0)
                Catch ex As Exception
                    If My.Computer.Registry.GetValue(sRegLoc, "EmailIntervalEnabled", 0).ToString <> "" Then
                        ErrLog(Now() & " Error EmailIntervalEnabled (" & My.Computer.Registry.GetValue(sRegLoc, "EmailIntervalEnabled", 0).ToString & "): " & ex.Message)
                    End If
                    EmailIntervalEnabled = 0
                End Try
                Try
                    EmailIntervalUrgent = My.Computer.Registry.GetValue(sRegLoc, "EmailIntervalUrgent", 0)
                Catch ex As Exception
                    If My.Computer.Registry.GetValue(sRegLoc, "EmailIntervalUrgent", 0).ToString <> "" Then
                        ErrLog(Now() & " Error EmailIntervalUrgent (" & My.Computer.Registry.GetValue(sRegLoc, "EmailIntervalUrgent", 0).ToString & "): " & ex.Message)
                    End If
                    EmailIntervalUrgent = 0
                End Try
                Try
                    EmailIntervalUrgentEnabled = My.Computer.Registry.GetValue(sRegLoc, "EmailIntervalUrgentEnabled", 0)
                Catch ex As Exception
                    If My.Computer.Registry.GetValue(sRegLoc, "EmailIntervalUrgentEnabled", 0).ToString <> "" Then
                        ErrLog(Now() & " Error EmailIntervalUrgentEnabled (" & My.Computer.Registry.GetValue(sRegLoc, "EmailIntervalUrgentEnabled", 0).ToString & "): " & ex.Message)
                    End If
                    EmailIntervalUrgentEnabled = 0
                End Try

                ' Commas in the host lists are replaced with semicolons, so values written with
                ' either separator end up separated by semicolons.
                sPingHosts = My.Computer.Registry.GetValue(sRegLoc, "PingHosts", "").ToString.Replace(",", ";")
                sHostIPtimes = My.Computer.Registry.GetValue(sRegLoc, "HostIPtimes", "").ToString.Replace(",", ";")
                Try
                    iHostIPday = My.Computer.Registry.GetValue(sRegLoc, "HostIPday", 0)
                Catch ex As Exception
                    If My.Computer.Registry.GetValue(sRegLoc, "HostIPday", 0).ToString <> "" Then
                        ErrLog(Now() & " Error HostIPday: " & ex.Message)
                    End If
                    iHostIPday = 0
                End Try
                sHostIPtime = My.Computer.Registry.GetValue(sRegLoc, "HostIPtime", "").ToString.Replace(",", ";")

                ' args(2) is optional; without it IMPORT has no file to read.
                If args.Length > 2 Then
                    sLogFileName = args(2)
                Else
                    sLogFileName = ""
                End If
                DebugLog(Now & " Debug log (ProcessRLM) sLogFileName: " & sLogFileName)
                ' A missing port argument gives 5054, which then becomes the prefix of every
                ' PortAtServer value in IMPORT mode.
                If args.Length > 3 Then
                    sPort = args(3)
                Else
                    sPort = "5054"
                End If
                DebugLog(Now & " Debug log (ProcessRLM) sPort: " & sPort)
                DebugLog(Now & " Debug log (ProcessRLM) arguments(1): " & args(1))
                ' The mode comparison ignores case, so "import" and "Import" both match. Any other
                ' word reaches End without any processing and without the closing debug line.
                If args(1).ToUpper = "IMPORT" Then             'RLM is loaded with the first (2nd) command line argument "IMPORT" (or possibly "SERVICE").
                    ProcessRLM("IMPORT")
                ElseIf args(1).ToUpper = "SERVICE" Then   'RLM is loaded with the first (2nd) command line argument "SERVICE".
                    ProcessRLM("SERVICE")
                Else
                    End
                End If
            End If

            DebugLog(Now & " Debug log (ProcessRLM) Load end")

        Catch ex As Exception
            ' Any exception that leaves ProcessRLM ends up here, including the
            ' ApplicationException from a failed connection test, and processing for the run stops
            ' at that point.
            ErrLog(Now() & " Error ProcessRLM: " & ex.Message)
            iPing = 0
        End Try
        End
    End Sub

    ''' <summary>
    ''' ProcessRLM reads licence-server usage logs and writes feature usage, completed checkouts and the
    ''' open-checkout list to the configured database. IMPORT reads the single file from the command
    ''' line from the start. SERVICE reads each file listed in RLMlicenses and resumes from its
    ''' stored position.
    ''' </summary>
    Public Sub ProcessRLM(ByVal sMode As String)
        ' Table roles: dtFeatureUsage and dtDetailedLogTable collect the rows that the AppendTo
        ' methods write. dtDetailedLogTablePrevTmp collects checkouts that have no return time,
        ' which are then stored as the open list. dtDetailedLogTableTmp collects the completed
        ' checkouts from a full read. dtDetailedLogTablePrev receives the open list stored in the
        ' database.
        Dim dtFeatureUsage, dtDetailedLogTable, dtDetailedLogTableTmp As DataTable
        Dim dtDetailedLogTableReturns As DataTable
        Dim dtDetailedLogTablePrev As DataTable
        Dim dtDetailedLogTablePrevTmp As DataTable
        Dim dtStart As Date
        Dim tempPath As String
        Dim RLMPortServer As String
        Dim sRLMPort As String
        Dim RLMServer As String
        Dim RLMFullPath As String
        Dim bRLMignore As Boolean
        Dim currDate As Date
        Dim bNewLogFile As Boolean
        Dim RLMLastRowID As Long
        Dim strRLMLastRowString As String = ""
        Dim oRlmRptLog As New RlmRptLog
        Dim dsFeatureData As DataSet
        Dim drNew As DataRow
        Dim sConnStrDb As String = ""

        ' The AppendTo methods read these columns by name, so renaming one here needs the same
        ' change there.
        dtFeatureUsage = New DataTable("FeatureUsage")
        dtFeatureUsage.Columns.Add("PortAtServer")
        dtFeatureUsage.Columns.Add("Feature")
        dtFeatureUsage.Columns.Add("DateTime", Type.GetType("System.DateTime"))
        dtFeatureUsage.Columns.Add("AvailableLicences", Type.GetType("System.Int32"))
        dtFeatureUsage.Columns.Add("UsedLicences", Type.GetType("System.Int32"))
        dtFeatureUsage.Columns.Add("FeatureStatus")
        dtFeatureUsage.Clone()

        dtDetailedLogTable = New DataTable("DetailedLogTable")
        dtDetailedLogTable.Columns.Add("PortAtServer")
        dtDetailedLogTable.Columns.Add("Server")
        dtDetailedLogTable.Columns.Add("Port")
        dtDetailedLogTable.Columns.Add("UserName")
        dtDetailedLogTable.Columns.Add("UserHost")
        dtDetailedLogTable.Columns.Add("Display")
        dtDetailedLogTable.Columns.Add("Feature")
        dtDetailedLogTable.Columns.Add("SnapShotDate", Type.GetType("System.DateTime"))
        dtDetailedLogTable.Columns.Add("LingerDate", Type.GetType("System.DateTime"))
        dtDetailedLogTable.Columns.Add("CheckedOutDate", Type.GetType("System.DateTime"))
        dtDetailedLogTable.Columns.Add("LicHandle", Type.GetType("System.Int32"))
        dtDetailedLogTable.Columns.Add("Reserved")
        dtDetailedLogTable.Columns.Add("LicenseType")
        dtDetailedLogTable.Columns.Add("Licenses")
        dtDetailedLogTable.Columns.Add("LicenseSystem")

        ' This schema adds CheckedOutDateOrg, which the comparison below reads from
        ' dtDetailedLogTablePrev; dtDetailedLogTable lacks that column.
        dtDetailedLogTablePrevTmp = New DataTable("DetailedLogTable")
        dtDetailedLogTablePrevTmp.Columns.Add("PortAtServer")
        dtDetailedLogTablePrevTmp.Columns.Add("Server")
        dtDetailedLogTablePrevTmp.Columns.Add("Port")
        dtDetailedLogTablePrevTmp.Columns.Add("UserName")
        dtDetailedLogTablePrevTmp.Columns.Add("UserHost")
        dtDetailedLogTablePrevTmp.Columns.Add("Display")
        dtDetailedLogTablePrevTmp.Columns.Add("Feature")
        dtDetailedLogTablePrevTmp.Columns.Add("SnapShotDate", Type.GetType("System.DateTime"))
        dtDetailedLogTablePrevTmp.Columns.Add("LingerDate", Type.GetType("System.DateTime"))
        dtDetailedLogTablePrevTmp.Columns.Add("CheckedOutDate", Type.GetType("System.DateTime"))
        dtDetailedLogTablePrevTmp.Columns.Add("LicHandle", Type.GetType("System.Int32"))
        dtDetailedLogTablePrevTmp.Columns.Add("Reserved")
        dtDetailedLogTablePrevTmp.Columns.Add("LicenseType")
        dtDetailedLogTablePrevTmp.Columns.Add("Licenses")
        dtDetailedLogTablePrevTmp.Columns.Add("CheckedOutDateOrg", Type.GetType("System.DateTime"))
        dtDetailedLogTablePrevTmp.Columns.Add("LicenseSystem")
        ' Clone copies the columns without the rows, so these three tables start empty with
        ' CheckedOutDateOrg included. When no database branch replaces dtDetailedLogTablePrev, the
        ' clone stays as an empty table and the comparison loop does nothing.
        dtDetailedLogTableReturns = dtDetailedLogTablePrevTmp.Clone
        dtDetailedLogTableTmp = dtDetailedLogTablePrevTmp.Clone
        dtDetailedLogTablePrev = dtDetailedLogTablePrevTmp.Clone

        Dim lmstatError() As String = Nothing
        Dim rlmLicenses() As String
        Dim aSplit As String()

        Dim dtFileInc As New DataTable
        dtFileInc.Columns.Add("Feature")
        dtFileInc.Columns.Add("UserName")
        dtFileInc.Columns.Add("HostName")
        dtFileInc.Columns.Add("Data_In", Type.GetType("System.DateTime"))
        Dim dtFileInOut As New DataTable
        dtFileInOut.Columns.Add("Feature")
        dtFileInOut.Columns.Add("UserName")
        dtFileInOut.Columns.Add("HostName")
        dtFileInOut.Columns.Add("Data_Out", Type.GetType("System.DateTime"))
        dtFileInOut.Columns.Add("Data_In", Type.GetType("System.DateTime"))

        Dim confDocLocal As New System.Xml.XmlDocument()

        Dim connSettings As New clsConfigurationSettings()
        connSettings.loadConfigDoc(confDocLocal)

        ' The connectionStrings node is searched by each element's name attribute. The default
        ' name read next decides which of the three entries is used and so which database type is
        ' used.
        Dim connectionNode As System.Xml.XmlNode = confDocLocal.SelectSingleNode("configuration/connectionStrings")
        Dim sMdbPath As String
        Dim sSqlLoginConnStr As String
        Dim sWindowsLoginConnStr As String
        Dim defaultConnName As String
        Dim cmd As SqlClient.SqlCommand
        Dim sqlTrans As SqlClient.SqlTransaction

        ' At most one of sMdbPath, sSqlLoginConnStr and sWindowsLoginConnStr is filled, the one
        ' matching this name. With a name that matches none of the three, all stay unassigned and
        ' every later database step is skipped.
        defaultConnName = connSettings.ReadDefaultConnectionString

        If defaultConnName = "FENROTOR_FlexReport_Config.My.MySettings.FENROTORFlexReport_NET_ConnectionString" Then
            ' get the connection string from App.config and parse it to retrieve the individual parameters
            For Each xmlConnElement As System.Xml.XmlNode In connectionNode
                If xmlConnElement.Attributes("name").Value = "FENROTOR_FlexReport_Config.My.MySettings.FENROTORFlexReport_NET_ConnectionString" Then
                    sMdbPath = xmlConnElement.Attributes("connectionString").Value
                    ' The Access path is the text after ";Data Source=" (13 characters), with
                    ' surrounding quotes trimmed. Example: "Provider=…;Data Source=""C:\db.mdb"""
                    ' gives C:\db.mdb. A non-empty sMdbPath is what selects Access for the rest of
                    ' ProcessRLM.
                    sMdbPath = sMdbPath.Substring(sMdbPath.IndexOf(";Data Source=") + 13).Trim("""")
                    sConnStrDb = sMdbPath
                    Exit For
                End If
            Next
        ElseIf defaultConnName = "ConnectionStringServer" Then
            ' get the connection string from App.config and parse it to retrieve the individual parameters
            For Each xmlConnElement As System.Xml.XmlNode In connectionNode
                If xmlConnElement.Attributes("name").Value = "ConnectionStringServer" Then
                    sSqlLoginConnStr = xmlConnElement.Attributes("connectionString").Value
                    ' sConnStrDb keeps the string without the MultipleActiveResultSets setting,
                    ' for the debug line below. The connection string itself gets that setting
                    ' appended when it is absent.
                    sConnStrDb = sSqlLoginConnStr.Replace("MultipleActiveResultSets=True;", "")
                    If Not sSqlLoginConnStr.Contains("MultipleActiveResultSets") Then
                        sSqlLoginConnStr = sSqlLoginConnStr & "MultipleActiveResultSets=True;"
                    End If
                    ' The connection is opened once as a test. A failure becomes an
                    ' ApplicationException, which leaves ProcessRLM before any log is read and is logged
                    ' by RLMForm_Load.
                    Try
                        Using connection As New SqlClient.SqlConnection(sSqlLoginConnStr)
                            connection.Open()
                        End Using
                    Catch ex As Exception
                        Throw New ApplicationException("Exception Occured: " & ex.Message)
                    End Try
                End If
            Next
        ElseIf defaultConnName = "Connectionstring" Then
            ' get the connection string from App.config and parse it to retrieve the individual parameters
            For Each xmlConnElement As System.Xml.XmlNode In connectionNode
                If xmlConnElement.Attributes("name").Value = "Connectionstring" Then
                    sWindowsLoginConnStr = xmlConnElement.Attributes("connectionString").Value
                    sConnStrDb = sWindowsLoginConnStr.Replace("MultipleActiveResultSets=True;", "")
                    If Not sWindowsLoginConnStr.Contains("MultipleActiveResultSets") Then
                        sWindowsLoginConnStr = sWindowsLoginConnStr & "MultipleActiveResultSets=True;"
                    End If
                    Try
                        Using connection As New SqlClient.SqlConnection(sWindowsLoginConnStr)
                            connection.Open()
                        End Using
                    Catch ex As Exception
                        Throw New ApplicationException("Exception Occured: " & ex.Message)
                    End Try

                End If
            Next
        End If

        ' Password and Pwd values are masked without regard to case before logging. Example:
        ' "Server=s;User ID=u;Password=x" is logged as "Server=s;User ID=u;Password=***".
        DebugLog(Now & " Debug log (ProcessRLM) database: " & Regex.Replace(sConnStrDb, "(?i)(password|pwd)\s*=[^;]*", "$1=***"))

        cmd = New SqlClient.SqlCommand

        ' dtStart is handed to AppendToMDB or AppendToSQLServer as their timestamp argument.
        dtStart = Now

        DebugLog(Now & " RLM arg: " & sMode)
        Try
            ' entryCount starts at 1 so IMPORT runs the loop exactly once.
            Dim entryCount As Integer = 1

            ' In SERVICE mode, each string in the RLMlicenses value describes one log file, and
            ' the number of strings replaces the default count of 1.
            If sMode = "SERVICE" Then ' input from RLM server is read from a log file modified by this program
                ' GetValue returns Nothing when the value is absent. Any other value that cannot
                ' be cast to String() throws into the outer handler, so no file is read.
                rlmLicenses = My.Computer.Registry.GetValue(sRegLoc, "RLMlicenses", Nothing)
                If rlmLicenses IsNot Nothing Then
                    entryCount = rlmLicenses.Length
                    DebugLog(Now & " RLM sl: " & entryCount.ToString)
                End If
            End If

            ' In SERVICE mode with no RLMlicenses value, entryCount stays at 1 but rlmLicenses is
            ' Nothing, so the condition is false and no file is read. The database steps below
            ' still run with empty tables, and the stored open-checkout list is then cleared by
            ' the step after the comparison.
            If sMode = "IMPORT" OrElse (sMode = "SERVICE" And rlmLicenses IsNot Nothing And entryCount > 0) Then
                For i As Integer = 0 To entryCount - 1

                    ' Each entry has its own handler, so a bad entry is logged with its index and
                    ' the loop moves on to the next one. That entry's registry string is not
                    ' rewritten, because the write-back is the last step.
                    Try
                        If sMode = "SERVICE" Then ' reading from logfile modified by this RLM program
                            ' The fields are tab-separated: 0 is port@server, 1 a server name that
                            ' overrides the log's server when non-empty, 2 is carried through
                            ' unchanged, 3 the log path, 4 the ignore flag, 5 the last row number
                            ' and 6 the last row text.
                            aSplit = rlmLicenses(i).Split(ControlChars.Tab)
                            ' A field count other than 7 is only logged. With fewer than 7 fields,
                            ' the indexing below throws and the entry's handler skips the entry;
                            ' extra fields are ignored.
                            If aSplit.Length <> 7 Then
                                ErrLog(Now() & " Error in ProcessRLM: Problem with registry key RLMlicenses, i=" & i & ", aSplit.Lenght=" & aSplit.Length)
                            End If
                            RLMPortServer = aSplit(0)
                            ' Example: "5054@lic1" gives sPort "5054", which replaces the port
                            ' from the command line.
                            sPort = RLMPortServer.Split("@")(0)
                            RLMServer = aSplit(1)
                            sRLMPort = aSplit(2)
                            RLMFullPath = aSplit(3)
                            ' Only the text TRUE, in any letter case, sets the ignore flag. The
                            ' original text of field 4 is written back unchanged.
                            If aSplit(4).ToUpper = "TRUE" Then
                                bRLMignore = True
                            Else
                                bRLMignore = False
                            End If
                            ' A row number that is empty or not numeric becomes 0, which below
                            ' marks the file as new so that it is read from the start.
                            If IsNumeric(aSplit(5)) Then
                                RLMLastRowID = aSplit(5)
                            Else
                                RLMLastRowID = 0
                            End If
                            strRLMLastRowString = aSplit(6)

                            DebugLog(Now & " Debug log (ProcessRLM) RLMPortServer=" & RLMPortServer)
                            DebugLog(Now & " Debug log (ProcessRLM) RLMServer=" & RLMServer)
                            DebugLog(Now & " Debug log (ProcessRLM) RLMFullPath=" & RLMFullPath)
                            DebugLog(Now & " Debug log (ProcessRLM) bRLMignore=" & bRLMignore.ToString)
                            DebugLog(Now & " Debug log (ProcessRLM) RLMLastRowID=" & RLMLastRowID)
                            DebugLog(Now & " Debug log (ProcessRLM) strRLMLastRowString=" & strRLMLastRowString)

                        Else ' import only
                            ' IMPORT starts at the beginning of the command-line file and never
                            ' skips it.
                            RLMLastRowID = 0
                            bRLMignore = False
                            RLMFullPath = sLogFileName
                        End If

                        ' bNewLogFile is derived from the row number alone, not from
                        ' strRLMLastRowString.
                        If RLMLastRowID = 0 Then
                            bNewLogFile = True
                        Else
                            bNewLogFile = False
                        End If

                        If Not bRLMignore Then
                            If IO.File.Exists(RLMFullPath) Then
                                ' Now get content from log file
                                tempPath = My.Computer.Registry.GetValue(sRegLoc, "temp", "").ToString
                                ' In VB an empty string compares equal to Nothing, so an empty
                                ' registry value falls back to the user's temp path.
                                If tempPath = Nothing Then
                                    tempPath = System.IO.Path.GetTempPath
                                Else
                                    ' Environment variables such as %TEMP% are expanded, and all
                                    ' trailing backslashes are trimmed before exactly one is
                                    ' added. Example: "D:\work\\" becomes "D:\work\".
                                    tempPath = System.IO.Path.GetFullPath(System.Environment.ExpandEnvironmentVariables(tempPath)).TrimEnd("\") & "\"
                                End If
                                tempPath = tempPath & "RLMdata.log"

                                ' The log is copied and then parsed from the copy. Overwrite is
                                ' on, so an RLMdata.log left from an earlier run is replaced.
                                My.Computer.FileSystem.CopyFile(RLMFullPath, tempPath, True)
                                ' If no copy exists afterwards, the original file is parsed in
                                ' place.
                                If IO.File.Exists(tempPath) = False Then tempPath = RLMFullPath
                                DebugLog(Now & " Debug log (ProcessRLM) tempPath=" & tempPath)

                                ' First read: the stored position in RLMLastRowID and
                                ' strRLMLastRowString is passed together with bNewLogFile, and the
                                ' rows returned feed dtDetailedLogTable and dtFeatureUsage.
                                dsFeatureData = oRlmRptLog.GetFeatureUsageAndDetailedLogTable(tempPath, bNewLogFile, RLMLastRowID, strRLMLastRowString)
                                ' When strRLMLastRowString holds this marker text after the first
                                ' read, the file is parsed again from the start with a cleared
                                ' position, and those results replace the first ones.
                                If strRLMLastRowString = "FENROTOR World Re-read this log" Then
                                    DebugLog(Now & " Debug log (ProcessRLM) FENROTOR World Re-read this log")
                                    bNewLogFile = True
                                    RLMLastRowID = 0
                                    strRLMLastRowString = ""
                                    dsFeatureData = oRlmRptLog.GetFeatureUsageAndDetailedLogTable(tempPath, bNewLogFile, RLMLastRowID, strRLMLastRowString)
                                End If

                                ' The DataSet and its Detailed and Log tables are each checked
                                ' before use, so a missing one just adds no rows.
                                If Not dsFeatureData Is Nothing Then
                                    If dsFeatureData.Tables.Count > 0 Then
                                        If Not dsFeatureData.Tables("Detailed") Is Nothing Then
                                            DebugLog(Now & " Debug log (ProcessRLM) Row Count2=" & dsFeatureData.Tables("Detailed").Rows.Count)
                                            For Each dr As DataRow In dsFeatureData.Tables("Detailed").Rows
                                                ' A row with both an in and an out time counts as a
                                                ' completed checkout. A row with only an in time
                                                ' goes to dtDetailedLogTableReturns. Handles are
                                                ' parsed as hexadecimal, so "1a" becomes 26. A
                                                ' handle that is not hex throws, which skips the
                                                ' rest of this entry and leaves its registry
                                                ' position unchanged.
                                                If Not IsDBNull(dr.Item("DateAndTimeIn")) And Not IsDBNull(dr.Item("DateAndTimeOut")) Then
                                                    drNew = dtDetailedLogTable.NewRow()
                                                    ' PortAtServer here uses the server named in the log
                                                    ' row, while the Server column takes the registry
                                                    ' override when one is set. The feature rows below
                                                    ' use the override for PortAtServer as well.
                                                    drNew.Item("PortAtServer") = sPort & "@" & dr.Item("Server").ToString
                                                    drNew.Item("Port") = sPort
                                                    If RLMServer = "" Then
                                                        drNew.Item("Server") = dr.Item("Server").ToString
                                                    Else
                                                        drNew.Item("Server") = RLMServer
                                                    End If
                                                    ' Feature is the product and the version joined by
                                                    ' one space; for example "cad" and "2.0" give "cad
                                                    ' 2.0". The AppendTo methods match detailed rows to
                                                    ' feature rows on this text.
                                                    drNew.Item("Feature") = dr.Item("Product").ToString & " " & dr.Item("Version").ToString
                                                    drNew.Item("SnapShotDate") = dr.Item("DateAndTimeIn")
                                                    drNew.Item("UserName") = dr.Item("User").ToString
                                                    drNew.Item("UserHost") = dr.Item("Host").ToString
                                                    drNew.Item("Display") = ""
                                                    drNew.Item("CheckedOutDate") = dr.Item("DateAndTimeOut")
                                                    drNew.Item("LicHandle") = Integer.Parse(dr.Item("Handle").ToString, System.Globalization.NumberStyles.HexNumber)
                                                    ' CInt on a DBNull licence count throws, which, like
                                                    ' a bad handle, ends this entry early.
                                                    drNew.Item("Licenses") = CInt(dr.Item("Licenses"))
                                                    drNew.Item("LicenseSystem") = "RLM"
                                                    dtDetailedLogTable.Rows.Add(drNew)
                                                ElseIf Not IsDBNull(dr.Item("DateAndTimeIn")) And IsDBNull(dr.Item("DateAndTimeOut")) Then
                                                    drNew = dtDetailedLogTableReturns.NewRow()
                                                    drNew.Item("PortAtServer") = sPort & "@" & dr.Item("Server").ToString
                                                    drNew.Item("Port") = sPort
                                                    If RLMServer = "" Then
                                                        drNew.Item("Server") = dr.Item("Server").ToString
                                                    Else
                                                        drNew.Item("Server") = RLMServer
                                                    End If
                                                    drNew.Item("Feature") = dr.Item("Product").ToString & " " & dr.Item("Version").ToString
                                                    drNew.Item("SnapShotDate") = dr.Item("DateAndTimeIn")
                                                    drNew.Item("UserName") = dr.Item("User").ToString
                                                    drNew.Item("UserHost") = dr.Item("Host").ToString
                                                    drNew.Item("Display") = ""
                                                    drNew.Item("LicHandle") = Integer.Parse(dr.Item("Handle").ToString, System.Globalization.NumberStyles.HexNumber)
                                                    drNew.Item("Licenses") = CInt(dr.Item("Licenses"))
                                                    drNew.Item("LicenseSystem") = "RLM"
                                                    dtDetailedLogTableReturns.Rows.Add(drNew)
                                                End If
                                            Next
                                        End If
                                    End If
                                End If

                                If Not dsFeatureData Is Nothing Then
                                    If dsFeatureData.Tables.Count > 0 Then
                                        If Not dsFeatureData.Tables("Log") Is Nothing Then
                                            For Each dr As DataRow In dsFeatureData.Tables("Log").Rows
                                                ' Each Log row gives one feature row, so several Log
                                                ' rows for the same feature produce several rows,
                                                ' and each is written separately later.
                                                drNew = dtFeatureUsage.NewRow()
                                                If RLMServer = "" Then
                                                    drNew.Item("PortAtServer") = sPort & "@" & dr.Item("Server").ToString
                                                Else
                                                    drNew.Item("PortAtServer") = sPort & "@" & RLMServer
                                                End If
                                                drNew.Item("Feature") = dr.Item("Product").ToString & " " & dr.Item("Version").ToString
                                                drNew.Item("DateTime") = dr.Item("DateAndTime")
                                                ' A missing Count gives 0 available licences.
                                                ' UsedLicences takes Cur_Use as it is, so a DBNull
                                                ' there stays DBNull in the column.
                                                If Not IsDBNull(dr.Item("Count")) Then
                                                    drNew.Item("AvailableLicences") = dr.Item("Count")
                                                Else
                                                    drNew.Item("AvailableLicences") = 0
                                                End If
                                                drNew.Item("UsedLicences") = dr.Item("Cur_Use")
                                                drNew.Item("FeatureStatus") = ""
                                                dtFeatureUsage.Rows.Add(drNew)
                                            Next
                                        End If
                                    End If
                                End If

                                currDate = Now

                                dsFeatureData = Nothing

                                ' Second read: the whole copy is parsed again from the top,
                                ' whatever the stored position, to rebuild the full picture. Rows
                                ' with an out time but no in time form the open-checkout list.
                                ' Rows with both times form dtDetailedLogTableTmp, which is used
                                ' to find stored open checkouts that have since been returned.
                                dsFeatureData = oRlmRptLog.GetFeatureUsageAndDetailedLogTable(tempPath, True, 0, "")
                                If Not dsFeatureData Is Nothing Then

                                    If dsFeatureData.Tables.Count > 0 Then
                                        If Not dsFeatureData.Tables("Detailed") Is Nothing Then
                                            DebugLog(Now & " Debug log (ProcessRLM) Row Count2=" & dsFeatureData.Tables("Detailed").Rows.Count)
                                            For Each dr As DataRow In dsFeatureData.Tables("Detailed").Rows
                                                ' A row with neither time matches neither branch and
                                                ' is dropped; a row with only an in time is ignored
                                                ' in this pass.
                                                If IsDBNull(dr.Item("DateAndTimeIn")) And Not IsDBNull(dr.Item("DateAndTimeOut")) Then
                                                    drNew = dtDetailedLogTablePrevTmp.NewRow()
                                                    drNew.Item("PortAtServer") = sPort & "@" & dr.Item("Server").ToString
                                                    drNew.Item("Port") = sPort
                                                    If RLMServer = "" Then
                                                        drNew.Item("Server") = dr.Item("Server").ToString
                                                    Else
                                                        drNew.Item("Server") = RLMServer
                                                    End If
                                                    drNew.Item("Feature") = dr.Item("Product").ToString & " " & dr.Item("Version").ToString
                                                    drNew.Item("UserName") = dr.Item("User").ToString
                                                    drNew.Item("UserHost") = dr.Item("Host").ToString
                                                    drNew.Item("Display") = ""
                                                    drNew.Item("CheckedOutDate") = dr.Item("DateAndTimeOut")
                                                    drNew.Item("LicHandle") = Integer.Parse(dr.Item("Handle").ToString, System.Globalization.NumberStyles.HexNumber)
                                                    drNew.Item("Licenses") = CInt(dr.Item("Licenses"))
                                                    drNew.Item("LicenseSystem") = "RLM"
                                                    dtDetailedLogTablePrevTmp.Rows.Add(drNew)
                                                ElseIf Not IsDBNull(dr.Item("DateAndTimeIn")) And Not IsDBNull(dr.Item("DateAndTimeOut")) Then
                                                    ' The stored open checkouts are matched against
                                                    ' these rows below. Rows from every entry build up
                                                    ' here, and in dtDetailedLogTablePrevTmp, across the
                                                    ' whole loop, because neither table is cleared
                                                    ' between entries.
                                                    drNew = dtDetailedLogTableTmp.NewRow()
                                                    drNew.Item("PortAtServer") = sPort & "@" & dr.Item("Server").ToString
                                                    drNew.Item("Port") = sPort
                                                    If RLMServer = "" Then
                                                        drNew.Item("Server") = dr.Item("Server").ToString
                                                    Else
                                                        drNew.Item("Server") = RLMServer
                                                    End If
                                                    drNew.Item("Feature") = dr.Item("Product").ToString & " " & dr.Item("Version").ToString
                                                    drNew.Item("SnapShotDate") = dr.Item("DateAndTimeIn")
                                                    drNew.Item("UserName") = dr.Item("User").ToString
                                                    drNew.Item("UserHost") = dr.Item("Host").ToString
                                                    drNew.Item("Display") = ""
                                                    drNew.Item("CheckedOutDate") = dr.Item("DateAndTimeOut")
                                                    drNew.Item("LicHandle") = Integer.Parse(dr.Item("Handle").ToString, System.Globalization.NumberStyles.HexNumber)
                                                    drNew.Item("Licenses") = CInt(dr.Item("Licenses"))
                                                    drNew.Item("LicenseSystem") = "RLM"
                                                    dtDetailedLogTableTmp.Rows.Add(drNew)
                                                End If
                                            Next
                                        End If
                                    End If
                                End If

                                ' Removes the temp copy. A failed delete is ignored so that the
                                ' database steps still run.
                                Try
                                    My.Computer.FileSystem.DeleteFile(tempPath)
                                Catch ex As Exception
                                End Try

                                Try
                                    DebugLog(Now & " Debug log (ProcessRLM) dtFeatureUsage.Rows.Count: " & dtFeatureUsage.Rows.Count.ToString)
                                    DebugLog(Now & " Debug log (ProcessRLM) dtDetailedLogTablePrev.Rows.Count: " & dtDetailedLogTablePrevTmp.Rows.Count.ToString)
                                Catch
                                End Try

                            Else
                                DebugLog(Now & " Error in ProcessRLM: file not found: " & RLMFullPath)
                                ErrLog(Now() & " Error in ProcessRLM: file not found: " & RLMFullPath)
                            End If
                        End If

                        ' The entry is rebuilt from the current values, and the whole RLMlicenses
                        ' array is written back after every entry, so a later entry that fails
                        ' does not lose the positions already saved. Ignored entries and missing
                        ' files are written back with their values as read.
                        If sMode = "SERVICE" Then
                            rlmLicenses(i) = RLMPortServer & vbTab & RLMServer & vbTab & sRLMPort & vbTab & RLMFullPath & vbTab & aSplit(4) & vbTab & RLMLastRowID.ToString & vbTab & strRLMLastRowString
                            Microsoft.Win32.Registry.SetValue(sRegLoc, "RLMlicenses", rlmLicenses)
                        End If
                    Catch ex As Exception
                        ErrLog(Now() & " Error in ProcessRLM inner2 (i=" & i.ToString & "): " & ex.Message)
                    End Try
                Next
            End If
        Catch ex As Exception
            ' Errors outside a single entry, such as a bad RLMlicenses value, are logged here, and
            ' the database steps still run with whatever rows were collected.
            ErrLog(Now() & " Error in ProcessRLM inner: " & ex.Message)
        End Try

        Dim OleDbCmd As OleDb.OleDbCommand

        ' An unassigned string compares equal to String.Empty in VB, so only the database type
        ' chosen from the config is opened. When none was chosen, sqlConn keeps its previous
        ' value, cmd gets that value as its connection, and every branch below is skipped.
        If sMdbPath <> String.Empty Then
            'get mdb Connection
            cnn1 = MDB_OpenDB(sMdbPath)
            OleDbCmd = New OleDb.OleDbCommand
            OleDbCmd.Connection = cnn1
        Else

            If sSqlLoginConnStr <> String.Empty Then
                'get SQL Connection
                sqlConn = SQLServer_OpenDB(sSqlLoginConnStr)
            ElseIf sWindowsLoginConnStr <> String.Empty Then
                sqlConn = SQLServer_OpenDB(sWindowsLoginConnStr)
            End If
            cmd.Connection = sqlConn
        End If

        DebugLog(Now & " RLM AppendToMDB 2a")
        Try
            ' Both tables are created at the start of ProcessRLM and are still set here, so the
            ' connection strings alone decide the branch. A failure here leaves
            ' dtDetailedLogTablePrev as the empty clone, so no stored checkout is matched below.
            If sMdbPath <> String.Empty And (dtDetailedLogTable IsNot Nothing Or dtFeatureUsage IsNot Nothing) Then
                dtDetailedLogTablePrev = MDBGetLogTablePrev(cnn1)
            ElseIf sSqlLoginConnStr <> String.Empty And (dtDetailedLogTable IsNot Nothing Or dtFeatureUsage IsNot Nothing) Then
                dtDetailedLogTablePrev = SQLServer_GetLogTablePrev(sqlConn)
            ElseIf sWindowsLoginConnStr <> String.Empty And (dtDetailedLogTable IsNot Nothing Or dtFeatureUsage IsNot Nothing) Then
                dtDetailedLogTablePrev = SQLServer_GetLogTablePrev(sqlConn)
            End If
        Catch ex As Exception
            ErrLog(Now() & " Error in RLM GetLogTablePrev: " & ex.ToString)
        End Try

        DebugLog(Now & " RLM AppendToMDB 2b")
        Try


            ' Each stored open checkout is looked up among the completed checkouts of the full
            ' read by server, feature, user, host and handle, and only the first match in table
            ' order is used. If the match has the same checkout time as the stored
            ' CheckedOutDateOrg, nothing is added. Otherwise a row built from the stored values,
            ' with the match's in time as SnapShotDate, is added to dtDetailedLogTable. All
            ' comparisons use ToString forms, so a handle of 26 matches "26".
            For i As Integer = 0 To dtDetailedLogTablePrev.Rows.Count - 1               ' for each current user in previous detailed log table
                For i2 As Integer = 0 To dtDetailedLogTableTmp.Rows.Count - 1        ' find that user in current detailed log table
                    If Not IsDBNull(dtDetailedLogTableTmp.Rows(i2)("Server")) Then
                        If dtDetailedLogTablePrev.Rows(i)("Server").ToString = dtDetailedLogTableTmp.Rows(i2)("Server").ToString And _
                            dtDetailedLogTablePrev.Rows(i)("Feature").ToString = dtDetailedLogTableTmp.Rows(i2)("Feature").ToString And _
                            dtDetailedLogTablePrev.Rows(i)("UserName").ToString = dtDetailedLogTableTmp.Rows(i2)("UserName").ToString And _
                            dtDetailedLogTablePrev.Rows(i)("UserHost").ToString = dtDetailedLogTableTmp.Rows(i2)("UserHost").ToString And _
                            dtDetailedLogTablePrev.Rows(i)("LicHandle").ToString = dtDetailedLogTableTmp.Rows(i2)("LicHandle").ToString Then
                            ' Both sides are compared as formatted date text, so equality depends
                            ' on the two values turning into the same string under the current
                            ' culture.
                            If dtDetailedLogTablePrev.Rows(i)("CheckedOutDateOrg").ToString = dtDetailedLogTableTmp.Rows(i2)("CheckedOutDate").ToString Then
                                ' if user found exit loop
                                Exit For
                            Else
                                ' The added row keeps the stored CheckedOutDate and LingerDate,
                                ' and leaves Reserved empty so that the AppendTo methods write it.
                                ' LicenseType is set to an empty string.
                                drNew = dtDetailedLogTable.NewRow()
                                drNew.Item("PortAtServer") = dtDetailedLogTablePrev.Rows(i)("PortAtServer")
                                drNew.Item("Port") = dtDetailedLogTablePrev.Rows(i)("Port")
                                drNew.Item("Server") = dtDetailedLogTablePrev.Rows(i)("Server")
                                drNew.Item("Feature") = dtDetailedLogTablePrev.Rows(i)("Feature")
                                drNew.Item("SnapShotDate") = dtDetailedLogTableTmp.Rows(i2)("SnapShotDate")
                                drNew.Item("UserName") = dtDetailedLogTablePrev.Rows(i)("UserName")
                                drNew.Item("UserHost") = dtDetailedLogTablePrev.Rows(i)("UserHost")
                                drNew.Item("Display") = String.Empty
                                drNew.Item("CheckedOutDate") = dtDetailedLogTablePrev.Rows(i)("CheckedOutDate")
                                drNew.Item("LingerDate") = dtDetailedLogTablePrev.Rows(i)("LingerDate")
                                drNew.Item("LicHandle") = dtDetailedLogTablePrev.Rows(i)("LicHandle")
                                drNew.Item("LicenseType") = String.Empty
                                drNew.Item("Licenses") = dtDetailedLogTablePrev.Rows(i)("Licenses")
                                drNew.Item("LicenseSystem") = dtDetailedLogTablePrev.Rows(i)("LicenseSystem")
                                dtDetailedLogTable.Rows.Add(drNew)
                                Exit For
                            End If
                        End If
                    End If
                Next
            Next

            Try
                DebugLog(Now & " RLM Debug log (ProcessRLM) dtDetailedLogTable.Rows.Count: " & dtDetailedLogTable.Rows.Count.ToString)
            Catch
            End Try
        Catch ex As Exception
            ErrLog(Now() & " Error in RLM: comp " & ex.ToString)
        End Try

        DebugLog(Now & " RLM AppendToMDB 2c")
        Try
            ' The open-checkout list from the full read is written through PutLogTablePrev under
            ' "RLM". When the full read found no open checkouts, the stored list is cleared
            ' instead. GetLogTablePrev ran earlier, so the comparison above used the stored list
            ' as it stood before this write.
            If Not dtDetailedLogTablePrevTmp Is Nothing AndAlso dtDetailedLogTablePrevTmp.Rows.Count > 0 Then
                DebugLog(Now & " RLM PutLogTablePrev append count: " & dtDetailedLogTablePrevTmp.Rows.Count.ToString)
                If sMdbPath <> String.Empty Then
                    MDBPutLogTablePrev(cnn1, dtDetailedLogTablePrevTmp, "RLM")
                ElseIf sSqlLoginConnStr <> String.Empty Then
                    SQLServer_PutLogTablePrev(sqlConn, sqlTrans, dtDetailedLogTablePrevTmp, "RLM")
                ElseIf sWindowsLoginConnStr <> String.Empty Then
                    SQLServer_PutLogTablePrev(sqlConn, sqlTrans, dtDetailedLogTablePrevTmp, "RLM")
                End If
            Else
                If sMdbPath <> String.Empty Then
                    MDBClearLogTablePrev(cnn1, "RLM")
                ElseIf sSqlLoginConnStr <> String.Empty Then
                    SQLServer_ClearLogTablePrev(sqlConn, "RLM")
                ElseIf sWindowsLoginConnStr <> String.Empty Then
                    SQLServer_ClearLogTablePrev(sqlConn, "RLM")
                End If
            End If
        Catch ex As Exception
            ErrLog(Now() & " Error in RLM PutLogTablePrev: " & ex.ToString)
        End Try

        DebugLog(Now & " RLM PutLogTablePrev ready")
        If Not dtDetailedLogTable Is Nothing AndAlso dtDetailedLogTable.Rows.Count > 0 Then
            DebugLog(Now & " RLM dtDetailedLogTable count: " & dtDetailedLogTable.Rows.Count.ToString)
        End If
        If Not dtFeatureUsage Is Nothing AndAlso dtFeatureUsage.Rows.Count > 0 Then
            DebugLog(Now & " RLM dtFeatureUsage count: " & dtFeatureUsage.Rows.Count.ToString)
        End If

        Try
            ' dtDetailedLogTable is passed as both the full table and the per-row detailed table,
            ' so the linger counts and the detailed inserts come from the same rows.
            If sMdbPath <> String.Empty Then
                AppendToMDB(cnn1, dtStart, lmstatError, dtDetailedLogTable, dtDetailedLogTable, dtFeatureUsage)
            ElseIf sSqlLoginConnStr <> String.Empty Then
                AppendToSQLServer(sqlConn, dtStart, lmstatError, dtDetailedLogTable, dtDetailedLogTable, dtFeatureUsage)
            ElseIf sWindowsLoginConnStr <> String.Empty Then
                AppendToSQLServer(sqlConn, dtStart, lmstatError, dtDetailedLogTable, dtDetailedLogTable, dtFeatureUsage)
            End If
        Catch ex As Exception
            ErrLog(Now() & " Error in RLM AppendTo1: " & ex.ToString)
        End Try
        ' Closing follows the same branch choice as opening, so a connection opened above is
        ' closed once here.
        If sMdbPath <> String.Empty Then
            MDB_CloseDB(cnn1)
        ElseIf sSqlLoginConnStr <> String.Empty Then
            SQLServer_CloseDB(sqlConn)
        ElseIf sWindowsLoginConnStr <> String.Empty Then
            SQLServer_CloseDB(sqlConn)
        End If

        dtFeatureUsage = Nothing
        dtDetailedLogTable = Nothing
        lmstatError = Nothing
    End Sub

    ''' <summary>
    ''' Feature usage rows are written one by one outside any transaction. Detailed rows are written
    ''' inside one transaction, and any failure there rolls back every detailed row and is written
    ''' to the error log. Callers pass the same table as dtDetailedLogTableAll and
    ''' dtDetailedLogTableTmp.
    ''' </summary>
    Private Sub AppendToMDB(ByVal cnn1 As System.Data.OleDb.OleDbConnection, _
                                    ByVal dTimeStamp As Date, _
                                    ByVal lmstatError() As String, _
                                    ByVal dtDetailedLogTableAll As DataTable, _
                                    ByVal dtDetailedLogTableTmp As DataTable, _
                                    ByVal dtFeatureUsage As DataTable)

        ' The transaction begins only after all feature rows are written, so a failure among the
        ' feature rows leaves through the outer handler before any detailed row is tried.
        Dim transaction As OleDb.OleDbTransaction

        ' Adds the updated information to the log
        Try

            ' Because of this sort, feature rows are written in PortAtServer, Feature order.
            Dim dvFeatureUsage As New DataView(dtFeatureUsage)
            dvFeatureUsage.Sort = "PortAtServer,Feature"
            Dim dvDetailedLogTableTmp As New DataView(dtDetailedLogTableTmp)
            Dim dvDetailedLogTableAll As New DataView(dtDetailedLogTableAll)
            Dim drv As DataRowView
            Dim drv2 As DataRowView
            Dim linger As Integer
            Dim sServerName As String

            ' Add the feature usage log entries here
            For Each drv In dvFeatureUsage
                If drv.Item("Feature").ToString <> "" Then
                    linger = 0
                    ' Linger is counted only for plain feature names (without " @ ") that have an
                    ' available count. It is the number of detailed rows on the same PortAtServer
                    ' whose Feature equals this name or starts with it followed by " @ ", and
                    ' whose LingerDate is a date. Example: for "cad 2.0" on "5054@lic1", detailed
                    ' rows "cad 2.0" and "cad 2.0 @ x" that both have linger dates give 2.
                    If InStr(drv.Item("Feature").ToString, " @ ") = 0 And drv.Item("AvailableLicences").ToString <> "" Then
                        dvDetailedLogTableAll.RowFilter = "PortAtServer LIKE '" & drv.Item("PortAtServer").ToString & "' AND (Feature LIKE '" & drv.Item("Feature").ToString.Replace("'", "''") & "' OR Feature LIKE '" & drv.Item("Feature").ToString.Replace("'", "''") & " @ *')"
                        For Each drv2 In dvDetailedLogTableAll
                            If IsDate(drv2.Item("LingerDate")) Then
                                linger = linger + 1
                            End If
                        Next
                    End If
                    ' The text between '@' and the first ',' of PortAtServer is taken. Example:
                    ' "5054@lic1,lic2" gives "lic1", the server part, not the port.
                    sServerName = drv.Item("PortAtServer").ToString.Split("@")(1).Split(",")(0)
                    ' Each feature row's own time replaces the caller's dTimeStamp before it is
                    ' used.
                    dTimeStamp = drv.Item("DateTime")
                    ' Without an available count, 0 is logged for both the available licences and
                    ' the linger.
                    If drv.Item("AvailableLicences").ToString <> "" Then
                        MDB_AddToLog(cnn1, sServerName, dTimeStamp, drv.Item("Feature").ToString, drv.Item("AvailableLicences"), drv.Item("UsedLicences"), linger)
                    Else
                        MDB_AddToLog(cnn1, sServerName, dTimeStamp, drv.Item("Feature").ToString, 0, drv.Item("UsedLicences"), 0)
                    End If
                End If
            Next

            ' Add the detailed logging entries here
            transaction = cnn1.BeginTransaction

            Try
                ' Cycle through the users
                For Each drv In dvDetailedLogTableTmp
                    ' A missing licence count is set to 0 on the row itself, through the view,
                    ' before it is passed on.
                    If IsDBNull(drv.Item("Licenses")) Or drv.Item("Licenses").ToString = "" Then drv.Item("Licenses") = 0

                    ' If it's RLM, no better time than when this program runs
                    If drv.Item("LicenseSystem").ToString = "RLM" Then
                        dTimeStamp = drv.Item("SnapShotDate")
                    End If

                    ' Add only rows for licenses that aren't reserved
                    If drv.Item("Reserved").ToString = "" Then
                        ' Rows without a linger date are written with 1970-01-01 00:00 as the
                        ' linger value. Rows copied from the stored open list carry the stored
                        ' LingerDate, or get the same value when it is empty.
                        If drv.Item("LingerDate").ToString = "" Then ' this means the license has been checked in
                            MDB_AddDetailedUserLog(cnn1, transaction, drv.Item("Server").ToString, _
                                                   drv.Item("Feature").ToString, drv.Item("UserName").ToString, _
                                                   drv.Item("UserHost").ToString, drv.Item("SnapShotDate"), _
                                                   New Date(1970, 1, 1, 0, 0, 0), drv.Item("CheckedOutDate"), _
                                                   drv.Item("LicHandle").ToString, drv.Item("Licenses"))

                        Else
                            MDB_AddDetailedUserLog(cnn1, transaction, drv.Item("Server").ToString, _
                                                   drv.Item("Feature").ToString, drv.Item("UserName").ToString, _
                                                   drv.Item("UserHost").ToString, drv.Item("SnapShotDate"), _
                                                   drv.Item("LingerDate"), drv.Item("CheckedOutDate"), _
                                                   drv.Item("LicHandle").ToString, drv.Item("Licenses"))

                        End If
                    End If
                Next

                ' The commit happens only after every detailed row has succeeded.
                transaction.Commit()
            Catch e As Exception
                ErrLog(Now() & " Error in RLM AppendToMDB, detailed rows rolled back: " & e.ToString)
                transaction.Rollback()
            End Try

        Catch ex As Exception
            ErrLog(Now() & " Error in RLM AppendToMDB: " & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as AppendToMDB, against SQL Server. Feature rows are written one by one without a
    ''' transaction. All detailed rows, together with four lookup-table checks, are then written
    ''' inside one ReadUncommitted transaction that rolls back as a whole on failure. Unlike
    ''' AppendToMDB, it does not skip feature rows with an empty Feature.
    ''' </summary>
    Private Sub AppendToSQLServer(ByVal sqlConn As System.Data.SqlClient.SqlConnection, _
                                ByVal dTimeStamp As Date, _
                                ByVal lmstatError() As String, _
                                ByVal dtDetailedLogTableAll As DataTable, _
                                ByVal dtDetailedLogTableTmp As DataTable, _
                                ByVal dtFeatureUsage As DataTable)

        Dim transaction As System.Data.SqlClient.SqlTransaction

        ' Adds the updated information to the log
        Try
            Dim dvFeatureUsage As New DataView(dtFeatureUsage)
            dvFeatureUsage.Sort = "PortAtServer,Feature"
            Dim dvDetailedLogTableTmp As New DataView(dtDetailedLogTableTmp)
            Dim dvDetailedLogTableAll As New DataView(dtDetailedLogTableAll)

            Dim drv As DataRowView
            Dim drv2 As DataRowView

            Dim linger As Integer
            Dim sServerName As String

            ' Adds the feature usage log
            For Each drv In dvFeatureUsage
                linger = 0
                If InStr(drv.Item("Feature").ToString, " @ ") = 0 And drv.Item("AvailableLicences").ToString <> "" Then
                    dvDetailedLogTableAll.RowFilter = "PortAtServer LIKE '" & drv.Item("PortAtServer").ToString & "' AND (Feature LIKE '" & drv.Item("Feature").ToString.Replace("'", "''") & "' OR Feature LIKE '" & drv.Item("Feature").ToString.Replace("'", "''") & " @ *')"
                    For Each drv2 In dvDetailedLogTableAll
                        If IsDate(drv2.Item("LingerDate")) Then
                            linger = linger + 1
                        End If
                    Next
                End If
                ' A PortAtServer without '@' makes index 1 fail. The outer handler logs it, the
                ' remaining feature rows are skipped, and the detailed part never starts.
                sServerName = drv.Item("PortAtServer").ToString.Split("@")(1).Split(",")(0)
                dTimeStamp = drv.Item("DateTime")
                If drv.Item("AvailableLicences").ToString <> "" Then
                    SQLServer_AddToLog(sqlConn, sServerName, dTimeStamp, drv.Item("Feature").ToString, drv.Item("AvailableLicences"), drv.Item("UsedLicences"), linger)
                Else
                    SQLServer_AddToLog(sqlConn, sServerName, dTimeStamp, drv.Item("Feature").ToString, 0, drv.Item("UsedLicences"), 0)
                End If
            Next

            Dim bUserDetailsEmpty As Boolean
            Dim sqlCmd As System.Data.SqlClient.SqlCommand
            Dim bServerNamesEmpty As Boolean
            Dim bAppNameEmpty As Boolean
            Dim bHostDetailsEmpty As Boolean

            ' Add the detailed logging entries here
            sqlCmd = New SqlClient.SqlCommand
            ' The lookup-table checks and all detailed inserts share this command and transaction.
            ' A failure anywhere rolls back all of them and is logged.
            transaction = sqlConn.BeginTransaction(IsolationLevel.ReadUncommitted)
            sqlCmd.Transaction = transaction
            sqlCmd.Connection = sqlConn

            Try
                ' Each check reads one row, and ExecuteScalar returns Nothing for an empty result,
                ' so each flag is True only when its table has no rows. They are computed once
                ' before the loop, so inserts made inside the loop do not change them.
                sqlCmd.CommandText = "SELECT TOP(1) * FROM tblUserDetails"
                bUserDetailsEmpty = sqlCmd.ExecuteScalar Is Nothing
                sqlCmd.CommandText = "SELECT TOP(1) * FROM tblHostDetails"
                bHostDetailsEmpty = sqlCmd.ExecuteScalar Is Nothing
                sqlCmd.CommandText = "SELECT TOP(1) * FROM tblAppName"
                bAppNameEmpty = sqlCmd.ExecuteScalar Is Nothing
                sqlCmd.CommandText = "SELECT TOP(1) * FROM tblServerNames"
                bServerNamesEmpty = sqlCmd.ExecuteScalar Is Nothing

                ' Cycle through the users
                For Each drv In dvDetailedLogTableTmp
                    If IsDBNull(drv.Item("Licenses")) Or drv.Item("Licenses").ToString = "" Then drv.Item("Licenses") = 0

                    ' If it's RLM, no better time than when this program runs
                    If drv.Item("LicenseSystem").ToString = "RLM" Then
                        ' For "RLM" rows, dTimeStamp is set from SnapShotDate. Other rows use
                        ' whatever dTimeStamp last held: the last feature row's DateTime, an
                        ' earlier row's SnapShotDate, or the caller's value when neither exists.
                        dTimeStamp = drv.Item("SnapShotDate")
                    End If

                    ' Add only rows for licenses that aren't reserved
                    If drv.Item("Reserved").ToString = "" Then
                        If drv.Item("LingerDate").ToString = "" Then ' this means the license has been checked in
                            ' The two arms differ only in the snapshot argument: SnapShotDate for
                            ' "RLM" rows and dTimeStamp for others.
                            If drv.Item("LicenseSystem").ToString = "RLM" Then
                                SQLServer_AddDetailedUserLog(sqlConn, sqlCmd, drv.Item("Server").ToString, _
                                                       drv.Item("Feature").ToString, drv.Item("UserName").ToString, _
                                                       drv.Item("UserHost").ToString, drv.Item("SnapShotDate"), _
                                                       New Date(1970, 1, 1, 0, 0, 0), drv.Item("CheckedOutDate"), _
                                                       drv.Item("LicHandle").ToString, drv.Item("Licenses"), bUserDetailsEmpty, bHostDetailsEmpty, bAppNameEmpty, bServerNamesEmpty)
                            Else
                                SQLServer_AddDetailedUserLog(sqlConn, sqlCmd, drv.Item("Server").ToString, _
                                                       drv.Item("Feature").ToString, drv.Item("UserName").ToString, _
                                                       drv.Item("UserHost").ToString, dTimeStamp, _
                                                       New Date(1970, 1, 1, 0, 0, 0), drv.Item("CheckedOutDate"), _
                                                       drv.Item("LicHandle").ToString, drv.Item("Licenses"), bUserDetailsEmpty, bHostDetailsEmpty, bAppNameEmpty, bServerNamesEmpty)
                            End If
                        Else
                            If drv.Item("LicenseSystem").ToString = "RLM" Then
                                SQLServer_AddDetailedUserLog(sqlConn, sqlCmd, drv.Item("Server").ToString, _
                                                       drv.Item("Feature").ToString, drv.Item("UserName").ToString, _
                                                       drv.Item("UserHost").ToString, drv.Item("SnapShotDate"), _
                                                       drv.Item("LingerDate"), drv.Item("CheckedOutDate"), _
                                                       drv.Item("LicHandle").ToString, drv.Item("Licenses"), bUserDetailsEmpty, bHostDetailsEmpty, bAppNameEmpty, bServerNamesEmpty)
                            Else
                                SQLServer_AddDetailedUserLog(sqlConn, sqlCmd, drv.Item("Server").ToString, _
                                                       drv.Item("Feature").ToString, drv.Item("UserName").ToString, _
                                                       drv.Item("UserHost").ToString, dTimeStamp, _
                                                       drv.Item("LingerDate"), drv.Item("CheckedOutDate"), _
                                                       drv.Item("LicHandle").ToString, drv.Item("Licenses"), bUserDetailsEmpty, bHostDetailsEmpty, bAppNameEmpty, bServerNamesEmpty)
                            End If
                        End If
                    End If
                Next

                ' The commit covers the lookup-table checks and every detailed insert issued
                ' through sqlCmd.
                transaction.Commit()
            Catch e As Exception
                ErrLog(Now() & " Error in RLM AppendToSQLServer, detailed rows rolled back: " & e.ToString)
                transaction.Rollback()
            End Try

        Catch ex As Exception
            ErrLog(Now() & " Error in RLM AppendToSQLServer: " & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Flips the top bit of characters: codes below 128 get 128 added and codes above 128 lose 128,
    ''' so applying it twice restores those characters. Example: "a" (97) becomes the character with
    ''' code 225, and back again. Asc and Chr use the system ANSI code page, so the result depends
    ''' on that page.
    ''' </summary>
    Private Function SimpleCrypt(ByVal Text As String) As String
        Dim iPos As Integer
        Dim sCode As String = ""
        For iPos = 1 To Len(Text)
            If Asc(Mid$(Text, iPos, 1)) < 128 Then
                sCode = Asc(Mid$(Text, iPos, 1)) + 128
            ElseIf Asc(Mid$(Text, iPos, 1)) > 128 Then
                sCode = Asc(Mid$(Text, iPos, 1)) - 128
            End If

            Mid$(Text, iPos, 1) = Chr(sCode)
        Next iPos
        Return Text
    End Function

    ''' <summary>
    ''' Returns the first IPv4 address in DNS order for a host name, or "" when there is none. Only
    ''' SocketException is caught here, so other exceptions from the lookup, such as one for a
    ''' Nothing name, reach the caller.
    ''' </summary>
    Public Function GetIPv4(ByVal host As String) As String

        Try
            For Each ip As System.Net.IPAddress In System.Net.Dns.GetHostEntry(host).AddressList
                ' The family is compared by its enum name, and InterNetwork is IPv4.
                If (ip.AddressFamily.ToString = "InterNetwork") Then
                    Return ip.ToString()
                End If
            Next
        Catch ex As Net.Sockets.SocketException
            Return ""
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Same lookup for the first IPv6 address; here any exception gives "".
    ''' </summary>
    Public Function GetIPv6(ByVal host As String) As String

        Try
            For Each ip As System.Net.IPAddress In System.Net.Dns.GetHostEntry(host).AddressList
                If (ip.AddressFamily.ToString = "InterNetworkV6") Then
                    Return ip.ToString()
                End If
            Next
        Catch ex As Exception
            Return ""
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Pings the host of each detailed row that has a linger date and records OK or ERR with the
    ''' current time. It uses the form fields cnn1 and sqlConn rather than a parameter. With neither
    ''' set, the hosts are still pinged but nothing is written.
    ''' </summary>
    Private Sub PingHosts(ByVal dtDetailedLogTable As DataTable)
        Dim drv As DataRowView
        Dim dvDetailedLogTable As DataView

        ' Build tblPingHosts table here
        Try
            dvDetailedLogTable = New DataView(dtDetailedLogTable)
            dvDetailedLogTable.RowFilter = "LingerDate Is Not Null"  ' only hosts with borrowed licenses need to be pinged.

            DebugLog(Now & " Number of rows with borrowed licenses: " & dvDetailedLogTable.Count)
            For Each drv In dvDetailedLogTable
                Dim iPingCount As Integer
                Dim bHostSuccess As Boolean = False
                Dim sHost As String = drv.Item("UserHost").ToString
                ' The loop runs once, so each host gets one ping attempt. An exception from Ping,
                ' such as one for a name that cannot be resolved, counts as ERR.
                For iPingCount = 1 To 1
                    Try
                        bHostSuccess = My.Computer.Network.Ping(sHost)
                    Catch
                    End Try
                    If bHostSuccess Then
                        Exit For
                    End If
                Next

                Dim sPingResult As String
                If bHostSuccess Then
                    sPingResult = "OK"
                Else
                    sPingResult = "ERR"
                End If

                ' The connections are checked in this order, so when both are set the row goes to
                ' Access only.
                If Not IsNothing(cnn1) Then
                    MDB_AddTo_tblPingedHosts(cnn1, drv.Item("Server").ToString, drv.Item("Feature").ToString, _
                                    drv.Item("UserName").ToString, drv.Item("UserHost").ToString, _
                                    drv.Item("CheckedOutDate"), drv.Item("LingerDate"), _
                                    drv.Item("LicHandle"), Now(), sPingResult)

                ElseIf Not IsNothing(sqlConn) Then
                    SQLServer_AddTo_tblPingedHosts(sqlConn, drv.Item("Server").ToString, drv.Item("Feature").ToString, _
                                    drv.Item("UserName").ToString, drv.Item("UserHost").ToString, _
                                    drv.Item("CheckedOutDate"), drv.Item("LingerDate"), _
                                    drv.Item("LicHandle"), Now(), sPingResult)
                End If
            Next

            ' Only the local parameter is cleared; the caller's reference to the table is
            ' untouched.
            dtDetailedLogTable = Nothing
        Catch ex As Exception
            ErrLog(Now() & " Error in RLM PingHosts: " & ex.ToString)
        End Try

        DebugLog(Now & " RLM PingHosts output ready")
    End Sub
End Class
