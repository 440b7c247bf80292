'============================================================================
'	Stand-in for System.Data.OracleClient (no Oracle server or client can be
'	had here). Only the members MT0103 and its data classes call, each handed
'	on to MySqlConnector against MariaDB, whose session runs sql_mode=ORACLE.
'	Bind variables written :NAME are passed as parameters.
'============================================================================
Imports MySqlConnector

Namespace System.Data.OracleClient

    Public Class OracleConnection
        Implements IDisposable

        Friend mcnn As New MySqlConnection
        Friend mtrnActive As OracleTransaction

        Public Sub New(ByVal strConnectionString As String)
            ConnectionString = strConnectionString
        End Sub

        Public Property ConnectionString As String
            Get
                Return mcnn.ConnectionString
            End Get
            Set(ByVal value As String)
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
            ' In this stub, Open also sets the session's sql_mode to ORACLE, which Open in
            ' System.Data.OracleClient does not do.
            Using cmd As New MySqlCommand("SET SESSION sql_mode = 'ORACLE'", mcnn)
                cmd.ExecuteNonQuery()
            End Using
        End Sub

        Public Sub Close()
            mtrnActive = Nothing
            mcnn.Close()
        End Sub

        Public Function BeginTransaction() As OracleTransaction
            mtrnActive = New OracleTransaction(Me, mcnn.BeginTransaction())
            Return mtrnActive
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            mcnn.Dispose()
        End Sub
    End Class

    Public Class OracleTransaction
        Implements IDisposable

        Private ReadOnly mobjConnection As OracleConnection
        Friend ReadOnly mtrn As MySqlTransaction

        Friend Sub New(ByVal objConnection As OracleConnection, ByVal trn As MySqlTransaction)
            mobjConnection = objConnection
            mtrn = trn
        End Sub

        Public Sub Commit()
            mtrn.Commit()
            mobjConnection.mtrnActive = Nothing
        End Sub

        Public Sub Rollback()
            mtrn.Rollback()
            mobjConnection.mtrnActive = Nothing
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            mtrn.Dispose()
        End Sub
    End Class

    Public Class OracleParameterCollection
        Friend ReadOnly mlst As New List(Of KeyValuePair(Of String, Object))

        ''' <summary>Name with or without the leading colon.</summary>
        Public Sub AddWithValue(ByVal strName As String, ByVal objValue As Object)
            mlst.Add(New KeyValuePair(Of String, Object)(strName.TrimStart(":"c), If(objValue, DBNull.Value)))
        End Sub
    End Class

    Public Class OracleCommand
        Implements IDisposable

        Public Property CommandText As String = ""
        Public Property CommandType As CommandType = CommandType.Text
        Public Property Connection As OracleConnection
        Public Property Transaction As OracleTransaction
        Public ReadOnly Property Parameters As New OracleParameterCollection

        Public Sub New()
        End Sub

        Public Sub New(ByVal strSQL As String, ByVal cnn As OracleConnection)
            CommandText = strSQL
            Connection = cnn
        End Sub

        Public Sub New(ByVal strSQL As String, ByVal cnn As OracleConnection, ByVal trn As OracleTransaction)
            Me.New(strSQL, cnn)
            Transaction = trn
        End Sub

        ''' <summary>The MySqlConnector command: :NAME turned into @NAME outside quoted text.</summary>
        Friend Function fncMake() As MySqlCommand
            Dim sb As New Text.StringBuilder
            Dim chrQuote As Char = Nothing
            Dim i As Integer = 0
            While i < CommandText.Length
                Dim c As Char = CommandText(i)
                If chrQuote <> Nothing Then
                    If c = chrQuote Then chrQuote = Nothing
                ElseIf c = "'"c OrElse c = """"c Then
                    chrQuote = c
                ElseIf c = ":"c AndAlso i + 1 < CommandText.Length AndAlso (Char.IsLetter(CommandText(i + 1)) OrElse CommandText(i + 1) = "_"c) Then
                    c = "@"c
                End If
                sb.Append(c)
                i += 1
            End While
            Dim cmd As New MySqlCommand(sb.ToString, Connection.mcnn)
            Dim trn As OracleTransaction = If(Transaction, Connection.mtrnActive)
            If trn IsNot Nothing Then cmd.Transaction = trn.mtrn
            For Each kv In Parameters.mlst
                cmd.Parameters.AddWithValue("@" & kv.Key, kv.Value)
            Next
            Return cmd
        End Function

        Public Function ExecuteNonQuery() As Integer
            Using cmd = fncMake()
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        Public Function ExecuteScalar() As Object
            Using cmd = fncMake()
                Return cmd.ExecuteScalar()
            End Using
        End Function

        ''' <summary>
        ''' Empty in this stub, unlike OracleClient's OracleCommand, which frees its resources on
        ''' Dispose.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class OracleDataAdapter
        Implements IDisposable

        Private ReadOnly mcmd As OracleCommand

        Public Sub New(ByVal cmd As OracleCommand)
            mcmd = cmd
        End Sub

        Public Function Fill(ByVal dtb As DataTable) As Integer
            Using cmd = mcmd.fncMake(), rdr = cmd.ExecuteReader()
                Dim intBefore As Integer = dtb.Rows.Count
                dtb.Load(rdr)
                Return dtb.Rows.Count - intBefore
            End Using
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace
