Imports System.Xml
Imports System.Data.Oledb

''' <summary>
''' Form that downloads an XML drug list, merges it into the shared DS1 tables, and writes each
''' changed row to the database through xConn. It also fetches drug photos and logs every step.
''' </summary>
Public Class Update
    Public TempWWW As String
    ''' <summary>
    ''' The Tmp_ fields hold the current XML drug row's values as strings, except Tmp_display.
    ''' Load_XML clears and refills them on each pass of the drug loop, so they only hold one row at
    ''' a time.
    ''' </summary>
    Private Tmp_ID As String
    Private Tmp_Pill_Name As String
    Private Tmp_cat_id As String
    Private Tmp_Unit_Type As String
    Private Tmp_Purpose As String
    Private Tmp_object As String
    Private Tmp_direction As String
    Private Tmp_effects As String
    Private Tmp_others As String
    Private Tmp_caution As String
    Private Tmp_indication As String
    Private Tmp_cr_date As String
    Private Tmp_Photo_path As String
    Private Tmp_Name_Chi As String
    Private Tmp_display As Integer
    Private Tmp_cat_name As String
    Private DA As OleDbDataAdapter

    ''' <summary>
    ''' The form opens as a fixed small dialog with counters reset and the countdown timer stopped.
    ''' When the shared AutoUpdate flag is set, the whole update runs inside Load as type 0
    ''' (automatic). The flag is then cleared so the next opening waits for the OK button, and the
    ''' form closes without user input.
    ''' </summary>
    Private Sub Update_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Width = 273
        Me.Height = 179
        UpdateNum = 1
        UpdateTotal = 0
        Timer1.Enabled = False
        Timer1.Stop()
        ProgressBar1.Maximum = 100
        ProgressBar1.Minimum = 0
        Label1.Text = "請按確定，更新藥名資料！"
        If AutoUpdate Then
            UpdateFile(0)
            AutoUpdate = False
            Close()
        End If
    End Sub

    Private Sub Btn_Close_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_Close.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Shows progress as "(current/total)" and a percentage. For example, UpdateNum 3 and
    ''' UpdateTotal 8 give 3/8*100 = 37.5, which CInt rounds to 38. DoEvents after each change lets
    ''' the label and bar repaint while the update loop holds the UI thread.
    ''' </summary>
    Private Sub UpdateNotice()
        Dim UpdateNumTmp As Long
        UpdateNumTmp = UpdateNum
        If (UpdateNum = UpdateTotal) And (UpdateTotal > 0) Then
            UpdateNumTmp = UpdateTotal
        End If
        Label1.Text = "更新資料 (" & UpdateNumTmp & "/" & UpdateTotal & ")..."
        Application.DoEvents()
        ProgressBar1.Value = CInt(UpdateNumTmp / UpdateTotal * 100)
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Reads the saved XML into dsDrugList and uses its table layout as follows. Tables(0) row 0
    ''' carries the counters UpdateTotal, updatephoto and updatecat. Tables(1) holds drug rows.
    ''' Tables(2) holds category rows and exists only when there are three tables. The function
    ''' returns False on an unreadable file or any error during the merge, and True when the merge
    ''' finishes or there is nothing to merge.
    ''' </summary>
    Function Load_XML(ByVal iFilename As String) As Boolean
        Try
            dsDrugList = New DataSet
            dsDrugList.ReadXml(iFilename)

        Catch ex As Exception
            WriteLog("Error! Fail XML File. Reason:" & ex.Message)
            Return False
        End Try

        UpdateTotal = Val(dsDrugList.Tables(0).Rows(0)("UpdateTotal").ToString)
        WriteLog("New drugs number : " & UpdateTotal)
        UpdatePhotoTotal = Val(dsDrugList.Tables(0).Rows(0)("updatephoto").ToString)
        WriteLog("New drugs photo : " & UpdatePhotoTotal)
        UpdateCatTotal = Val(dsDrugList.Tables(0).Rows(0)("updatecat").ToString)
        WriteLog("New drugs catalogue : " & UpdateCatTotal)

        '================================
        '  更新藥名
        '================================
        With dsDrugList
            ' With no drugs and no categories announced, the method reports success without
            ' touching DS1 or the database. A category-only update (UpdateTotal 0, UpdateCatTotal
            ' above 0) still goes on.
            If UpdateTotal = 0 And UpdateCatTotal = 0 Then
                Label1.Text = "沒有更新數據!"
                Application.DoEvents()
                WriteLog("No new records to update!")
                Return True
            End If

            Try
                Dim i As Integer
                Dim strSql As String
                UpdateNum = 1
                Update_Add = 0
                Update_Modify = 0
                ' Find on the default view needs the view sorted by the key it searches. Pill_ID
                ' is sorted here once, before the loop, so each lookup is a search on the sorted
                ' view.
                DS1.Tables("Pill_Def").DefaultView.Sort = "Pill_ID"
                DS1.Tables("Pill_Def").DefaultView.ApplyDefaultSort = True
                For i = 0 To .Tables(1).Rows.Count - 1

                    UpdateNum = i + 1
                    Tmp_ID = ""
                    Tmp_Pill_Name = ""
                    Tmp_cat_id = ""
                    Tmp_Unit_Type = ""
                    Tmp_Purpose = ""
                    Tmp_object = ""
                    Tmp_direction = ""
                    Tmp_effects = ""
                    Tmp_others = ""
                    Tmp_caution = ""
                    Tmp_indication = ""
                    Tmp_cr_date = ""
                    Tmp_Photo_path = ""
                    Tmp_Name_Chi = ""
                    Tmp_cat_name = ""
                    Tmp_display = 0
                    Tmp_ID = .Tables(1).Rows(i).Item("ID").ToString
                    Tmp_Pill_Name = .Tables(1).Rows(i).Item("pill_name").ToString
                    Tmp_Name_Chi = .Tables(1).Rows(i).Item("name_chi").ToString
                    Tmp_cat_id = .Tables(1).Rows(i).Item("cat_id").ToString
                    Tmp_Unit_Type = .Tables(1).Rows(i).Item("unit_type").ToString
                    Tmp_Purpose = .Tables(1).Rows(i).Item("purpose").ToString
                    Tmp_object = .Tables(1).Rows(i).Item("object").ToString
                    Tmp_direction = .Tables(1).Rows(i).Item("direction").ToString
                    Tmp_effects = .Tables(1).Rows(i).Item("effects").ToString
                    Tmp_others = .Tables(1).Rows(i).Item("others").ToString
                    Tmp_caution = .Tables(1).Rows(i).Item("caution").ToString
                    Tmp_indication = .Tables(1).Rows(i).Item("indication").ToString
                    Tmp_cr_date = .Tables(1).Rows(i).Item("cr_date").ToString
                    Tmp_Photo_path = .Tables(1).Rows(i).Item("photo_path").ToString
                    Tmp_display = Val(.Tables(1).Rows(i).Item("display").ToString)
                    Tmp_cat_name = .Tables(1).Rows(i).Item("cat_name").ToString

                    ' Val turns the ID text into a number to match the sorted Pill_ID key. An
                    ' empty ID becomes 0. Find returns -1 when no row has that key.
                    Dim X As Integer = DS1.Tables("Pill_Def").defaultview.Find(Val(Tmp_ID))
                    Dim X1 As Integer
                    If X = -1 Then      '沒有這個資料，新增一筆
                        AddRecord = True
                        DS1.Tables("Pill_Def").Rows.Add(New Object() {Tmp_Pill_Name})
                        DS1.Tables("Pill_Def1").Rows.Add(New Object() {Tmp_Pill_Name})
                        ' Rows.Add appends at the end of the table, so the new row's index is
                        ' Count - 1 in each table. The two tables are tracked separately because
                        ' their row counts can differ.
                        X = DS1.Tables("Pill_Def").Rows.Count - 1
                        X1 = DS1.Tables("Pill_Def1").Rows.Count - 1
                    Else                '有資料，修改這一筆
                        AddRecord = False
                        ' Find gives the row's place in the sorted view; each table's own row is used below.
                        X = DS1.Tables("Pill_Def").Rows.IndexOf(DS1.Tables("Pill_Def").DefaultView(X).Row)
                        ' An existing drug is expected in Pill_Def1 too. If Select finds nothing,
                        ' indexing (0) throws, and the outer Catch ends the whole run with False.
                        X1 = DS1.Tables("Pill_Def1").Rows.IndexOf(DS1.Tables("Pill_Def1").Select("Pill_ID = " & Val(Tmp_ID))(0))
                    End If

                    ' Both in-memory tables are given the same values before the database write.
                    ' This happens whether or not the write below succeeds.
                    DS1.Tables("Pill_Def").Rows(X).Item("Name") = Tmp_Pill_Name
                    DS1.Tables("Pill_Def").Rows(X).Item("Name_Chi") = Tmp_Name_Chi
                    DS1.Tables("Pill_Def").Rows(X).Item("Cat_ID") = Val(Tmp_cat_id)
                    DS1.Tables("Pill_Def").Rows(X).Item("unit_type") = Tmp_Unit_Type
                    DS1.Tables("Pill_Def").Rows(X).Item("purpose") = Tmp_Purpose
                    DS1.Tables("Pill_Def").Rows(X).Item("objects") = Tmp_object
                    DS1.Tables("Pill_Def").Rows(X).Item("direction") = Tmp_direction
                    DS1.Tables("Pill_Def").Rows(X).Item("effects") = Tmp_effects
                    DS1.Tables("Pill_Def").Rows(X).Item("others") = Tmp_others
                    DS1.Tables("Pill_Def").Rows(X).Item("caution") = Tmp_caution
                    DS1.Tables("Pill_Def").Rows(X).Item("indications") = Tmp_indication
                    ' An empty or unreadable cr_date leaves the row's date as it was.
                    If IsDate(Tmp_cr_date) Then DS1.Tables("Pill_Def").Rows(X).Item("cr_date") = DateTime.Parse(Tmp_cr_date)
                    DS1.Tables("Pill_Def").Rows(X).Item("photo_path") = Tmp_Photo_path
                    DS1.Tables("Pill_Def").Rows(X).Item("cat_name") = Tmp_cat_name

                    DS1.Tables("Pill_Def1").Rows(X1).Item("Name") = Tmp_Pill_Name
                    DS1.Tables("Pill_Def1").Rows(X1).Item("Name_Chi") = Tmp_Name_Chi
                    DS1.Tables("Pill_Def1").Rows(X1).Item("Cat_ID") = Val(Tmp_cat_id)
                    DS1.Tables("Pill_Def1").Rows(X1).Item("unit_type") = Tmp_Unit_Type
                    DS1.Tables("Pill_Def1").Rows(X1).Item("purpose") = Tmp_Purpose
                    DS1.Tables("Pill_Def1").Rows(X1).Item("objects") = Tmp_object
                    DS1.Tables("Pill_Def1").Rows(X1).Item("direction") = Tmp_direction
                    DS1.Tables("Pill_Def1").Rows(X1).Item("effects") = Tmp_effects
                    DS1.Tables("Pill_Def1").Rows(X1).Item("others") = Tmp_others
                    DS1.Tables("Pill_Def1").Rows(X1).Item("caution") = Tmp_caution
                    DS1.Tables("Pill_Def1").Rows(X1).Item("indications") = Tmp_indication
                    If IsDate(Tmp_cr_date) Then DS1.Tables("Pill_Def1").Rows(X1).Item("cr_date") = DateTime.Parse(Tmp_cr_date)
                    DS1.Tables("Pill_Def1").Rows(X1).Item("photo_path") = Tmp_Photo_path
                    DS1.Tables("Pill_Def1").Rows(X1).Item("cat_name") = Tmp_cat_name

                    ' The Cat_ID, ID, dates and display are written into the SQL text as numbers
                    ' or quoted text. Only the free-text fields go through parameters.
                    Dim SqlValues As New List(Of Object)

                    If AddRecord Then
                        ' Val makes the ID and category numbers, so they need no quotes. For
                        ' example, "12" becomes 12 and an empty value becomes 0. Both dates are
                        ' today's date, formatted as text by the current culture. A new row is
                        ' always inserted with display 1.
                        strSql = "Insert Into Pill_Def" _
                        & "(Pill_ID, Pill_Name, Cat_Id, unit_type, purpose, objects, direction, effects, Name_Chi," _
                        & " others, caution, indications, photo_path, cr_date, First_Create_Date, display)" _
                        & "Values(" _
                        & "  " & Val(Tmp_ID) _
                        & ",?" _
                        & "," & Val(Tmp_cat_id) _
                        & ",?" _
                        & ",?" _
                        & ",?" _
                        & ",?" _
                        & ",?" _
                        & ",?" _
                        & ",?" _
                        & ",?" _
                        & ",?" _
                        & ",?" _
                        & ",'" & Date.Today & "'" _
                        & ",'" & Date.Today & "',1 )"
                        ' OleDb binds "?" markers by position, not by name. This list must follow
                        ' the order of the "?" markers in the INSERT above: Pill_Name first, then
                        ' unit_type through effects, then Name_Chi, then others through
                        ' photo_path. Reordering either side shifts values into the wrong columns.
                        SqlValues.AddRange(New Object() {Tmp_Pill_Name, Tmp_Unit_Type, Tmp_Purpose, Tmp_object, Tmp_direction, Tmp_effects, Tmp_Name_Chi, Tmp_others, Tmp_caution, Tmp_indication, Tmp_Photo_path})
                    Else
                        ' The UPDATE sets cr_date to the current time, not to the XML cr_date.
                        ' Display comes from the XML value, which Val turns into 0 when missing.
                        strSql = "Update Pill_Def set "
                        strSql += "  Pill_Name = ?"
                        strSql += ", Name_Chi = ?"
                        strSql += ", Cat_Id    = " & Val(Tmp_cat_id)
                        strSql += ", unit_type = ?"
                        strSql += ", purpose   = ?"
                        strSql += ", Objects = ?"
                        strSql += ", direction = ?"
                        strSql += ", effects   = ?"
                        strSql += ", others    = ?"
                        strSql += ", caution   = ?"
                        strSql += ", indications = ?"
                        strSql += ", photo_path  = ?"
                        strSql += ", cr_date = '" & Now() & "'"
                        strSql += ", display = " & Tmp_display
                        strSql += " WHERE Pill_ID = " & Val(Tmp_ID)
                        ' Same positional rule as the insert, but here Name_Chi is second,
                        ' matching its place in the SET list.
                        SqlValues.AddRange(New Object() {Tmp_Pill_Name, Tmp_Name_Chi, Tmp_Unit_Type, Tmp_Purpose, Tmp_object, Tmp_direction, Tmp_effects, Tmp_others, Tmp_caution, Tmp_indication, Tmp_Photo_path})
                    End If

                    ' A failed write is logged and the loop moves on to the next drug. That skips
                    ' the add/modify counters and the photo download for this row.
                    Try
                        Dim MYCMD As OleDbCommand = New OleDbCommand(strSql, xConn.OLEConn)
                        For Each SqlValue As Object In SqlValues
                            MYCMD.Parameters.AddWithValue("?", SqlValue)
                        Next
                        MYCMD.ExecuteNonQuery()
                    Catch ex As Exception
                        WriteLog("Update (Drug/info): " & UpdateNum & " : " & Tmp_Pill_Name & " FAIL! Reason:" & ex.Message)
                        Continue For
                    End Try

                    If AddRecord Then
                        Update_Add = Update_Add + 1
                    Else
                        Update_Modify = Update_Modify + 1
                    End If
                    WriteLog("Update (Drug/info): " & UpdateNum & " : " & Tmp_Pill_Name & " OK")

                    ' Photos go under the application's PILL folder, joined with the relative path
                    ' sent in the XML.
                    If Tmp_Photo_path <> "" Then
                        Dim PhotoFolder As String = My.Application.Info.DirectoryPath + "\PILL\"
                        Dim PhotoFile As String = PhotoFolder & Tmp_Photo_path
                        ' AndAlso makes sure the path check runs first. A photo path that resolves
                        ' outside the PILL folder is never downloaded and is logged as FAIL. A
                        ' photo failure does not change the counters or the method's result.
                        If IsInsideFolder(PhotoFolder, PhotoFile) AndAlso (DownloadPhoto("http://" & Photo_URL & "/" & Tmp_Photo_path, PhotoFile)) Then
                            WriteLog("Update (Drug/photo): " & UpdateNum & " : " & Tmp_Pill_Name & " , Photo name : " & Tmp_Photo_path & "  OK")
                        Else
                            WriteLog("Update (Drug/photo): " & UpdateNum & " : " & Tmp_Pill_Name & " , Photo name : " & Tmp_Photo_path & "  FAIL")
                        End If
                    End If
                Next

                ' The summary is written only when the file held drug rows.
                If .Tables(1).Rows.Count > 0 Then
                    WriteLog("Update (Drug/Summary): Add (" & Update_Add & "), Modify (" & Update_Modify & ")")
                End If

                ' Categories are merged the same way as drugs: find by Cat_ID in the sorted view,
                ' add or locate the row, copy the values, then insert or update the database row.
                ' Update_Add and Update_Modify are not reset before this loop, so the catalogue
                ' summary and the form's final counts include the drug rows as well.
                If .Tables.Count = 3 Then '有更新疾病分類
                    Dim i1 As Integer
                    DS1.Tables("Pill_Cat").DefaultView.Sort = "Cat_ID"
                    DS1.Tables("Pill_Cat").DefaultView.ApplyDefaultSort = True
                    For i1 = 0 To .Tables(2).Rows.Count - 1
                        Tmp_ID = .Tables(2).Rows(i1).Item("Cat_ID").ToString
                        Dim X As Integer = DS1.Tables("Pill_Cat").defaultview.Find(Val(Tmp_ID))

                        UpdateNum = i1 + 1
                        If X = -1 Then      '沒有這個資料，新增一筆
                            ' For a new category, only its ID goes into the first column. The name
                            ' and remark columns are filled just below through the found index.
                            DS1.Tables("Pill_Cat").Rows.Add(New Object() {Tmp_ID})
                            X = DS1.Tables("Pill_Cat").Rows.Count - 1
                            AddRecord = True
                        Else                '有資料，修改這一筆
                            AddRecord = False
                            ' Find returns a position in the sorted view, so the row is mapped
                            ' back to its index in the table.
                            X = DS1.Tables("Pill_Cat").Rows.IndexOf(DS1.Tables("Pill_Cat").DefaultView(X).Row)
                        End If
                        DS1.Tables("Pill_Cat").Rows(X).Item("name_chi") = .Tables(2).Rows(i1).Item("namechi").ToString
                        DS1.Tables("Pill_Cat").Rows(X).Item("name_eng") = .Tables(2).Rows(i1).Item("nameeng").ToString
                        DS1.Tables("Pill_Cat").Rows(X).Item("remark") = .Tables(2).Rows(i1).Item("remark").ToString

                        Dim SqlValues As New List(Of Object)

                        If AddRecord Then
                            ' The new category's ID is read from the "cat_id" column, while the
                            ' lookup above used "Cat_ID". Both are passed through Val, so an empty
                            ' value becomes 0.
                            strSql = "Insert Into Pill_cat(cat_ID, Name_chi, name_eng, remark, cr_date, display)Values("
                            strSql += Val(.Tables(2).Rows(i1).Item("cat_id").ToString) & ","
                            strSql += "?,"
                            strSql += "?,"
                            strSql += "?,"
                            strSql += "'" & Now.ToString & "',"
                            strSql += "1)"
                        Else
                            strSql = "Update Pill_cat set "
                            strSql += "  Name_chi  = ?"
                            strSql += ", Name_eng  = ?"
                            strSql += ", remark    = ?"
                            strSql += ", cr_date = '" & Now() & "'"
                            strSql += " WHERE cat_ID = " & Val(Tmp_ID)
                        End If
                        ' The INSERT and the UPDATE both put their three markers in the order
                        ' name_chi, name_eng, remark. That is why one shared list serves both
                        ' branches.
                        SqlValues.AddRange(New Object() {.Tables(2).Rows(i1).Item("namechi").ToString, .Tables(2).Rows(i1).Item("nameeng").ToString, .Tables(2).Rows(i1).Item("remark").ToString})

                        Try
                            Dim MYCMD As OleDbCommand = New OleDbCommand(strSql, xConn.OLEConn)
                            For Each SqlValue As Object In SqlValues
                                MYCMD.Parameters.AddWithValue("?", SqlValue)
                            Next
                            MYCMD.ExecuteNonQuery()
                        Catch ex As Exception
                            WriteLog("Update (Catalogue/Info): " & UpdateNum & " : " & .Tables(2).Rows(i1).Item("namechi").ToString & " FAIL! Reason:" & ex.Message)
                            Continue For
                        End Try

                        If AddRecord Then
                            Update_Add = Update_Add + 1
                        Else
                            Update_Modify = Update_Modify + 1
                        End If
                        WriteLog("Update (Catalogue/Info): " & UpdateNum & " : " & .Tables(2).Rows(i1).Item("namechi").ToString & " OK")

                    Next

                    WriteLog("Update (Catalogue/Summary): Add (" & Update_Add & "), Modify (" & Update_Modify & ")")
                End If

                ' The XML dataset is released only on success. On an error, control goes to the
                ' Catch and then to Return False.
                dsDrugList.Dispose()
                Return True

            Catch ex As Exception
                WriteLog("Error! Loading data file! Reason:" & ex.Message)
            End Try
        End With
        Return False

    End Function

    ''' <summary>
    ''' Compares full paths so that ".." segments are resolved first. For example, with base
    ''' C:\App\PILL\, the path C:\App\PILL\..\x.jpg becomes C:\App\x.jpg and fails the check. The
    ''' trailing separator keeps C:\App\PILLX\a.jpg from matching C:\App\PILL. The comparison
    ''' ignores case. An invalid path throws and counts as outside.
    ''' </summary>
    Private Function IsInsideFolder(ByVal baseFolder As String, ByVal target As String) As Boolean
        Try
            Dim basePath As String = IO.Path.GetFullPath(baseFolder)
            If Not basePath.EndsWith(IO.Path.DirectorySeparatorChar.ToString) Then
                basePath &= IO.Path.DirectorySeparatorChar.ToString
            End If
            Return IO.Path.GetFullPath(target).StartsWith(basePath, StringComparison.OrdinalIgnoreCase)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Runs one full update: it opens the log, downloads the XML, saves it to a file, merges it
    ''' through Load_XML, refreshes the shared data, and then starts the close countdown.
    ''' Update_Type 1 is the manual run from the OK button, and any other value is the automatic
    ''' run. The result reaches the caller only through the UpdateFile return variable, which starts
    ''' as False.
    ''' </summary>
    Function UpdateFile(ByVal Update_Type As Integer) As Boolean
        UpdateFile = False
        Update_Add = 0
        Update_Modify = 0

        ' The log stream must be open before the first WriteLog call below. After this point, each
        ' exit path goes through WriteLog_Close. The two early returns here happen before the log
        ' is open.
        If Not IO.File.Exists(UpdateLog) Then
            Try
                mystream = New IO.FileStream(UpdateLog, IO.FileMode.CreateNew, IO.FileAccess.ReadWrite)
                mywriter = New IO.StreamWriter(mystream)
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Write Error")
                Return False
            End Try
        Else
            Try
                mystream = New IO.FileStream(UpdateLog, IO.FileMode.Append, IO.FileAccess.Write)
                mywriter = New IO.StreamWriter(mystream)
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Write Error")
                Return False
            End Try
        End If

        WriteLog("Start update Drugs List")
        If Update_Type = 1 Then
            WriteLog("Manual/Internet update")
        Else
            WriteLog("Auto/Internet update")
        End If

        Label1.Text = "更新藥名功能"
        Application.DoEvents()

        Dim strRemoteURL As String
        ' When a last-update value is known, it is sent as the lastupdate query parameter.
        ' Otherwise the bare update URL is requested.
        If Db_update = "" Then
            strRemoteURL = "http://" & Update_URL
        Else
            strRemoteURL = "http://" & Update_URL & "?lastupdate=" & Db_update
        End If
        WriteLog("Connecting server :" & strRemoteURL)

        ' The response is trimmed and kept in the URLtxt text box. An empty result is treated as
        ' "server not reachable".
        URLtxt.Text = Trim(GetURL(strRemoteURL))
        Application.DoEvents()

        If URLtxt.Text <> "" Then
            '把網頁存起來
            Dim XMLFile As String
            Try
                XMLFile = "updateDB.xml"
                ' The text box contents are written to updateDB.xml, a path relative to the
                ' current working directory. Load_XML then reads the same file back.
                URLtxt.SaveFile(XMLFile, RichTextBoxStreamType.UnicodePlainText)
                Application.DoEvents()
                WriteLog("Write update data in file as " & XMLFile)
            Catch ex As Exception
                WriteLog("Fail! Save XML to local!")
                Label1.Text = "更新失敗! Error Code:(1900)"
                Application.DoEvents()
                WriteLog_Close()
                Return False
            End Try

            Label1.Text = "讀取更新資料!"
            Application.DoEvents()
            ' The merge needs the local tables in DS1. With none loaded, the update stops before
            ' the downloaded file is read.
            If DS1.Tables.Count = 0 Then
                WriteLog("Fail! Read local access file!")
                Label1.Text = "更新失敗! Error Code:(1700)"
                Application.DoEvents()
                WriteLog_Close()
                Return False
            End If

            ' The downloaded file is deleted only after a successful merge. Errors while deleting
            ' are ignored. A failed merge leaves the file in place.
            If Load_XML(XMLFile) Then
                WriteLog("Update Success!")
                Label1.Text = "更新完成!"
                Label1.Text = Label1.Text & " 新增: " & Update_Add.ToString & ", 修改: " & Update_Modify.ToString
                Application.DoEvents()
                UpdateFile = True
                Try
                    IO.file.Delete(XMLFile)
                Catch ex As Exception
                End Try
            Else
                WriteLog("Update Fail!")
                Label1.Text = "更新失敗! Error Code:(1500)"
                Application.DoEvents()
            End If

        Else
            ' No response from the server skips the merge, but the log is still closed and the
            ' countdown still starts below.
            WriteLog("Cannot not connect update server!")
            Label1.Text = "找不到更新網站"
        End If

        WriteLog_Close()

        ' Only a successful update reloads the shared data and records today as the update date.
        If UpdateFile Then
            DS1.Tables("Pill_Cat").GetChanges()
            DS1.Tables("Pill_Def").GetChanges()
            DS1.Tables("Pill_Def1").GetChanges()
            ' 顯示所有的更新處理
            LoadAccess1()
            Update_Date(Today)
        End If

        ' Setting Enabled already starts the timer, so the countdown runs in both modes. Manual
        ' runs count from 10 and automatic runs from 3. On the automatic path, Update_Load closes
        ' the form right after this returns.
        Timer1.Enabled = True
        Timer1.Interval = 1000
        If Update_Type = 1 Then
            Timer1.Tag = 10
            Timer1.Start()
        Else
            Timer1.Tag = 3
        End If
        ' OK is disabled after every run. Only Btn_OK_Click turns it back on, and only after a
        ' successful update.
        Btn_OK.Enabled = False
    End Function

    Private Sub Btn_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_OK.Click
        Btn_OK.Enabled = False
        ' A failed manual update leaves OK disabled, so the user can only wait for the countdown
        ' or close the form.
        If UpdateFile(1) Then
            Btn_OK.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Each tick fires after one second and shows the remaining seconds on the close button.
    ''' Starting from Tag 10, the button shows 10 down to 1, and the form closes on the tick that
    ''' brings Tag to 0.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Btn_Close.Text = "離開 [" & Timer1.Tag & "Sec.]"
        Timer1.Tag = Timer1.Tag - 1
        If Timer1.Tag <= 0 Then
            Close()
        End If
    End Sub
End Class
