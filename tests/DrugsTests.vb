Imports Drugs

''' <summary>
''' Tests share the program's module-level state and one database file, so the assembly turns off
''' parallel runs and most tests rebuild the database with NewDatabase first.
''' </summary>
Public Class DrugsTests

    ''' <summary>
    ''' Three categories and three drugs: category 3 has no drug, so the tree shows it with a count
    ''' of 0, and Panadol is the only drug with a Photo_Path and the only one listed with " *".
    ''' </summary>
    Private Sub AddDrugs()
        Exec("insert into Pill_Cat(Cat_ID, Name_Chi, Name_Eng) values (1, '止痛藥', 'Analgesics'), (2, '抗生素', 'Antibiotics'), (3, '維他命', 'Vitamins')")
        ' Objects holds a CR LF pair built with char(13) || char(10), and the drug page test
        ' expects it back as "<BR>" followed by a line feed.
        Exec("insert into Pill_Def(Pill_ID, Cat_ID, Pill_Name, Name_Chi, Photo_Path, Purpose, Objects, Unit_Type, Direction, Effects, Others, Caution, Indications, cr_date) values " &
             "(10, 1, 'Panadol', '必理痛', 'p10.jpg', '止痛', '頭痛' || char(13) || char(10) || '發燒', '500mg', '每日三次', '少見', '酒精', '肝病', '過敏', '2010-03-05 08:00:00')," &
             "(11, 2, 'Amoxil', '', '', '', '', '', '', '', '', '', '', '2011-04-06 08:00:00')," &
             "(12, 1, 'Aspirin', '阿士匹靈', '', '', '', '', '', '', '', '', '', '2012-05-07 08:00:00')")
        ' The rows were written straight to the database, so LoadAccess runs afterwards for the
        ' forms to see them.
        LoadAccess()
    End Sub

    <Fact>
    Sub FirstStartCreatesDatabaseAndInfoThenDialogCancelEnds()
        ' The shared connection is closed before its file is deleted, so that Main finds no
        ' database and takes its first-start path.
        If xConn IsNot Nothing Then xConn.OLEConn.Close()
        IO.File.Delete(New sqlConn().db)
        IO.File.Delete(UpdateLog)
        Dim opened As New List(Of String)
        ' Main runs under WhileForms, which hands each newly shown form to the lambda; Cancel on
        ' Dialog1 ends Main before Drugs_Search ever opens.
        WhileForms(AddressOf Module2.Main, Sub(f)
                                               opened.Add(f.GetType().Name)
                                               If TypeOf f Is Dialog1 Then CType(f, Dialog1).Cancel_Button.PerformClick()
                                           End Sub)
        Assert.Equal("Dialog1", opened.Last())
        Assert.DoesNotContain("Drugs_Search", opened)
        Assert.Contains("Auto/Internet update", IO.File.ReadAllText(UpdateLog))
        Assert.True(IO.File.Exists(xConn.db))
        ' The globals are blanked first, so the checks that follow prove ReadInfo loads them from
        ' the newly made Info row rather than keeping earlier values.
        Update_URL = "" : Host_URL = "" : UpdatePeriod = 0
        Assert.True(ReadInfo())
        Assert.Equal("www.drugsinfo.example/software/update.php", Update_URL)
        Assert.Equal("www.drugsinfo.example", Host_URL)
        Assert.Equal(2, UpdatePeriod)
        ' A first start writes exactly one Info row, and its default update period is 2.
        Assert.Equal(1L, CLng(Scalar("select count(*) from Info")))
        Assert.True(IO.Directory.Exists(IO.Path.GetDirectoryName(GetType(sqlConn).Assembly.Location) & "/PILL"))
    End Sub

    <Fact>
    Sub StartWritesItsVersionIntoConfigFirstRow()
        ' config.XML has a relative path, so it is read and written in the current directory.
        IO.File.WriteAllText("config.XML", "<config><file><name>Drugs</name><version>0.9</version><updatelocation>http://localhost/v.xml</updatelocation></file>" &
                             "<file><name>Other</name><version>0.9</version></file></config>")
        UpdateConfigXML()
        Dim ds As New DataSet
        ds.ReadXml("config.XML")
        ' Only the first file entry takes the program's version; its updatelocation is kept and
        ' the second entry keeps 0.9.
        Assert.Equal("1.0", ds.Tables("file").Rows(0)("version"))
        Assert.Equal("http://localhost/v.xml", ds.Tables("file").Rows(0)("updatelocation"))
        Assert.Equal("0.9", ds.Tables("file").Rows(1)("version"))
    End Sub

    <Fact>
    Sub DialogOkOpensMainWindow()
        NewDatabase()
        ' A DB_Update far in the future means no automatic update is due, so Main goes straight to
        ' Dialog1 and then to the main window.
        Exec("update Info set DB_Update = '2999-01-01 00:00:00'")
        Dim opened As New List(Of String)
        WhileForms(AddressOf Module2.Main, Sub(f)
                                               opened.Add(f.GetType().Name)
                                               If TypeOf f Is Dialog1 Then CType(f, Dialog1).OK_Button.PerformClick()
                                           End Sub)
        Assert.Equal({"Dialog1", "Drugs_Search"}, opened)
    End Sub

    <Fact>
    Sub ListAndTreeShowDrugsWithCounts()
        NewDatabase()
        AddDrugs()
        Using f As New Drugs_Search
            f.Show()
            ' The list is sorted by name, and the status line counts every drug.
            Assert.Equal({"Amoxil", "Aspirin", "Panadol *"}, f.ListBox1.Items.Cast(Of String))
            Assert.Equal("現存藥名數量: 3", f.StatusStrip1.Items(0).Text)
            ' Each category node shows its drug count, including zero, and its child nodes are
            ' sorted by drug name.
            Assert.Equal({"止痛藥 (2)", "抗生素 (1)", "維他命 (0)"}, f.TreeView1.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
            Assert.Equal({"Aspirin", "Panadol *"}, f.TreeView1.Nodes(0).Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
            f.TabControl1.SelectedIndex = 1
            ' Picking a drug node on the tree tab selects the same drug in the list; picking a
            ' category node afterwards leaves that selection as it was.
            f.TreeView1.SelectedNode = f.TreeView1.Nodes(0).Nodes(1)
            Assert.Equal("Panadol *", f.ListBox1.SelectedItem)
            f.TreeView1.SelectedNode = f.TreeView1.Nodes(1)
            Assert.Equal("Panadol *", f.ListBox1.SelectedItem)
        End Using
    End Sub

    <Fact>
    Sub DrugPageHasItsSectionsAndDate()
        NewDatabase()
        AddDrugs()
        Using f As New Drugs_Search
            f.Show()
            ' Index 2 is Panadol, because the list is sorted.
            f.ListBox1.SelectedIndex = 2
            ' The photo tag joins PILL\ and the drug's Photo_Path with a backslash.
            Assert.Contains("PILL\p10.jpg' align='right'>", f.TempWWW)
            Assert.Contains("Panadol (必理痛)", f.TempWWW)
            ' Each section appears under its heading, the reference number is Pill_ID and the
            ' update date keeps only the date part of cr_date.
            For Each part In {"【藥物分類】</font></b><BR> 止痛藥", "【適應症】</font></b><BR> 頭痛<BR>" & vbLf & "發燒", "【藥理作用】", "【劑型/劑量】", "【用法/用量】", "【副作用】", "【交互作用】", "【注意事項】", "【使用禁忌】", "參考編號: 10", "更新日期: 2010-03-05"}
                Assert.Contains(part, f.TempWWW)
            Next
            f.ListBox1.SelectedIndex = 0
            Assert.Contains("Amoxil</font>", f.TempWWW)
            Assert.Contains("【藥物分類】</font></b><BR> 抗生素", f.TempWWW)
            ' Amoxil's fields are all empty, so it has no image and no empty section headings,
            ' while its category and date still show.
            For Each part In {"<img", "【適應症】", "【藥理作用】", "【劑型/劑量】", "【用法/用量】", "【副作用】", "【交互作用】", "【注意事項】", "【使用禁忌】"}
                Assert.DoesNotContain(part, f.TempWWW)
            Next
            Assert.Contains("更新日期: 2011-04-06", f.TempWWW)
        End Using
    End Sub

    <Fact>
    Sub NothingChosenGivesNoMatch()
        NewDatabase()
        AddDrugs()
        Using f As New Drugs_Search
            f.Show()
            ' A drug is selected first, so that clearing the selection is a real change of index.
            f.ListBox1.SelectedIndex = 1
            Dim shown As New List(Of String)
            ' Clearing the selection raises one message box titled "Program Error" and empties the
            ' page text.
            WhileForms(Sub() f.ListBox1.SelectedIndex = -1, Sub(box) shown.Add(box.Text))
            Assert.Equal({"Program Error"}, shown)
            Assert.Equal("", f.TempWWW)
        End Using
    End Sub

    <Fact>
    Sub AboutShowsSplashScreenWithVersion()
        NewDatabase()
        Using f As New Drugs_Search
            f.Show()
            Dim version As String = Nothing
            ' The About menu item opens SplashScreen1, and WhileForms reads its version label
            ' before closing it.
            WhileForms(Sub() f.AboutMenuItem.PerformClick(), Sub(s) version = CType(s, SplashScreen1).Version.Text)
            Assert.Equal(" Version 1.0", version)
        End Using
    End Sub

    <Fact>
    Sub UpdateDateStoresTodayPlusPeriodAndReadInfoSeesIt()
        NewDatabase()
        UpdatePeriod = 5
        ' Update_Date stores the given day plus UpdatePeriod, so today plus 5, and returns True.
        Assert.True(Update_Date(Date.Today))
        ' Lastupdate is blanked so that the check proves ReadInfo sets it, formatted yyyy-MM-dd
        ' from DB_Update.
        Lastupdate = ""
        ReadInfo()
        Assert.Equal(Format$(Date.Today.AddDays(5), "yyyy-MM-dd"), Lastupdate)
        Assert.Equal(Date.Today.AddDays(5), Scalar("select DB_Update from Info"))
    End Sub

End Class
