Imports Drugs

''' <summary>
''' Covers the drug feed download from the local update server: manually through the Update dialog,
''' and automatically through Check_Update_Data or Main.
''' </summary>
Public Class UpdateTests
    Implements IDisposable

    Private ReadOnly Server As Net.HttpListener
    Private ReadOnly Port As Integer
    Private ReadOnly Data As String = IO.Path.Combine(IO.Path.GetTempPath(), "updateserver-data")

    ''' <summary>
    ''' Each test gets a new database, the PILL folder as Main makes it, and the update server; the
    ''' Info row, the program's own setting, points the program at it.
    ''' </summary>
    Sub New()
        ' The server starts first so that Port is known, then PointAt writes its URLs into Info
        ' and reads them back before LoadAccess.
        Server = StartUpdateServer(Data, Port)
        NewDatabase()
        PointAt("localhost:" & Port)
        LoadAccess()
        ' The log is deleted so that each test reads only its own entries.
        IO.File.Delete(UpdateLog)
        IO.Directory.CreateDirectory(PillFolder())
        ' The photo is removed beforehand, so AssertUpdated proves it was downloaded.
        IO.File.Delete(PillFolder() & "/panadol.jpg")
    End Sub

    Sub Dispose() Implements IDisposable.Dispose
        Server.Stop()
    End Sub

    Private Sub PointAt(ByVal host As String)
        ' The URLs have no scheme, and the log checks show "?lastupdate=" added to Update_URL.
        Exec("update Info set Update_URL = '" & host & "/software/update.php', Photo_URL = '" & host & "/software/PILL', Host_URL = 'localhost'")
        ReadInfo()
    End Sub

    Private Function PillFolder() As String
        Return IO.Path.GetDirectoryName(GetType(sqlConn).Assembly.Location) & "/PILL"
    End Function

    ''' <summary>
    ''' The Update dialog's OK button; returns the dialog's message.
    ''' </summary>
    Private Function ManualUpdate() As String
        ' The Update form is shown without a modal loop and OK is clicked directly, so the update
        ' has run by the time Label1 is read.
        Using u As New Update
            u.Show()
            u.Btn_OK.PerformClick()
            Return u.Label1.Text
        End Using
    End Function

    Private Function Log() As String
        Return IO.File.ReadAllText(UpdateLog)
    End Function

    ''' <summary>
    ''' The state after the feed is fully applied: three drugs, two categories, the Panadol photo in
    ''' PILL, and DB_Update set to today plus the default period of 2.
    ''' </summary>
    Private Sub AssertUpdated()
        Assert.Equal("Amoxil,Aspirin,Panadol", DrugNames())
        Assert.Equal(2L, CLng(Scalar("select count(*) from Pill_Cat")))
        Assert.Equal("抗生素", Scalar("select Name_Chi from Pill_Cat where Cat_ID = 2"))
        Assert.True(IO.File.Exists(PillFolder() & "/panadol.jpg"))
        Assert.Equal(Date.Today.AddDays(2), Scalar("select DB_Update from Info"))
    End Sub

    Private Function DrugNames() As String
        ' The ordered subquery makes group_concat give a sorted list; an empty table gives DBNull,
        ' whose ToString is "", which the empty-list checks rely on.
        Return Scalar("select group_concat(Pill_Name) from (select Pill_Name from Pill_Def order by Pill_Name)").ToString
    End Function

    <Fact>
    Sub AutomaticUpdateAtStartWhenDueFillsTheLists()
        ' A DB_Update in the past makes an update due at start.
        Exec("update Info set DB_Update = '2000-01-01 00:00:00'")
        ' The connection is closed because Main opens its own.
        xConn.OLEConn.Close()
        Dim items As String() = Nothing
        Dim tree As String() = Nothing
        WhileForms(AddressOf Module2.Main, Sub(f)
                                               If TypeOf f Is Dialog1 Then CType(f, Dialog1).OK_Button.PerformClick()
                                               If TypeOf f Is Drugs_Search Then
                                                   items = CType(f, Drugs_Search).ListBox1.Items.Cast(Of String).ToArray()
                                                   tree = CType(f, Drugs_Search).TreeView1.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).ToArray()
                                               End If
                                           End Sub)
        Assert.Contains("Auto/Internet update", Log())
        ' After the update, Amoxil and Panadol carry photos and so are starred, and the tree holds
        ' only the two categories the feed sent.
        Assert.Equal({"Amoxil *", "Aspirin", "Panadol *"}, items)
        Assert.Equal({"止痛藥 (2)", "抗生素 (1)"}, tree)
        AssertUpdated()
    End Sub

    <Fact>
    Sub ManualUpdateAddsNewAndModifiesKnownById()
        ' Local rows with Pill_ID 3 and Cat_ID 2 are matched by ID, so the feed's Aspirin and
        ' category 2 modify them: 2 drugs and 1 category added, 1 drug and 1 category modified,
        ' giving 新增 3 and 修改 2.
        Exec("insert into Pill_Def(Pill_ID, Pill_Name, cr_date) values (3, 'Old name', '2000-01-01 00:00:00')")
        Exec("insert into Pill_Cat(Cat_ID, Name_Chi) values (2, '舊分類')")
        ReadInfo()
        LoadAccess()
        Assert.Equal("更新完成! 新增: 3, 修改: 2", ManualUpdate())
        Assert.Contains("Manual/Internet update", Log())
        ' The date sent is the newest local cr_date, here that of the single inserted row.
        Assert.Contains("?lastupdate=2000-01-01", Log())
        AssertUpdated()
        Assert.Equal("阿士匹靈", Scalar("select Name_Chi from Pill_Def where Pill_ID = 3"))
        ' The in-memory tables are refreshed too, with the drug name under the column "Name".
        Assert.Equal("Aspirin", DS1.Tables("Pill_Def").Select("Pill_ID = 3")(0)("Name"))
        Assert.Equal("抗生素", DS1.Tables("Pill_Cat").Select("Cat_ID = 2")(0)("Name_Chi"))
    End Sub

    <Fact>
    Sub FeedRowFaultsSkipOnlyThatRow()
        ' One drug's cr_date is blanked, and that row is still added.
        Dim feed As String = IO.File.ReadAllText(Data & "/drugs.xml").Replace("<cr_date>2026-01-10 09:00:00</cr_date><photo_path>", "<cr_date></cr_date><photo_path>")
        ' The text from the last drug element up to the first category is the final drug, Aspirin,
        ' which is then doubled.
        Dim aspirin As String = feed.Substring(feed.LastIndexOf("  <drug>"), feed.IndexOf("  <category>") - feed.LastIndexOf("  <drug>"))
        IO.File.WriteAllText(Data & "/drugs.xml", feed.Replace(aspirin, aspirin & aspirin))
        ' The duplicate fourth drug row fails on its own; the 5 added are three drugs and two
        ' categories.
        Assert.Equal("更新完成! 新增: 5, 修改: 0", ManualUpdate())
        Assert.Contains("4 : Aspirin FAIL!", Log())
        AssertUpdated()
        ' The same feed is then run through the automatic path on a new database, which logs only
        ' drug counts, Add(3).
        NewDatabase()
        PointAt("localhost:" & Port)
        IO.File.Delete(UpdateLog)
        Assert.True(Check_Update_Data())
        Assert.Contains("4 : Aspirin FAIL!", Log())
        Assert.Contains("Add(3), Modify(0)", Log())
        AssertUpdated()
    End Sub

    <Fact>
    Sub CheckUpdateDataThenNextRequestSendsLastUpdate()
        Exec("insert into Pill_Def(Pill_ID, Pill_Name, cr_date) values (3, 'Old name', '2000-01-01 00:00:00')")
        ReadInfo()
        Assert.True(Check_Update_Data())
        AssertUpdated()
        Assert.Equal("Aspirin", DS1.Tables("Pill_Def").Select("Pill_ID = 3")(0)("Name"))
        ReadInfo()
        ' After a successful update ReadInfo sets Db_update to today, and the next request sends
        ' it as lastupdate.
        Assert.Equal(Format$(Date.Today, "yyyy-MM-dd"), Db_update)
        IO.File.Delete(UpdateLog)
        Assert.True(Check_Update_Data())
        Assert.Contains("?lastupdate=" & Db_update, Log())
        ' None of the feed's rows are newer than that date, so nothing is added and the count
        ' stays at 3.
        Assert.Contains("No new records to update!", Log())
        Assert.Equal(3L, CLng(Scalar("select count(*) from Pill_Def")))
    End Sub

    <Fact>
    Sub OnlyDrugsChangedAfterNewestLocalDateAreSent()
        ' This local row is newer than Panadol, so only the drugs dated after it are sent, and
        ' Panadol is never added.
        Exec("insert into Pill_Def(Pill_ID, Pill_Name, cr_date) values (9, 'Local', '2026-02-01 08:00:00')")
        ReadInfo()
        Assert.True(Check_Update_Data())
        Assert.Equal("Amoxil,Aspirin,Local", DrugNames())
    End Sub

    <Fact>
    Sub PhotoNameLeavingPillIsRefused()
        ' A photo name with ../ would land beside PILL; a copy placed at the server's data root
        ' lets such a download succeed if the name were followed.
        Dim feed As String = IO.File.ReadAllText(Data & "/drugs.xml").Replace("<photo_path>panadol.jpg</photo_path>", "<photo_path>../panadol.jpg</photo_path>")
        IO.File.WriteAllText(Data & "/drugs.xml", feed)
        IO.File.Copy(Data & "/PILL/panadol.jpg", Data & "/panadol.jpg")
        Dim outside As String = IO.Path.GetDirectoryName(PillFolder()) & "/panadol.jpg"
        IO.File.Delete(outside)
        ManualUpdate()
        Assert.Contains("Photo name : ../panadol.jpg  FAIL", Log())
        Assert.Contains("Photo name : amoxil.jpg  OK", Log())
        Assert.False(IO.File.Exists(outside))
        Assert.True(Check_Update_Data())
        ' Only the log from the last "Start update" onwards is searched, so the automatic run is
        ' checked on its own.
        Assert.Contains("Photo name : ../panadol.jpg  FAIL", Log().Substring(Log().LastIndexOf("Start update")))
        Assert.False(IO.File.Exists(outside))
    End Sub

    <Fact>
    Sub UnreachableServerChangesNothingAndStaysDue()
        ' With the server stopped, both paths fail, no rows are written and DB_Update stays null,
        ' so the update remains due.
        Server.Stop()
        Assert.Equal("找不到更新網站", ManualUpdate())
        Assert.False(Check_Update_Data())
        Assert.Contains("Cannot not connect update server!", Log())
        Assert.Contains("Fail! Cannot not read remote datafile!", Log())
        Assert.Empty(DrugNames())
        Assert.Equal(DBNull.Value, Scalar("select DB_Update from Info"))
    End Sub

    <Fact>
    Sub UnreadableFeedGivesErrorCode1500()
        ' Update_URL pointing at a JPEG gives a response that is not XML, which fails with error
        ' code 1500.
        Exec("update Info set Update_URL = 'localhost:" & Port & "/software/PILL/panadol.jpg'")
        ReadInfo()
        Assert.Equal("更新失敗! Error Code:(1500)", ManualUpdate())
        Assert.Contains("Error! Fail XML File.", Log())
        Assert.Empty(DrugNames())
    End Sub

    <Fact>
    Sub NothingToUpdate()
        ' This local date is later than every row in the feed, so nothing is sent and the local
        ' row stays as it is.
        Exec("insert into Pill_Def(Pill_ID, Pill_Name, cr_date) values (9, 'Local', '2026-12-01 08:00:00')")
        ReadInfo()
        ManualUpdate()
        Assert.Contains("No new records to update!", Log())
        Assert.Equal("Local", DrugNames())
    End Sub

End Class
