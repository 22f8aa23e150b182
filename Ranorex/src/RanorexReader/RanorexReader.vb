Imports System.Windows.Forms
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Data
Namespace RanorexReader
    Friend Class RanorexReader
        ''' <summary>
        ''' Declares and implements the Ranorexreader which reads data from the lic file and stores it in the Detailed, LastRow and Current DataTables.
        ''' </summary>
        ''' <param name="FilePath"> The Ranorex file path located at C.</param>
        ''' <param name="CompleteLog"> When true, DataTable will contain the complete Ranorex lic file; when false, DataTable contains only new entries.</param>
        ''' <param name="LastrowID"> A long number for tracking the last row id of Ranorex file.</param>
        ''' <param name="LastRowString"> A string for tracking the last row string id of Ranorex file.</param>
        ''' <returns>returns the Detailed, LastRow and Current DataTables</returns>

        Public Function ReadData(ByVal FilePath As String, ByVal CompleteLog As Boolean,
                                 ByVal LastrowID As Long, ByVal LastRowString As String) As DataSet
            ' Returns an empty DataSet when FilePath is blank or an incremental read finds no new
            ' lines. Otherwise it returns the Detailed, LastRow and Current tables.
            Try
                Dim listOfLines As New ArrayList()
                Dim pairedReleaseIndexes As New ArrayList

                Dim detailedTable As DataTable = Nothing
                Dim lastRowTable As DataTable = Nothing
                Dim currentTable As DataTable = Nothing
                Dim ResultingDataSet As DataSet

                Dim RowNumber As Integer = 0

                'initialize the log variables
                Dim Line As String = ""
                Dim Feature As String = ""
                Dim HostName As String = ""
                Dim UserName As String = ""
                Dim DateAndTimeOut As String = ""
                Dim DateAndTimeIn As String = ""
                Dim IP As String = ""
                Dim SessionId As String = ""
                Dim LeasedCount As String = ""
                Dim MaxLeased As String = ""
                Dim Header As String = ""

                If (FilePath.Trim() <> "") Then
                    ' Create an instance of StreamReader to read from a file.
                    Dim sr As StreamReader = New StreamReader(FilePath)
                    Dim strLine As String = ""
                    While strLine IsNot Nothing
                        strLine = sr.ReadLine()
                        If strLine IsNot Nothing Then
                            listOfLines.Add(strLine.Trim())
                        End If
                    End While
                    ' Every line is in the list now, so the file is released before any parsing.
                    sr.Close()

                    RowNumber = 0
                    ' In an incremental read, LastrowID is the number of lines handled before,
                    ' which is also the zero-based index of the first new line.
                    If CompleteLog = False Then ' Incremental log
                        ' read the file only if the row is less than received ro number
                        If LastrowID < listOfLines.Count Then
                            ' This cannot overflow, because the check above keeps LastrowID below
                            ' listOfLines.Count.
                            RowNumber = Convert.ToInt32(LastrowID)
                        Else
                            ' The tables stay Nothing here, so the caller gets a DataSet with no
                            ' tables, not empty ones.
                            GoTo SetupDataSet
                        End If
                    End If

                    detailedTable = GetDetailedTable()
                    lastRowTable = GetLastRowTable()
                    currentTable = GetCurrentTable()
                    detailedTable.TableName = "Detailed"
                    lastRowTable.TableName = "LastRow"
                    currentTable.TableName = "Current"
                    ' For an empty file the tables are still created, but LastRow gets no row.
                    If listOfLines.Count > 0 Then
                        While (RowNumber < listOfLines.Count)

                            'reset variables
                            Line = ""
                            Feature = ""
                            HostName = ""
                            UserName = ""
                            DateAndTimeOut = ""
                            DateAndTimeIn = ""
                            IP = ""
                            SessionId = ""
                            LeasedCount = ""
                            MaxLeased = ""
                            Header = ""

                            Line = listOfLines(RowNumber).ToString()

                            '--------Read the line.

                            'If the line contains "Id;Action;License" or "ServiceStarted", ignore(does not create row in DataTable)
                            If (Not Line.Contains("Id;Action;License") And Not Line.Contains("ServiceStarted")) Then
                                'Split the line into parts,delimited by ";"
                                Dim Parts As String() = Line.Split(";"c)

                                Dim LineAction As String = ""
                                If Parts.Length > 10 Then
                                    ' Fields used: 1 action, 3 user, 4 host, 5 IP, 6 session, 7
                                    ' leased count, 8 max leased, 9 feature, 10 timestamp. A line
                                    ' with fewer than 11 fields (a blank one, say) writes no row.
                                    LineAction = Parts(1)
                                    UserName = Parts(3)
                                    HostName = Parts(4)
                                    IP = Parts(5)
                                    SessionId = Parts(6)
                                    LeasedCount = Parts(7)
                                    MaxLeased = Parts(8)
                                    Feature = "Ranorex " + Parts(9)

                                    If LineAction = "Lease" Then
                                        DateAndTimeOut = Parts(10)
                                    ElseIf LineAction = "Release" Then
                                        DateAndTimeIn = Parts(10)
                                    End If
                                End If

                                ' search for this feature in remaining rows
                                Dim index As Integer = RowNumber + 1
                                ' A lease is paired with the first later Release that has the same
                                ' IP, session, feature, user and host. That release's time becomes
                                ' this row's in time.
                                If LineAction = "Lease" Then
                                    While index < listOfLines.Count
                                        Dim laterParts As String() = listOfLines(index).ToString().Split(";"c)
                                        Dim FeatureName = If(laterParts.Length > 9, "Ranorex " + laterParts(9), "")
                                        ' A later line with fewer than 11 fields is no release.
                                        If laterParts.Length > 10 AndAlso laterParts(5) = IP AndAlso laterParts(1) = "Release" AndAlso laterParts(6) = SessionId _
                                        AndAlso FeatureName = Feature AndAlso laterParts(3) = UserName AndAlso laterParts(4) = HostName Then
                                            DateAndTimeIn = laterParts(10)
                                            ' The paired release's line index is remembered, so
                                            ' that line is not written again as a row of its own.
                                            pairedReleaseIndexes.Add(index)
                                            Exit While
                                        End If
                                        index = index + 1
                                    End While
                                End If
                            End If

                            'Write to the DataTable only if field is not empty.
                            If (Feature <> "" AndAlso UserName <> "" AndAlso HostName <> "") Then
                                'Create a new row

                                Dim row As DataRow = detailedTable.NewRow()

                                'Fill the values into the row along with associated column name in the DataTable.
                                row("Feature") = Feature
                                row("UserName") = UserName
                                row("HostName") = HostName
                                ' Both times are parsed as day.month.year with 24-hour time. A
                                ' failure leaves the column DBNull. If the out time fails, the in
                                ' time is skipped too.
                                Try
                                    If (DateAndTimeOut.Trim() <> "") Then
                                        'Change format 
                                        row("DateAndTimeOut") = DateTime.ParseExact(DateAndTimeOut,
                                                                                "dd.MM.yyyy HH:mm:ss", Nothing)
                                    End If
                                    If (DateAndTimeIn.Trim() <> "") Then
                                        row("DateAndTimeIn") = DateTime.ParseExact(DateAndTimeIn,
                                                                               "dd.MM.yyyy HH:mm:ss", Nothing)
                                    End If
                                Catch
                                    'invalid format
                                End Try

                                row("IP") = IP
                                row("SessionId") = SessionId
                                row("LeasedCount") = LeasedCount
                                row("MaxLeased") = MaxLeased

                                Dim i As Integer = 0
                                Dim found As Boolean = False
                                ' A match means this line is a release already merged into its
                                ' lease's row. Removing the entry keeps the list limited to
                                ' releases still ahead.
                                While i < pairedReleaseIndexes.Count

                                    If RowNumber = Convert.ToInt32(pairedReleaseIndexes(i)) Then
                                        found = True
                                        pairedReleaseIndexes.RemoveAt(i)
                                        Exit While
                                    End If
                                    i = i + 1
                                End While

                                If Not found Then
                                    ' update out DataTable
                                    detailedTable.Rows.Add(row)

                                    ' A lease with no matching release in the rest of the file
                                    ' counts as a licence still in use.
                                    If DateAndTimeOut.Trim() <> "" AndAlso DateAndTimeIn.Trim().Equals("") Then
                                        ' new feature
                                        Dim currentRow As DataRow = currentTable.NewRow()
                                        ' The positional indexes follow the column order in
                                        ' GetCurrentTable.
                                        currentRow(0) = Feature
                                        currentRow(1) = UserName
                                        currentRow(2) = HostName
                                        ' The out time as parsed above; DBNull when it failed.
                                        currentRow(3) = row("DateAndTimeOut")
                                        currentRow("IP") = IP
                                        currentTable.Rows.Add(currentRow)
                                    End If
                                End If
                            End If
                            RowNumber = RowNumber + 1
                        End While

                        'Add values for the LastRow table
                        Dim lastRow As DataRow = lastRowTable.NewRow()
                        ' The Changed column receives the CompleteLog flag. Indexes 0 to 2 follow
                        ' the column order in GetLastRowTable.
                        lastRow(0) = CompleteLog
                        ' The total line count is stored as the next LastrowID. For example, a
                        ' 120-line file makes the next incremental read start at index 120.
                        lastRow(1) = Convert.ToInt64(listOfLines.Count)
                        lastRow(2) = listOfLines(listOfLines.Count - 1).ToString()
                        lastRowTable.Rows.Add(lastRow)
                    End If
SetupDataSet:
                    'Close the StreamReader instance
                    sr.Close()
                End If

                ' Create the result DataSet
                ' It contains tables(for each entity) each with rows(for each table entry)
                ResultingDataSet = New DataSet()

                'Add DataTable to the result DataSet
                If detailedTable IsNot Nothing Then
                    ResultingDataSet.Tables.Add(detailedTable)
                End If
                If lastRowTable IsNot Nothing Then
                    ResultingDataSet.Tables.Add(lastRowTable)
                End If
                If currentTable IsNot Nothing Then
                    ResultingDataSet.Tables.Add(currentTable)
                End If
                Return ResultingDataSet
            Catch ex As ArgumentOutOfRangeException
                Throw ex
            Catch ex As IOException
                Throw ex
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ' Set-up the DataTables which will hold data from reading files

#Region "SetupDataTables"

        ''' <summary>
        ''' Returns the Detailed table, one row per lease or unpaired release
        ''' </summary>
        ''' <returns>The datatable</returns>
        Private Function GetDetailedTable() As DataTable
            'Setup the DataTable to store the records read from the log file
            Dim table As New DataTable()
            ' One row per lease or unpaired release. The times are DateTime columns, so a missing
            ' or unparsed time stays DBNull.
            table.Columns.AddRange({
               New DataColumn("Feature", Type.GetType("System.String")),
               New DataColumn("UserName", Type.GetType("System.String")),
               New DataColumn("HostName", Type.GetType("System.String")),
               New DataColumn("DateAndTimeOut", Type.GetType("System.DateTime")),
               New DataColumn("DateAndTimeIn", Type.GetType("System.DateTime")),
               New DataColumn("IP", Type.GetType("System.String")),
               New DataColumn("SessionId", Type.GetType("System.String")),
               New DataColumn("LeasedCount", Type.GetType("System.String")),
               New DataColumn("MaxLeased", Type.GetType("System.String"))
           })
            Return table
        End Function

        ''' <summary>
        ''' Returns the LastRow table
        ''' </summary>
        ''' <returns>The datatable</returns>
        Private Function GetLastRowTable() As DataTable

            Dim table As New DataTable()
            ' Holds a single row describing where the next incremental read should start.
            table.Columns.AddRange({
            New DataColumn("Changed", Type.GetType("System.Boolean")),
           New DataColumn("LastRowId", Type.GetType("System.Int64")),
           New DataColumn("LastRowString", Type.GetType("System.String"))
           })
            Return table
        End Function

        ''' <summary>
        ''' Returns the Current table
        ''' </summary>
        ''' <returns>The datatable</returns>
        Private Function GetCurrentTable() As DataTable

            Dim table As New DataTable()
            ' Holds only leases with no matching release, so these are the licences still held at
            ' the end of the file.
            table.Columns.AddRange({
               New DataColumn("Feature", Type.GetType("System.String")),
               New DataColumn("UserName", Type.GetType("System.String")),
               New DataColumn("HostName", Type.GetType("System.String")),
               New DataColumn("DateAndTimeOut", Type.GetType("System.DateTime")),
               New DataColumn("IP", Type.GetType("System.String"))
           })
            Return table
        End Function
#End Region

    End Class
End Namespace
