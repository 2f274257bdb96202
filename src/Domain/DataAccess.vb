Imports System.Configuration
Imports MySqlConnector

Namespace Cylaza.Mediware.CAS.Domain
    ''' <summary>
    ''' Runs the BLL classes' SQL on the database of the IPDB connection string. Values go in as
    ''' parameters @p0, @p1, ... in the order given.
    ''' </summary>
    Public Class DataAccess
        Public Shared Function Query(ByVal sql As String, ByVal ParamArray values() As Object) As DataTable
            Dim dt As New DataTable
            Using con As New MySqlConnection(ConfigurationManager.ConnectionStrings("IPDB").ConnectionString), cmd As New MySqlCommand(sql, con)
                For i As Integer = 0 To values.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i, values(i))
                Next
                Using adapter As New MySqlDataAdapter(cmd)
                    adapter.Fill(dt)
                End Using
            End Using
            Return dt
        End Function

        ''' <summary>
        ''' The rows of one code list (see codelist in db/schema.sql) whose code or text holds
        ''' searchval, as the columns codeName and descName; with a parent, only that parent's rows.
        ''' </summary>
        Public Shared Function CodeList(ByVal type As String, ByVal searchval As String, ByVal codeName As String, ByVal descName As String, Optional ByVal parent As String = Nothing) As DataTable
            Return Query("SELECT CL_CODE " & codeName & ", CLC_DESC " & descName & " FROM codelist WHERE CL_TYPE = @p0" &
                         " AND (CLC_DESC LIKE CONCAT('%', @p1, '%') OR CL_CODE LIKE CONCAT('%', @p1, '%'))" &
                         " AND (@p2 IS NULL OR CL_PARENT = @p2) ORDER BY CLC_DESC", type, searchval, parent)
        End Function
    End Class
End Namespace
