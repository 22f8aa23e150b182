''' <summary>
''' Runs a group wildcard process from an external library when the form loads, then ends the
''' application whether or not it succeeded. Debug logging is turned on or off from the registry
''' before the first DebugLog call. Progress lines go to a debug log and failures go to an error
''' log. Both loggers pick the same folder, append one line per call and swallow their own failures.
''' </summary>
Public Class MainForm
    Public bErrorLog As Boolean
    Public bFirstErrorInSession As Boolean = True
    Public bDebugLog As Boolean = False
    Public sRegLoc As String = "HKEY_LOCAL_MACHINE\SOFTWARE\FENROTOR World\FENROTOR FlexReport Core"
    Public sRegLocShort As String = "SOFTWARE\FENROTOR World\FENROTOR FlexReport Core"
    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try


            ' Error logging is enabled first so that a failed DebugLog registry read can still be
            ' recorded.
            bErrorLog = True


            Try
                ' A missing value reads as 0; any other number (-1, or 1 as the wildcard DLL reads it)
                ' turns debug logging on. A non-numeric value throws and leaves debug logging off.
                bDebugLog = CInt(My.Computer.Registry.GetValue(sRegLoc, "DebugLog", 0)) <> 0
            Catch ex As Exception
                ErrLog(Now() & " Error DebugLog: " & ex.Message)
            End Try

            DebugLog(Now() & " WildcardProcessing started")
            Dim wildcard As GroupAdminWildCard_DLL.GroupAdminWildCard = New GroupAdminWildCard_DLL.GroupAdminWildCard()
            DebugLog(Now() & " WildcardProcessing processing")
            wildcard.GroupAdminWildcardProcess()
            DebugLog(Now() & " WildcardProcessing ended")



        Catch ex As Exception
            ' Failures while constructing the library object or while processing both land here,
            ' before the application ends.
            ErrLog(Now() & " Error WildcardProcessing: " & ex.Message)
        End Try
        End
    End Sub

    Public Sub DebugLog(ByVal ErrorMessage As String)
        Try

            Dim sTemp As String
            If bDebugLog Then

                sTemp = My.Computer.Registry.GetValue(sRegLoc, "temp", "").ToString
                ' An empty or absent "temp" value falls back to the system temp path.
                If sTemp = vbNullString Then
                    sTemp = System.IO.Path.GetTempPath
                Else
                    ' Environment variables are expanded, for example "%TEMP%\logs\\", and the
                    ' trailing backslashes are trimmed and re-added, leaving exactly one before
                    ' the file name.
                    sTemp = System.IO.Path.GetFullPath(Environment.ExpandEnvironmentVariables(sTemp)).TrimEnd("\"c) & "\"
                End If
                ' With append set to True, each call adds a line to the file and creates the file
                ' if it is absent.
                My.Computer.FileSystem.WriteAllText(sTemp & "FENROTORFlexReportDebug.log", ErrorMessage & vbNewLine, True)
            End If
        Catch

        End Try
    End Sub

    Public Sub ErrLog(ByVal ErrorMessage As String)
        Try

            Dim sTemp As String
            ' Uses the same folder rules as DebugLog but writes to a separate file.
            If bErrorLog Then
                sTemp = My.Computer.Registry.GetValue(sRegLoc, "temp", "").ToString
                If sTemp = vbNullString Then
                    sTemp = System.IO.Path.GetTempPath
                Else
                    sTemp = System.IO.Path.GetFullPath(Environment.ExpandEnvironmentVariables(sTemp)).TrimEnd("\"c) & "\"
                End If
                My.Computer.FileSystem.WriteAllText(sTemp & "FENROTORFlexReport.log", ErrorMessage & vbNewLine, True)
            End If
        Catch

        End Try
    End Sub

End Class
