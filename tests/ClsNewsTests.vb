Imports System.Data.OleDb
Imports System.Globalization
Imports System.IO
Imports DbUtilsModule.DbUtils
Imports POSSQLServer.POSControl

' Each test runs ClsNews as a caller does, on a fresh database made from src/News.sql and example/Sample.sql:
' shops 1 and 2 (type 1), 3 (an event that has ended) and 4 (an event still running); staff 1 and 2.
Public Class ClsNewsTests
    Implements IDisposable
    Private ReadOnly dbutil As New CDBUtil
    ''' <summary>
    ''' An in-memory database lasts only as long as this connection, so each test object gets a
    ''' database of its own built from the two scripts.
    ''' </summary>
    Private ReadOnly dbcnn As New OleDbConnection("Data Source=:memory:")
    ''' <summary>
    ''' Already quoted literals, so they go straight in as StartDate or EndDate, just as the
    ''' unquoted "NULL" does for no end date.
    ''' </summary>
    Private ReadOnly Yesterday As String = FormatDate(Today.AddDays(-1))
    Private ReadOnly Tomorrow As String = FormatDate(Today.AddDays(1))

    Public Sub New()
        dbcnn.Open()
        ' The scripts must run in this order, as in the example program.
        dbutil.sqlExecute(File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "News.sql")), dbcnn)
        dbutil.sqlExecute(File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "Sample.sql")), dbcnn)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Closing the connection also drops the in-memory database.
        dbcnn.Dispose()
    End Sub

    ' Sections 1 to 3, each with a category of the same id.
    Private Sub AddSections()
        For id As Integer = 1 To 3
            ' Section n and category n share an id, and category n is put under section n.
            ' Afterwards GetMaxCategory returns 4.
            ClsNews.InsertSection(dbutil, dbcnn, id, "Section " & id, "")
            ClsNews.InsertCategory(dbutil, dbcnn, id, "Category " & id, "", id)
        Next
    End Sub

    ' A news item in category and section CategoryID, linked to ShopIDs, written in one transaction.
    Private Sub AddNews(ByVal NewsID As Integer, ByVal CategoryID As Integer, ByVal StartDate As String, ByVal EndDate As String,
                        ByVal Activate As Integer, ByVal ParamArray ShopIDs As Integer())
        Dim dbTrans As OleDbTransaction = dbcnn.BeginTransaction()
        ' Both the section and the category argument get CategoryID, so an item in category 2 also
        ' lies in section 2. Activate becomes the published flag, and the staff id is 1.
        ClsNews.InsertNews(dbutil, dbcnn, dbTrans, NewsID, "News " & NewsID, "", "", CategoryID, CategoryID, StartDate, EndDate, Activate, 1, 0)
        For Each ShopID As Integer In ShopIDs
            ClsNews.InsertNewsLink(dbutil, dbcnn, dbTrans, NewsID, ShopID)
        Next
        dbTrans.Commit()
    End Sub

    Private Shared Function Column(ByVal table As DataTable, ByVal name As String) As Object()
        ' Keeps the query's row order, so assertions made with it depend on that order. Sorted is
        ' for results whose order is not fixed.
        Return table.Rows.Cast(Of DataRow)().Select(Function(row) row(name)).ToArray()
    End Function

    Private Shared Function Sorted(ByVal table As DataTable, ByVal name As String) As Integer()
        ' CInt is needed because integer columns come back as Long.
        Return Column(table, name).Select(Function(v) CInt(v)).OrderBy(Function(v) v).ToArray()
    End Function

    <Fact> Public Sub GetShop_ListsCodeAndNameOfAShopType()
        ' Shop type 1 holds shops 1 and 2. ShopName joins the shop code and name with a colon.
        Assert.Equal(New Object() {"S01:Siam", "S02:Chiang Mai"}, Column(ClsNews.GetShop(dbutil, dbcnn, 1), "ShopName"))
    End Sub

    <Fact> Public Sub Sections_AddChangeDeleteAndList()
        ' With no sections GetMaxSection gives 1, and after ids 1 and 2 it gives 3, so it is
        ' always the highest id plus one.
        Assert.Equal(1, ClsNews.GetMaxSection(dbutil, dbcnn))
        ClsNews.InsertSection(dbutil, dbcnn, 1, "Promotions", "")
        ClsNews.InsertSection(dbutil, dbcnn, 2, "Events", "")
        Assert.Equal(3, ClsNews.GetMaxSection(dbutil, dbcnn))
        ClsNews.UpdateSection(dbutil, dbcnn, 1, "Offers", "This month")
        ClsNews.DeletedSection(dbutil, dbcnn, 2)
        Dim rsSection As DataTable = ClsNews.GetSection(dbutil, dbcnn)
        Assert.Equal(New Object() {"Offers"}, Column(rsSection, "SectionTitle"))
        ' Published holds a text label rather than a 0 or 1 flag.
        Assert.Equal("เผยแพร่", CStr(rsSection.Rows(0)("Published")))
        Assert.Equal("This month", CStr(ClsNews.GetSection(dbutil, dbcnn, 1).Rows(0)("SectionDescription")))
        ' A deleted section no longer appears in either form of GetSection.
        Assert.Equal(0, ClsNews.GetSection(dbutil, dbcnn, 2).Rows.Count)
    End Sub

    <Fact> Public Sub Categories_AddChangeDeleteAndListBySection()
        AddSections()
        Assert.Equal(4, ClsNews.GetMaxCategory(dbutil, dbcnn))
        ClsNews.UpdateCategory(dbutil, dbcnn, 1, "Moved", "", 2)
        ClsNews.DeleteCategory(dbutil, dbcnn, 3)
        ' Category 1 now sits under section 2, so section 2 lists categories 1 and 2 and section 1
        ' lists none. Passing -1 lists every category, the same as giving no section.
        Assert.Equal({1, 2}, Sorted(ClsNews.GetCategory(dbutil, dbcnn), "CategoryID"))
        Assert.Equal({1, 2}, Sorted(ClsNews.GetCategory(dbutil, dbcnn, 2), "CategoryID"))
        Assert.Equal({1, 2}, Sorted(ClsNews.GetCategory(dbutil, dbcnn, -1), "CategoryID"))
        Assert.Equal(0, ClsNews.GetCategory(dbutil, dbcnn, 1).Rows.Count)
        Assert.Equal(New Object() {"Moved"}, Column(ClsNews.GetCategoryList(dbutil, dbcnn, 1, 2), "CategoryTitle"))
    End Sub

    <Fact> Public Sub WriteNewsInATransaction()
        AddSections()
        ' Unlike GetMaxSection, this gives 0 on an empty table, so callers add 1 themselves.
        Assert.Equal(0, ClsNews.GetMaxIDNews(dbutil, dbcnn))
        AddNews(1, 1, FormatDate(Today), "NULL", 1)
        AddNews(2, 1, FormatDate(Today), Tomorrow, 1)
        Assert.Equal(2, ClsNews.GetMaxIDNews(dbutil, dbcnn))
        Dim dbTrans As OleDbTransaction = dbcnn.BeginTransaction()
        ' Arguments follow InsertNews's order. Here published is 0 and the staff id is 2, which is
        ' stored as UpdateStaffID.
        ClsNews.UpdateNews(dbutil, dbcnn, dbTrans, 1, "Changed", "", "New detail", 2, 2, FormatDate(Today), Tomorrow, 0, 2, 1)
        dbTrans.Commit()
        ' DeletedNews sets Deleted to 1 rather than removing the row, so GetNews still finds item
        ' 2.
        ClsNews.DeletedNews(dbutil, dbcnn, 2)
        Dim rsNews As DataRow = ClsNews.GetNews(dbutil, dbcnn, 1).Rows(0)
        Assert.Equal({"Changed", "New detail", 2L, 0L, 2L}, {rsNews("Title"), rsNews("Detail"), rsNews("CategoryID"), rsNews("Published"), rsNews("UpdateStaffID")})
        ' The end date is stored as text without the literal's quotes.
        Assert.Equal(Tomorrow.Trim("'"c), CStr(rsNews("FinishPublished")))
        Assert.Equal(1L, ClsNews.GetNews(dbutil, dbcnn, 2).Rows(0)("Deleted"))
    End Sub

    <Fact> Public Sub NewsLinksAndFolder()
        AddSections()
        AddNews(1, 1, FormatDate(Today), "NULL", 1, 1, 2)
        Dim dbTrans As OleDbTransaction = dbcnn.BeginTransaction()
        ' Removes every link of item 1 inside the transaction. The two inserts then replace shops
        ' 1 and 2 with shops 2 and 4.
        ClsNews.DeletedNewsLink(dbutil, dbcnn, dbTrans, 1)
        ClsNews.InsertNewsLink(dbutil, dbcnn, dbTrans, 1, 2)
        ClsNews.InsertNewsLink(dbutil, dbcnn, dbTrans, 1, 4)
        ClsNews.InsertNewsProperty(dbutil, dbcnn, dbTrans, 1, "News/1")
        dbTrans.Commit()
        Assert.Equal({2, 4}, Sorted(ClsNews.GetNewsLink(dbutil, dbcnn, 1), "ShopID"))
        Assert.Equal(New Object() {"News/1"}, Column(dbutil.List("Select FeedFolder From FeedProperty Where ID=1", dbcnn), "FeedFolder"))
    End Sub

    <Fact> Public Sub ActevateNewsFlipsTheState()
        AddSections()
        AddNews(1, 1, FormatDate(Today), "NULL", 1)
        AddNews(2, 1, FormatDate(Today), "NULL", 0)
        ' ActevateNews is given the current state and stores the opposite: 1 leaves 0 and 0 leaves
        ' 1. It returns True in both cases.
        Assert.True(ClsNews.ActevateNews(dbutil, dbcnn, 1, 1))
        Assert.True(ClsNews.ActevateNews(dbutil, dbcnn, 2, 0))
        Assert.Equal(0L, ClsNews.GetNews(dbutil, dbcnn, 1).Rows(0)("Published"))
        Assert.Equal(1L, ClsNews.GetNews(dbutil, dbcnn, 2).Rows(0)("Published"))
    End Sub

    <Fact> Public Sub GetNews_StatesFiltersAndButtonText()
        AddSections()
        AddNews(1, 1, FormatDate(Today), "NULL", 1)
        AddNews(2, 1, FormatDate(Today), "NULL", 0)
        AddNews(3, 1, FormatDate(Today.AddDays(-9)), Yesterday, 1)
        AddNews(4, 2, FormatDate(Today), Tomorrow, 1)
        ' -1 in each filter means no filter.
        Dim rsNews As DataTable = ClsNews.GetNews(dbutil, dbcnn, -1, -1, -1)
        Assert.Equal({1, 2, 3, 4}, Sorted(rsNews, "ContentID"))
        ' Status is button text that follows Published, so item 1 (published) and item 2
        ' (unpublished) get different labels.
        Assert.Equal(New Object() {"กดเพื่องดเผยแพร่", "กดเพื่อเผยแพร่"}, rsNews.Rows.Cast(Of DataRow)().OrderBy(Function(r) r("ContentID")).Take(2).Select(Function(r) r("Status")))
        ' State 1 takes published items that have not ended, state 2 unpublished ones, and state 3
        ' items whose end date has passed. Item 3 is published but ended, so it counts only in
        ' state 3.
        Assert.Equal({1, 4}, Sorted(ClsNews.GetNews(dbutil, dbcnn, -1, -1, 1), "ContentID"))
        Assert.Equal({2}, Sorted(ClsNews.GetNews(dbutil, dbcnn, -1, -1, 2), "ContentID"))
        Assert.Equal({3}, Sorted(ClsNews.GetNews(dbutil, dbcnn, -1, -1, 3), "ContentID"))
        Assert.Equal({4}, Sorted(ClsNews.GetNews(dbutil, dbcnn, 2, -1, -1), "ContentID"))
        ' With the second filter at 1, state 1 keeps only item 1, since item 4 lies in section and
        ' category 2.
        Assert.Equal({1}, Sorted(ClsNews.GetNews(dbutil, dbcnn, -1, 1, 1), "ContentID"))
    End Sub

    <Fact> Public Sub ShopFeed_LeavesOutWhatIsNotLiveForTheShop()
        AddSections()
        ' Items 1 to 7 each fail one rule for shop 1's feed: a future start, an end already past,
        ' unpublished, deleted, a deleted section, a deleted category, or a link only to shop 2.
        AddNews(1, 1, Tomorrow, "NULL", 1, 1)
        AddNews(2, 1, Yesterday, Yesterday, 1, 1)
        AddNews(3, 1, Yesterday, "NULL", 0, 1)
        AddNews(4, 1, Yesterday, "NULL", 1, 1)
        ClsNews.DeletedNews(dbutil, dbcnn, 4)
        AddNews(5, 2, Yesterday, "NULL", 1, 1)
        ClsNews.DeletedSection(dbutil, dbcnn, 2)
        AddNews(6, 3, Yesterday, "NULL", 1, 1)
        ClsNews.DeleteCategory(dbutil, dbcnn, 3)
        AddNews(7, 1, Yesterday, "NULL", 1, 2)
        ' Item 8 ends today and stays in the feed, so the end date counts as inclusive. Item 9
        ' starts today and also stays.
        AddNews(8, 1, Yesterday, FormatDate(Today), 1, 1)
        AddNews(9, 1, FormatDate(Today), "NULL", 1, 1, 2)
        Dim feed As DataTable = ClsNews.GetNewsForXMLFile(dbutil, dbcnn, 1)
        Assert.Equal({8, 9}, Sorted(feed, "ContentID"))
        ' Every feed row carries the name of the shop it was asked for.
        Assert.Equal(New Object() {"S01:Siam", "S01:Siam"}, Column(feed, "ShopName"))
    End Sub

    <Fact> Public Sub Staff_AllOrOne()
        ' With no id, GetStaff lists all staff in table order, and an id of 0 does the same.
        Assert.Equal(New Object() {"Somchai Jaidee", "Malee Sukjai"}, Column(ClsNews.GetStaff(dbutil, dbcnn), "StaffName"))
        Assert.Equal({2}, Sorted(ClsNews.GetStaff(dbutil, dbcnn, 2), "StaffID"))
        Assert.Equal(2, ClsNews.GetStaff(dbutil, dbcnn, 0).Rows.Count)
    End Sub

    <Fact> Public Sub GetShop_LeavesOutEndedEventShops_ZeroMeansEveryType()
        ' Shop 3 belongs to an event that has ended, so type 0 leaves it out. Type 2 holds only
        ' the running event shop 4.
        Assert.Equal({1, 2, 4}, Sorted(ClsNews.GetShop(dbutil, dbcnn, 0), "ProductlevelID"))
        Assert.Equal({4}, Sorted(ClsNews.GetShop(dbutil, dbcnn, 2), "ProductlevelID"))
    End Sub

    <Fact> Public Sub ShopFeed_GivesTheNewestTen()
        AddSections()
        For NewsID As Integer = 1 To 11
            AddNews(NewsID, 1, Yesterday, "NULL", 1, 1)
        Next
        ' Waits just over a second so item 12 is stored with a later time than items 1 to 11,
        ' which may share one second.
        Threading.Thread.Sleep(1100)
        AddNews(12, 1, Yesterday, "NULL", 1, 1)
        Dim feed As DataTable = ClsNews.GetNewsForXMLFile(dbutil, dbcnn, 1)
        Assert.Equal(10, feed.Rows.Count)
        ' The feed is capped at ten rows, newest first.
        Assert.Equal(12L, feed.Rows(0)("ContentID"))
    End Sub

    <Fact> Public Sub QuotesAndPlusAreStoredUnchanged()
        AddSections()
        Dim dbTrans As OleDbTransaction = dbcnn.BeginTransaction()
        ' The apostrophes and plus signs in these texts must come back exactly as written.
        ClsNews.InsertNews(dbutil, dbcnn, dbTrans, 1, "Buy 1 + get 1 'free'", "It's", "a+b", 1, 1, FormatDate(Today), "NULL", 1, 1, 0)
        dbTrans.Commit()
        Dim rsNews As DataRow = ClsNews.GetNews(dbutil, dbcnn, 1).Rows(0)
        Assert.Equal(New Object() {"Buy 1 + get 1 'free'", "It's", "a+b"}, {rsNews("Title"), rsNews("Description"), rsNews("Detail")})
    End Sub

    <Fact> Public Sub RolledBackNewsLeavesNothing()
        AddSections()
        Dim dbTrans As OleDbTransaction = dbcnn.BeginTransaction()
        ClsNews.InsertNews(dbutil, dbcnn, dbTrans, 1, "Draft", "", "", 1, 1, FormatDate(Today), "NULL", 1, 1, 0)
        ClsNews.InsertNewsLink(dbutil, dbcnn, dbTrans, 1, 1)
        ClsNews.InsertNewsProperty(dbutil, dbcnn, dbTrans, 1, "News/1")
        ' Rollback undoes the news row, the link and the folder row together.
        dbTrans.Rollback()
        Assert.Equal(0, ClsNews.GetMaxIDNews(dbutil, dbcnn))
        Assert.Equal(0, ClsNews.GetNewsLink(dbutil, dbcnn, 1).Rows.Count)
        Assert.Equal(0, dbutil.List("Select * From FeedProperty", dbcnn).Rows.Count)
    End Sub

    <Fact> Public Sub DateLiteralsAreGregorianUnderThaiCulture()
        Dim culture As CultureInfo = CultureInfo.CurrentCulture
        ' The th-TH culture uses a Buddhist-era calendar by default, so this checks that both
        ' formatters still give Gregorian years.
        CultureInfo.CurrentCulture = New CultureInfo("th-TH")
        Try
            Assert.Equal("'2026-12-16'", FormatDate(#12/16/2026 1:05:09 PM#))
            Assert.Equal("'2026-12-16 13:05:09'", FormatDateTime(#12/16/2026 1:05:09 PM#))
        Finally
            CultureInfo.CurrentCulture = culture
        End Try
    End Sub
End Class
