Namespace Global.pRoMiSeLanguage

    Public Class pRoMiSeLanguage

        'The texts of one page of the back office, from the tab separated file lang/Lang<ModuleID>_<PageID>.txt
        'under LangPath: a header line "TextID<TAB>lang1<TAB>lang2...", then a line a text.
        'Row N of the table is text N; LangID -1 keeps every language, another only its column langN.
        Public Shared Function LangInfo(ByVal ModuleID As Integer, _
                                        ByVal PageID As Integer, _
                                        ByVal LangID As Integer, _
                                        ByVal LangPath As String _
                                        ) As DataTable

            Dim lines() As String = System.IO.File.ReadAllLines(System.IO.Path.Combine(LangPath, "Lang" & ModuleID & "_" & PageID & ".txt"))
            Dim fields() As String
            Dim dt As New DataTable
            Dim i, j, textID As Integer

            For Each columnName As String In Split(lines(0), vbTab)
                dt.Columns.Add(columnName)
            Next

            For i = 1 To lines.Length - 1
                fields = Split(lines(i), vbTab)
                textID = CInt(fields(0))
                Do While dt.Rows.Count <= textID
                    dt.Rows.Add(dt.NewRow())
                Loop
                For j = 0 To fields.Length - 1
                    dt.Rows(textID).Item(j) = fields(j)
                Next
            Next

            For j = dt.Columns.Count - 1 To 1 Step -1
                If LangID <> -1 And dt.Columns(j).ColumnName <> "lang" & LangID.ToString Then
                    dt.Columns.RemoveAt(j)
                End If
            Next

            Return dt

        End Function

    End Class

End Namespace
