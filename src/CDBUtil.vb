Imports System.Configuration
Imports System.Reflection
Imports MySql.Data.MySqlClient

Namespace POSMySQL.POSControl
    Public Class CDBUtil
        'This shop's own database, as Web.config names it
        Public Function EstablishConnection() As MySqlConnection
            Return EstablishConnection(ConfigurationManager.AppSettings("ShopDBServer"), ConfigurationManager.AppSettings("ShopDBName"))
        End Function

        Public Function EstablishConnection(ByVal server As String, ByVal dbName As String) As MySqlConnection
            Dim conn As New MySqlConnection("Server=" & server & ";Database=" & dbName & ";Uid=" & ConfigurationManager.AppSettings("DBUser") &
                                            ";Pwd=" & ConfigurationManager.AppSettings("DBPassword") & ";CharSet=utf8mb4")
            conn.Open()
            Return conn
        End Function

        'Parameters are named @p0, @p1, ... in the order given
        Public Function List(ByVal sql As String, ByVal conn As MySqlConnection, ByVal ParamArray values() As Object) As DataTable
            Dim cmd As New MySqlCommand(sql, conn)
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            Dim dt As New DataTable
            Dim adapter As New MySqlDataAdapter(cmd)
            adapter.Fill(dt)
            Return dt
        End Function

        'Each row as a T: each column goes into the public field of the same name; a NULL string becomes "", a NULL date stays Nothing
        Friend Function Rows(Of T As New)(ByVal sql As String, ByVal conn As MySqlConnection, ByVal ParamArray values() As Object) As List(Of T)
            Dim found As New List(Of T)
            For Each row As DataRow In List(sql, conn, values).Rows
                Dim data As New T
                For Each field As FieldInfo In GetType(T).GetFields()
                    If row.Table.Columns.Contains(field.Name) Then
                        If IsDBNull(row(field.Name)) Then
                            field.SetValue(data, If(field.FieldType Is GetType(String), "", Nothing))
                        Else
                            field.SetValue(data, Convert.ChangeType(row(field.Name), field.FieldType))
                        End If
                    End If
                Next
                found.Add(data)
            Next
            Return found
        End Function

        'The first row as a T; False, with resultText, when there is none
        Friend Function Find(Of T As New)(ByVal sql As String, ByVal conn As MySqlConnection, ByRef data As T, ByRef resultText As String, ByVal ParamArray values() As Object) As Boolean
            Dim found As List(Of T) = Rows(Of T)(sql, conn, values)
            If found.Count = 0 Then
                resultText = "Data not found"
                Return False
            End If
            data = found(0)
            Return True
        End Function
    End Class
End Namespace
