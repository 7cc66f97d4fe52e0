' STAND-IN for SQL Server's ADO.NET provider, which holds Comarch ERP Optima's company database.
' It hands the program's T-SQL to PostgreSQL through Npgsql, turning top(n) into LIMIT n of the same
' SELECT, CHAR(n) into chr(n) and LIKE into ILIKE (the company database compares text without regard
' to case). Nothing else is translated. Registered in the program's config file under <system.data>.
Namespace Optima_Baza

    Public NotInheritable Class Dostawca_Factory
        Inherits DbProviderFactory
        Public Shared ReadOnly Instance As New Dostawca_Factory

        Public Overrides Function CreateConnection() As DbConnection
            Return New Polaczenie
        End Function
        Public Overrides Function CreateCommand() As DbCommand
            Return New Polecenie
        End Function
        Public Overrides Function CreateDataAdapter() As DbDataAdapter
            Return New Adapter
        End Function
        Public Overrides Function CreateParameter() As DbParameter
            Return New Npgsql.NpgsqlParameter
        End Function

        ''' <summary>T-SQL to PostgreSQL: top(n), CHAR(n) and LIKE.</summary>
        Public Shared Function Tlumacz(sql As String) As String
            Dim top As New Regex("\bselect\s+top\s*\(\s*(\d+)\s*\)", RegexOptions.IgnoreCase)
            Dim m = top.Match(sql)
            Do While m.Success
                ' The SELECT ends where its own bracket closes, or with the text.
                Dim koniec = m.Index + m.Length, glebokosc = 0
                Do While koniec < sql.Length
                    If sql(koniec) = "("c Then glebokosc += 1
                    If sql(koniec) = ")"c Then
                        If glebokosc = 0 Then Exit Do
                        glebokosc -= 1
                    End If
                    koniec += 1
                Loop
                ' For example "x in (select top(1) id from t)" becomes "x in (SELECT id from t
                ' LIMIT 1 )": the scan stops at the bracket closing the subquery, so LIMIT lands
                ' inside it.
                sql = sql.Substring(0, m.Index) & "SELECT" & sql.Substring(m.Index + m.Length, koniec - m.Index - m.Length) &
                      " LIMIT " & m.Groups(1).Value & " " & sql.Substring(koniec)
                m = top.Match(sql)
            Loop
            sql = Regex.Replace(sql, "\bchar\s*\(", "chr(", RegexOptions.IgnoreCase)
            ' These replacements run over the whole text, so "like" or "char(" inside a quoted
            ' literal or identifier is changed too, where SQL Server would keep the text as
            ' written.
            Return Regex.Replace(sql, "\blike\b", "ILIKE", RegexOptions.IgnoreCase)
        End Function
    End Class

    Public Class Adapter
        Inherits DbDataAdapter
    End Class

    Public Class Polaczenie
        Inherits DbConnection
        Friend ReadOnly Wewnetrzne As New Npgsql.NpgsqlConnection

        Public Overrides Property ConnectionString As String
            Get
                Return Wewnetrzne.ConnectionString
            End Get
            Set(value As String)
                Wewnetrzne.ConnectionString = value
            End Set
        End Property
        Public Overrides ReadOnly Property Database As String
            Get
                Return Wewnetrzne.Database
            End Get
        End Property
        Public Overrides ReadOnly Property DataSource As String
            Get
                Return Wewnetrzne.DataSource
            End Get
        End Property
        Public Overrides ReadOnly Property ServerVersion As String
            Get
                ' Gives the PostgreSQL server's version string, not the SQL Server version that
                ' SqlConnection reports.
                Return Wewnetrzne.ServerVersion
            End Get
        End Property
        Public Overrides ReadOnly Property State As ConnectionState
            Get
                Return Wewnetrzne.State
            End Get
        End Property
        Public Overrides Sub ChangeDatabase(databaseName As String)
            Wewnetrzne.ChangeDatabase(databaseName)
        End Sub
        Public Overrides Sub Close()
            Wewnetrzne.Close()
        End Sub
        Public Overrides Sub Open()
            Wewnetrzne.Open()
        End Sub
        Protected Overrides Function BeginDbTransaction(isolationLevel As IsolationLevel) As DbTransaction
            Return Wewnetrzne.BeginTransaction(isolationLevel)
        End Function
        Protected Overrides Function CreateDbCommand() As DbCommand
            Return New Polecenie With {.Connection = Me}
        End Function
        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then Wewnetrzne.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

    Public Class Polecenie
        Inherits DbCommand
        Private ReadOnly Wewnetrzne As New Npgsql.NpgsqlCommand
        Private pPolaczenie As Polaczenie

        Public Overrides Property CommandText As String
            Get
                ' Reads back the translated text, not the text that was set, unlike SqlCommand,
                ' whose CommandText returns what was assigned.
                Return Wewnetrzne.CommandText
            End Get
            Set(value As String)
                Wewnetrzne.CommandText = Dostawca_Factory.Tlumacz(value)
            End Set
        End Property
        Public Overrides Property CommandTimeout As Integer
            Get
                Return Wewnetrzne.CommandTimeout
            End Get
            Set(value As Integer)
                Wewnetrzne.CommandTimeout = value
            End Set
        End Property
        Public Overrides Property CommandType As CommandType
            Get
                Return Wewnetrzne.CommandType
            End Get
            Set(value As CommandType)
                Wewnetrzne.CommandType = value
            End Set
        End Property
        Public Overrides Property DesignTimeVisible As Boolean
        Public Overrides Property UpdatedRowSource As UpdateRowSource
        Protected Overrides Property DbConnection As DbConnection
            Get
                Return pPolaczenie
            End Get
            Set(value As DbConnection)
                pPolaczenie = value
                Wewnetrzne.Connection = pPolaczenie?.Wewnetrzne
            End Set
        End Property
        Protected Overrides ReadOnly Property DbParameterCollection As DbParameterCollection
            Get
                Return Wewnetrzne.Parameters
            End Get
        End Property
        Protected Overrides Property DbTransaction As DbTransaction
            Get
                Return Wewnetrzne.Transaction
            End Get
            Set(value As DbTransaction)
                Wewnetrzne.Transaction = value
            End Set
        End Property
        Public Overrides Sub Cancel()
            Wewnetrzne.Cancel()
        End Sub
        Public Overrides Sub Prepare()
            Wewnetrzne.Prepare()
        End Sub
        Public Overrides Function ExecuteNonQuery() As Integer
            Return Wewnetrzne.ExecuteNonQuery()
        End Function
        Public Overrides Function ExecuteScalar() As Object
            Return Wewnetrzne.ExecuteScalar()
        End Function
        Protected Overrides Function CreateDbParameter() As DbParameter
            Return Wewnetrzne.CreateParameter()
        End Function
        Protected Overrides Function ExecuteDbDataReader(behavior As CommandBehavior) As DbDataReader
            Return Wewnetrzne.ExecuteReader(behavior)
        End Function
    End Class

End Namespace
