' Stand-in for SQL Server Management Objects (SMO), Microsoft.SqlServer.Management.Smo.Server, Database and
' DatabaseCollection: a server's databases, read from the server through System.Data.SqlClient on first use.
Imports Microsoft.SqlServer.Management.Common

Namespace Global.Microsoft.SqlServer.Management.Smo
    Public Class Server
        Private ReadOnly m_Connection As ServerConnection
        Private m_Databases As DatabaseCollection

        ''' <summary>Does not connect.</summary>
        Public Sub New()
            Me.New(New ServerConnection())
        End Sub

        ''' <summary>Does not connect: a bad server or login shows when Databases is first enumerated.</summary>
        Public Sub New(ByVal connection As ServerConnection)
            m_Connection = connection
        End Sub

        Public ReadOnly Property Databases As DatabaseCollection
            Get
                If m_Databases Is Nothing Then m_Databases = New DatabaseCollection(m_Connection)
                Return m_Databases
            End Get
        End Property
    End Class

    Public Class Database
        Friend Sub New(ByVal name As String, ByVal isSystemObject As Boolean)
            Me.Name = name
            Me.IsSystemObject = isSystemObject
        End Sub

        Public ReadOnly Property Name As String
        ''' <summary>True for master, model, msdb and tempdb.</summary>
        Public ReadOnly Property IsSystemObject As Boolean
    End Class

    ''' <summary>The server's databases, queried once, when first enumerated.</summary>
    Public Class DatabaseCollection
        Implements IEnumerable(Of Database)

        Private Shared ReadOnly SystemDatabases As String() = {"master", "model", "msdb", "tempdb"}
        Private ReadOnly m_Connection As ServerConnection
        Private m_List As List(Of Database)

        Friend Sub New(ByVal connection As ServerConnection)
            m_Connection = connection
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of Database) Implements IEnumerable(Of Database).GetEnumerator
            ' The list is read from the server once per collection and then kept, and this stub
            ' has no Refresh, unlike SMO's DatabaseCollection, so databases created or dropped
            ' later are not seen.
            If m_List Is Nothing Then
                Dim list As New List(Of Database)
                Using con As New System.Data.SqlClient.SqlConnection(m_Connection.ConnectionString())
                    ' A bad server or login throws SqlClient's SqlException here, not SMO's
                    ' ConnectionFailureException.
                    con.Open()
                    Using cmd As New System.Data.SqlClient.SqlCommand("SELECT name FROM sys.databases", con)
                        Using r As System.Data.SqlClient.SqlDataReader = cmd.ExecuteReader()
                            While r.Read()
                                Dim name As String = r.GetString(0)
                                list.Add(New Database(name, Array.Exists(SystemDatabases, Function(s) String.Equals(s, name, StringComparison.OrdinalIgnoreCase))))
                            End While
                        End Using
                    End Using
                End Using
                m_List = list
            End If
            Return m_List.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class
End Namespace
