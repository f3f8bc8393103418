'The rules of the back office classes that the reports rest on: formats, texts and shops from the settings
<Collection("database")>
Public Class SettingsTests

    ''' <summary>
    ''' This class uses the same shared database as ReportTests.
    ''' </summary>
    Private ReadOnly fx As DatabaseFixture

    Public Sub New(ByVal fixture As DatabaseFixture)
        fx = fixture
    End Sub

    <Fact>
    Public Sub FormatsComeFromTheSettingsOfTheLanguage()
        Dim formats As DataRow = New POSMySQL.POSControl.UtilityFunction().FormatParam(Nothing, 2, fx.Cnn).Rows(0)
        Dim dates As New POSMySQL.GlobalFunctions.MyDateTime
        ' ItemArray follows the column order of FormatParam's select: quantity, currency, percent,
        ' date and time formats.
        Assert.Equal("0.0 0.000 0% yyyy-MM-dd HH:mm:ss", String.Join(" ", formats.ItemArray))
        Assert.Equal("2026-12-01", dates.FormatDateTime(#12/1/2026 12:30:00 PM#, "DateOnly", 2, fx.Cnn))
        ' For "DateAndTime", the time format is added after the date format with one space between
        ' them.
        Assert.Equal("2026-12-01 12:30:00", dates.FormatDateTime(#12/1/2026 12:30:00 PM#, "DateAndTime", 2, fx.Cnn))
    End Sub

    <Fact>
    Public Sub LangInfoGivesTextNAtRowNOfEachLanguage()
        ' LangID -1 keeps every language column.
        Dim texts As DataTable = pRoMiSeLanguage.pRoMiSeLanguage.LangInfo(6, 2, -1, fx.LangPath)
        ' Row N holds TextID N, so the texts are read by index.
        Assert.Equal({"Total of", " group", "Total of", "Grand total", "Total", "Received by", "Paid by"}, _
                     {89, 90, 91, 92, 97, 109, 113}.Select(Function(n) CStr(texts.Rows(n)("lang1"))))
        ' Any other LangID removes every language column except its own.
        Assert.False(pRoMiSeLanguage.pRoMiSeLanguage.LangInfo(6, 2, 2, fx.LangPath).Columns.Contains("lang1"))
    End Sub

    <Fact>
    Public Sub ShopsOfAStaffRoleAreOnlyThoseItMaySee()
        Dim shops As New BackOfficeClass.Configuration.CCategory
        ' -999 gives every shop, ordered by ProductLevelID.
        Assert.Equal({1, 2}, shops.GetProductLevel(-999, fx.Cnn).Rows.Cast(Of DataRow).Select(Function(r) CInt(r("ProductLevelID"))))
        Assert.Equal(2, shops.GetProductLevel(2, fx.Cnn).Rows(0)("ProductLevelID"))
        Assert.Equal(2, shops.GetProductLevelAccess(-999, 5, fx.Cnn).Rows(0)("ProductLevelID"))
        ' Role 5 has no access row for shop 1, so the result is empty.
        Assert.Equal(0, shops.GetProductLevelAccess(1, 5, fx.Cnn).Rows.Count)
        ' Role 6 has no access rows at all, so it sees no shop.
        Assert.Equal(0, shops.GetProductLevelAccess(-999, 6, fx.Cnn).Rows.Count)
    End Sub

End Class
