Namespace Global.POSMySQL.POSControl

    Public Class CDBUtil

        'SQLParams: the values of the @names in the statement; a copy of each is handed to the command
        Public Function List(ByVal SQLStatement As String, _
                             ByVal objCnn As MySqlConnection, _
                             ByVal ParamArray SQLParams() As MySqlParameter _
                             ) As DataTable

            Dim dt As New DataTable
            Dim adapter As New MySqlDataAdapter(SQLStatement, objCnn)

            For Each param As MySqlParameter In SQLParams
                adapter.SelectCommand.Parameters.Add(param.Clone())
            Next
            adapter.Fill(dt)
            Return dt

        End Function

        Public Sub sqlExecute(ByVal SQLStatement As String, _
                              ByVal objCnn As MySqlConnection)

            Dim cmd As New MySqlCommand(SQLStatement, objCnn)

            cmd.ExecuteNonQuery()

        End Sub

    End Class

    'Handed to FormatParam by the reports; the formats themselves come back as its DataTable
    Public Class FormatClass
    End Class

    Public Class UtilityFunction

        'One row with the .NET format strings of the language: QtyFormat, CurrencyFormat,
        'PercentFormat (it holds %, as the reports format a fraction with it), DateFormat, TimeFormat
        Public Function FormatParam(ByVal FormatObject As FormatClass, _
                                    ByVal LangID As Integer, _
                                    ByVal objCnn As MySqlConnection _
                                    ) As DataTable

            Dim dt As New DataTable
            Dim cmd As New MySqlCommand("select QtyFormat,CurrencyFormat,PercentFormat,DateFormat,TimeFormat from LanguageFormat where LangID=@LangID", objCnn)
            Dim adapter As New MySqlDataAdapter(cmd)

            cmd.Parameters.AddWithValue("@LangID", LangID)
            adapter.Fill(dt)
            Return dt

        End Function

    End Class

End Namespace
