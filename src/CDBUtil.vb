Imports MySql.Data.MySqlClient
Imports System.Configuration

Namespace POSMySQL.POSControl

    ''' <summary>
    ''' Shared data-access helper: queries go through List and updates through sqlExecute, both on a
    ''' connection the caller opened.
    ''' </summary>
    Public Class CDBUtil

        ''' <summary>
        ''' Returns a connection from the POSConnection setting, already open; the caller owns it
        ''' and closes it.
        ''' </summary>
        Public Function EstablishConnection() As MySqlConnection
            Dim cnn As New MySqlConnection(ConfigurationManager.ConnectionStrings("POSConnection").ConnectionString)
            cnn.Open()
            Return cnn
        End Function

        'values are passed as @p0, @p1, ...
        Private Function NewCommand(ByVal sql As String, ByVal cnn As MySqlConnection, ByVal values() As Object) As MySqlCommand
            Dim cmd As New MySqlCommand(sql, cnn)
            ' The name follows argument position: List(sql, cnn, 5, "A") binds @p0 to 5 and @p1 to
            ' "A".
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            Return cmd
        End Function

        Public Function List(ByVal sql As String, ByVal cnn As MySqlConnection, ByVal ParamArray values() As Object) As DataTable
            ' An empty result is an empty table, not Nothing.
            Dim dt As New DataTable
            Using adapter As New MySqlDataAdapter(NewCommand(sql, cnn, values))
                adapter.Fill(dt)
            End Using
            Return dt
        End Function

        Public Function sqlExecute(ByVal sql As String, ByVal cnn As MySqlConnection, ByVal ParamArray values() As Object) As Integer
            ' Callers treat a result of 0 as a guarded UPDATE that matched no row.
            Return NewCommand(sql, cnn, values).ExecuteNonQuery()
        End Function

    End Class

    Public Class FormatClass
        Public MaterialQtyFormat As String = "###0.00"
    End Class

    Public Class UtilityFunction

        Public Sub FormatParam(ByRef formatObject As FormatClass, ByVal langID As Integer, ByVal cnn As MySqlConnection)
            Dim dt As DataTable = New CDBUtil().List("SELECT MaterialQtyDecimal FROM property", cnn)
            If dt.Rows.Count > 0 Then
                ' 3 decimals gives "###0.000" and 0 gives "###0"; with no property row the format
                ' is left as it was.
                Dim digits As Integer = CInt(dt.Rows(0)("MaterialQtyDecimal"))
                formatObject.MaterialQtyFormat = "###0" & If(digits > 0, "." & New String("0"c, digits), "")
            End If
        End Sub

    End Class

End Namespace
