Imports DbUtilsModule.DbUtils
Imports POSSQLServer.POSControl
Imports System.Data.OleDb
Public Class ClsNews
    ''' <summary>
    ''' Returns shops for a picker, leaving out event shops whose shop end date has already passed.
    ''' ShopTypeID is an Integer, so comparing it with Nothing means comparing with 0: passing 0
    ''' drops the shop-type filter.
    ''' </summary>
    Public Shared Function GetShop(ByVal dbutil As CDBUtil, ByVal dbcnn As OleDbConnection, ByVal ShopTypeID As Integer) As DataTable
        Dim sql_str As String
        Dim rsShop As DataTable
        Dim ShopID As String = ""
        ' Collects the expired event shops first so the main query can exclude them by ID.
        Dim sql As String = "select productlevelid from productlevel where deleted =0 and IsEvent=1 and EndShopDate <" & FormatDate(Now)
        rsShop = dbutil.List(sql, dbcnn)
        If rsShop.Rows.Count > 0 Then
            ' Joins the IDs into a comma list. For example, rows with IDs 3 and 7 give "3,7",
            ' which later becomes "not in(3,7)".
            For i As Integer = 0 To rsShop.Rows.Count() - 1
                If ShopID = "" Then
                    ShopID = rsShop.Rows(i)("ProductlevelId")
                Else
                    ShopID += "," & rsShop.Rows(i)("ProductlevelId")
                End If
            Next
        End If
        sql_str = "Select pl.ProductlevelID,pl.Productlevelcode +':'+ ProductlevelName as ShopName From productlevel pl " & _
                "Inner Join ShopType st On pl.ShopTypeID=st.ShopTypeID " & _
                "Where pl.Deleted=0"
        If ShopTypeID <> Nothing Then
            sql_str += " And st.ShopTypeID=" & ShopTypeID
        End If
        ' The guard keeps an empty "not in()" list, which is not valid SQL, out of the query when
        ' no event shop has expired.
        If ShopID <> "" Then
            sql_str += " And pl.ProductlevelID not in(" & ShopID & ")"
        End If
        Return dbutil.List(sql_str, dbcnn)
    End Function
    ''' <summary>
    ''' Proposes the next SectionID as the current maximum plus one. An aggregate with no GROUP BY
    ''' always yields exactly one row, so Rows(0) exists even when the table is empty.
    ''' </summary>
    Public Shared Function GetMaxSection(ByVal dbutil As CDBUtil, ByVal dbcnn As OleDbConnection) As Integer
        Dim rsSection As New DataTable
        Dim sql As String = "Select Max(SectionID)as MaxID from feedsection"
        rsSection = dbutil.List(sql, dbcnn)
        ' MAX over an empty table is NULL, so the first section gets ID 1. With sections 1 to 4
        ' present, this returns 5. Deleted rows still count toward the maximum.
        If IsDBNull(rsSection.Rows(0).Item(0)) Then
            Return 1
        Else
            Return rsSection.Rows(0).Item(0) + 1
        End If
    End Function
    Public Shared Function GetSection(ByVal dbutil As CDBUtil, ByVal dbcnn As OleDbConnection) As DataTable
        ' Maps the published flag to a Thai display label. The CASE has no ELSE, so any value
        ' other than 0 or 1 comes back as NULL.
        Dim sql As String = "Select SectionID,SectionTitle,SectionDescription,Case published When 1 then 'เผยแพร่' When 0 then 'งดแพร่' End as Published From feedsection Where Deleted=0"
        Return dbutil.List(sql, dbcnn)
    End Function
    Public Shared Function GetSection(ByVal dbutil As CDBUtil, ByVal dbcnn As OleDbConnection, ByVal SectionID As Integer) As DataTable
        ' Same projection as the parameterless overload, narrowed to one non-deleted section. The
        ' result may be empty if the section is soft-deleted.
        Dim sql As String = "Select SectionID,SectionTitle,SectionDescription,Case published When 1 then 'เผยแพร่' When 0 then 'งดแพร่' End as Published From feedsection Where Deleted=0 And SectionID=" & SectionID
        Return dbutil.List(sql, dbcnn)
    End Function
    Public Shared Function UpdateSection(ByVal dbutil As CDBUtil, ByVal dbcnn As OleDbConnection, ByVal SectionID As Integer, ByVal SectionTitle As String, ByVal SectionDesctription As String) As Boolean
        ' Single quotes are doubled so that titles such as O'Neil stay inside the SQL string
        ' literal.
        Dim sql_str As String = "Update feedsection Set SectionTitle='" & SectionTitle.Replace("'", "''") & "',SectionDescription='" & SectionDesctription.Replace("'", "''") & "' Where SectionID=" & SectionID
        dbutil.sqlExecute(sql_str, dbcnn)
        ' Returns True unconditionally and does not inspect the outcome of sqlExecute.
        Return True
    End Function
    Public Shared Function DeletedSection(ByVal dbutil As CDBUtil, ByVal dbcnn As OleDbConnection, ByVal SectionID As Integer) As Boolean
        ' Soft delete only. The section's categories and content keep their rows, but the joins on
        ' fs.Deleted=0 in GetCategory and GetNews stop returning them.
        Dim sql_str As String = "Update feedsection Set Deleted=1 Where SectionID=" & SectionID
        dbutil.sqlExecute(sql_str, dbcnn)
        Return True
    End Function
    Public Shared Function InsertSection(ByVal dbutil As CDBUtil, ByVal dbcnn As OleDbConnection, ByVal SectionID As Integer, ByVal SectionTitle As String, ByVal SectionDesctription As String) As Boolean
        ' New sections start visible: Deleted=0 and Published=1. The ID comes from the caller,
        ' typically derived through GetMaxSection.
        Dim sql_str As String = "Insert Into feedsection(SectionID,SectionTitle,SectionDescription,Deleted,Published)" & _
                                "Values(" & SectionID & ",'" & SectionTitle.Replace("'", "''") & "','" & SectionDesctription.Replace("'", "''") & "',0,1)"
        dbutil.sqlExecute(sql_str, dbcnn)
        Return True
    End Function
    ''' <summary>
    ''' Same next-ID rule as GetMaxSection, applied to feedcategory: 1 when the table is empty,
    ''' otherwise the maximum plus one.
    ''' </summary>
    Public Shared Function GetMaxCategory(ByVal dbutil As CDBUtil, ByVal dbcnn As OleDbConnection) As Integer
        Dim rsCategory As New DataTable
        Dim sql As String = "Select Max(CategoryID) as MaxID From feedcategory"
        rsCategory = dbutil.List(sql, dbcnn)
        If IsDBNull(rsCategory.Rows(0).Item(0)) Then
            Return 1
        Else
            Return rsCategory.Rows(0).Item(0) + 1
        End If
    End Function
    Public Shared Function GetCategory(ByVal dbutil As CDBUtil, ByVal dbcnn As OleDbConnection) As DataTable
        ' The implicit join drops categories whose parent section is soft-deleted, even when the
        ' category itself is not deleted.
        Dim sql_str As String = "Select fc.SectionID,fc.CategoryID,fc.CategoryTitle,fc.CategoryDescription From feedcategory fc,feedsection fs Where fc.SectionID=fs.SectionID And fc.Deleted=0 And fs.Deleted=0"
        Return dbutil.List(sql_str, dbcnn)
    End Function
    Public Shared Function GetCategoryList(ByVal dbutil As CDBUtil, ByVal dbcnn As OleDbConnection, ByVal CategoryID As Integer, ByVal SectionID As Integer) As DataTable
        ' Matches a category only under the given section. A category that has moved to another
        ' section returns no rows.
        Dim sql_str As String = "Select fc.SectionID,fc.CategoryID,fc.CategoryTitle,fc.CategoryDescription From feedcategory fc,feedsection fs Where fc.SectionID=fs.SectionID And fc.Deleted=0 And fs.Deleted=0 And fc.CategoryID=" & CategoryID & " And fs.SectionID=" & SectionID
        Return dbutil.List(sql_str, dbcnn)
    End Function
    Public Shared Function GetCategory(ByVal dbutil As CDBUtil, ByVal dbcnn As OleDbConnection, ByVal SectionID As Integer) As DataTable
        Dim sql_str As String = "Select fs.SectionID,fc.CategoryID,fc.CategoryTitle,fc.CategoryDescription From feedcategory fc,feedsection fs Where fc.SectionID=fs.SectionID And fc.Deleted=0 And fs.Deleted=0"
        ' Any SectionID of -1 or lower lists categories from all live sections.
        If SectionID > -1 Then
            sql_str += " And fs.SectionID=" & SectionID
        End If
        Return dbutil.List(sql_str, dbcnn)
    End Function
    Public Shared Function UpdateCategory(ByVal dbutil As CDBUtil, ByVal dbcnn As OleDbConnection, ByVal CategoryID As Integer, _
                                          ByVal CategoryTitle As String, ByVal CategoryDescription As String, ByVal SectionID As Integer) As Boolean
        ' Besides renaming, this can move a category to another section by rewriting SectionID.
        ' Content rows keep their own SectionID and are not updated here.
        Dim sql_str As String = "Update feedcategory Set CategoryTitle='" & CategoryTitle.Replace("'", "''") & "',CategoryDescription='" & CategoryDescription.Replace("'", "''") & _
                                "',SectionID=" & SectionID & " Where CategoryID=" & CategoryID
        dbutil.sqlExecute(sql_str, dbcnn)
        Return True
    End Function
    Public Shared Function DeleteCategory(ByVal dbutil As CDBUtil, ByVal dbcnn As OleDbConnection, ByVal CategoryID As Integer) As Boolean
        Dim sql_str As String = "Update feedcategory Set Deleted=1 Where CategoryID=" & CategoryID
        dbutil.sqlExecute(sql_str, dbcnn)
        Return True
    End Function
    Public Shared Function InsertCategory(ByVal dbutil As CDBUtil, ByVal dbcnn As OleDbConnection, ByVal CategoryID As Integer, ByVal CategoryTitle As String, _
                                          ByVal CategoryDescription As String, ByVal SectionID As Integer) As Boolean
        ' New categories are created published and not deleted, under the given SectionID.
        Dim sql_str As String = "Insert Into feedcategory(CategoryID,CategoryTitle,CategoryDescription,Published,SectionID,Deleted)" & _
                                "Values(" & CategoryID & ",'" & CategoryTitle.Replace("'", "''") & "','" & CategoryDescription.Replace("'", "''") & "',1," & _
                                        SectionID & ",0)"
        dbutil.sqlExecute(sql_str, dbcnn)
        Return True
    End Function
    ''' <summary>
    ''' Inserts one content row under the caller's transaction. StartDate and EndDate are spliced in
    ''' verbatim, so each must already be a valid SQL date literal or the text NULL. Created and
    ''' Modified both get the current time, and StaffID fills both the insert and the update staff
    ''' columns.
    ''' </summary>
    Public Shared Function InsertNews(ByVal dbutil As CDBUtil, ByVal dbcnn As OleDbConnection, ByVal dbTrans As OleDbTransaction, ByVal NewsID As Integer, ByVal Titel As String, ByVal Description As String, ByVal Detail As String, ByVal SectionID As Integer, ByVal CategoryID As Integer, ByVal StartDate As String, _
                                      ByVal EndDate As String, ByVal Activate As Integer, ByVal StaffID As Integer, ByVal FileType As Integer) As Boolean
        Dim sql_str As String = "Insert Into feedcontent(ContentID,Title,Description,Detail,Published,Created,Modified,Deleted,SectionID,CategoryID,InsertStaffID,StartPublished,FinishPublished,UpdateStaffID,FileType)" & _
                                "Values(" & NewsID & ",'" & Titel.Replace("'", "''") & "','" & Description.Replace("'", "''") & _
                                        "','" & Detail.Replace("'", "''") & "'," & Activate & "," & FormatDateTime(Now()) & "," & FormatDateTime(Now()) & "," & _
                                        "0," & SectionID & "," & CategoryID & "," & StaffID & "," & StartDate

        ' EndDate is appended as given in both branches, so the literal NULL and a formatted date
        ' end up in the statement the same way.
        If EndDate = "NULL" Then
            sql_str += "," & EndDate & ""
        Else
            sql_str += "," & EndDate & ""
        End If

        ' Closes the VALUES list. The column order in the INSERT header must match the order in
        ' which the values are appended above.
        sql_str += "," & StaffID & "," & FileType & ")"
        dbutil.sqlExecute(sql_str, dbcnn, dbTrans)
        Return True
    End Function
    ''' <summary>
    ''' Adds one content-to-shop link within the same transaction as the content write, so the row
    ''' and its links can commit or roll back together.
    ''' </summary>
    Public Shared Function InsertNewsLink(ByVal dbutil As CDBUtil, ByVal dbcnn As OleDbConnection, ByVal dbTrans As OleDbTransaction, ByVal NewsID As Integer, ByVal ShopID As Integer) As Boolean
        Dim sql_str As String = "Insert Into feedlink(ContentID,ShopID)" & _
                                "Values(" & NewsID & ", " & ShopID & " )"
        dbutil.sqlExecute(sql_str, dbcnn, dbTrans)
        Return True
    End Function
    'New Module Folder
    Public Shared Function InsertNewsProperty(ByVal dbutil As CDBUtil, ByVal dbcnn As OleDbConnection, ByVal dbTrans As OleDbTransaction, ByVal NewsID As Integer, ByVal PathFolder As String) As Boolean
        ' Records a folder path for the content ID in FeedProperty, with single quotes doubled for
        ' the SQL literal.
        Dim sql_str As String = "Insert Into FeedProperty(ID,FeedFolder)" & _
                                "Values(" & NewsID & ", '" & Replace(PathFolder, "'", "''") & "' )"
        dbutil.sqlExecute(sql_str, dbcnn, dbTrans)
        Return True
    End Function
    Public Shared Function DeletedNewsLink(ByVal dbutil As CDBUtil, ByVal dbcnn As OleDbConnection, ByVal dbTrans As OleDbTransaction, ByVal NewsID As Integer) As Boolean
        ' A hard delete of every shop link for the content. Followed by InsertNewsLink calls
        ' inside one transaction, it replaces the item's shop set.
        Dim sql_str As String = "Delete From feedlink Where ContentID=" & NewsID
        dbutil.sqlExecute(sql_str, dbcnn, dbTrans)
        Return True
    End Function
    Public Shared Function UpdateNews(ByVal dbutil As CDBUtil, ByVal dbcnn As OleDbConnection, ByVal dbTrans As OleDbTransaction, ByVal NewsID As Integer, ByVal Titel As String, ByVal Description As String, ByVal Detail As String, ByVal SectionID As Integer, ByVal CategoryID As Integer, ByVal StartDate As String, _
                                      ByVal EndDate As String, ByVal Activate As Integer, ByVal StaffID As Integer, ByVal FileType As Integer) As Boolean
        ' Rewrites the editable fields and stamps Modified with the current time. Created and
        ' InsertStaffID are left unchanged. StartDate is spliced raw, like in InsertNews.
        Dim sql_str As String = "Update feedcontent Set Title='" & Titel.Replace("'", "''") & "',Description='" & _
                                        Description.Replace("'", "''") & "',Detail='" & Detail.Replace("'", "''") & "',Modified=" & FormatDateTime(Now()) & _
                                        ",SectionID=" & SectionID & ",CategoryID=" & CategoryID & ",StartPublished=" & StartDate & ",FileType=" & FileType
        If EndDate = "NULL" Then
            sql_str += ",FinishPublished=" & EndDate & ""
        Else
            sql_str += ",FinishPublished=" & EndDate & ""
        End If

        ' Activate becomes the Published flag, and StaffID is recorded only as the updater.
        sql_str += ",Published=" & Activate & ",UpdateStaffID=" & StaffID & " Where ContentID=" & NewsID
        dbutil.sqlExecute(sql_str, dbcnn, dbTrans)
        Return True
    End Function
    Public Shared Function DeletedNews(ByVal dbutil As CDBUtil, ByVal dbcnn As OleDbConnection, ByVal NewsID As Integer) As Boolean
        ' Soft delete that also refreshes Modified. Unlike the edit methods, it does not take a
        ' transaction.
        Dim sql_str As String = "Update feedcontent Set Deleted=1,Modified=" & FormatDateTime(Now()) & " Where ContentID=" & NewsID
        dbutil.sqlExecute(sql_str, dbcnn)
        Return True
    End Function
    ''' <summary>
    ''' Toggles publication based on the current state passed in: 0 publishes (sets 1) and 1
    ''' unpublishes (sets 0). Any other value skips both branches and leaves the function without a
    ''' Return, so it yields the default False. A thrown exception also yields False.
    ''' </summary>
    Public Shared Function ActevateNews(ByVal dbutil As CDBUtil, ByVal dbcnn As OleDbConnection, ByVal NewsID As Integer, ByVal Actevate As Integer) As Boolean
        Dim sql_str As String
        Try
            If Actevate = 0 Then
                sql_str = "update feedcontent set published=1,Modified=" & FormatDateTime(Now()) & " where contentid=" & NewsID
                dbutil.sqlExecute(sql_str, dbcnn)
                Return True
            ElseIf Actevate = 1 Then
                sql_str = "update feedcontent set published=0,Modified=" & FormatDateTime(Now()) & " where contentid=" & NewsID
                dbutil.sqlExecute(sql_str, dbcnn)
                Return True
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Unlike GetMaxSection and GetMaxCategory, this returns the current maximum itself, or 0 when
    ''' the table is empty. A caller wanting a fresh ContentID must add 1 itself.
    ''' </summary>
    Public Shared Function GetMaxIDNews(ByVal dbutil As CDBUtil, ByVal dbcnn As OleDbConnection) As Integer
        Dim rsnew As New DataTable
        Dim sql_str As String = "Select Max(ContentID) From feedcontent"
        rsnew = dbutil.List(sql_str, dbcnn)
        If IsDBNull(rsnew.Rows(0).Item(0)) Then
            Return 0
        Else
            Return rsnew.Rows(0).Item(0)
        End If
    End Function
    ''' <summary>
    ''' Lists live content for a section and category (-1 means all) under a mode chosen by
    ''' Activate. -1 returns every item regardless of publish state or expiry. 1 returns published,
    ''' unexpired items. 2 returns unpublished, unexpired items. 3 returns expired items only. Any
    ''' other value returns the empty table created below.
    ''' </summary>
    Public Shared Function GetNews(ByVal dbutil As CDBUtil, ByVal dbcnn As OleDbConnection, ByVal SectionID As Integer, ByVal CategoryID As Integer, ByVal Activate As Integer) As DataTable
        Dim sql_str As String
        Dim rsnews1 As New DataTable
        Dim rsnews2 As New DataTable
        Dim NewsID As String = ""
        Select Case Activate
            Case -1
                ' An item counts as expired when finishpublished is earlier than the formatted
                ' current date. A NULL finishpublished fails the comparison, so open-ended items
                ' are never treated as expired.
                rsnews1 = dbutil.List("select * from feedcontent where finishpublished <" & FormatDate(Now()), dbcnn)
                If rsnews1.Rows.Count > 0 Then
                    For index1 As Integer = 0 To rsnews1.Rows.Count() - 1
                        If NewsID = "" Then
                            NewsID = rsnews1.Rows(index1)("ContentID")
                        Else
                            NewsID &= "," & rsnews1.Rows(index1)("ContentID")
                        End If
                    Next
                End If
                ' The Status label names the action a toggle button would take, which is the
                ' opposite of the current state: published=1 gets the "press to unpublish" text.
                ' Its values line up with the Actevate argument of ActevateNews.
                sql_str = "Select  case fc.published when 1 then 'กดเพื่องดเผยแพร่' when 0 then 'กดเพื่อเผยแพร่' end as Status" & _
                            ",fc.published,fc.Startpublished,fc.finishpublished" & _
                            ",fc.ContentID,fc.Title,fc.Description,fc.Detail,fc.Created,fc.Modified,fc.InsertStaffID,fc.UpdateStaffID" & _
                            ",fs.SectionID,fg.CategoryID " & _
                            "From feedcontent fc,feedsection fs, feedCategory fg " & _
                            "Where fc.SectionID=fs.SectionID And fc.CategoryID=fg.CategoryID And fc.Deleted=0 And fs.Deleted=0 And fg.Deleted=0"
                If SectionID > -1 Then '(เลือกทั้งหมด)
                    sql_str += " And fs.SectionID=" & SectionID
                End If
                If CategoryID > -1 Then '(เลือกทั้งหมด)
                    sql_str += " And fg.CategoryID=" & CategoryID
                End If
                sql_str += " Order by fc.Created DESC"
                rsnews2 = dbutil.List(sql_str, dbcnn)
            Case 1
                'เอาอันที่หมดเเล้ว ออก
                rsnews1 = dbutil.List("select * from feedcontent where finishpublished <" & FormatDate(Now()), dbcnn)
                If rsnews1.Rows.Count > 0 Then
                    For index1 As Integer = 0 To rsnews1.Rows.Count() - 1
                        If NewsID = "" Then
                            NewsID = rsnews1.Rows(index1)("ContentID")
                        Else
                            NewsID &= "," & rsnews1.Rows(index1)("ContentID")
                        End If
                    Next
                End If
                sql_str = "Select  case fc.published when 1 then 'กดเพื่องดเผยแพร่' when 0 then 'กดเพื่อเผยแพร่' end as Status" & _
                            ",fc.published,fc.Startpublished,fc.finishpublished" & _
                            ",fc.ContentID,fc.Title,fc.Description,fc.Detail,fc.Created,fc.Modified,fc.InsertStaffID,fc.UpdateStaffID" & _
                            ",fs.SectionID,fg.CategoryID " & _
                            "From feedcontent fc,feedsection fs, feedCategory fg " & _
                            "Where fc.SectionID=fs.SectionID And fc.CategoryID=fg.CategoryID And fc.Deleted=0 And fs.Deleted=0 And fg.Deleted=0"
                If SectionID > -1 Then '(เลือกทั้งหมด)
                    sql_str += " And fs.SectionID=" & SectionID
                End If
                If CategoryID > -1 Then '(เลือกทั้งหมด)
                    sql_str += " And fg.CategoryID=" & CategoryID
                End If
                sql_str += " and fc.published=1"
                ' Skipped when nothing has expired, so an empty IN list never reaches the SQL.
                If NewsID <> "" Then
                    sql_str += " and fc.contentid not in(" & NewsID & ")"
                End If
                sql_str += " Order by fc.Created DESC"
                rsnews2 = dbutil.List(sql_str, dbcnn)
            Case 2
                'เอาอันที่หมดเเล้ว ออก
                rsnews1 = dbutil.List("select * from feedcontent where finishpublished <" & FormatDate(Now()), dbcnn)
                If rsnews1.Rows.Count > 0 Then
                    For index1 As Integer = 0 To rsnews1.Rows.Count() - 1
                        If NewsID = "" Then
                            NewsID = rsnews1.Rows(index1)("ContentID")
                        Else
                            NewsID &= "," & rsnews1.Rows(index1)("ContentID")
                        End If
                    Next
                End If
                sql_str = "Select  case fc.published when 1 then 'กดเพื่องดเผยแพร่' when 0 then 'กดเพื่อเผยแพร่' end as Status" & _
                            ",fc.published,fc.Startpublished,fc.finishpublished" & _
                            ",fc.ContentID,fc.Title,fc.Description,fc.Detail,fc.Created,fc.Modified,fc.InsertStaffID,fc.UpdateStaffID" & _
                            ",fs.SectionID,fg.CategoryID " & _
                            "From feedcontent fc,feedsection fs, feedCategory fg " & _
                            "Where fc.SectionID=fs.SectionID And fc.CategoryID=fg.CategoryID And fc.Deleted=0 And fs.Deleted=0 And fg.Deleted=0"
                If SectionID > -1 Then '(เลือกทั้งหมด)
                    sql_str += " And fs.SectionID=" & SectionID
                End If
                If CategoryID > -1 Then '(เลือกทั้งหมด)
                    sql_str += " And fg.CategoryID=" & CategoryID
                End If
                ' Mode 2 mirrors mode 1 but keeps only unpublished items, still excluding expired
                ' ones.
                sql_str += " and fc.published=0"
                If NewsID <> "" Then
                    sql_str += " and fc.contentid not in(" & NewsID & ")"
                End If
                sql_str += " Order by fc.Created DESC"
                rsnews2 = dbutil.List(sql_str, dbcnn)
            Case 3
                ' Mode 3 needs no exclusion list, because it filters expired items directly in the
                ' WHERE clause below. It returns them whether or not they are published.
                sql_str = "Select  case fc.published when 1 then 'กดเพื่องดเผยแพร่' when 0 then 'กดเพื่อเผยแพร่' end as Status" & _
                            ",fc.published,fc.Startpublished,fc.finishpublished" & _
                            ",fc.ContentID,fc.Title,fc.Description,fc.Detail,fc.Created,fc.Modified,fc.InsertStaffID,fc.UpdateStaffID" & _
                            ",fs.SectionID,fg.CategoryID " & _
                            "From feedcontent fc,feedsection fs, feedCategory fg " & _
                            "Where fc.SectionID=fs.SectionID And fc.CategoryID=fg.CategoryID And fc.Deleted=0 And fs.Deleted=0 And fg.Deleted=0"
                If SectionID > -1 Then '(เลือกทั้งหมด)
                    sql_str += " And fs.SectionID=" & SectionID
                End If
                If CategoryID > -1 Then '(เลือกทั้งหมด)
                    sql_str += " And fg.CategoryID=" & CategoryID
                End If
                sql_str = sql_str & " and fc.finishpublished <" & FormatDate(Now())
                sql_str += " Order by fc.Created DESC"
                rsnews2 = dbutil.List(sql_str, dbcnn)
        End Select
        Return rsnews2
    End Function
    Public Shared Function GetNews(ByVal dbutil As CDBUtil, ByVal dbcnn As OleDbConnection, ByVal NewsID As Integer) As DataTable
        ' ContentID identifies at most one row, so the ordering has no visible effect. The result
        ' is empty for an unknown ID.
        Dim sql_str As String = "Select * From feedcontent Where ContentID=" & NewsID & " Order by Created DESC"
        Return dbutil.List(sql_str, dbcnn)
    End Function
    ''' <summary>
    ''' Returns up to ten of the newest items for one shop: linked through feedlink, published,
    ''' already started, not expired, and with a live section, category and shop. A content item
    ''' linked to the same shop twice would appear twice.
    ''' </summary>
    Public Shared Function GetNewsForXMLFile(ByVal dbutil As CDBUtil, ByVal dbcnn As OleDbConnection, ByVal ShopID As Integer) As DataTable
        Dim sql_str As String
        Dim rsnews1 As New DataTable
        Dim NewsID As String = ""
        ' Same expiry rule as GetNews: finish date before the formatted current date. The IDs
        ' collected here are excluded below.
        rsnews1 = dbutil.List("select * from feedcontent where finishpublished <" & FormatDate(Now()), dbcnn)
        If rsnews1.Rows.Count > 0 Then
            For index1 As Integer = 0 To rsnews1.Rows.Count() - 1
                If NewsID = "" Then
                    NewsID = rsnews1.Rows(index1)("ContentID")
                Else
                    NewsID &= "," & rsnews1.Rows(index1)("ContentID")
                End If
            Next
        End If
        ' In SQL Server, TOP is applied after ORDER BY, so these are the ten most recently created
        ' items, not an arbitrary ten.
        sql_str = "Select top 10 fc.ContentID,fc.Title,fc.Description,fc.Detail,fc.Created,fc.Modified" & _
                            ",pl.ProductlevelID,pl.ProductlevelCode +':'+ ProductlevelName As ShopName " & _
                       "From feedcontent fc, feedlink fn, productlevel pl,feedsection fs, feedCategory fg " & _
                       "Where fc.ContentID = fn.ContentID And fn.ShopID = pl.productlevelID" & _
                       " And fc.SectionID=fs.SectionID And fc.CategoryID=fg.CategoryID" & _
                       " And fc.Deleted=0 And fs.Deleted=0 And fg.Deleted=0 And pl.Deleted=0 And fc.Published=1" & _
                       " And pl.ProductlevelID=" & ShopID & "" & _
                       " And fc.StartPublished<=" & FormatDate(Now())
        If NewsID <> "" Then
            sql_str += " And fc.ContentID not in(" & NewsID & ")"
        End If
        sql_str += " Order by fc.Created DESC"
        Return dbutil.List(sql_str, dbcnn)
    End Function
    Public Shared Function GetNewsLink(ByVal dbutil As CDBUtil, ByVal dbcnn As OleDbConnection, ByVal NewsID As Integer) As DataTable
        ' Returns the shop links of one content item, which is the same set that DeletedNewsLink
        ' removes.
        Dim sql_str As String = "Select * from feedlink Where ContentID=" & NewsID
        Return dbutil.List(sql_str, dbcnn)
    End Function
    Public Shared Function GetStaff(ByVal dbutil As CDBUtil, ByVal dbcnn As OleDbConnection) As DataTable
        Dim sql_str As String = "Select StaffID,StaffCode,StaffFirstName +' '+ StaffLastName As StaffName From Staffs"
        Return dbutil.List(sql_str, dbcnn)
    End Function
    Public Shared Function GetStaff(ByVal dbutil As CDBUtil, ByVal dbcnn As OleDbConnection, ByVal StaffID As Integer) As DataTable
        ' StaffID is compared with Nothing, which for an Integer is 0. Zero or a negative ID
        ' returns every staff member instead of filtering.
        Dim sql_str As String = "Select StaffID,StaffCode,StaffFirstName +'  '+ StaffLastName As StaffName From Staffs"
        If StaffID > Nothing Then
            sql_str += " where Staffid=" & StaffID
        End If
        Return dbutil.List(sql_str, dbcnn)
    End Function
End Class
