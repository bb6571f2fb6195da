Imports System.Data.OleDb
Imports System.IO
Imports DbUtilsModule.DbUtils
Imports POSSQLServer.POSControl
Imports pRoMiSeNewsClass

' Adds one news item for every shop and prints each shop's feed: Example <database file> <title> <detail>
Module Program
    Sub Main(ByVal args As String())
        ' Checked before the connection opens, because the two setup scripts below should run only
        ' for a file that did not exist yet.
        Dim isNew As Boolean = Not File.Exists(args(0))
        Dim dbutil As New CDBUtil
        Using dbcnn As New OleDbConnection("Data Source=" & args(0))
            dbcnn.Open()
            If isNew Then
                ' News.sql runs before Sample.sql, so the sample shops and staff go into tables
                ' the first script has made.
                dbutil.sqlExecute(File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "News.sql")), dbcnn)
                dbutil.sqlExecute(File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "Sample.sql")), dbcnn)
            End If
            ' A section is added only when none exists. GetMaxSection gives the highest id plus
            ' one, so it gives 1 on an empty table.
            If ClsNews.GetSection(dbutil, dbcnn).Rows.Count = 0 Then
                ClsNews.InsertSection(dbutil, dbcnn, ClsNews.GetMaxSection(dbutil, dbcnn), "News", "Shop news")
            End If
            ' Whatever section GetSection lists first is used, whether it was just added or was
            ' already there.
            Dim SectionID As Integer = ClsNews.GetSection(dbutil, dbcnn).Rows(0)("SectionID")
            If ClsNews.GetCategory(dbutil, dbcnn, SectionID).Rows.Count = 0 Then
                ' GetMaxCategory likewise gives the next free category id, for example 4 when
                ' categories 1 to 3 exist.
                ClsNews.InsertCategory(dbutil, dbcnn, ClsNews.GetMaxCategory(dbutil, dbcnn), "General", "General news", SectionID)
            End If
            Dim CategoryID As Integer = ClsNews.GetCategory(dbutil, dbcnn, SectionID).Rows(0)("CategoryID")
            ' Type 0 asks for shops of every type. The tests show that shops of an event that has
            ' ended are left out.
            Dim rsShop As DataTable = ClsNews.GetShop(dbutil, dbcnn, 0)
            ' GetMaxIDNews gives 0 on an empty table rather than a next id, so 1 is added here:
            ' with items 1 to 3 stored, the new one is 4.
            Dim NewsID As Integer = ClsNews.GetMaxIDNews(dbutil, dbcnn) + 1

            ' The news row, one link per shop and the folder row share this transaction, so
            ' nothing of the item stays if the program stops before Commit.
            Dim dbTrans As OleDbTransaction = dbcnn.BeginTransaction()
            ' The title is passed again as the description. FormatDate already quotes the start
            ' date, and the unquoted "NULL" leaves the item without an end date.
            ClsNews.InsertNews(dbutil, dbcnn, dbTrans, NewsID, args(1), args(1), args(2), SectionID, CategoryID, FormatDate(Today), "NULL", 1, 1, 0)
            For Each shop As DataRow In rsShop.Rows
                ClsNews.InsertNewsLink(dbutil, dbcnn, dbTrans, NewsID, shop("ProductlevelID"))
            Next
            ' The folder path is built from the id, for example "News/4".
            ClsNews.InsertNewsProperty(dbutil, dbcnn, dbTrans, NewsID, "News/" & NewsID)
            dbTrans.Commit()

            For Each shop As DataRow In rsShop.Rows
                ' Runs only after Commit, so each shop's feed already includes the new item,
                ' subject to the feed's limit of the ten newest live items.
                Dim feed As DataTable = ClsNews.GetNewsForXMLFile(dbutil, dbcnn, shop("ProductlevelID"))
                ' The table name becomes the name of each row element that WriteXml writes.
                feed.TableName = "News"
                feed.WriteXml(Console.Out)
                Console.WriteLine()
            Next
        End Using
    End Sub
End Module
