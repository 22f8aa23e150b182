' Stand-in for SQL Server Management Objects (SMO), Microsoft.SqlServer.Management.Common.ServerConnection:
' the login details for one server. It never connects by itself; Server.Databases does.
Namespace Global.Microsoft.SqlServer.Management.Common
    Public Class ServerConnection
        Public Sub New()
            Me.New(String.Empty)
        End Sub

        Public Sub New(ByVal serverInstance As String)
            Me.ServerInstance = serverInstance
        End Sub

        Friend Property ServerInstance As String
        ''' <summary>True: Windows login (Integrated Security); False: Login and Password.</summary>
        Public Property LoginSecure As Boolean = True
        Public Property Login As String = String.Empty
        Public Property Password As String = String.Empty

        ''' <summary>The SqlClient connection string for the server's master database.</summary>
        Friend Function ConnectionString() As String
            Dim b As New System.Data.SqlClient.SqlConnectionStringBuilder()
            b.DataSource = ServerInstance
            b.InitialCatalog = "master"
            If LoginSecure Then
                b.IntegratedSecurity = True
            Else
                b.UserID = Login
                b.Password = Password
            End If
            Return b.ConnectionString
        End Function
    End Class
End Namespace
