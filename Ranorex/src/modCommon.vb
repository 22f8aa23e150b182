''' <summary>
''' What DSLS, RLM and the Ranorex import share: the registry location, the two log files and the
''' settings their Load handlers read from the registry. The file is linked into each of those parts.
''' </summary>
Module modCommon
    ''' <summary>
    ''' Main sets this from the registry value DebugLog, and only -1 makes it True; while it is
    ''' False, DebugLog writes nothing.
    ''' </summary>
    Public bDebugLog As Boolean = False
    ''' <summary>
    ''' The hive is part of the path because My.Computer.Registry.GetValue takes a full key name;
    ''' both log subs read their folder from its "temp" value.
    ''' </summary>
    Public sRegLoc As String = "HKEY_LOCAL_MACHINE\SOFTWARE\FENROTOR World\FENROTOR FlexReport Core"

    Public iInterval As Integer
    Public EmailFrom As String
    Public EmailTo As String
    Public EmailSubject As String
    Public EmailSubjectUrgent As String
    Public EmailSMTP As String
    Public EmailSMTPUserName As String
    Public EmailSMTPPW As String
    Public EmailSMTPCredentials As Integer
    Public EmailSSL As Boolean
    Public EmailSMTPport As Integer
    Public EmailInterval As Integer
    Public EmailIntervalEnabled As Integer
    Public EmailIntervalUrgent As Integer
    Public EmailIntervalUrgentEnabled As Integer
    Public iPing As Integer
    Public sPingHosts As String
    Public sHostIPtimes As String
    Public sHostIPtime As String
    Public iHostIPday As Integer

    Public Sub DebugLog(ByVal ErrorMessage As String)
        Try
            Dim sTemp As String
            If bDebugLog Then
                sTemp = My.Computer.Registry.GetValue(sRegLoc, "temp", "").ToString
                ' A missing or empty "temp" value means the system temp folder.
                If sTemp = vbNullString Then
                    sTemp = System.IO.Path.GetTempPath
                Else
                    ' Expands environment variables, makes the path absolute and ends it with
                    ' exactly one backslash, so "%TEMP%\logs\" and "%TEMP%\logs" give the same
                    ' folder.
                    sTemp = System.IO.Path.GetFullPath(Environment.ExpandEnvironmentVariables(sTemp)).TrimEnd("\"c) & "\"
                End If
                ' Appends, so the file grows across runs; the Try swallows any failure, so logging
                ' never throws into the caller.
                My.Computer.FileSystem.WriteAllText(sTemp & "FENROTORFlexReportDebug.log", ErrorMessage & vbNewLine, True)
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Same folder rules as DebugLog, but it always writes, to FENROTORFlexReport.log.
    ''' </summary>
    Public Sub ErrLog(ByVal ErrorMessage As String)
        Try
            Dim sTemp As String
            sTemp = My.Computer.Registry.GetValue(sRegLoc, "temp", "").ToString
            If sTemp = vbNullString Then
                sTemp = System.IO.Path.GetTempPath
            Else
                sTemp = System.IO.Path.GetFullPath(Environment.ExpandEnvironmentVariables(sTemp)).TrimEnd("\"c) & "\"
            End If
            My.Computer.FileSystem.WriteAllText(sTemp & "FENROTORFlexReport.log", ErrorMessage & vbNewLine, True)
        Catch
        End Try
    End Sub
End Module
