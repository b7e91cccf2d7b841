' 代替: Oracle クライアント (System.Data.OracleClient)。呼ばれるメンバーだけを Npgsql (PostgreSQL) へ渡す。
Imports Npgsql

Namespace System.Data.OracleClient

    ''' <summary>
    ''' Passes OracleClient connection, command, reader and adapter calls to Npgsql, so SQL runs on
    ''' PostgreSQL; each wrapper holds a Friend Npgsql object, the command shares its NpgsqlCommand
    ''' with its parameter collection, and the adapter fills from that command.
    ''' </summary>
    Public Class OracleConnection
        Friend mcnn As New NpgsqlConnection

        Public Sub New()
        End Sub

        Public Sub New(strConn As String)
            mcnn.ConnectionString = strConn
        End Sub

        Public Property ConnectionString As String
            Get
                Return mcnn.ConnectionString
            End Get
            Set(value As String)
                mcnn.ConnectionString = value
            End Set
        End Property

        Public ReadOnly Property State As ConnectionState
            Get
                Return mcnn.State
            End Get
        End Property

        Public Sub Open()
            mcnn.Open()
        End Sub

        Public Sub Close()
            mcnn.Close()
        End Sub
    End Class

    Public Class OracleParameterCollection
        Friend mcmd As NpgsqlCommand

        Public Sub AddWithValue(strName As String, objValue As Object)
            mcmd.Parameters.AddWithValue(strName, If(objValue, DBNull.Value))
        End Sub
    End Class

    Public Class OracleCommand
        Friend mcmd As New NpgsqlCommand
        Private mcnn As OracleConnection

        Public ReadOnly Parameters As New OracleParameterCollection With {.mcmd = mcmd}

        Public Sub New(strSql As String, cnn As OracleConnection)
            CommandText = strSql
            Connection = cnn
        End Sub

        Public Property CommandText As String
            Get
                Return mcmd.CommandText
            End Get
            Set(value As String)
                mcmd.CommandText = value
            End Set
        End Property

        Public Property Connection As OracleConnection
            Get
                Return mcnn
            End Get
            Set(value As OracleConnection)
                mcnn = value
                mcmd.Connection = If(value Is Nothing, Nothing, value.mcnn)
            End Set
        End Property

        Public Function ExecuteNonQuery() As Integer
            Return mcmd.ExecuteNonQuery()
        End Function

        Public Function ExecuteScalar() As Object
            Return mcmd.ExecuteScalar()
        End Function

        Public Function ExecuteReader() As OracleDataReader
            Return New OracleDataReader With {.mdr = mcmd.ExecuteReader()}
        End Function
    End Class

    Public Class OracleDataReader
        Friend mdr As NpgsqlDataReader

        Public Function Read() As Boolean
            Return mdr.Read()
        End Function

        Default Public ReadOnly Property Item(strName As String) As Object
            Get
                Return mdr(strName)
            End Get
        End Property

        Default Public ReadOnly Property Item(i As Integer) As Object
            Get
                Return mdr(i)
            End Get
        End Property

        Public Function IsDBNull(i As Integer) As Boolean
            Return mdr.IsDBNull(i)
        End Function

        Public Sub Close()
            mdr.Close()
        End Sub
    End Class

    Public Class OracleDataAdapter
        Private mcmd As OracleCommand

        Public Sub New(cmd As OracleCommand)
            mcmd = cmd
        End Sub

        Public Function Fill(dtb As DataTable) As Integer
            Return New NpgsqlDataAdapter(mcmd.mcmd).Fill(dtb)
        End Function
    End Class

End Namespace
