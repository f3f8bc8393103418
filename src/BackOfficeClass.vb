Namespace Global.BackOfficeClass.Configuration

    ''' <summary>
    ''' Each method runs its own parameterised query on the caller's connection and returns a new
    ''' DataTable; an unknown PropertyID gives a table with no rows.
    ''' </summary>
    Public Class CPreferences

        'The back office's preferences row (EnableNotInRevenue, ...)
        Public Function PropertyInfo(ByVal PropertyID As Integer, _
                                     ByVal objCnn As MySqlConnection _
                                     ) As DataTable

            Dim dt As New DataTable
            Dim cmd As New MySqlCommand("select * from Property where PropertyID=@PropertyID", objCnn)
            Dim adapter As New MySqlDataAdapter(cmd)

            ' The adapter holds this same command object, so adding the parameter after building
            ' the adapter still works, as long as it is added before Fill.
            cmd.Parameters.AddWithValue("@PropertyID", PropertyID)
            adapter.Fill(dt)
            Return dt

        End Function

    End Class

    ''' <summary>
    ''' Every lookup here uses -999 as "no filter" and sorts by ProductLevelID, so shop lists come
    ''' back in id order.
    ''' </summary>
    Public Class CCategory

        'The shops (ProductLevel rows); ProductLevelID -999 gives every shop
        Public Function GetProductLevel(ByVal ProductLevelID As Integer, _
                                        ByVal objCnn As MySqlConnection _
                                        ) As DataTable

            Dim dt As New DataTable
            ' When the argument is -999, the first half of the OR is true for every row; any other
            ' value matches only its own ProductLevelID, and an unknown one gives no rows.
            Dim cmd As New MySqlCommand("select * from ProductLevel where (@ProductLevelID=-999 OR ProductLevelID=@ProductLevelID) order by ProductLevelID", objCnn)
            Dim adapter As New MySqlDataAdapter(cmd)

            cmd.Parameters.AddWithValue("@ProductLevelID", ProductLevelID)
            adapter.Fill(dt)
            Return dt

        End Function

        'The shops of GetProductLevel that the staff role may see (StaffRoleAccess rows)
        Public Function GetProductLevelAccess(ByVal ProductLevelID As Integer, _
                                              ByVal StaffRoleID As Integer, _
                                              ByVal objCnn As MySqlConnection _
                                              ) As DataTable

            Dim dt As New DataTable
            ' The inner join keeps a shop only if StaffRoleAccess has a row for both this role and
            ' that shop, so a role with no access rows gets an empty table rather than every shop.
            Dim cmd As New MySqlCommand("select a.* from ProductLevel a inner join StaffRoleAccess b ON a.ProductLevelID=b.ProductLevelID " & _
                                        "where b.StaffRoleID=@StaffRoleID AND (@ProductLevelID=-999 OR a.ProductLevelID=@ProductLevelID) order by a.ProductLevelID", objCnn)
            Dim adapter As New MySqlDataAdapter(cmd)

            ' A single named parameter serves both places where @ProductLevelID appears in the
            ' statement.
            cmd.Parameters.AddWithValue("@ProductLevelID", ProductLevelID)
            cmd.Parameters.AddWithValue("@StaffRoleID", StaffRoleID)
            adapter.Fill(dt)
            Return dt

        End Function

    End Class

End Namespace
