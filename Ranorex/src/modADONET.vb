' Creates, upgrades and writes the tables of a license-usage log, either in a Jet database file
' through OleDb or in a SQL Server database through SqlClient. Each database kind has its own
' family of routines: an open and close pair, DDL routines that try a CREATE and fall back to
' ALTER statements whose failures are ignored, and writers that insert into log,
' tblUserDetailedLog and tblPingedHosts while registering each user, host, application and server
' name in its lookup table. The tblUserDetailedLogPrev routines store and reload the previous
' snapshot: Put replaces the rows of one license system, and Get returns every stored row in the
' snapshot DataTable layout. The caller opens a connection first and passes it to every routine;
' apart from the close helpers, no routine here opens or closes it. Values are spliced into the
' SQL text with single quotes doubled, and dates are formatted invariantly to the minute.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient

Module modADONET

    Dim strDefaultDatabase As String = String.Empty
    Dim strSqlServer As String = String.Empty
    Dim strSqlServerWithoutPswd As String = String.Empty


    '*****************
    'Reads out a MDB File
    'Returns the cnn1.connection
    '*****************
    Function MDB_OpenDB(ByVal sMDBFile As String) As System.Data.OleDb.OleDbConnection
        ' Because Option Strict is Off, this stays unassigned until Open succeeds; every failure
        ' path ends the process before the Return is reached.
        Dim ret As System.Data.OleDb.OleDbConnection

        Try
            ' A missing file, or an exception from the existence check, runs End, which stops the
            ' whole application rather than returning Nothing to the caller.
            If System.IO.File.Exists(sMDBFile) = False Then End
        Catch ex As Exception
            End
        End Try

        Try
            ' The Jet 4.0 OLE DB provider is used with the file path as Data Source. If the
            ' connection cannot be opened, End terminates the process, so any value this function
            ' returns is an open connection.
            Dim sConnString As String = "Provider=Microsoft.Jet.OLEDB.4.0;"

            sConnString = sConnString & "Data Source = " & sMDBFile
            ret = New System.Data.OleDb.OleDbConnection(sConnString)
            ret.Open()
        Catch ex As Exception
            End
        End Try

        Return ret
    End Function

    Public Sub MDB_CloseDB(ByVal cnn1 As System.Data.OleDb.OleDbConnection)
        ' Every exception is swallowed, including the one raised when cnn1 is Nothing, so closing
        ' is always a silent best effort.
        Try
            cnn1.Close()
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Each ADO_create_ routine runs the CREATE TABLE and its index in one Try. On a database that
    ''' already has the table, the CREATE fails and the index statement is skipped too, so these
    ''' routines can be called on every start.
    ''' </summary>
    Sub ADO_create_tblDeniedUserLog(ByVal cnn1 As System.Data.OleDb.OleDbConnection)
        Dim createCmd As New System.Data.OleDb.OleDbCommand

        createCmd.Connection = cnn1

        Try
            ' WITH COMPRESSION is Jet DDL for Unicode compression of text columns. The three name
            ' columns are NOT NULL because the primary index below includes them.
            createCmd.CommandText = "CREATE TABLE tblDeniedUserLog (UserName nvarchar(100) WITH COMPRESSION NOT NULL, HostName nvarchar(100) WITH COMPRESSION NOT NULL, AppName nvarchar(100) WITH COMPRESSION NOT NULL, FirstDenial date, LastDenial date, OUT date, Denials INTEGER)"

            createCmd.ExecuteNonQuery()
            ' WITH PRIMARY makes this index the table's primary key over all seven columns. An
            ' identical denial row inserted twice therefore fails on the key rather than being
            ' stored twice.
            createCmd.CommandText = "CREATE INDEX PrimaryKey ON tblDeniedUserLog (UserName, HostName, AppName, FirstDenial, LastDenial, OUT, Denials) WITH PRIMARY"

            createCmd.ExecuteNonQuery()

        Catch e As Exception


        End Try

    End Sub


    ''' <summary>
    ''' No index is created, so tblPingedHosts accepts duplicate rows; MDB_AddTo_tblPingedHosts
    ''' relies on the insert succeeding for every ping.
    ''' </summary>
    Sub ADO_create_tblPingedHosts(ByVal cnn1 As System.Data.OleDb.OleDbConnection)
        Dim createCmd As New System.Data.OleDb.OleDbCommand

        createCmd.Connection = cnn1

        Try
            createCmd.CommandText = "CREATE TABLE tblPingedHosts (ServerName nvarchar(100) WITH COMPRESSION NOT NULL, UserName nvarchar(100) WITH COMPRESSION NOT NULL, UserHost nvarchar(100) WITH COMPRESSION NOT NULL, AppName nvarchar(100) WITH COMPRESSION NOT NULL, CheckedOutDate date, LingerDate date, LicHandle INTEGER, PingDate date, PingResult nvarchar(100) WITH COMPRESSION)"

            createCmd.ExecuteNonQuery()


        Catch e As Exception


        End Try

    End Sub

    ''' <summary>
    ''' HostName becomes the primary key, which is what makes the repeated INSERT of a host name in
    ''' the log writers fail harmlessly once the name exists.
    ''' </summary>
    Sub ADO_create_tblHostDetails(ByVal cnn1 As System.Data.OleDb.OleDbConnection)
        Dim createCmd As New System.Data.OleDb.OleDbCommand

        createCmd.Connection = cnn1

        Try
            ' HostIPv4 holds up to 15 characters and HostIPv6 up to 39;
            ' ADO_AppendTo_tblHostDetails adds the same two columns to older tables that lack
            ' them.
            createCmd.CommandText = "CREATE TABLE tblHostDetails (HostName nvarchar(100) WITH COMPRESSION NOT NULL,HostDescription1 nvarchar(255) WITH COMPRESSION,HostDescription2 nvarchar(255) WITH COMPRESSION,HostIPv4 nvarchar(15) WITH COMPRESSION,HostIPv6 nvarchar(39) WITH COMPRESSION)"

            createCmd.ExecuteNonQuery()
            createCmd.CommandText = "CREATE INDEX PrimaryKey ON tblHostDetails (HostName) WITH PRIMARY"

            createCmd.ExecuteNonQuery()
        Catch e As Exception


        End Try

    End Sub

    ''' <summary>
    ''' UserName becomes the primary key, so the writers' repeated INSERT of a user name fails, and
    ''' is ignored, after the first time.
    ''' </summary>
    Sub ADO_create_tblUserDetails(ByVal cnn1 As System.Data.OleDb.OleDbConnection)
        Dim createCmd As New System.Data.OleDb.OleDbCommand

        createCmd.Connection = cnn1

        Try
            createCmd.CommandText = "CREATE TABLE tblUserDetails (UserName nvarchar(100) WITH COMPRESSION NOT NULL,UserDescription1 nvarchar(255) WITH COMPRESSION,UserDescription2 nvarchar(255) WITH COMPRESSION,UserDescription3 nvarchar(255) WITH COMPRESSION)"

            createCmd.ExecuteNonQuery()
            createCmd.CommandText = "CREATE INDEX PrimaryKey ON tblUserDetails (UserName) WITH PRIMARY"

            createCmd.ExecuteNonQuery()
        Catch e As Exception


        End Try

    End Sub

    ''' <summary>
    ''' When the CREATE fails because the table exists, the Catch upgrades it: four columns are
    ''' added, each in its own Try so that existing ones are skipped, and then the primary index is
    ''' rebuilt.
    ''' </summary>
    Sub ADO_create_tblUserDetailedLog(ByVal cnn1 As System.Data.OleDb.OleDbConnection)
        Dim createCmd As New System.Data.OleDb.OleDbCommand

        createCmd.Connection = cnn1

        Try
            ' ID COUNTER is a Jet autonumber column; it is not part of the primary index, so it
            ' does not decide which rows count as duplicates.
            createCmd.CommandText = "CREATE TABLE tblUserDetailedLog (ServerName nvarchar(100) WITH COMPRESSION NOT NULL, UserName nvarchar(100) WITH COMPRESSION NOT NULL, UserHost nvarchar(100) WITH COMPRESSION NOT NULL, AppName nvarchar(100) WITH COMPRESSION NOT NULL, DateField date, LingerDate date, CheckedOutDate date, LicHandle INTEGER, Licenses INTEGER, ID COUNTER, ProjectID INTEGER)"

            createCmd.ExecuteNonQuery()
            ' The primary key covers the snapshot date, server, user, host, application, checkout
            ' date and license handle. A second insert of the same checkout at the same snapshot
            ' minute fails, and MDB_AddDetailedUserLog reports that as False for the error numbers
            ' it checks.
            createCmd.CommandText = "CREATE INDEX defindex ON tblUserDetailedLog (DateField, ServerName, UserName, UserHost, AppName, CheckedOutDate,LicHandle) WITH PRIMARY"

            createCmd.ExecuteNonQuery()
        Catch e As Exception
            Try
                Try
                    createCmd.CommandText = "ALTER TABLE tblUserDetailedLog ADD COLUMN LicHandle INTEGER"

                    createCmd.ExecuteNonQuery()
                Catch ex As Exception

                End Try
                Try
                    createCmd.CommandText = "ALTER TABLE tblUserDetailedLog ADD COLUMN Licenses INTEGER"

                    createCmd.ExecuteNonQuery()
                Catch ex As Exception

                End Try
                Try
                    createCmd.CommandText = "ALTER TABLE tblUserDetailedLog ADD COLUMN ID COUNTER"

                    createCmd.ExecuteNonQuery()
                Catch ex As Exception

                End Try
                Try
                    createCmd.CommandText = "ALTER TABLE tblUserDetailedLog ADD COLUMN ProjectID INTEGER"

                    createCmd.ExecuteNonQuery()
                Catch ex As Exception

                End Try

                ' The index is dropped and created again with the same definition after the
                ' columns are added. If the DROP fails, the CREATE in the same Try is skipped as
                ' well.
                createCmd.CommandText = "DROP INDEX defindex ON tblUserDetailedLog"
                createCmd.ExecuteNonQuery()
                createCmd.CommandText = "CREATE INDEX defindex ON tblUserDetailedLog (DateField, ServerName, UserName, UserHost, AppName, CheckedOutDate,LicHandle) WITH PRIMARY"
                createCmd.ExecuteNonQuery()

            Catch ex As Exception

            End Try
        End Try
    End Sub

    ''' <summary>
    ''' No column is NOT NULL and no index is created, so this table accepts any row that
    ''' MDBPutLogTablePrev writes, including repeated ones.
    ''' </summary>
    Sub ADO_create_tblUserDetailedLogPrev(ByVal cnn1 As System.Data.OleDb.OleDbConnection)
        Dim createCmd As New System.Data.OleDb.OleDbCommand

        createCmd.Connection = cnn1

        Try
            ' LicenseSystem is the key that MDBPutLogTablePrev and MDBClearLogTablePrev delete by,
            ' and CheckedOutDateOrg is filled from the snapshot date when rows are written.
            createCmd.CommandText = "CREATE TABLE tblUserDetailedLogPrev (ServerName nvarchar(100) WITH COMPRESSION, UserName nvarchar(100) WITH COMPRESSION, UserHost nvarchar(100) WITH COMPRESSION, AppName nvarchar(100) WITH COMPRESSION, DateField date, LingerDate date, CheckedOutDate date, LicHandle INTEGER, Licenses INTEGER, CheckedOutDateOrg date, LicenseSystem nvarchar(100) WITH COMPRESSION, ProjectID INTEGER)"

            createCmd.ExecuteNonQuery()


        Catch e As Exception
            ' On an existing table, LicenseSystem and ProjectID are each added in a separate Try,
            ' so a table that already has one of them still gets the other.
            Try
                createCmd.CommandText = "ALTER TABLE tblUserDetailedLogPrev ADD LicenseSystem nvarchar(100) WITH COMPRESSION"

                createCmd.ExecuteNonQuery()
            Catch ex As Exception

            End Try
            Try
                createCmd.CommandText = "ALTER TABLE tblUserDetailedLogPrev ADD COLUMN ProjectID INTEGER"

                createCmd.ExecuteNonQuery()
            Catch ex As Exception

            End Try
        End Try
    End Sub


    ''' <summary>
    ''' AppGroupName is the primary key; MaxLic is an optional integer limit per group.
    ''' </summary>
    Sub ADO_create_tblAppGroups(ByVal cnn1 As System.Data.OleDb.OleDbConnection)
        Dim createCmd As New System.Data.OleDb.OleDbCommand

        createCmd.Connection = cnn1

        Try
            createCmd.CommandText = "CREATE TABLE tblAppGroups (AppGroupName nvarchar(100) WITH COMPRESSION NOT NULL,Description nvarchar(255) WITH COMPRESSION,MaxLic INTEGER)"

            createCmd.ExecuteNonQuery()
            createCmd.CommandText = "CREATE INDEX PrimaryKey ON tblAppGroups (AppGroupName) WITH PRIMARY"

            createCmd.ExecuteNonQuery()
        Catch e As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Junction rows pair a group with an application. The two-column primary key allows one
    ''' application in many groups but never the same pair twice.
    ''' </summary>
    Sub ADO_create_tblAppGroupsJunction(ByVal cnn1 As System.Data.OleDb.OleDbConnection)
        Dim createCmd As New System.Data.OleDb.OleDbCommand

        createCmd.Connection = cnn1

        Try
            createCmd.CommandText = "CREATE TABLE tblAppGroupsJunction (AppGroupName nvarchar(100) WITH COMPRESSION NOT NULL,AppName nvarchar(100) WITH COMPRESSION NOT NULL)"

            createCmd.ExecuteNonQuery()
            createCmd.CommandText = "CREATE INDEX PrimaryKey ON tblAppGroupsJunction (AppGroupName,AppName) WITH PRIMARY"

            createCmd.ExecuteNonQuery()
        Catch e As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Same layout as tblAppGroups, but for groups of servers.
    ''' </summary>
    Sub ADO_create_tblServerGroups(ByVal cnn1 As System.Data.OleDb.OleDbConnection)
        Dim createCmd As New System.Data.OleDb.OleDbCommand

        createCmd.Connection = cnn1

        Try
            createCmd.CommandText = "CREATE TABLE tblServerGroups (ServerGroupName nvarchar(100) WITH COMPRESSION NOT NULL,Description nvarchar(255) WITH COMPRESSION,MaxLic INTEGER)"

            createCmd.ExecuteNonQuery()
            createCmd.CommandText = "CREATE INDEX PrimaryKey ON tblServerGroups (ServerGroupName) WITH PRIMARY"

            createCmd.ExecuteNonQuery()
        Catch e As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Junction of server groups and server names, with the pair as primary key.
    ''' </summary>
    Sub ADO_create_tblServerGroupsJunction(ByVal cnn1 As System.Data.OleDb.OleDbConnection)
        Dim createCmd As New System.Data.OleDb.OleDbCommand

        createCmd.Connection = cnn1

        Try
            createCmd.CommandText = "CREATE TABLE tblServerGroupsJunction (ServerGroupName nvarchar(100) WITH COMPRESSION NOT NULL,ServerName nvarchar(100) WITH COMPRESSION NOT NULL)"

            createCmd.ExecuteNonQuery()
            createCmd.CommandText = "CREATE INDEX PrimaryKey ON tblServerGroupsJunction (ServerGroupName,ServerName) WITH PRIMARY"

            createCmd.ExecuteNonQuery()
        Catch e As Exception

        End Try

    End Sub

    ''' <summary>
    ''' No key or index is created, so the same wildcard can be stored repeatedly; ItemType is
    ''' limited to 10 characters.
    ''' </summary>
    Sub ADO_create_tblWildcard(ByVal cnn1 As System.Data.OleDb.OleDbConnection)
        Dim createCmd As New System.Data.OleDb.OleDbCommand

        createCmd.Connection = cnn1

        Try
            createCmd.CommandText = "CREATE TABLE tblWildcard (ItemType nvarchar(10) WITH COMPRESSION NOT NULL,Wildcard nvarchar(100) WITH COMPRESSION NOT NULL,ItemGroup nvarchar(100) WITH COMPRESSION NOT NULL)"

            createCmd.ExecuteNonQuery()

        Catch e As Exception

        End Try

    End Sub



    ''' <summary>
    ''' The three statements share one Try. If tblProjects already exists, neither index is created
    ''' again.
    ''' </summary>
    Sub ADO_create_tblProjects(ByVal cnn1 As System.Data.OleDb.OleDbConnection)
        Dim createCmd As New System.Data.OleDb.OleDbCommand

        createCmd.Connection = cnn1

        Try
            ' AUTOINCREMENT gives ProjectID its values, and IsActive defaults to 1 for rows
            ' inserted without it.
            createCmd.CommandText = "CREATE TABLE tblProjects (ProjectID AUTOINCREMENT,Project nvarchar(50) WITH COMPRESSION NOT NULL,IsActive smallint DEFAULT 1)"
            createCmd.ExecuteNonQuery()

            createCmd.CommandText = "CREATE INDEX PrimaryID ON tblProjects (ProjectID) WITH PRIMARY"
            createCmd.ExecuteNonQuery()

            ' The unique index on Project rejects a second project with the same name, while
            ' ProjectID stays the primary key.
            createCmd.CommandText = "CREATE INDEX unique ON tblProjects (Project) WITH UNIQUE"
            createCmd.ExecuteNonQuery()
        Catch e As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Each column is added in its own Try, so on a table that already has some of them only the
    ''' missing ones are added and the rest fail silently.
    ''' </summary>
    Sub ADO_AppendTo_tblAppName(ByVal cnn1 As System.Data.OleDb.OleDbConnection)
        Dim alterCmd As New System.Data.OleDb.OleDbCommand

        alterCmd.Connection = cnn1

        ' Every ALTER here changes the structure of the shared tblAppName that the log writers
        ' insert into, so adding a NOT NULL column without a default would make those inserts
        ' fail.
        Try
            alterCmd.CommandText = "ALTER TABLE tblAppName ADD COLUMN EmailNotificationLicensesMax INTEGER"
            alterCmd.ExecuteNonQuery()
        Catch ex As Exception
        End Try
        Try
            alterCmd.CommandText = "ALTER TABLE tblAppName ADD COLUMN EmailNotificationDenials YESNO"
            alterCmd.ExecuteNonQuery()
        Catch ex As Exception
        End Try
        Try
            alterCmd.CommandText = "ALTER TABLE tblAppName ADD COLUMN MaxLic INTEGER"
            alterCmd.ExecuteNonQuery()
        Catch ex As Exception
        End Try
        Try
            alterCmd.CommandText = "ALTER TABLE tblAppName ADD COLUMN PriceFactorPerHour REAL"
            alterCmd.ExecuteNonQuery()
        Catch ex As Exception
        End Try
        Try
            alterCmd.CommandText = "ALTER TABLE tblAppName ADD COLUMN DisplayAsUser YESNO DEFAULT 0"
            alterCmd.ExecuteNonQuery()
        Catch ex As Exception
        End Try
        ' AppName and Description are widened to TEXT(255). The UPDATE below then strips leading
        ' and trailing blanks from the stored values, so names that differed only by padding now
        ' compare equal.
        Try
            alterCmd.CommandText = "ALTER TABLE tblAppName ALTER COLUMN AppName TEXT(255);"
            alterCmd.ExecuteNonQuery()
        Catch ex As Exception
        End Try
        Try
            alterCmd.CommandText = "ALTER TABLE tblAppName ALTER COLUMN Description TEXT(255);"
            alterCmd.ExecuteNonQuery()
        Catch ex As Exception
        End Try
        Try
            ' The UPDATE has no WHERE clause and runs on every call, so all rows are trimmed each
            ' time.
            alterCmd.CommandText = "UPDATE tblAppName SET tblAppName.AppName = Trim([AppName]), tblAppName.Description = Trim([Description]);"
            alterCmd.ExecuteNonQuery()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Adds MaxLic and EmailNotificationPing to tblServerNames; each ALTER fails silently when the
    ''' column already exists.
    ''' </summary>
    Sub ADO_AppendTo_tblServerNames(ByVal cnn1 As System.Data.OleDb.OleDbConnection)
        Dim alterCmd As New System.Data.OleDb.OleDbCommand

        alterCmd.Connection = cnn1

        Try
            alterCmd.CommandText = "ALTER TABLE tblServerNames ADD COLUMN MaxLic INTEGER"
            alterCmd.ExecuteNonQuery()
        Catch ex As Exception
        End Try
        Try
            alterCmd.CommandText = "ALTER TABLE tblServerNames ADD COLUMN EmailNotificationPing YESNO"
            alterCmd.ExecuteNonQuery()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Despite the routine's name, two tables are upgraded: tblGroups and tblHostGroups each get a
    ''' MaxLic column in their own Try.
    ''' </summary>
    Sub ADO_AppendTo_tblGroups(ByVal cnn1 As System.Data.OleDb.OleDbConnection)
        Dim alterCmd As New System.Data.OleDb.OleDbCommand

        alterCmd.Connection = cnn1

        Try
            alterCmd.CommandText = "ALTER TABLE tblGroups ADD COLUMN MaxLic INTEGER"
            alterCmd.ExecuteNonQuery()
        Catch ex As Exception
        End Try

        Try
            alterCmd.CommandText = "ALTER TABLE tblHostGroups ADD COLUMN MaxLic INTEGER"
            alterCmd.ExecuteNonQuery()
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Changes the MaxLic, UsedLic and Linger columns of the log table to INTEGER whenever the
    ''' schema reports another data type, so that MDB_AddToLog can store values up to its clamp.
    ''' </summary>
    Sub ADO_Update_Log(ByVal cnn1 As System.Data.OleDb.OleDbConnection)

        Dim alterCmd As New System.Data.OleDb.OleDbCommand
        alterCmd.Connection = cnn1

        Try
            ' The restriction array is catalog, schema, table and column; only the table is given,
            ' so one row is returned for each column of log.
            Dim tblSchema As DataTable = cnn1.GetOleDbSchemaTable(System.Data.OleDb.OleDbSchemaGuid.Columns, New Object() {Nothing, Nothing, "log", Nothing})

            For iZaehler As Integer = 0 To tblSchema.Rows.Count - 1
                ' DATA_TYPE holds an OLE DB type code, and with Option Strict Off it is compared
                ' late-bound with the OleDbType enum value. Columns that are already Integer are
                ' left alone, so calling this again does nothing.
                If tblSchema.Rows(iZaehler)("COLUMN_NAME").ToString = "MaxLic" AndAlso tblSchema.Rows(iZaehler)("DATA_TYPE") <> System.Data.OleDb.OleDbType.Integer Then
                    alterCmd.CommandText = "ALTER TABLE log ALTER COLUMN MaxLic INTEGER"
                    alterCmd.ExecuteNonQuery()
                End If
                If tblSchema.Rows(iZaehler)("COLUMN_NAME").ToString = "UsedLic" AndAlso tblSchema.Rows(iZaehler)("DATA_TYPE") <> System.Data.OleDb.OleDbType.Integer Then
                    alterCmd.CommandText = "ALTER TABLE log ALTER COLUMN UsedLic INTEGER"
                    alterCmd.ExecuteNonQuery()
                End If
                If tblSchema.Rows(iZaehler)("COLUMN_NAME").ToString = "Linger" AndAlso tblSchema.Rows(iZaehler)("DATA_TYPE") <> System.Data.OleDb.OleDbType.Integer Then
                    alterCmd.CommandText = "ALTER TABLE log ALTER COLUMN Linger INTEGER"
                    alterCmd.ExecuteNonQuery()
                End If

            Next iZaehler
        Catch ex As OleDb.OleDbException
            ' Only an OleDbException is caught and shown to the user in a message box; columns
            ' converted before the failure keep their new type.
            MsgBox("The log table could not be updated: " & ex.ErrorCode & " " & ex.ToString, MsgBoxStyle.Exclamation)
        End Try

    End Sub

    ''' <summary>
    ''' Decides whether an application's usage is written: it returns the inverse of its NoLog flag.
    ''' </summary>
    Function MDB_LogFeature(ByVal cnn1 As OleDb.OleDbConnection, ByVal sAppName As String) As Boolean
        Dim tempCmd As New OleDb.OleDbCommand
        tempCmd.Connection = cnn1

        Try
            tempCmd.CommandText = "SELECT NoLog FROM tblAppName WHERE AppName='" & sAppName.Replace("'", "''") & "'"
            ' No matching row makes ExecuteScalar return Nothing, and CBool(Nothing) is False, so
            ' the result is True. A NULL NoLog cannot be converted, throws, and also yields True,
            ' so logging is the default.
            Return Not CBool(tempCmd.ExecuteScalar)
        Catch ex As Exception
            Return True
        End Try
    End Function


    ''' <summary>
    ''' Writes one checkout to tblUserDetailedLog, inside the caller's transaction, and then
    ''' registers the user, host, application and server names in their lookup tables.
    ''' </summary>
    Public Function MDB_AddDetailedUserLog(ByVal cnn1 As System.Data.OleDb.OleDbConnection, ByVal myTrans As System.Data.OleDb.OleDbTransaction, ByVal sServerName As String, ByVal sFeature As String, ByVal sUserName As String, ByVal sUserHost As String, ByVal dDateDateField As Date, ByVal dDateLingerDate As Date, ByVal dDateCheckedOutDate As Date, ByVal sLicHandle As String, ByVal iMultLic As Integer) As Boolean
        ' Nothing is written when the application's NoLog flag is set. MDB_LogFeature runs its
        ' query on a new command that has no transaction assigned.
        If MDB_LogFeature(cnn1, sFeature) = True Then
            Dim tempCmd As New OleDb.OleDbCommand
            tempCmd.Connection = cnn1
            ' The caller's transaction is attached so that the detail row and the lookup inserts
            ' commit or roll back together with the rest of the caller's work.
            tempCmd.Transaction = myTrans

            ' A linger date equal to the 1970 date is treated as no linger date: the first INSERT
            ' leaves LingerDate out, so the column stays NULL.
            If dDateLingerDate = #1/1/1970# Then
                Try
                    ' Dates are written as Jet # literals in invariant "yyyy-MM-dd HH:mm", so
                    ' seconds are dropped; for example, a time of 14:05:59 is stored as 14:05.
                    ' CLng(sLicHandle) throws when the handle is not numeric, and that is caught
                    ' below.
                    tempCmd.CommandText = "INSERT INTO tblUserDetailedLog (ServerName,UserName,UserHost,AppName,DateField,CheckedOutDate,LicHandle,Licenses) Values ('" & sServerName.Replace("'", "''") & "','" & sUserName.Replace("'", "''") & "','" & sUserHost.Replace("'", "''") & "','" & sFeature.Replace("'", "''") & "',#" & dDateDateField.ToString("yyyy-MM-dd HH:mm", Globalization.CultureInfo.InvariantCulture) & "#,#" & dDateCheckedOutDate.ToString("yyyy-MM-dd HH:mm", Globalization.CultureInfo.InvariantCulture) & "#," & CLng(sLicHandle) & "," & iMultLic & ")"
                    tempCmd.ExecuteNonQuery()
                Catch ex As Exception
                    ' Inside a Catch, Err.Number is taken from the caught exception. Only these
                    ' two numbers end the method with False; for any other failure the method goes
                    ' on to the lookup inserts.
                    If Err.Number = -2147467259 Or Err.Number = 5 Then
                        Return False
                    End If
                End Try

            Else
                Try
                    tempCmd.CommandText = "INSERT INTO tblUserDetailedLog (ServerName,UserName,UserHost,AppName,DateField,LingerDate,CheckedOutDate,LicHandle,Licenses) Values ('" & sServerName.Replace("'", "''") & "','" & sUserName.Replace("'", "''") & "','" & sUserHost.Replace("'", "''") & "','" & sFeature.Replace("'", "''") & "',#" & dDateDateField.ToString("yyyy-MM-dd HH:mm", Globalization.CultureInfo.InvariantCulture) & "#,#" & dDateLingerDate.ToString("yyyy-MM-dd HH:mm", Globalization.CultureInfo.InvariantCulture) & "#,#" & dDateCheckedOutDate.ToString("yyyy-MM-dd HH:mm", Globalization.CultureInfo.InvariantCulture) & "#," & CLng(sLicHandle) & "," & iMultLic & ")"
                    tempCmd.ExecuteNonQuery()
                Catch ex As Exception
                    If Err.Number = -2147467259 Or Err.Number = 5 Then
                        Return False
                    End If
                End Try

            End If
            ' Each name is inserted on its own. Where the lookup table has a key on the name, a
            ' second insert of the same name fails and is ignored, so these statements only add
            ' names not yet present.
            Try
                tempCmd.CommandText = "INSERT INTO tblUserDetails (UserName) Values ('" & sUserName.Replace("'", "''") & "')"
                tempCmd.ExecuteNonQuery()
            Catch ex As Exception
            End Try
            Try
                tempCmd.CommandText = "INSERT INTO tblHostDetails (HostName) Values ('" & sUserHost.Replace("'", "''") & "')"
                tempCmd.ExecuteNonQuery()
            Catch ex As Exception
            End Try
            Try
                tempCmd.CommandText = "INSERT INTO tblAppName (AppName) Values ('" & sFeature.Replace("'", "''") & "')"
                tempCmd.ExecuteNonQuery()
            Catch ex As Exception
            End Try
            Try
                tempCmd.CommandText = "INSERT INTO tblServerNames (ServerName) Values ('" & sServerName.Replace("'", "''") & "')"
                tempCmd.ExecuteNonQuery()
            Catch ex As Exception
            End Try
        End If
    End Function

    '*****************
    'Adds an entry to the log on sServerName Disc
    'Returns True *** Success *** False	*** Error
    '*****************
    Function MDB_AddToLog(ByVal cnn1 As System.Data.OleDb.OleDbConnection, ByVal sServerName As String, ByVal dDateTime As Date, ByVal sAppName As String, ByVal iMaxLic As Integer, ByVal iUsedLic As Integer, ByVal iLinger As Integer) As Boolean

        ' An empty application name leaves the function at once with its default result, False,
        ' and nothing is written.
        If sAppName = "" Then Exit Function

        'First Try to add the new features to the tables AppName and ServerNames
        Dim tempCmd As New System.Data.OleDb.OleDbCommand
        tempCmd.Connection = cnn1

        Dim bAdded As Boolean
        Try
            ' The insert doubles as an existence test: if it succeeds, the application is new and
            ' has no NoLog setting yet, so the check further down is skipped.
            tempCmd.CommandText = "INSERT INTO tblAppName (AppName) Values ('" & sAppName.Replace("'", "''") & "')"
            tempCmd.ExecuteNonQuery()
            bAdded = True
        Catch ex As Exception
            bAdded = False
        End Try
        Try
            tempCmd.CommandText = "INSERT INTO tblServerNames (ServerName) Values ('" & sServerName.Replace("'", "''") & "')"
            tempCmd.ExecuteNonQuery()
        Catch ex As Exception
        End Try

        'Do not write date 1/1/1970
        If dDateTime = #1/1/1970# Then
            MDB_AddToLog = True
            Exit Function
        End If

        ' bAdded holds the outcome of the app-name insert. NoLog is only read when the application
        ' already existed. A NULL NoLog throws on conversion and lets the row be logged.
        If bAdded = False Then
            Try
                tempCmd.CommandText = "SELECT NoLog FROM tblAppName WHERE AppName='" & sAppName.Replace("'", "''") & "'"
                If tempCmd.ExecuteScalar Then
                    Return False
                End If
            Catch ex As Exception
            End Try
        End If

        Try
            ' MaxLic is capped at 100000000; for example, 250000000 is stored as 100000000, which
            ' keeps the value within the log table's column range.
            If iMaxLic > 100000000 Then iMaxLic = 100000000
            ' [DateTime] is bracketed because the column name matches a reserved word. Date and
            ' time are truncated to the minute in a Jet # literal.
            tempCmd.CommandText = "INSERT INTO log (ServerName,[DateTime],AppName,MaxLic,UsedLic,Linger) Values ('" & sServerName.Replace("'", "''") & "',#" & dDateTime.ToString("yyyy-MM-dd HH:mm", Globalization.CultureInfo.InvariantCulture) & "#,'" & sAppName.Replace("'", "''") & "'," & iMaxLic & "," & iUsedLic & "," & iLinger & ")"
            tempCmd.ExecuteNonQuery()
        Catch ex As Exception
            ' These two error numbers make the method return False. Any other failure runs End and
            ' terminates the application.
            If Err.Number = -2147467259 Or Err.Number = 5 Then
                Return False
            Else
                End
            End If
        End Try

        MDB_AddToLog = True
    End Function

    ''' <summary>
    ''' Reloads every stored previous-snapshot row, of all license systems, into a DataTable with
    ''' the same columns as the live snapshot table, so the caller can compare the two.
    ''' </summary>
    Function MDBGetLogTablePrev(ByVal cnn1 As System.Data.OleDb.OleDbConnection) As DataTable
        Dim drLog As System.Data.OleDb.OleDbDataReader = Nothing
        Try
            Dim dtLogTable As New DataTable("LogTable")

            ' Columns added without a type are String columns. Licenses is therefore held as text,
            ' and the Put routines convert it back with CLng.
            dtLogTable.Columns.Add("PortAtServer")
            dtLogTable.Columns.Add("Server")
            dtLogTable.Columns.Add("Port")
            dtLogTable.Columns.Add("UserName")
            dtLogTable.Columns.Add("UserHost")
            dtLogTable.Columns.Add("Display")
            dtLogTable.Columns.Add("Feature")
            ' The date columns and LicHandle are typed, so DBNull from the database is kept as
            ' DBNull rather than converted; the Put routines test the dates for DBNull.
            dtLogTable.Columns.Add("SnapShotDate", System.Type.GetType("System.DateTime"))
            dtLogTable.Columns.Add("LingerDate", System.Type.GetType("System.DateTime"))
            dtLogTable.Columns.Add("CheckedOutDate", System.Type.GetType("System.DateTime"))
            dtLogTable.Columns.Add("LicHandle", System.Type.GetType("System.Int32"))
            ' Reserved is never assigned below, so it stays DBNull in every returned row.
            dtLogTable.Columns.Add("Reserved")
            dtLogTable.Columns.Add("LicenseType")
            dtLogTable.Columns.Add("Licenses")
            dtLogTable.Columns.Add("CheckedOutDateOrg", System.Type.GetType("System.DateTime"))
            dtLogTable.Columns.Add("LicenseSystem")

            Dim cmd1 As New OleDb.OleDbCommand
            cmd1.Connection = cnn1
            ' No WHERE clause is used: rows of every license system are returned, and the caller
            ' has to filter on the LicenseSystem column itself.
            cmd1.CommandText = "SELECT * FROM tblUserDetailedLogPrev"

            drLog = cmd1.ExecuteReader

            While drLog.Read
                Dim drLog_new As DataRow
                drLog_new = dtLogTable.NewRow

                ' PortAtServer, Port, Display and LicenseType are not stored in the
                ' previous-snapshot table and come back as empty strings.
                drLog_new.Item("PortAtServer") = ""
                drLog_new.Item("Port") = ""
                drLog_new.Item("Server") = drLog.Item("ServerName")
                drLog_new.Item("Feature") = drLog.Item("AppName")
                drLog_new.Item("SnapShotDate") = drLog.Item("DateField")
                drLog_new.Item("UserName") = drLog.Item("UserName")
                drLog_new.Item("UserHost") = drLog.Item("UserHost")
                drLog_new.Item("Display") = ""
                drLog_new.Item("CheckedOutDate") = drLog.Item("CheckedOutDate")
                drLog_new.Item("LingerDate") = drLog.Item("LingerDate")
                drLog_new.Item("LicHandle") = drLog.Item("LicHandle")
                drLog_new.Item("LicenseType") = ""
                drLog_new.Item("Licenses") = drLog.Item("Licenses")
                drLog_new.Item("CheckedOutDateOrg") = drLog.Item("CheckedOutDateOrg")
                drLog_new.Item("LicenseSystem") = drLog.Item("LicenseSystem")

                dtLogTable.Rows.Add(drLog_new)
            End While
            drLog.Close()

            Return dtLogTable

        Catch ex As Exception
            ' Any failure, including a missing LicenseSystem or CheckedOutDateOrg column, returns
            ' Nothing instead of a partial table. An open reader is closed so the connection is free.
            If drLog IsNot Nothing Then drLog.Close()
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Replaces the stored previous snapshot of one license system with the rows of dtLogTable, and
    ''' registers every name found in them in its lookup table.
    ''' </summary>
    Function MDBPutLogTablePrev(ByVal cnn1 As System.Data.OleDb.OleDbConnection, ByVal dtLogTable As DataTable, ByVal sLicenseSystem As String) As Boolean
        Dim tempcmd As New OleDb.OleDbCommand
        tempcmd.Connection = cnn1

        Try
            ' Jet accepts DELETE *. Only the previous rows of the caller's license system are
            ' removed, and rows of other systems are kept.
            tempcmd.CommandText = "DELETE * FROM tblUserDetailedLogPrev WHERE LicenseSystem=?"
            ' OleDb parameters are positional: the ? is filled by this parameter and its name is
            ' not used for matching.
            tempcmd.Parameters.AddWithValue("LicenseSystem", sLicenseSystem)
            tempcmd.ExecuteNonQuery()
            ' The parameters are cleared so that the concatenated INSERT statements that reuse
            ' this command carry no leftover parameter.
            tempcmd.Parameters.Clear()

            Dim iZaehler As Integer
            Dim dSnapShotDate As Date
            Dim dCheckedOutDateOrg As Date
            For iZaehler = 0 To dtLogTable.Rows.Count - 1
                ' A row without a snapshot date is stored with the current time instead.
                If IsDBNull(dtLogTable.Rows.Item(iZaehler).Item("SnapShotDate")) Then
                    dSnapShotDate = Now
                Else
                    dSnapShotDate = dtLogTable.Rows.Item(iZaehler).Item("SnapShotDate")
                End If
                ' CheckedOutDateOrg is written from the snapshot date, not from the row's own
                ' CheckedOutDateOrg column.
                dCheckedOutDateOrg = dSnapShotDate
                ' A NULL linger date, or the 1970 date, selects the INSERT without LingerDate. The
                ' second test is guarded by Not IsDBNull because the comparison would fail on
                ' DBNull.
                If IsDBNull(dtLogTable.Rows.Item(iZaehler).Item("LingerDate")) Or ((Not IsDBNull(dtLogTable.Rows.Item(iZaehler).Item("LingerDate"))) AndAlso dtLogTable.Rows.Item(iZaehler).Item("LingerDate") = #1/1/1970#) Then
                    Try
                        ' With Option Strict Off, .Replace on an Object item is late-bound, so a
                        ' DBNull UserName, UserHost or Feature throws here. The Catch then drops
                        ' only this row and the loop continues.
                        tempcmd.CommandText = "INSERT INTO tblUserDetailedLogPrev (ServerName,UserName,UserHost,AppName,DateField,CheckedOutDate,LicHandle,Licenses,CheckedOutDateOrg,LicenseSystem) Values ('" & dtLogTable.Rows.Item(iZaehler).Item("Server").ToString.Replace("'", "''") & "','" & dtLogTable.Rows.Item(iZaehler).Item("UserName").Replace("'", "''") & "','" & dtLogTable.Rows.Item(iZaehler).Item("UserHost").Replace("'", "''") & "','" & dtLogTable.Rows.Item(iZaehler).Item("Feature").Replace("'", "''") & "',#" & dSnapShotDate.ToString("yyyy-MM-dd HH:mm", Globalization.CultureInfo.InvariantCulture) & "#,#" & CDate(dtLogTable.Rows.Item(iZaehler).Item("CheckedOutDate")).ToString("yyyy-MM-dd HH:mm", Globalization.CultureInfo.InvariantCulture) & "#," & dtLogTable.Rows.Item(iZaehler).Item("LicHandle").ToString & "," & CLng(dtLogTable.Rows.Item(iZaehler).Item("Licenses")) & ",#" & dCheckedOutDateOrg.ToString("yyyy-MM-dd HH:mm", Globalization.CultureInfo.InvariantCulture) & "#,'" & dtLogTable.Rows.Item(iZaehler).Item("LicenseSystem").Replace("'", "''") & "')"

                        tempcmd.ExecuteNonQuery()
                    Catch ex As Exception

                    End Try
                Else
                    Try
                        tempcmd.CommandText = "INSERT INTO tblUserDetailedLogPrev (ServerName,UserName,UserHost,AppName,DateField,LingerDate,CheckedOutDate,LicHandle,Licenses,CheckedOutDateOrg,LicenseSystem) Values ('" & dtLogTable.Rows.Item(iZaehler).Item("Server").ToString.Replace("'", "''") & "','" & dtLogTable.Rows.Item(iZaehler).Item("UserName").Replace("'", "''") & "','" & dtLogTable.Rows.Item(iZaehler).Item("UserHost").Replace("'", "''") & "','" & dtLogTable.Rows.Item(iZaehler).Item("Feature").Replace("'", "''") & "',#" & dSnapShotDate.ToString("yyyy-MM-dd HH:mm", Globalization.CultureInfo.InvariantCulture) & "#,#" & CDate(dtLogTable.Rows.Item(iZaehler).Item("LingerDate")).ToString("yyyy-MM-dd HH:mm", Globalization.CultureInfo.InvariantCulture) & "#,#" & CDate(dtLogTable.Rows.Item(iZaehler).Item("CheckedOutDate")).ToString("yyyy-MM-dd HH:mm", Globalization.CultureInfo.InvariantCulture) & "#," & dtLogTable.Rows.Item(iZaehler).Item("LicHandle").ToString & "," & CLng(dtLogTable.Rows.Item(iZaehler).Item("Licenses")) & ",#" & dCheckedOutDateOrg.ToString("yyyy-MM-dd HH:mm", Globalization.CultureInfo.InvariantCulture) & "#,'" & dtLogTable.Rows.Item(iZaehler).Item("LicenseSystem").Replace("'", "''") & "')"

                        tempcmd.ExecuteNonQuery()
                    Catch ex As Exception

                    End Try

                End If

                ' The four lookup inserts run for every row, whether or not its log insert
                ' succeeded; names already present fail where a key exists and are ignored.
                Try
                    tempcmd.CommandText = "INSERT INTO tblUserDetails (UserName) Values ('" & dtLogTable.Rows.Item(iZaehler).Item("UserName").Replace("'", "''") & "')"
                    tempcmd.ExecuteNonQuery()
                Catch ex As Exception

                End Try
                Try
                    tempcmd.CommandText = "INSERT INTO tblHostDetails (HostName) Values ('" & dtLogTable.Rows.Item(iZaehler).Item("UserHost").Replace("'", "''") & "')"
                    tempcmd.ExecuteNonQuery()
                Catch ex As Exception

                End Try
                Try
                    tempcmd.CommandText = "INSERT INTO tblAppName (AppName) Values ('" & dtLogTable.Rows.Item(iZaehler).Item("Feature").Replace("'", "''") & "')"
                    tempcmd.ExecuteNonQuery()
                Catch ex As Exception

                End Try
                Try
                    tempcmd.CommandText = "INSERT INTO tblServerNames (ServerName) Values ('" & dtLogTable.Rows.Item(iZaehler).Item("Server").Replace("'", "''") & "')"
                    tempcmd.ExecuteNonQuery()
                Catch ex As Exception

                End Try
            Next

        Catch e As Exception

        End Try
    End Function

    ' Removes the stored open checkouts of one license system, as MDBPutLogTablePrev does before
    ' it writes.
    Function MDBClearLogTablePrev(ByVal cnn1 As System.Data.OleDb.OleDbConnection, ByVal sLicenseSystem As String) As Boolean
        Dim tempcmd As New OleDb.OleDbCommand
        tempcmd.Connection = cnn1
        Try
            tempcmd.CommandText = "DELETE * FROM tblUserDetailedLogPrev WHERE LicenseSystem=?"
            tempcmd.Parameters.AddWithValue("LicenseSystem", sLicenseSystem)
            tempcmd.ExecuteNonQuery()
            Return True
        Catch e As Exception
        End Try
    End Function

    '*****************

    Function SQLServer_OpenDB(ByVal strConnString As String) As System.Data.SqlClient.SqlConnection
        ' Any failure to create or open the connection runs End and terminates the application, so
        ' a returned connection is always open.
        Dim ret As System.Data.SqlClient.SqlConnection
        Try
            ret = New System.Data.SqlClient.SqlConnection(strConnString)
            ret.Open()
        Catch ex As Exception
            End
        End Try

        Return ret
    End Function

    ''' <summary>
    ''' A failing Close, including on a Nothing connection, is swallowed.
    ''' </summary>
    Sub SQLServer_CloseDB(ByVal sqlConn As SqlConnection)
        Try
            sqlConn.Close()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Both statements share one Try. If DisplayAsUser already exists, the first ALTER fails and
    ''' the named default constraint is not attempted.
    ''' </summary>
    Sub SQLServer_AppendTo_tblAppName(ByVal sqlConn As SqlConnection)
        Dim sqlCmd As New SqlCommand
        sqlCmd.Connection = sqlConn

        Try
            ' In SQL Server, ADD with a DEFAULT clause attaches a default constraint with a
            ' generated name; the next statement tries to add one named
            ' DF_tblAppName_DisplayAsUser to the same column.
            sqlCmd.CommandText = "ALTER TABLE tblAppName ADD DisplayAsUser bit DEFAULT 0"
            sqlCmd.ExecuteNonQuery()

            sqlCmd.CommandText = "ALTER TABLE tblAppName ADD CONSTRAINT DF_tblAppName_DisplayAsUser  DEFAULT ((0)) FOR DisplayAsUser"
            sqlCmd.ExecuteNonQuery()

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Same columns as the Jet version, without compression; a failure because the table exists is
    ''' ignored.
    ''' </summary>
    Sub SQLServer_create_tblWildcard(ByVal sqlConn As SqlConnection)
        Dim sqlCmd As New SqlCommand
        sqlCmd.Connection = sqlConn

        Try
            sqlCmd.CommandText = "CREATE TABLE tblWildcard (ItemType nvarchar(10) NOT NULL,Wildcard nvarchar(100) NOT NULL,ItemGroup nvarchar(100) NOT NULL)"

            sqlCmd.ExecuteNonQuery()

        Catch e As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The unique index is created in a separate Try, so it is still tried when the table already
    ''' existed and the first block failed.
    ''' </summary>
    Sub SQLServer_create_tblProjects(ByVal sqlConn As SqlConnection)
        Dim sqlCmd As New SqlCommand
        sqlCmd.Connection = sqlConn

        Try
            ' ProjectID is an IDENTITY starting at 1 with a named primary key, and IsActive is NOT
            ' NULL with a default of 1 added by the next statement.
            sqlCmd.CommandText = "CREATE TABLE tblProjects (ProjectID int IDENTITY(1,1) NOT NULL CONSTRAINT PKeyMyId PRIMARY KEY,Project nvarchar(50) NOT NULL,IsActive smallint NOT NULL)"
            sqlCmd.ExecuteNonQuery()
            sqlCmd.CommandText = "ALTER TABLE tblProjects ADD  CONSTRAINT DF_tblProjects_IsActive  DEFAULT ((1)) FOR IsActive"
            sqlCmd.ExecuteNonQuery()
        Catch e As Exception

        End Try

        ' unique1 rejects a second project with the same name.
        Try
            sqlCmd.CommandText = "CREATE UNIQUE INDEX unique1 ON tblProjects (Project)"
            sqlCmd.ExecuteNonQuery()
        Catch e As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Adds ProjectID to tblUserDetailedLog; the error raised when the column exists is ignored.
    ''' </summary>
    Sub SQLServer_AppendTo_tblUserDetailedLog(ByVal sqlConn As SqlConnection)
        Dim sqlCmd As New SqlCommand
        sqlCmd.Connection = sqlConn

        Try
            sqlCmd.CommandText = "ALTER TABLE tblUserDetailedLog ADD ProjectID int"

            sqlCmd.ExecuteNonQuery()


        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Adds ProjectID to tblUserDetailedLogPrev; the error raised when the column exists is
    ''' ignored.
    ''' </summary>
    Sub SQLServer_AppendTo_tblUserDetailedLogPrev(ByVal sqlConn As SqlConnection)
        Dim sqlCmd As New SqlCommand
        sqlCmd.Connection = sqlConn

        Try
            sqlCmd.CommandText = "ALTER TABLE tblUserDetailedLogPrev ADD ProjectID int"

            sqlCmd.ExecuteNonQuery()


        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Adds MaxLic to tblHostGroups, then makes sure that tblGroups.GroupId and
    ''' tblHostGroups.HostGroupId are IDENTITY columns carrying the primary key.
    ''' </summary>
    Sub SQLServer_AppendTo_tblHostGroups(ByVal sqlConn As SqlConnection)

        Dim sqlCmd As New SqlCommand
        sqlCmd.Connection = sqlConn

        Try
            sqlCmd.CommandText = "ALTER TABLE tblHostGroups ADD MaxLic int"

            sqlCmd.ExecuteNonQuery()


        Catch ex As Exception

        End Try

        ' sys.identity_columns lists only identity columns, so no row here means GroupId is
        ' missing or is not an identity column.
        Try
            sqlCmd.CommandText = "SELECT [name] FROM [sys].[identity_columns] WHERE OBJECT_NAME([object_id]) = 'tblGroups' AND [name]='GroupId'"
            ' ExecuteScalar returns Nothing when no row matches. With Option Strict Off, a
            ' returned name compared with Nothing is compared with an empty string and gives
            ' False, so the rebuild is skipped.
            If sqlCmd.ExecuteScalar = Nothing Then
                Try
                    ' The primary key constraint must go before its column can be dropped; each
                    ' step has its own Try, so a missing constraint or column does not stop the
                    ' following steps.
                    sqlCmd.CommandText = "Alter Table tblGroups Drop CONSTRAINT PK_tblGroups"
                    sqlCmd.ExecuteNonQuery()
                Catch ex As Exception

                End Try

                Try
                    sqlCmd.CommandText = "Alter Table tblGroups Drop Column GroupId"
                    sqlCmd.ExecuteNonQuery()
                Catch ex As Exception

                End Try

                Try
                    ' Adding an IDENTITY column to a table that already has rows numbers those
                    ' rows from 1 upward in steps of 1, so every existing group gets a key.
                    sqlCmd.CommandText = "ALTER TABLE tblGroups ADD GroupId int IDENTITY(1,1) NOT NULL"

                    sqlCmd.ExecuteNonQuery()
                Catch ex As Exception

                End Try
                Try
                    ' WITH NOCHECK skips validation of existing rows, and the clustered primary
                    ' key is rebuilt on the new GroupId column.
                    sqlCmd.CommandText = "ALTER TABLE tblGroups WITH NOCHECK ADD CONSTRAINT PK_tblGroups PRIMARY KEY CLUSTERED (GroupId ASC) WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ON [PRIMARY]"

                    sqlCmd.ExecuteNonQuery()
                Catch ex As Exception

                End Try
            End If
        Catch e As Exception

        End Try

        ' The same four-step rebuild as for tblGroups, applied to HostGroupId of tblHostGroups.
        Try
            sqlCmd.CommandText = "SELECT [name] FROM [sys].[identity_columns] WHERE OBJECT_NAME([object_id]) = 'tblHostGroups' AND [name]='HostGroupId'"
            If sqlCmd.ExecuteScalar = Nothing Then
                Try
                    sqlCmd.CommandText = "Alter Table tblHostGroups Drop CONSTRAINT PK_tblHostGroups"
                    sqlCmd.ExecuteNonQuery()
                Catch ex As Exception

                End Try
                Try
                    sqlCmd.CommandText = "Alter Table tblHostGroups Drop Column HostGroupId"
                    sqlCmd.ExecuteNonQuery()
                Catch ex As Exception

                End Try
                Try
                    sqlCmd.CommandText = "ALTER TABLE tblHostGroups ADD HostGroupId int IDENTITY(1,1) NOT NULL"

                    sqlCmd.ExecuteNonQuery()
                Catch ex As Exception
                End Try
                Try
                    sqlCmd.CommandText = "ALTER TABLE tblHostGroups WITH NOCHECK ADD CONSTRAINT PK_tblHostGroups PRIMARY KEY CLUSTERED (HostGroupId ASC) WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ON [PRIMARY]"

                    sqlCmd.ExecuteNonQuery()
                Catch ex As Exception
                End Try
            End If
        Catch e As Exception

        End Try

    End Sub
    ''' <summary>
    ''' SQL Server twin of MDB_LogFeature: it returns the inverse of the application's NoLog flag.
    ''' </summary>
    Function SQLServer_LogFeature(ByVal sqlConn As SqlConnection, ByVal sAppName As String) As Boolean

        Dim tempCmd As New SqlCommand
        tempCmd.Connection = sqlConn

        Try
            tempCmd.CommandText = "SELECT NoLog FROM tblAppName WHERE AppName='" & sAppName.Replace("'", "''") & "'"
            ' A missing row gives Nothing, which CBool turns into False, so the result is True. A
            ' NULL NoLog throws and also returns True.
            Return Not CBool(tempCmd.ExecuteScalar)
        Catch ex As Exception
            Return True
        End Try

    End Function

    ''' <summary>
    ''' Adds the two IP address columns to an older tblHostDetails; each ALTER is ignored when the
    ''' column already exists.
    ''' </summary>
    Sub ADO_AppendTo_tblHostDetails(ByVal cnn1 As OleDb.OleDbConnection)
        Dim alterCmd As New System.Data.OleDb.OleDbCommand

        alterCmd.Connection = cnn1

        Try
            alterCmd.CommandText = "ALTER TABLE tblHostDetails ADD COLUMN HostIPv4 nvarchar(15) WITH COMPRESSION"
            alterCmd.ExecuteNonQuery()
        Catch ex As Exception
        End Try
        Try
            alterCmd.CommandText = "ALTER TABLE tblHostDetails ADD COLUMN HostIPv6 nvarchar(39) WITH COMPRESSION"
            alterCmd.ExecuteNonQuery()
        Catch ex As Exception
        End Try


    End Sub
    ''' <summary>
    ''' Sets HostIPv4 and HostIPv6 to the same 15 and 39 character sizes used by the Jet schema.
    ''' </summary>
    Sub SQLServer_AppendTo_tblHostDetails(ByVal sqlConn As SqlClient.SqlConnection)
        Dim tempcmd As New System.Data.SqlClient.SqlCommand
        tempcmd.Connection = sqlConn

        Try
            tempcmd.CommandText = "ALTER TABLE tblHostDetails ALTER COLUMN HostIPv4 nvarchar(15)"
            tempcmd.ExecuteNonQuery()

            tempcmd.CommandText = "ALTER TABLE tblHostDetails ALTER COLUMN HostIPv6 nvarchar(39)"
            tempcmd.ExecuteNonQuery()

        Catch ex As System.Data.OleDb.OleDbException
        End Try
    End Sub

    ''' <summary>
    ''' Creates the UserDetailedLogTemp work table, the SamplingInterval table and three indexes on
    ''' the work table. Each statement has its own Try, so calling this on an existing database only
    ''' adds what is missing.
    ''' </summary>
    Sub SQLServer_create_UserDetailedLogTemp(ByVal sqlConn As SqlConnection)
        Dim sqlCmd As New SqlCommand
        sqlCmd.Connection = sqlConn

        Try
            ' When the table already exists, this CREATE fails and the Catch adds ProjectID
            ' instead, which is itself ignored when the column is already there.
            sqlCmd.CommandText = "CREATE TABLE UserDetailedLogTemp (ServerName nvarchar(100) NULL, UserName nvarchar(100) NULL, UserHost nvarchar(100) NULL, AppName nvarchar(100) NULL, DateField datetime NULL, LingerValue int NULL, Licenses int NULL, ID int NULL, ProjectID int NULL)"

            sqlCmd.ExecuteNonQuery()

        Catch e As Exception
            Try
                sqlCmd.CommandText = "ALTER TABLE UserDetailedLogTemp ADD ProjectID int NULL"

                sqlCmd.ExecuteNonQuery()

            Catch ex As Exception

            End Try
        End Try

        Try

            ' SamplingInterval holds a single nullable integer column.
            sqlCmd.CommandText = "CREATE TABLE SamplingInterval (SamplingInterval int NULL)"

            sqlCmd.ExecuteNonQuery()

        Catch e As Exception

        End Try

        ' IDIndex indexes the ID column alone; IX_UserDetailedLogTemp below covers the seven
        ' grouping columns in order.
        Try

            sqlCmd.CommandText = "CREATE NONCLUSTERED INDEX [IDIndex] ON [dbo].[UserDetailedLogTemp] ([ID])"

            sqlCmd.ExecuteNonQuery()

        Catch e As Exception

        End Try

        Try

            sqlCmd.CommandText = "CREATE NONCLUSTERED INDEX [IX_UserDetailedLogTemp] ON [dbo].[UserDetailedLogTemp] ([ServerName] ASC,[AppName] ASC,[DateField] ASC,[Licenses] ASC,[LingerValue] ASC,[UserHost] ASC,[UserName] ASC)"

            sqlCmd.ExecuteNonQuery()

        Catch e As Exception

        End Try

        Try

            ' groupindex is keyed on DateField and includes the other columns, so a query filtered
            ' by date can be answered from the index without reading the table.
            sqlCmd.CommandText = "CREATE NONCLUSTERED INDEX [groupindex] ON [dbo].[UserDetailedLogTemp] ([DateField]) INCLUDE ([ServerName],[UserName],[UserHost],[AppName],[LingerValue],[Licenses],[ProjectID])"

            sqlCmd.ExecuteNonQuery()

        Catch e As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Writes one checkout to tblUserDetailedLog through the caller's command, and so on the
    ''' caller's connection and transaction, then adds the user, host, application and server names
    ''' to their lookup tables. Each bxxxEmpty flag tells whether that lookup table is empty.
    ''' </summary>
    Public Function SQLServer_AddDetailedUserLog(ByVal sqlConn As SqlConnection, ByVal sqlCmd As SqlCommand, ByVal sServerName As String, ByVal sFeature As String, ByVal sUserName As String, ByVal sUserHost As String, ByVal dDateDateField As Date, ByVal dDateLingerDate As Date, ByVal dDateCheckedOutDate As Date, ByVal sLicHandle As String, ByVal iMultLic As Integer, ByVal btblUserDetailsEmpty As Boolean, ByVal btblHostDetailsEmpty As Boolean, ByVal btblAppNameEmpty As Boolean, ByVal btblServerNamesEmpty As Boolean) As Boolean
        ' SQLServer_LogFeature runs on a new command, so it has no transaction of the caller's;
        ' when it fails for any reason it returns True, and the row is written.
        If SQLServer_LogFeature(sqlConn, sFeature) = True Then
            Try
                Dim sTempToInsert As String
                ' The 1970 linger date means no linger date: this INSERT leaves LingerDate out so
                ' the column stays NULL.
                If dDateLingerDate = #1/1/1970# Then
                    Try
                        ' SET LANGUAGE us_english runs in the same batch so that the date strings
                        ' are read as year-month-day; under a language with day-month order,
                        ' '…-03-04' would be read with month and day swapped. Seconds are dropped
                        ' by the format.
                        sqlCmd.CommandText = "SET LANGUAGE us_english; INSERT INTO tblUserDetailedLog (ServerName,UserName,UserHost,AppName,DateField,CheckedOutDate,LicHandle,Licenses) Values ('" & sServerName.Replace("'", "''") & "','" & sUserName.Replace("'", "''") & "','" & sUserHost.Replace("'", "''") & "','" & sFeature.Replace("'", "''") & "','" & dDateDateField.ToString("yyyy-MM-dd HH:mm", Globalization.CultureInfo.InvariantCulture) & "','" & dDateCheckedOutDate.ToString("yyyy-MM-dd HH:mm", Globalization.CultureInfo.InvariantCulture) & "'," & CLng(sLicHandle) & "," & iMultLic & ")"
                        sqlCmd.ExecuteNonQuery()
                    Catch sqlEx As SqlException
                        ' Error numbers 2627 and 2601 are duplicate-key errors. The same snapshot
                        ' row arriving twice is dropped silently; every other failure of this
                        ' insert is written to the error log.
                        If sqlEx.Number = 2627 Or sqlEx.Number = 2601 Then ' Cannot insert duplicate key in object . The duplicate key value is (<Value>).
                            'ignore, data already in database
                        Else
                            ErrLog(Now & " Error in SQLServer_AddDetailedUserLog: " & sqlEx.ToString)
                        End If
                    Catch ex As Exception
                        ErrLog(Now & " Error in SQLServer_AddDetailedUserLog: " & ex.ToString)
                    End Try
                Else
                    Try
                        sqlCmd.CommandText = "SET LANGUAGE us_english; INSERT INTO tblUserDetailedLog (ServerName,UserName,UserHost,AppName,DateField,LingerDate,CheckedOutDate,LicHandle,Licenses) Values ('" & sServerName.Replace("'", "''") & "','" & sUserName.Replace("'", "''") & "','" & sUserHost.Replace("'", "''") & "','" & sFeature.Replace("'", "''") & "','" & dDateDateField.ToString("yyyy-MM-dd HH:mm", Globalization.CultureInfo.InvariantCulture) & "','" & dDateLingerDate.ToString("yyyy-MM-dd HH:mm", Globalization.CultureInfo.InvariantCulture) & "','" & dDateCheckedOutDate.ToString("yyyy-MM-dd HH:mm", Globalization.CultureInfo.InvariantCulture) & "'," & CLng(sLicHandle) & "," & iMultLic & ")"
                        sqlCmd.ExecuteNonQuery()
                    Catch sqlEx As SqlException
                        If sqlEx.Number = 2627 Or sqlEx.Number = 2601 Then ' Cannot insert duplicate key in object . The duplicate key value is (<Value>).
                            'ignore, data already in database
                        Else
                            ErrLog(Now & " Error in SQLServer_AddDetailedUserLog: " & sqlEx.ToString)
                        End If
                    Catch ex As Exception
                        ErrLog(Now & " Error in SQLServer_AddDetailedUserLog: " & ex.ToString)
                    End Try
                End If
                ' The flags are passed ByVal, so setting one to False lasts only for this call;
                ' the next call gets whatever value the caller passes again.
                Try
                    sTempToInsert = sUserName.Replace("'", "''")
                    If btblUserDetailsEmpty = True Then
                        sqlCmd.CommandText = "INSERT INTO tblUserDetails (UserName) VALUES ('" & sTempToInsert & "')"
                        btblUserDetailsEmpty = False
                    Else
                        ' In an empty table, FROM tblUserDetails yields no row, so this INSERT …
                        ' SELECT would add nothing; that is why the empty case uses the plain
                        ' VALUES insert above. Otherwise TOP(1) produces one row only when the
                        ' name is not yet present.
                        sqlCmd.CommandText = "INSERT INTO tblUserDetails (UserName) SELECT TOP(1) '" & sTempToInsert & "' FROM tblUserDetails WHERE NOT EXISTS (SELECT 1 FROM tblUserDetails WHERE UserName='" & sTempToInsert & "')"
                    End If
                    sqlCmd.ExecuteNonQuery()
                Catch ex As Exception

                End Try
                Try
                    sTempToInsert = sUserHost.Replace("'", "''")
                    If btblHostDetailsEmpty = True Then
                        sqlCmd.CommandText = "INSERT INTO tblHostDetails (HostName) VALUES ('" & sTempToInsert & "')"
                        btblHostDetailsEmpty = False
                    Else
                        sqlCmd.CommandText = "INSERT INTO tblHostDetails (HostName) SELECT TOP(1) '" & sTempToInsert & "' FROM tblHostDetails WHERE NOT EXISTS (SELECT 1 FROM tblHostDetails WHERE HostName='" & sTempToInsert & "')"
                    End If
                    sqlCmd.ExecuteNonQuery()
                Catch ex As Exception

                End Try

                'Sollte eigentlich nicht mehr nötig sein. Alles ist bereits als AppName geloggt..
                Try
                    ' tblAppName rows are created with NoLog 0, so a newly seen application is
                    ' logged until the flag is changed.
                    sTempToInsert = sFeature.Replace("'", "''")
                    If btblAppNameEmpty = True Then
                        sqlCmd.CommandText = "INSERT INTO tblAppName (AppName,NoLog) VALUES ('" & sTempToInsert & "',0)"
                        btblAppNameEmpty = False
                    Else
                        sqlCmd.CommandText = "INSERT INTO tblAppName (AppName,NoLog) SELECT TOP(1) '" & sTempToInsert & "',0 FROM tblAppName WHERE NOT EXISTS (SELECT 1 FROM tblAppName WHERE AppName='" & sTempToInsert & "')"
                    End If
                    sqlCmd.ExecuteNonQuery()
                Catch sqlEx As SqlException
                    If sqlEx.Number = 2627 Or sqlEx.Number = 2601 Then ' Cannot insert duplicate key in object . The duplicate key value is (<Value>).
                        'ignore, data already in database
                    Else
                    End If
                Catch ex As Exception

                End Try
                Try
                    sTempToInsert = sServerName.Replace("'", "''")
                    If btblServerNamesEmpty = True Then
                        sqlCmd.CommandText = "INSERT INTO tblServerNames (ServerName) VALUES ('" & sTempToInsert & "')"
                        btblServerNamesEmpty = False
                    Else
                        sqlCmd.CommandText = "INSERT INTO tblServerNames (ServerName) SELECT TOP(1) '" & sTempToInsert & "' FROM tblServerNames WHERE NOT EXISTS (SELECT 1 FROM tblServerNames WHERE ServerName='" & sTempToInsert & "')"
                    End If
                    sqlCmd.ExecuteNonQuery()
                Catch sqlEx As SqlException
                    If sqlEx.Number = 2627 Or sqlEx.Number = 2601 Then ' Cannot insert duplicate key in object . The duplicate key value is (<Value>).
                        'ignore, data already in database
                    Else
                    End If
                Catch ex As Exception

                End Try

            Catch ex As Exception

            End Try
        End If
    End Function
    '*****************
    'Adds an entry to the log on sServerName Disc
    'Returns True *** Success *** False	*** Error
    '*****************
    Function SQLServer_AddToLog(ByVal sqlConn As SqlConnection, ByVal sServerName As String, ByVal dDateTime As Date, ByVal sAppName As String, ByVal iMaxLic As Integer, ByVal iUsedLic As Integer, ByVal iLinger As Integer) As Boolean

        ' An empty application name returns the default result False and writes nothing.
        If sAppName = "" Then Exit Function

        'First Try to add the new features to the tables AppName and ServerNames
        Dim tempCmd As New SqlCommand
        tempCmd.Connection = sqlConn

        Dim bAdded As Boolean
        Try
            ' NoLog is set to 0 explicitly; the insert also tests whether the application already
            ' existed, which the existing comments below rely on.
            tempCmd.CommandText = "INSERT INTO tblAppName (AppName,NoLog) Values ('" & sAppName.Replace("'", "''") & "',0)"
            tempCmd.ExecuteNonQuery()
            bAdded = True
        Catch sqlEx As SqlException
            bAdded = False
            If sqlEx.Number = 2627 Or sqlEx.Number = 2601 Then ' Cannot insert duplicate key in object . The duplicate key value is (<Value>).
                'ignore, data already in database
            Else
            End If
        Catch ex As Exception
            bAdded = False
        End Try
        Try
            tempCmd.CommandText = "INSERT INTO tblServerNames (ServerName) Values ('" & sServerName.Replace("'", "''") & "')"
            tempCmd.ExecuteNonQuery()
        Catch sqlEx As SqlException
            If sqlEx.Number = 2627 Or sqlEx.Number = 2601 Then ' Cannot insert duplicate key in object . The duplicate key value is (<Value>).
                'ignore, data already in database
            Else
            End If
        Catch ex As Exception
        End Try

        'Do not write date 1/1/1970
        If dDateTime = #1/1/1970# Then
            SQLServer_AddToLog = True
            Exit Function
        End If

        ' bAdded reflects the app-name insert. NoLog is checked only when that insert failed. A
        ' NULL NoLog throws, and the row is then logged.
        If bAdded = False Then
            Try
                tempCmd.CommandText = "SELECT NoLog FROM tblAppName WHERE AppName='" & sAppName.Replace("'", "''") & "'"
                If tempCmd.ExecuteScalar Then
                    Return False
                End If
            Catch ex As Exception
            End Try
        End If

        Try
            ' MaxLic is capped at 100000000; a reported 250000000 is stored as 100000000.
            If iMaxLic > 100000000 Then iMaxLic = 100000000
            ' us_english makes the 'yyyy-MM-dd HH:mm' strings parse as year-month-day regardless
            ' of the login's language; [DateTime] is bracketed because the column name matches a
            ' type name.
            tempCmd.CommandText = "SET LANGUAGE us_english; INSERT INTO log (ServerName,[DateTime],AppName,MaxLic,UsedLic,Linger) Values ('" & sServerName.Replace("'", "''") & "','" & dDateTime.ToString("yyyy-MM-dd HH:mm", Globalization.CultureInfo.InvariantCulture) & "','" & sAppName.Replace("'", "''") & "'," & iMaxLic & "," & iUsedLic & "," & iLinger & ")"
            tempCmd.ExecuteNonQuery()
        Catch sqlEx As SqlException
            ' A duplicate log row is ignored and the method still returns True. Any other
            ' SqlException is written to the error log, and the method returns False.
            If sqlEx.Number = 2627 Or sqlEx.Number = 2601 Then ' Cannot insert duplicate key in object . The duplicate key value is (<Value>).
                'ignore, data already in database
            Else
                ErrLog(Now & " Error in SQLServer_AddToLog: " & sqlEx.ToString)
                Return False
            End If
        Catch ex As Exception
            ' A non-SQL exception with one of these two error numbers returns False; any other
            ' exception runs End and terminates the application.
            If Err.Number = -2147467259 Or Err.Number = 5 Then
                Return False
            Else
                End
            End If
        End Try

        SQLServer_AddToLog = True
    End Function

    ''' <summary>
    ''' Reloads every stored previous-snapshot row, of all license systems, into the same column
    ''' layout as MDBGetLogTablePrev, with PortAtServer, Port, Display and LicenseType empty and
    ''' Reserved left DBNull.
    ''' </summary>
    Function SQLServer_GetLogTablePrev(ByVal sqlConn As SqlConnection) As DataTable
        Dim drLog As SqlDataReader = Nothing
        Try
            Dim dtLogTable As New DataTable("LogTable")

            dtLogTable.Columns.Add("PortAtServer")
            dtLogTable.Columns.Add("Server")
            dtLogTable.Columns.Add("Port")
            dtLogTable.Columns.Add("UserName")
            dtLogTable.Columns.Add("UserHost")
            dtLogTable.Columns.Add("Display")
            dtLogTable.Columns.Add("Feature")
            dtLogTable.Columns.Add("SnapShotDate", System.Type.GetType("System.DateTime"))
            dtLogTable.Columns.Add("LingerDate", System.Type.GetType("System.DateTime"))
            dtLogTable.Columns.Add("CheckedOutDate", System.Type.GetType("System.DateTime"))
            dtLogTable.Columns.Add("LicHandle", System.Type.GetType("System.Int32"))
            dtLogTable.Columns.Add("Reserved")
            dtLogTable.Columns.Add("LicenseType")
            dtLogTable.Columns.Add("Licenses")
            dtLogTable.Columns.Add("CheckedOutDateOrg", System.Type.GetType("System.DateTime"))
            dtLogTable.Columns.Add("LicenseSystem")

            Dim cmd1 As New SqlCommand
            cmd1.Connection = sqlConn
            ' No WHERE clause is used, so the caller receives the rows of every license system and
            ' has to filter on LicenseSystem.
            cmd1.CommandText = "SELECT * FROM tblUserDetailedLogPrev"

            drLog = cmd1.ExecuteReader

            While drLog.Read
                Dim drLog_new As DataRow
                drLog_new = dtLogTable.NewRow

                drLog_new.Item("PortAtServer") = ""
                drLog_new.Item("Port") = ""
                drLog_new.Item("Server") = drLog.Item("ServerName")
                drLog_new.Item("Feature") = drLog.Item("AppName")
                drLog_new.Item("SnapShotDate") = drLog.Item("DateField")
                drLog_new.Item("UserName") = drLog.Item("UserName")
                drLog_new.Item("UserHost") = drLog.Item("UserHost")
                drLog_new.Item("Display") = ""
                drLog_new.Item("CheckedOutDate") = drLog.Item("CheckedOutDate")
                drLog_new.Item("LingerDate") = drLog.Item("LingerDate")
                drLog_new.Item("LicHandle") = drLog.Item("LicHandle")
                drLog_new.Item("LicenseType") = ""
                drLog_new.Item("Licenses") = drLog.Item("Licenses")
                drLog_new.Item("CheckedOutDateOrg") = drLog.Item("CheckedOutDateOrg")
                drLog_new.Item("LicenseSystem") = drLog.Item("LicenseSystem")

                dtLogTable.Rows.Add(drLog_new)
            End While
            drLog.Close()

            Return dtLogTable

        Catch ex As Exception
            ' Any failure returns Nothing instead of a partial table. An open reader is closed so
            ' the connection is free.
            If drLog IsNot Nothing Then drLog.Close()
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Replaces one license system's previous-snapshot rows and registers their names, all inside
    ''' one transaction begun here. The mySQLTrans argument is overwritten at once and, being ByVal,
    ''' the caller's variable is not changed.
    ''' </summary>
    Function SQLServer_PutLogTablePrev(ByVal sqlConn As SqlConnection, ByVal mySQLTrans As SqlTransaction, ByVal dtLogTable As DataTable, ByVal sLicenseSystem As String) As Boolean
        Dim tempcmd As New SqlCommand
        tempcmd.Connection = sqlConn

        Try
            ' ReadUncommitted lets the emptiness probes and NOT EXISTS checks below run without
            ' waiting on locks held by other sessions.
            mySQLTrans = sqlConn.BeginTransaction(IsolationLevel.ReadUncommitted)
            tempcmd.Transaction = mySQLTrans
            ' Each probe returns the first column of one row, or Nothing when the table has no
            ' rows. The flags then choose between the plain VALUES insert and the INSERT … SELECT
            ' TOP(1) form, which adds nothing to an empty table.
            tempcmd.CommandText = "SELECT TOP(1) * FROM tblUserDetails"
            Dim btblUserDetailsEmpty As Boolean = (tempcmd.ExecuteScalar Is Nothing)
            tempcmd.CommandText = "SELECT TOP(1) * FROM tblHostDetails"
            Dim btblHostDetailsEmpty As Boolean = (tempcmd.ExecuteScalar Is Nothing)
            tempcmd.CommandText = "SELECT TOP(1) * FROM tblAppName"
            Dim btblAppNameEmpty As Boolean = (tempcmd.ExecuteScalar Is Nothing)
            tempcmd.CommandText = "SELECT TOP(1) * FROM tblServerNames"
            Dim btblServerNamesEmpty As Boolean = (tempcmd.ExecuteScalar Is Nothing)

            ' Only rows of this license system are deleted; rows stored for other systems stay in
            ' place.
            tempcmd.CommandText = "DELETE FROM tblUserDetailedLogPrev WHERE LicenseSystem=@LicenseSystem"
            tempcmd.Parameters.AddWithValue("@LicenseSystem", sLicenseSystem)
            tempcmd.ExecuteNonQuery()
            ' Cleared so the concatenated INSERT statements that reuse this command do not carry
            ' the @LicenseSystem parameter.
            tempcmd.Parameters.Clear()

            Dim iZaehler As Integer
            Dim dSnapShotDate As Date
            Dim dCheckedOutDateOrg As Date
            For iZaehler = 0 To dtLogTable.Rows.Count - 1
                If IsDBNull(dtLogTable.Rows.Item(iZaehler).Item("SnapShotDate")) Then
                    dSnapShotDate = Now
                Else
                    dSnapShotDate = dtLogTable.Rows.Item(iZaehler).Item("SnapShotDate")
                End If
                ' As in the Jet version, CheckedOutDateOrg is taken from the snapshot date, which
                ' is the current time when the row has none.
                dCheckedOutDateOrg = dSnapShotDate
                ' A DBNull linger date or the 1970 date selects the INSERT without LingerDate; the
                ' Not IsDBNull guard keeps the date comparison away from DBNull.
                If IsDBNull(dtLogTable.Rows.Item(iZaehler).Item("LingerDate")) Or ((Not IsDBNull(dtLogTable.Rows.Item(iZaehler).Item("LingerDate"))) AndAlso dtLogTable.Rows.Item(iZaehler).Item("LingerDate") = #1/1/1970#) Then
                    Try
                        tempcmd.CommandText = "SET LANGUAGE us_english; INSERT INTO tblUserDetailedLogPrev (ServerName,UserName,UserHost,AppName,DateField,CheckedOutDate,LicHandle,Licenses,CheckedOutDateOrg,LicenseSystem) Values ('" & dtLogTable.Rows.Item(iZaehler).Item("Server").ToString.Replace("'", "''") & "','" & dtLogTable.Rows.Item(iZaehler).Item("UserName").Replace("'", "''") & "','" & dtLogTable.Rows.Item(iZaehler).Item("UserHost").Replace("'", "''") & "','" & dtLogTable.Rows.Item(iZaehler).Item("Feature").Replace("'", "''") & "','" & dSnapShotDate.ToString("yyyy-MM-dd HH:mm", Globalization.CultureInfo.InvariantCulture) & "','" & CDate(dtLogTable.Rows.Item(iZaehler).Item("CheckedOutDate")).ToString("yyyy-MM-dd HH:mm", Globalization.CultureInfo.InvariantCulture) & "'," & dtLogTable.Rows.Item(iZaehler).Item("LicHandle").ToString & "," & CLng(dtLogTable.Rows.Item(iZaehler).Item("Licenses")) & ",'" & dCheckedOutDateOrg.ToString("yyyy-MM-dd HH:mm", Globalization.CultureInfo.InvariantCulture) & "','" & dtLogTable.Rows.Item(iZaehler).Item("LicenseSystem").Replace("'", "''") & "')"

                        tempcmd.ExecuteNonQuery()
                    Catch sqlEx As SqlException
                        If sqlEx.Number = 2627 Or sqlEx.Number = 2601 Then ' Cannot insert duplicate key in object . The duplicate key value is (<Value>).
                            'ignore, data already in database
                        Else
                        End If
                    Catch ex As Exception

                    End Try
                Else
                    Try
                        tempcmd.CommandText = "SET LANGUAGE us_english; INSERT INTO tblUserDetailedLogPrev (ServerName,UserName,UserHost,AppName,DateField,LingerDate,CheckedOutDate,LicHandle,Licenses,CheckedOutDateOrg,LicenseSystem) Values ('" & dtLogTable.Rows.Item(iZaehler).Item("Server").ToString.Replace("'", "''") & "','" & dtLogTable.Rows.Item(iZaehler).Item("UserName").Replace("'", "''") & "','" & dtLogTable.Rows.Item(iZaehler).Item("UserHost").Replace("'", "''") & "','" & dtLogTable.Rows.Item(iZaehler).Item("Feature").Replace("'", "''") & "','" & dSnapShotDate.ToString("yyyy-MM-dd HH:mm", Globalization.CultureInfo.InvariantCulture) & "','" & CDate(dtLogTable.Rows.Item(iZaehler).Item("LingerDate")).ToString("yyyy-MM-dd HH:mm", Globalization.CultureInfo.InvariantCulture) & "','" & CDate(dtLogTable.Rows.Item(iZaehler).Item("CheckedOutDate")).ToString("yyyy-MM-dd HH:mm", Globalization.CultureInfo.InvariantCulture) & "'," & dtLogTable.Rows.Item(iZaehler).Item("LicHandle").ToString & "," & CLng(dtLogTable.Rows.Item(iZaehler).Item("Licenses")) & ",'" & dCheckedOutDateOrg.ToString("yyyy-MM-dd HH:mm", Globalization.CultureInfo.InvariantCulture) & "','" & dtLogTable.Rows.Item(iZaehler).Item("LicenseSystem").Replace("'", "''") & "')"

                        tempcmd.ExecuteNonQuery()
                    Catch sqlEx As SqlException
                        If sqlEx.Number = 2627 Or sqlEx.Number = 2601 Then ' Cannot insert duplicate key in object . The duplicate key value is (<Value>).
                            'ignore, data already in database
                        Else
                        End If
                    Catch ex As Exception

                    End Try

                End If

                ' The flags are local to this call, so after the first successful plain insert
                ' into an empty table, later rows use the NOT EXISTS form and a name seen twice is
                ' not inserted again.
                Dim sTempToInsert As String

                Try
                    sTempToInsert = dtLogTable.Rows.Item(iZaehler).Item("UserName").Replace("'", "''")
                    If btblUserDetailsEmpty = True Then
                        tempcmd.CommandText = "INSERT INTO tblUserDetails (UserName) VALUES ('" & sTempToInsert & "')"
                        btblUserDetailsEmpty = False
                    Else
                        tempcmd.CommandText = "INSERT INTO tblUserDetails (UserName) SELECT TOP(1) '" & sTempToInsert & "' FROM tblUserDetails WHERE NOT EXISTS (SELECT 1 FROM tblUserDetails WHERE UserName='" & sTempToInsert & "')"
                    End If
                    tempcmd.ExecuteNonQuery()
                Catch ex As Exception

                End Try
                Try
                    sTempToInsert = dtLogTable.Rows.Item(iZaehler).Item("UserHost").Replace("'", "''")
                    If btblHostDetailsEmpty = True Then
                        tempcmd.CommandText = "INSERT INTO tblHostDetails (HostName) VALUES ('" & sTempToInsert & "')"
                        btblHostDetailsEmpty = False
                    Else
                        tempcmd.CommandText = "INSERT INTO tblHostDetails (HostName) SELECT TOP(1) '" & sTempToInsert & "' FROM tblHostDetails WHERE NOT EXISTS (SELECT 1 FROM tblHostDetails WHERE HostName='" & sTempToInsert & "')"
                    End If
                    tempcmd.ExecuteNonQuery()
                Catch ex As Exception

                End Try
                Try
                    sTempToInsert = dtLogTable.Rows.Item(iZaehler).Item("Feature").Replace("'", "''")
                    If btblAppNameEmpty = True Then
                        tempcmd.CommandText = "INSERT INTO tblAppName (AppName,NoLog) VALUES ('" & sTempToInsert & "',0)"
                        btblAppNameEmpty = False
                    Else
                        tempcmd.CommandText = "INSERT INTO tblAppName (AppName,NoLog) SELECT TOP(1) '" & sTempToInsert & "',0 FROM tblAppName WHERE NOT EXISTS (SELECT 1 FROM tblAppName WHERE AppName='" & sTempToInsert & "')"
                    End If
                    tempcmd.ExecuteNonQuery()
                Catch sqlEx As SqlException
                    If sqlEx.Number = 2627 Or sqlEx.Number = 2601 Then ' Cannot insert duplicate key in object . The duplicate key value is (<Value>).
                        'ignore, data already in database
                    Else
                    End If
                Catch ex As Exception

                End Try
                Try
                    sTempToInsert = dtLogTable.Rows.Item(iZaehler).Item("Server").Replace("'", "''")
                    If btblServerNamesEmpty = True Then
                        tempcmd.CommandText = "INSERT INTO tblServerNames (ServerName) VALUES ('" & sTempToInsert & "')"
                        btblServerNamesEmpty = False
                    Else
                        tempcmd.CommandText = "INSERT INTO tblServerNames (ServerName) SELECT TOP(1) '" & sTempToInsert & "' FROM tblServerNames WHERE NOT EXISTS (SELECT 1 FROM tblServerNames WHERE ServerName='" & sTempToInsert & "')"
                    End If
                    tempcmd.ExecuteNonQuery()
                Catch sqlEx As SqlException
                    If sqlEx.Number = 2627 Or sqlEx.Number = 2601 Then ' Cannot insert duplicate key in object . The duplicate key value is (<Value>).
                        'ignore, data already in database
                    Else
                    End If
                Catch ex As Exception

                End Try
            Next
            ' Commit makes the delete and all inserts visible together. Per-row insert failures
            ' were caught above, so they do not prevent the commit.
            mySQLTrans.Commit()
        Catch e As Exception
            ' The transaction begun here, if still open, is rolled back, so the connection is not
            ' left inside it.
            If tempcmd.Transaction IsNot Nothing AndAlso tempcmd.Transaction.Connection IsNot Nothing Then tempcmd.Transaction.Rollback()
        End Try
    End Function
    ' Removes the stored open checkouts of one license system, as SQLServer_PutLogTablePrev does
    ' before it writes.
    Function SQLServer_ClearLogTablePrev(ByVal sqlConn As SqlConnection, ByVal sLicenseSystem As String) As Boolean
        ' Deletes all previous-snapshot rows of one license system outside any transaction, and
        ' returns True only when the DELETE ran without an exception; otherwise the default False
        ' is returned.
        Dim tempcmd As New SqlCommand
        tempcmd.Connection = sqlConn
        Try
            tempcmd.CommandText = "DELETE FROM tblUserDetailedLogPrev WHERE LicenseSystem=@LicenseSystem"
            tempcmd.Parameters.AddWithValue("@LicenseSystem", sLicenseSystem)
            tempcmd.ExecuteNonQuery()
            Return True
        Catch e As Exception
        End Try
    End Function
    ''' <summary>
    ''' Appends one ping result for a checkout to tblPingedHosts, with dates truncated to the minute
    ''' as Jet # literals.
    ''' </summary>
    Function MDB_AddTo_tblPingedHosts(ByVal cnn1 As System.Data.OleDb.OleDbConnection, ByVal sServerName As String, ByVal sFeature As String, ByVal sUserName As String, ByVal sUserHost As String, ByVal dDateCheckedOutDate As Date, ByVal dDateLingerDate As Date, ByVal iLicHandle As Integer, ByVal dDatePingDate As Date, ByVal sPingResult As String) As Boolean
        Dim tempCmd As New OleDb.OleDbCommand
        tempCmd.Connection = cnn1

        Try
            tempCmd.CommandText = "INSERT INTO tblPingedHosts (ServerName,UserName,UserHost,AppName,CheckedOutDate,LingerDate,LicHandle,PingDate,PingResult) Values ('" & sServerName.Replace("'", "''") & "','" & sUserName.Replace("'", "''") & "','" & sUserHost.Replace("'", "''") & "','" & sFeature.Replace("'", "''") & "',#" & dDateCheckedOutDate.ToString("yyyy-MM-dd HH:mm", Globalization.CultureInfo.InvariantCulture) & "#,#" & dDateLingerDate.ToString("yyyy-MM-dd HH:mm", Globalization.CultureInfo.InvariantCulture) & "#," & iLicHandle & ",#" & dDatePingDate.ToString("yyyy-MM-dd HH:mm", Globalization.CultureInfo.InvariantCulture) & "#,'" & sPingResult.Replace("'", "''") & "')"
            tempCmd.ExecuteNonQuery()
        Catch ex As Exception
            ' The failure is passed to both ErrLog and DebugLog before False is returned; the
            ' table has no key, so a failure here is not a duplicate.
            ErrLog(Now & " Error in MDB_AddTo_tblPingedHosts: " & ex.ToString)
            DebugLog(Now & " Debug log (MDB_AddTo_tblPingedHosts) Error: " & ex.ToString)

            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' SQL Server twin of MDB_AddTo_tblPingedHosts; the us_english prefix makes the date strings
    ''' parse as year-month-day.
    ''' </summary>
    Function SQLServer_AddTo_tblPingedHosts(ByVal sqlConn As SqlConnection, ByVal sServerName As String, ByVal sFeature As String, ByVal sUserName As String, ByVal sUserHost As String, ByVal dDateCheckedOutDate As Date, ByVal dDateLingerDate As Date, ByVal iLicHandle As Integer, ByVal dDatePingDate As Date, ByVal sPingResult As String) As Boolean
        Dim tempCmd As New SqlCommand
        tempCmd.Connection = sqlConn

        Try
            tempCmd.CommandText = "SET LANGUAGE us_english; INSERT INTO tblPingedHosts (ServerName,UserName,UserHost,AppName,CheckedOutDate,LingerDate,LicHandle,PingDate,PingResult) Values ('" & sServerName.Replace("'", "''") & "','" & sUserName.Replace("'", "''") & "','" & sUserHost.Replace("'", "''") & "','" & sFeature.Replace("'", "''") & "','" & dDateCheckedOutDate.ToString("yyyy-MM-dd HH:mm", Globalization.CultureInfo.InvariantCulture) & "','" & dDateLingerDate.ToString("yyyy-MM-dd HH:mm", Globalization.CultureInfo.InvariantCulture) & "'," & iLicHandle & ",'" & dDatePingDate.ToString("yyyy-MM-dd HH:mm", Globalization.CultureInfo.InvariantCulture) & "','" & sPingResult.Replace("'", "''") & "')"
            tempCmd.ExecuteNonQuery()
        Catch sqlEx As SqlException
            ' A duplicate key is ignored. Any other SqlException is passed to ErrLog, and both
            ' cases leave the Catch and reach the final Return True.
            If sqlEx.Number = 2627 Or sqlEx.Number = 2601 Then ' Cannot insert duplicate key in object . The duplicate key value is (<Value>).
                'ignore, data already in database
            Else
                ErrLog(Now & " Error in SQLServer_AddTo_tblPingedHosts: " & sqlEx.ToString)
            End If
        Catch ex As Exception
            ErrLog(Now & " Error in SQLServer_AddTo_tblPingedHosts: " & ex.ToString)
            DebugLog(Now & " Debug log (SQLServer_AddTo_tblPingedHosts) Error: " & ex.ToString)

            Return False
        End Try
        ' Only a non-SQL exception returns False; every SqlException path ends here with True.
        Return True
    End Function


End Module
