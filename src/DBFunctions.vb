Imports MySqlConnector

''' <summary>The program's database layer: MariaDB through MySqlConnector.</summary>
Public Module DBFunctions
    Public dsnCompType As String 'kind of database
    Public dsnCompStr As String  'its connection string

    ''' <summary>First column of the first row as text; "" where there is no row or it is NULL.</summary>
    Public Function getitem(ByVal mType As String, ByVal mConnStr As String, ByVal mSql As String) As String
        Using conn As New MySqlConnection(mConnStr), cmd As New MySqlCommand(mSql, conn)
            conn.Open()
            Return Convert.ToString(cmd.ExecuteScalar())
        End Using
    End Function

    ''' <summary>Runs the statement; returns "" on success, else the database's error text.</summary>
    Public Function exec_sql(ByVal mType As String, ByVal mConnStr As String, ByVal mSql As String) As String
        Try
            Using conn As New MySqlConnection(mConnStr), cmd As New MySqlCommand(mSql, conn)
                conn.Open()
                cmd.ExecuteNonQuery()
            End Using
            Return ""
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function
End Module
