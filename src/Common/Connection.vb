'
' Database connection
'
Partial Public Class AspNetMaker9_Travel_System_Centralized

    '
    ' Connection object: the main connection, and a second one for temporary readers
    '
    Class cConnection
        Implements IDisposable

        Private Conn As System.Data.SqlClient.SqlConnection
        Private TempConn As System.Data.SqlClient.SqlConnection
        Private TempDataReader As System.Data.SqlClient.SqlDataReader

        Public Sub New()
            Conn = OpenConnection()
        End Sub

        ' Open a connection with the connection string "DB" of web.config (the SQL_PORT
        ' environment variable, when set, gives the server's port)
        Private Function OpenConnection() As System.Data.SqlClient.SqlConnection
            Dim csb As New System.Data.SqlClient.SqlConnectionStringBuilder(System.Configuration.ConfigurationManager.ConnectionStrings("DB").ConnectionString)
            Dim sPort As String = Environment.GetEnvironmentVariable("SQL_PORT")
            If ew_NotEmpty(sPort) Then csb.DataSource = csb.DataSource.Split(","c)(0) & "," & sPort
            Dim c As New System.Data.SqlClient.SqlConnection(csb.ConnectionString)
            c.Open()
            Return c
        End Function

        ' Command with parameters
        Private Function GetCommand(ByVal c As System.Data.SqlClient.SqlConnection, ByVal sSql As String, ByVal arParams() As System.Data.SqlClient.SqlParameter) As System.Data.SqlClient.SqlCommand
            Dim cmd As New System.Data.SqlClient.SqlCommand(sSql, c)
            cmd.Parameters.AddRange(arParams)
            Return cmd
        End Function

        ' Data reader on the main connection
        Public Function GetDataReader(ByVal sSql As String, ByVal ParamArray arParams() As System.Data.SqlClient.SqlParameter) As System.Data.SqlClient.SqlDataReader
            Return GetCommand(Conn, sSql, arParams).ExecuteReader()
        End Function

        ' Data reader on the second connection, open while the main reader is read
        Public Function GetTempDataReader(ByVal sSql As String, ByVal ParamArray arParams() As System.Data.SqlClient.SqlParameter) As System.Data.SqlClient.SqlDataReader
            CloseTempDataReader()
            If TempConn Is Nothing Then TempConn = OpenConnection()
            TempDataReader = GetCommand(TempConn, sSql, arParams).ExecuteReader()
            Return TempDataReader
        End Function

        Public Sub CloseTempDataReader()
            If TempDataReader IsNot Nothing Then
                TempDataReader.Close()
                TempDataReader = Nothing
            End If
        End Sub

        ' First column of the first row
        Public Function ExecuteScalar(ByVal sSql As String, ByVal ParamArray arParams() As System.Data.SqlClient.SqlParameter) As Object
            Return GetCommand(Conn, sSql, arParams).ExecuteScalar()
        End Function

        ' Current row of a reader, column name to value
        Public Function GetRow(ByVal dr As System.Data.SqlClient.SqlDataReader) As System.Collections.Specialized.OrderedDictionary
            Dim od As New System.Collections.Specialized.OrderedDictionary
            For i As Integer = 0 To dr.FieldCount - 1
                od(dr.GetName(i)) = dr.GetValue(i)
            Next
            Return od
        End Function

        ' Close the readers and connections (a second call does nothing)
        Public Sub Dispose() Implements IDisposable.Dispose
            CloseTempDataReader()
            If TempConn IsNot Nothing Then TempConn.Close()
            If Conn IsNot Nothing Then Conn.Close()
            TempConn = Nothing
            Conn = Nothing
        End Sub
    End Class

End Class
