Namespace Cylaza.Sysatro.CAS.Core
    ''' <summary>
    ''' Runs a query against the SQLite database of the connection string "App" in web.config and
    ''' returns its rows. The values are bound in order as @p0, @p1, ...
    ''' </summary>
    Friend Module DataHelper
        Friend Function GetTable(ByVal sSql As String, ByVal ParamArray values() As Object) As DataTable
            Dim dt As New DataTable
            Using con As New SqliteConnection(ConfigurationManager.ConnectionStrings("App").ConnectionString)
                Using cmd As New SqliteCommand(sSql, con)
                    For i As Integer = 0 To values.Length - 1
                        cmd.Parameters.AddWithValue("@p" & i, values(i))
                    Next
                    Call New SqliteDataAdapter(cmd).Fill(dt)
                End Using
            End Using
            Return dt
        End Function
    End Module
End Namespace
