'A fresh database stockreports_test on the server of the setting STOCKREPORTS_DB, made from the
'shipped schema and the rows of data.sql, shared by every test of the collection "database".
Public Class DatabaseFixture
    Implements IDisposable

    Public ReadOnly Cnn As MySqlConnection
    Public ReadOnly LangPath As String = System.IO.Path.Combine(AppContext.BaseDirectory, "lang")

    Public Sub New()
        Dim builder As New MySqlConnectionStringBuilder(If(Environment.GetEnvironmentVariable("STOCKREPORTS_DB"), _
                                                           "Server=localhost;Database=stockreports;User ID=stockreports;Password=stockreports"))
        Dim cmd As MySqlCommand

        builder.Database = ""
        Cnn = New MySqlConnection(builder.ConnectionString)
        Cnn.Open()
        cmd = New MySqlCommand("DROP DATABASE IF EXISTS stockreports_test; CREATE DATABASE stockreports_test; USE stockreports_test; " & _
                               System.IO.File.ReadAllText(System.IO.Path.Combine(AppContext.BaseDirectory, "schema.sql")) & _
                               System.IO.File.ReadAllText(System.IO.Path.Combine(AppContext.BaseDirectory, "data.sql")), Cnn)
        cmd.ExecuteNonQuery()
    End Sub

    'The rows of report HTML as text: a line a row, each cell followed by "|"
    Public Shared Function Rows(ByVal html As String) As String()
        Dim text As String = Regex.Replace(html, "</td>", "|")
        text = Regex.Replace(text, "<tr[^>]*>", vbLf)
        text = Regex.Replace(text.Replace("<br>", " "), "<[^>]+>", "").Replace("&nbsp;", "")
        Return text.Split(vbLf).Where(Function(line) line <> "").ToArray()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Cnn.Close()
    End Sub

End Class

<CollectionDefinition("database")>
Public Class DatabaseCollection
    Implements ICollectionFixture(Of DatabaseFixture)
End Class
