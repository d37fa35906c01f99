Namespace Cylaza.Mediware.CAS.Domain
    ' Opens the nursing database that Web.config's "Nursing" connection string names, and runs SQL on it with values as parameters @p0, @p1, ...
    Friend Module NursingDb
        Public Function Open() As SqliteConnection
            ' The caller owns the opened connection and must dispose it.
            Dim con As New SqliteConnection(Configuration.ConfigurationManager.ConnectionStrings("Nursing").ConnectionString)
            con.Open()
            Return con
        End Function

        Public Function Command(ByVal con As SqliteConnection, ByVal Sql As String, ByVal ParamArray Values() As Object) As SqliteCommand
            Dim cmd As New SqliteCommand(Sql, con)
            ' Names follow argument position, so the SQL may use one @pN several times, as
            ' GetInPatientList does with @p1. With no values, no parameters are added.
            For i As Integer = 0 To Values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, Values(i))
            Next
            Return cmd
        End Function

        Public Function GetTable(ByVal Sql As String, ByVal ParamArray Values() As Object) As DataTable
            Dim dt As New DataTable
            Using con As SqliteConnection = Open()
                ' Values goes on as the array itself, so its numbering is kept. The Using closes
                ' the connection after Fill, and the filled table outlives it.
                Dim adapter As New SqliteDataAdapter(Command(con, Sql, Values))
                adapter.Fill(dt)
            End Using
            Return dt
        End Function
    End Module
End Namespace
