' Starts a drug-information desktop app and keeps its local OLE DB database in step with a remote
' XML feed. Main makes sure the PILL photo folder and the database file exist. On first run it
' builds the schema with CreateDB and stores defaults with Add_Info, then reads settings with
' ReadInfo, loads local tables into DS1 with LoadAccess, and opens the update dialog when the
' database is new or its due date has come. An update run through Check_Update_Data opens the
' shared log, fetches the feed into dsDrugList with XML_Remote, reloads DS1, lets Check_Any insert
' or update drugs and categories and download photos, then moves the due date forward with
' Update_Date. Module-level fields carry the connection, settings, datasets, log stream and
' counters between these steps, so LoadAccess must run before Check_Any and the log must be open
' before WriteLog.
Option Explicit On 

Imports System
Imports System.Math
Imports System.data
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Imports System.Data.oledb
Imports System.io
Imports System.text

Imports System.Runtime.InteropServices
Imports System.Net
Imports System.Xml

Module Module2
    ''' <summary>
    ''' Shared connection wrapper created in Main; every query and command in this module runs on
    ''' its OLEConn, so it must be connected before LoadAccess, ReadInfo, Add_Info or Check_Any.
    ''' </summary>
    Public xConn As sqlConn
    Public END_APP = False
    ''' <summary>
    ''' Raised by Main only while the Update dialog opened at start-up is shown, then lowered again.
    ''' </summary>
    Public AutoUpdate As Boolean = False
    Public Update_URL As String = ""

    Public AD_URL As String = ""

    ''' <summary>
    ''' Newest cr_date in Pill_Def as yyyy-MM-dd, set by ReadInfo and sent as the lastupdate query
    ''' value; empty means the feed is requested without it.
    ''' </summary>
    Public Db_update As String = ""
    Public Host_URL As String = ""
    Public Photo_URL As String = ""
    ''' <summary>
    ''' Next due date read from Info.DB_Update as yyyy-MM-dd; empty when none is stored, which Main
    ''' treats as due.
    ''' </summary>
    Public Lastupdate As String = ""
    ''' <summary>
    ''' Days that Update_Date adds to the update date; Add_Info starts it at 2.
    ''' </summary>
    Public UpdatePeriod As Integer = 0

    ''' <summary>
    ''' Log stream and writer opened by Check_Update_Data and closed by WriteLog_Close; WriteLog
    ''' writes through mywriter, so they must be open first.
    ''' </summary>
    Public mystream As System.IO.FileStream
    Public mywriter As System.IO.StreamWriter
    ''' <summary>
    ''' Local copy of the database: Pill_Def and Pill_Cat with keyed views from LoadAccess, plus the
    ''' name-sorted Pill_Def1 from LoadAccess1.
    ''' </summary>
    Public DS1 As New Data.DataSet

    ''' <summary>
    ''' Relative path, so the log lands in the process's current directory.
    ''' </summary>
    Public UpdateLog As String = "UpdateLog.txt"

    ''' <summary>
    ''' Set per feed row by Check_Any to choose between INSERT and UPDATE.
    ''' </summary>
    Public AddRecord As Boolean
    ''' <summary>
    ''' 1-based position of the feed row being applied, used in log lines.
    ''' </summary>
    Public UpdateNum As Long
    Public UpdateTotal As Long
    Public UpdatePhotoNum As Long
    Public UpdatePhotoTotal As Long
    Public UpdateCatTotal As Long
    ''' <summary>
    ''' Counts of drug rows inserted and updated; reset by Check_Update_Data and raised by Check_Any
    ''' only after a statement has run.
    ''' </summary>
    Public Update_Add As Long
    Public Update_Modify As Long

    ''' <summary>
    ''' Parsed feed: table 0 holds the header counts, table 1 the drug rows and an optional table 2
    ''' the categories.
    ''' </summary>
    Public dsDrugList As DataSet

    ''' <summary>
    ''' Start-up sequence. Any exception escaping these steps ends the application with a generic
    ''' message, so this order is the only path to the main form.
    ''' </summary>
    <STAThread()>
    Public Sub Main()
        Dim bNew_DB As Boolean = False

        Try
            '----Update Drugs app Version information-----
            UpdateConfigXml()
            ' The PILL folder next to the executable receives downloaded photos; a failure to
            ' create it is ignored here.
            If Not System.IO.Directory.Exists(My.Application.Info.DirectoryPath + "\PILL") Then
                Try
                    System.IO.Directory.CreateDirectory(My.Application.Info.DirectoryPath + "\PILL")

                Catch ex As Exception
                End Try
            End If '---- Check Pill folder----

            xConn = New sqlConn
            ' First run: build an empty database, connect, insert the default Info row, and mark
            ' it new so the update dialog is forced.
            If Not IO.File.Exists(xConn.db) Then
                CreateDB()
                Application.DoEvents()
                xConn.connectMe()
                Add_Info()
                Application.DoEvents()
                bNew_DB = True
            End If '---- Check Data file----

            ' Connects again even after the first-run branch; this is the check that catches a
            ' CreateDB that failed without a message.
            If Not xConn.connectMe() Then
                MsgBox("Datafile cannot be found, please contact vendor for support!", MsgBoxStyle.Critical, "Error")
                Application.Exit()
                Exit Sub
            End If  '--- Connect db ---

            If Not ReadInfo() Then
                MsgBox("Program info cannot be read, please contact vendor for support!", MsgBoxStyle.Critical, "System Error")
                Application.Exit()
                Exit Sub
            End If '--Read program info from db --

            ' Both sides are fixed-width year-month-day strings, so string order equals date
            ' order; an empty Lastupdate sorts before any date, so a missing due date also
            ' triggers the update.
            Dim strTmpToday As String = Format$(Date.Today, "yyyy-MM-dd")
            If Lastupdate < strTmpToday Then bNew_DB = True

            ' Fills DS1 before the update dialog; its Boolean result is not checked.
            LoadAccess()
            If bNew_DB Then
                AutoUpdate = True
                Dim xUpdate As New Update
                xUpdate.ShowDialog()
                AutoUpdate = False
            End If '-- If New Db or the update date has passed, update data ---

            ' The search form opens only if Dialog1 closes with OK; otherwise Main goes straight
            ' to the cleanup below.
            Dim xdial As New Dialog1
            xdial.ShowDialog()
            If xdial.DialogResult = DialogResult.OK Then
                Drugs_Search.ShowDialog()
            End If
            '---Load the MAIN form---
        Catch ex As Exception
            MsgBox("System error, please contact vendor for support!", MsgBoxStyle.Critical, "Error")
            Application.Exit()
            Exit Sub
        End Try

        Try
            DS1.Dispose()
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Writes the running assembly's Major and Minor numbers, joined by a dot, into the version
    ''' column of the first row of config.XML in the current directory. A missing file, table or
    ''' column is swallowed and leaves the file as it was.
    ''' </summary>
    Public Function UpdateConfigXML()
        Dim ConfigXML As String

        Dim dsTmp As New DataSet

        Try
            ConfigXML = "config.XML"
            dsTmp.ReadXml(ConfigXML)
            Dim strTmpVersion As String = "{0}.{1:0}"
            strTmpVersion = String.Format(strTmpVersion, My.Application.Info.Version.Major, My.Application.Info.Version.Minor)

            If dsTmp.Tables(0).Rows.Count > 0 Then
                dsTmp.Tables(0).Rows(0)("version") = strTmpVersion
                dsTmp.WriteXml(ConfigXML)
                dsTmp.Dispose()
            End If

        Catch ex As Exception
        End Try

    End Function

    ''' <summary>
    ''' Downloads RemoteURL and parses it into a fresh dsDrugList, returning True only when the
    ''' whole body was read and parsed. An empty URL or a failed connection returns False before
    ''' dsDrugList is touched.
    ''' </summary>
    Public Function XML_Remote(ByVal RemoteURL As String) As Boolean
        XML_Remote = False

        If RemoteURL = "" Then Return False  'No Remote URL exist
        Dim mywebs As New System.Net.WebClient()
        Dim tmpstream As System.IO.Stream
        Dim myresponses As String = ""

        Try
            tmpstream = mywebs.OpenRead(RemoteURL)
        Catch ex As Exception
            Return False
        End Try
        Try    '-- Collect remote xml web page information and put into dsDrugList ---
            ' Reads the body as UTF-8 without byte-order-mark detection and parses from the
            ' string, so the network stream is closed before parsing starts.
            Dim ReadStream As New StreamReader(tmpstream, System.Text.Encoding.UTF8, False)

            myresponses = ReadStream.ReadToEnd() 'Read the whole response
            ReadStream.Close()
            ' dsDrugList is replaced before parsing, so after a parse failure it holds a new,
            ' possibly partly filled set instead of the previous feed.
            dsDrugList = New DataSet
            Dim xmlSettings As New XmlReaderSettings()
            ' With DTD processing prohibited the reader throws on any document type declaration,
            ' which lands in the Catch and returns False; with no resolver, no external resources
            ' are fetched.
            xmlSettings.DtdProcessing = DtdProcessing.Prohibit
            xmlSettings.XmlResolver = Nothing
            dsDrugList.ReadXml(XmlReader.Create(New StringReader(myresponses), xmlSettings))

            Return True
        Catch ex As Exception
        End Try

        Return XML_Remote

    End Function

    ''' <summary>
    ''' Rebuilds Pill_Def1, the same drug-and-category join as in LoadAccess but ordered and
    ''' view-sorted by Name; returns False if the fill fails.
    ''' </summary>
    Public Function LoadAccess1() As Boolean
        LoadAccess1 = False

        Try
            ' Reset drops both rows and columns, so Fill recreates the schema; when the table is
            ' absent, as right after LoadAccess makes a new DS1, the exception is ignored.
            DS1.Tables("Pill_Def1").Reset()
        Catch ex As Exception

        End Try

        Dim Sqlstr1 As String
        Try
            Sqlstr1 = " SELECT "
            Sqlstr1 = Sqlstr1 + " Pill_Def.Pill_Name AS Name,         Pill_Def.Pill_ID,     Pill_Def.Photo_Path, Pill_Def.WWW,      Pill_Def.Name_Chi, "
            Sqlstr1 = Sqlstr1 + " Pill_Def.Purpose, Pill_Def.Objects, Pill_Def.Direction,   Pill_Def.Effects,    Pill_Def.Unit_Type, "
            Sqlstr1 = Sqlstr1 + " Pill_Def.Others,  Pill_Def.Caution, Pill_Def.Indications, Pill_Def.Cat_Id,     Pill_Def.cr_date, "
            Sqlstr1 = Sqlstr1 + " Pill_Cat.Name_Chi AS Cat_Name "
            ' LEFT JOIN keeps drugs whose Cat_ID matches no category; their Cat_Name comes back
            ' null.
            Sqlstr1 = Sqlstr1 + " FROM Pill_Def LEFT JOIN Pill_Cat ON Pill_Def.Cat_ID = Pill_Cat.Cat_ID "
            Sqlstr1 = Sqlstr1 + " ORDER BY Pill_Def.Pill_Name "

            Dim da As New System.Data.OleDb.OleDbDataAdapter(Sqlstr1, xConn.OLEConn)
            da.Fill(DS1, "Pill_Def1")

            DS1.Tables("Pill_Def1").DefaultView.Sort = "Name"
            DS1.Tables("Pill_Def1").DefaultView.ApplyDefaultSort = True
            da.Dispose()

            Return True
        Catch ex As Exception
        End Try


    End Function

    ''' <summary>
    ''' Replaces DS1 with fresh copies of Pill_Def and Pill_Cat, then adds Pill_Def1. Returns False
    ''' if either fill fails and True otherwise, without checking LoadAccess1's result.
    ''' </summary>
    Public Function LoadAccess() As Boolean

        LoadAccess = False
        Dim Sqlstr1 As String
        Try
            DS1 = New DataSet
            Sqlstr1 = " SELECT "
            Sqlstr1 = Sqlstr1 + " Pill_Def.Pill_Name AS Name,         Pill_Def.Pill_ID,     Pill_Def.Photo_Path, Pill_Def.WWW,      Pill_Def.Name_Chi, "
            Sqlstr1 = Sqlstr1 + " Pill_Def.Purpose, Pill_Def.Objects, Pill_Def.Direction,   Pill_Def.Effects,    Pill_Def.Unit_Type, "
            Sqlstr1 = Sqlstr1 + " Pill_Def.Others,  Pill_Def.Caution, Pill_Def.Indications, Pill_Def.Cat_Id,     Pill_Def.cr_date, "
            Sqlstr1 = Sqlstr1 + " Pill_Cat.Name_Chi AS Cat_Name "
            Sqlstr1 = Sqlstr1 + " FROM Pill_Def LEFT JOIN Pill_Cat ON Pill_Def.Cat_ID = Pill_Cat.Cat_ID "
            Sqlstr1 = Sqlstr1 + " ORDER BY Pill_Def.Pill_ID "   '--- SQL Statment To Create DataSet ---

            Dim da As New System.Data.OleDb.OleDbDataAdapter(Sqlstr1, xConn.OLEConn)
            da.Fill(DS1, "Pill_Def")

            ' This Pill_ID-sorted view is what Check_Any's DefaultView.Find searches by drug id.
            DS1.Tables("Pill_Def").DefaultView.Sort = "Pill_ID"
            DS1.Tables("Pill_Def").DefaultView.ApplyDefaultSort = True


            '----------catalog--------------
            da = New OleDb.OleDbDataAdapter("SELECT Cat_Id, Name_chi, Name_eng, remark From Pill_cat order by Cat_id", xConn.OLEConn)
            da.Fill(DS1, "Pill_Cat")
            ' Likewise, Check_Any finds categories through this Cat_Id-sorted view.
            DS1.Tables("Pill_Cat").DefaultView.Sort = "Cat_Id"
            DS1.Tables("Pill_Cat").DefaultView.ApplyDefaultSort = True


            da.Dispose()

            LoadAccess1()
            Return True
        Catch ex As Exception
        End Try

    End Function

    ''' <summary>
    ''' Applies the feed in dsDrugList to the database. Each drug row in table 1 is inserted or
    ''' updated by Pill_ID and its photo downloaded; then, when a third table exists, each category
    ''' is inserted or updated by Cat_ID. Needs LoadAccess to have filled DS1 and the log to be
    ''' open. Returns True after both loops or when UpdateTotal is 0; an exception outside the
    ''' per-row handlers is logged and gives False.
    ''' </summary>
    Public Function Check_Any() As Boolean
        Check_Any = False
        Dim dsRow As Integer
        Dim Sqlstr1 As String
        '--- DB is not the latest ----
        '--- Drugs ----
        UpdateTotal = Val(dsDrugList.Tables(0).Rows(0)("UpdateTotal").ToString)
        WriteLog("New drugs number : " & UpdateTotal)
        '--- Photos ----
        UpdatePhotoTotal = Val(dsDrugList.Tables(0).Rows(0)("updatephoto").ToString)
        WriteLog("New drugs photo : " & UpdatePhotoTotal)
        ' An UpdateTotal of 0 skips table 1 entirely and reports success.
        If UpdateTotal = 0 Then
            WriteLog("No new records to update!")
            Return True
        End If


        Try
            UpdateNum = 1
            Dim strid, strname, strcatid, strcrdate, strcaution, strindication, strdisplay As String
            Dim strpre_cmd, imagepath, strunittype, strpurpose, strobjects, strdirection, streffects, strothers As String
            Dim Comm As System.Data.OleDb.OleDbCommand
            Dim i As Integer


            '-------------------------------------DRUGS INFO------------------------------------------------------

            For i = 0 To dsDrugList.Tables(1).Rows.Count - 1
                UpdateNum = i + 1
                strid = dsDrugList.Tables(1).Rows(i)("ID").ToString
                strname = dsDrugList.Tables(1).Rows(i)("pill_name").ToString
                strcatid = dsDrugList.Tables(1).Rows(i)("cat_id").ToString
                strunittype = dsDrugList.Tables(1).Rows(i)("unit_type").ToString

                strpurpose = dsDrugList.Tables(1).Rows(i)("purpose").ToString
                strobjects = dsDrugList.Tables(1).Rows(i)("object").ToString
                strdirection = dsDrugList.Tables(1).Rows(i)("direction").ToString
                streffects = dsDrugList.Tables(1).Rows(i)("effects").ToString
                strothers = dsDrugList.Tables(1).Rows(i)("others").ToString
                strcaution = dsDrugList.Tables(1).Rows(i)("caution").ToString
                strindication = dsDrugList.Tables(1).Rows(i)("indication").ToString

                strcrdate = dsDrugList.Tables(1).Rows(i)("cr_date").ToString
                imagepath = dsDrugList.Tables(1).Rows(i)("photo_path").ToString
                ' Display is reduced to an integer and kept as text for the UPDATE; for example,
                ' text 1.7 gives Val 1.7, and CInt rounds it to 2.
                strdisplay = CInt(Val(dsDrugList.Tables(1).Rows(i)("display").ToString))

                DS1.Tables("Pill_Def").DefaultView.Sort = "Pill_ID"
                DS1.Tables("Pill_Def").DefaultView.ApplyDefaultSort = True
                ' Find returns the view position of the row whose Pill_ID matches, or -1 when none
                ' does.
                dsRow = DS1.Tables("Pill_Def").DefaultView.Find(Val(strid))

                If dsRow = -1 Then
                    AddRecord = True
                    ' Array values fill columns from the first, so only Name is set here; the
                    ' assignments below fill the rest of the row.
                    DS1.Tables("Pill_Def").Rows.Add(New Object() {strname})
                    dsRow = DS1.Tables("Pill_Def").Rows.Count - 1   'Last row in the table
                Else
                    AddRecord = False
                    ' Find gives the row's place in the sorted view; the lines below need its place
                    ' in the table.
                    dsRow = DS1.Tables("Pill_Def").Rows.IndexOf(DS1.Tables("Pill_Def").DefaultView(dsRow).Row)
                End If

                ' The DS1 row gets the feed values, while the database statement below is built
                ' separately from the same strings.
                DS1.Tables("Pill_Def").Rows(dsRow)("Name") = strname  '---update field-----
                DS1.Tables("Pill_Def").Rows(dsRow)("Cat_ID") = Val(strcatid)
                DS1.Tables("Pill_Def").Rows(dsRow)("unit_type") = strunittype

                DS1.Tables("Pill_Def").Rows(dsRow)("purpose") = strpurpose
                DS1.Tables("Pill_Def").Rows(dsRow)("objects") = strobjects
                DS1.Tables("Pill_Def").Rows(dsRow)("direction") = strdirection
                DS1.Tables("Pill_Def").Rows(dsRow)("effects") = streffects
                DS1.Tables("Pill_Def").Rows(dsRow)("others") = strothers
                DS1.Tables("Pill_Def").Rows(dsRow)("caution") = strcaution
                DS1.Tables("Pill_Def").Rows(dsRow)("indications") = strindication

                ' An empty or unreadable cr_date leaves the row's date as it was.
                If IsDate(strcrdate) Then DS1.Tables("Pill_Def").Rows(dsRow)("cr_date") = Date.Parse(strcrdate)
                DS1.Tables("Pill_Def").Rows(dsRow)("photo_path") = imagepath

                If AddRecord Then
                    ' Numeric ids go in as literals through Val, and each ? takes a text value in
                    ' order. New rows get today as both cr_date and First_Create_Date and display
                    ' 1, whatever the feed's display value is.
                    strpre_cmd = "Insert Into Pill_Def(Pill_ID, Pill_Name, Cat_Id, unit_type, purpose, objects, direction, effects, "
                    strpre_cmd = strpre_cmd & " others, caution, indications, photo_path, cr_date, First_Create_Date, display)Values("
                    strpre_cmd = strpre_cmd & "  " & Val(strid) & ",?," & Val(strcatid) & ",?"
                    strpre_cmd = strpre_cmd & ",?,?,?,?"

                    strpre_cmd = strpre_cmd & ",?,?,?,?"
                    strpre_cmd = strpre_cmd & ",'" & Date.Today & "','" & Date.Today & "',1 )"

                Else
                    ' The ten placeholders follow the same order as in the INSERT, so one
                    ' parameter list serves both statements. cr_date becomes the local time of
                    ' this run, not the feed's cr_date, and this is what ReadInfo's Max(cr_date)
                    ' later sends as lastupdate.
                    strpre_cmd = "Update Pill_Def set "
                    strpre_cmd = strpre_cmd & "  Pill_Name = ?"
                    strpre_cmd = strpre_cmd & ", Cat_Id    = " & Val(strcatid)
                    strpre_cmd = strpre_cmd & ", unit_type = ?"

                    strpre_cmd = strpre_cmd & ", purpose   = ?"
                    strpre_cmd = strpre_cmd & ", Objects = ?"
                    strpre_cmd = strpre_cmd & ", direction = ?"
                    strpre_cmd = strpre_cmd & ", effects   = ?"
                    strpre_cmd = strpre_cmd & ", others    = ?"
                    strpre_cmd = strpre_cmd & ", caution   = ?"
                    strpre_cmd = strpre_cmd & ", indications = ?"
                    strpre_cmd = strpre_cmd & ", photo_path  = ?"
                    strpre_cmd = strpre_cmd & ", cr_date = '" & Now & "'"

                    strpre_cmd = strpre_cmd & ", display = " & strdisplay
                    strpre_cmd = strpre_cmd & " WHERE Pill_ID = " & Val(strid)
                End If
                Try
                    ' OLE DB binds ? by position, not by name, so these calls must stay in
                    ' placeholder order: name, unit_type, purpose, objects, direction, effects,
                    ' others, caution, indications, photo_path.
                    Comm = New System.Data.OleDb.OleDbCommand(strpre_cmd, xConn.OLEConn)
                    Comm.Parameters.AddWithValue("?", strname)
                    Comm.Parameters.AddWithValue("?", strunittype)
                    Comm.Parameters.AddWithValue("?", strpurpose)
                    Comm.Parameters.AddWithValue("?", strobjects)
                    Comm.Parameters.AddWithValue("?", strdirection)
                    Comm.Parameters.AddWithValue("?", streffects)
                    Comm.Parameters.AddWithValue("?", strothers)
                    Comm.Parameters.AddWithValue("?", strcaution)
                    Comm.Parameters.AddWithValue("?", strindication)
                    Comm.Parameters.AddWithValue("?", imagepath)
                    Comm.ExecuteNonQuery()
                Catch ex As Exception
                    WriteLog("Update (Drug/info): " & UpdateNum & " : " & strname & " FAIL! Reason:" & ex.Message)
                    Continue For
                End Try

                ' Only rows whose statement ran are counted.
                If AddRecord Then
                    Update_Add = Update_Add + 1
                Else
                    Update_Modify = Update_Modify + 1
                End If

                WriteLog("Update (Drug/info): " & UpdateNum & " : " & strname & " OK")
                ' PhotoLocalPath confines the name to the PILL folder; a name that escapes it or
                ' cannot be parsed gives an empty path and is logged as a failed photo without any
                ' download.
                If imagepath <> "" Then
                    Dim strPhotoFile As String = PhotoLocalPath(imagepath)
                    If strPhotoFile <> "" AndAlso DownloadPhoto("http://" & Photo_URL & "/" & imagepath, strPhotoFile) Then
                        WriteLog("Update (Drug/photo): " & strname & " , Photo name : " & imagepath & "  OK")
                    Else
                        WriteLog("Update (Drug/photo): " & strname & " , Photo name : " & imagepath & "  FAIL")
                    End If
                End If

            Next


            '----------------------------------------------CATALOGUE-----------------------------

            If dsDrugList.Tables.Count = 3 Then

                ' Categories are applied only when the feed has exactly three tables.
                For i = 0 To dsDrugList.Tables(2).Rows.Count - 1
                    UpdateNum = i + 1
                    strid = dsDrugList.Tables(2).Rows(i)("cat_id").ToString

                    ' DS1's Pill_Cat is never changed in this loop, so each feed row is matched
                    ' against the categories as LoadAccess loaded them.
                    dsRow = DS1.Tables("Pill_Cat").DefaultView.Find(Val(strid))

                    If dsRow = -1 Then
                        AddRecord = True
                    Else
                        AddRecord = False
                    End If

                    If AddRecord Then
                        ' Both category statements bind namechi, nameeng and remark in that order;
                        ' new categories get display 1 and the current time as cr_date.
                        Sqlstr1 = "Insert Into Pill_cat(cat_ID, Name_chi, name_eng, remark, cr_date, display)Values("
                        Sqlstr1 = Sqlstr1 & Val(dsDrugList.Tables(2).Rows(i)("cat_id").ToString) & ","
                        Sqlstr1 = Sqlstr1 & "?,"
                        Sqlstr1 = Sqlstr1 & "?,"
                        Sqlstr1 = Sqlstr1 & "?,"
                        Sqlstr1 = Sqlstr1 & "'" & Now.ToString & "',"


                        Sqlstr1 = Sqlstr1 & "1)"

                    Else
                        Sqlstr1 = "Update Pill_cat set "
                        Sqlstr1 = Sqlstr1 & "  Name_chi  = ?"

                        Sqlstr1 = Sqlstr1 & ", Name_eng  = ?"
                        Sqlstr1 = Sqlstr1 & ", remark    = ?"
                        Sqlstr1 = Sqlstr1 & ", cr_date = '" & Now & "'"
                        Sqlstr1 = Sqlstr1 & " WHERE cat_ID = " & Val(strid)
                    End If

                    Try
                        Comm = New System.Data.OleDb.OleDbCommand(Sqlstr1, xConn.OLEConn)
                        Comm.Parameters.AddWithValue("?", dsDrugList.Tables(2).Rows(i)("namechi").ToString)
                        Comm.Parameters.AddWithValue("?", dsDrugList.Tables(2).Rows(i)("nameeng").ToString)
                        Comm.Parameters.AddWithValue("?", dsDrugList.Tables(2).Rows(i)("remark").ToString)
                        Comm.ExecuteNonQuery()
                    Catch ex As Exception
                        WriteLog("Update (Catalogue): " & UpdateNum & " : " & dsDrugList.Tables(2).Rows(i)("namechi").ToString & " FAIL! Reason:" & ex.Message)
                        Continue For
                    End Try

                    WriteLog("Update (Catalogue): " & UpdateNum & " : " & dsDrugList.Tables(2).Rows(i)("namechi").ToString & " OK")

                Next
            End If

            ' Reached only after both loops; an exception jumps past these disposals.
            DS1.Dispose()
            dsDrugList.Dispose()
            Return True

        Catch ex As Exception
            WriteLog("Error! Loading data file! Reason:" & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Runs one update from the feed: opens the log, requests the feed, reloads DS1, applies the
    ''' feed with Check_Any and, only if that succeeds, moves the stored due date forward. Returns
    ''' True on full success, and every path after the log opens closes it with WriteLog_Close.
    ''' </summary>
    Public Function Check_Update_Data()
        Check_Update_Data = False
        Dim strRemoteURL As String
        Update_Add = 0
        Update_Modify = 0

        ' The log is created on first use and appended to afterwards; if it cannot be opened, the
        ' user is told and nothing is fetched.
        If Not IO.File.Exists(UpdateLog) Then
            Try
                mystream = New FileStream(UpdateLog, FileMode.CreateNew, FileAccess.ReadWrite)
                mywriter = New StreamWriter(mystream)
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Write Error")
                Return False
            End Try
        Else
            Try
                mystream = New FileStream(UpdateLog, FileMode.Append, FileAccess.Write)
                mywriter = New StreamWriter(mystream)
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Write Error")
                Return False
            End Try
            '--- if file does not exit, create it ----
        End If
        WriteLog("Start update Drugs List")

        WriteLog("Auto/Internet update")
        Application.DoEvents()
        ' With no local cr_date the bare URL is requested; otherwise Db_update is appended as the
        ' lastupdate query value.
        If Db_update = "" Then
            strRemoteURL = "http://" & Update_URL
        Else
            strRemoteURL = "http://" & Update_URL & "?lastupdate=" & Db_update
        End If
        WriteLog("Connecting server :" & strRemoteURL)

        Update_Add = 0
        Update_Modify = 0
        If XML_Remote(strRemoteURL) Then  '--Remote XML webpage exists
            WriteLog("Reading remote update data")
            ' LoadAccess must run before Check_Any, whose Find calls rely on the keyed Pill_Def
            ' and Pill_Cat views it builds.
            If Not LoadAccess() Then
                WriteLog("Fail! Read local file!")
                Application.DoEvents()
                WriteLog_Close()
                Return False
            End If

            '---ONCE LOADED XML DATA SUCCESSFULLY, PROCEED TO UPDATE DRUGS FILES---
            If Not Check_Any() Then  '---update drug and photo---
                WriteLog_Close()
                Return False
            End If
            WriteLog("Drugs update summary: Add(" & Update_Add.ToString & "), Modify(" & Update_Modify.ToString & ")")

            WriteLog("Update Success!")

            Application.DoEvents()

            ' This is reached only when Check_Any succeeded, so the next due date moves forward once
            ' the feed has been applied.
            Update_Date(Date.Today)

            Check_Update_Data = True
        Else
            WriteLog("Fail! Cannot not read remote datafile!")
            Application.DoEvents()
        End If

        WriteLog_Close()
        Return Check_Update_Data
    End Function

    ''' <summary>
    ''' Creates the database file named by xConn.db through ADOX with three tables: Info for
    ''' settings, Pill_Def keyed on Pill_ID and Pill_Cat keyed on Cat_ID. Every column is made
    ''' nullable, so rows may leave any field empty. Any failure is swallowed; Main learns of it
    ''' only when connectMe fails afterwards.
    ''' </summary>
    Public Function CreateDB()

        Dim cat As New ADOX.Catalog
        Dim tableInfo As New ADOX.Table
        Dim tableCat As New ADOX.Table
        Dim tableDrugs As New ADOX.Table
        Dim index As New ADOX.Index
        Dim index2 As New ADOX.Index
        Dim i, tmpcol As Integer
        Try
            ' The provider prefix xConn.xOLE joined to the file path forms the connection string
            ' the catalog creates.
            cat.Create(xConn.xOLE & xConn.db)
            '---Create Info table---
            tableInfo.Name = "Info"

            tableInfo.Columns.Append("Prog_Version", ADOX.DataTypeEnum.adVarWChar, 50)
            tableInfo.Columns.Append("DB_Update", ADOX.DataTypeEnum.adDate, 0)

            tableInfo.Columns.Append("AD_URL", ADOX.DataTypeEnum.adVarWChar, 50)
            tableInfo.Columns.Append("Update_URL", ADOX.DataTypeEnum.adVarWChar, 50)
            tableInfo.Columns.Append("Host_URL", ADOX.DataTypeEnum.adVarWChar, 50)
            tableInfo.Columns.Append("Photo_URL", ADOX.DataTypeEnum.adVarWChar, 50)

            tableInfo.Columns.Append("Update_Period", ADOX.DataTypeEnum.adInteger, 1)

            For i = 0 To tableInfo.Columns.Count - 1
                ' Assigning the attribute replaces any other column attributes, leaving just
                ' nullable.
                tableInfo.Columns(i).Attributes = ADOX.ColumnAttributesEnum.adColNullable

            Next


            cat.Tables.Append(tableInfo)

            tableDrugs.Name = "Pill_Def"
            tableDrugs.Columns.Append("Pill_ID", ADOX.DataTypeEnum.adInteger, 0)
            tableDrugs.Columns.Append("Photo_Path", ADOX.DataTypeEnum.adVarWChar, 30)

            tableDrugs.Columns.Append("Cat_ID", ADOX.DataTypeEnum.adInteger, 0)
            ' Text column lengths are character limits; for example, Pill_Name holds at most 30
            ' characters and Pill_Cat.Name_Chi 20.
            tableDrugs.Columns.Append("Pill_Name", ADOX.DataTypeEnum.adVarWChar, 30)
            tableDrugs.Columns.Append("Name_Chi", ADOX.DataTypeEnum.adVarWChar, 50)
            tableDrugs.Columns.Append("Unit_Type", ADOX.DataTypeEnum.adVarWChar, 50)

            tableDrugs.Columns.Append("Purpose", ADOX.DataTypeEnum.adLongVarWChar, 0)
            tableDrugs.Columns.Append("Objects", ADOX.DataTypeEnum.adLongVarWChar, 0)
            tableDrugs.Columns.Append("Direction", ADOX.DataTypeEnum.adLongVarWChar, 0)
            tableDrugs.Columns.Append("Effects", ADOX.DataTypeEnum.adLongVarWChar, 0)

            tableDrugs.Columns.Append("Others", ADOX.DataTypeEnum.adLongVarWChar, 0)
            tableDrugs.Columns.Append("Caution", ADOX.DataTypeEnum.adLongVarWChar, 0)
            tableDrugs.Columns.Append("Indications", ADOX.DataTypeEnum.adLongVarWChar, 0)
            tableDrugs.Columns.Append("Remark", ADOX.DataTypeEnum.adLongVarWChar, 0)


            tableDrugs.Columns.Append("WWW", ADOX.DataTypeEnum.adLongVarWChar, 0)

            tableDrugs.Columns.Append("cr_date", ADOX.DataTypeEnum.adDate, 0)
            tableDrugs.Columns.Append("First_Create_date", ADOX.DataTypeEnum.adDate, 0)
            tableDrugs.Columns.Append("Display", ADOX.DataTypeEnum.adInteger, 1)

            For tmpcol = 0 To tableDrugs.Columns.Count - 1 'enable null for all columns --
                tableDrugs.Columns(tmpcol).Attributes = ADOX.ColumnAttributesEnum.adColNullable
            Next

            index.Name = "INDEX"
            ' The primary key on Pill_ID makes the database reject a second INSERT with the same
            ' id, which Check_Any then logs as a failed row.
            index.PrimaryKey = True
            index.Columns.Append("Pill_ID")

            ' Add index to table. Columns should not be specified here
            tableDrugs.Indexes.Append(index)
            cat.Tables.Append(tableDrugs)

            '---Pill_Cat table---
            tableCat.Name = "Pill_Cat"

            tableCat.Columns.Append("Cat_ID", ADOX.DataTypeEnum.adInteger, 0)
            tableCat.Columns.Append("Name_Chi", ADOX.DataTypeEnum.adVarWChar, 20)
            tableCat.Columns.Append("Name_Eng", ADOX.DataTypeEnum.adVarWChar, 50)
            tableCat.Columns.Append("Remark", ADOX.DataTypeEnum.adVarWChar, 50)


            tableCat.Columns.Append("Display", ADOX.DataTypeEnum.adInteger, 1)
            tableCat.Columns.Append("cr_date", ADOX.DataTypeEnum.adDate, 0)

            For tmpcol = 0 To tableCat.Columns.Count - 1 'enable null for all columns --
                tableCat.Columns(tmpcol).Attributes = ADOX.ColumnAttributesEnum.adColNullable
            Next

            index2.Name = "INDEX"
            index2.PrimaryKey = True
            index2.Columns.Append("Cat_ID")
            ' Add index to table. Columns should not be specified here
            tableCat.Indexes.Append(index2)



            cat.Tables.Append(tableCat)


            Application.DoEvents()
            ' Drops the references to the ADOX objects so they can be released.
            tableInfo = Nothing
            tableDrugs = Nothing
            tableCat = Nothing
            index = Nothing
            index2 = Nothing
            cat = Nothing

        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Ends a log run with a Finished line and a blank line, then closes the stream; errors, such
    ''' as a log that never opened, are ignored.
    ''' </summary>
    Public Sub WriteLog_Close()
        Try
            WriteLog("Finished!")
            mywriter.WriteLine()
            mywriter.Flush()
            mystream.Close()
            mystream.Dispose()
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Writes one line prefixed with the current time and flushes at once, so the file holds every
    ''' line written so far. Needs mywriter opened by Check_Update_Data; otherwise the error is
    ''' shown in a message box.
    ''' </summary>
    Public Sub WriteLog(ByVal Tmp_Write As String)
        Try
            mywriter.Write(Now.ToString & " " & Tmp_Write)
            mywriter.WriteLine()
            mywriter.Flush()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Write Error")
        End Try

    End Sub
    ''' <summary>
    ''' First-run defaults: sets the update and photo hosts and a two-day period in the module
    ''' fields and stores them as one Info row. DB_Update is not in the INSERT, so it stays null and
    ''' Lastupdate stays empty until an update succeeds. The version text here has a leading space
    ''' and the word Version, unlike the plain form UpdateConfigXML writes.
    ''' </summary>
    Public Function Add_Info() As Boolean
        Add_Info = False
        Dim CMS_SQL As String
        Dim myCmd As System.Data.OleDb.OleDbCommand
        Dim strTmpVersion As String = " Version {0}.{1:0}"
        Try

            Update_URL = "www.drugsinfo.example/software/update.php"
            AD_URL = "software"
            Host_URL = "www.drugsinfo.example"
            Photo_URL = "www.drugsinfo.example/software/PILL"
            UpdatePeriod = 2

            CMS_SQL = "Insert Into Info(Prog_Version, AD_URL,Update_URL, Host_URL,Photo_URL, Update_Period)"
            CMS_SQL = CMS_SQL & "Values("
            '----- Summary of options to add to database field Begin-----
            CMS_SQL = CMS_SQL & "?,"
            ' UpdatePeriod is numeric and spliced in directly; the four text values bind to the ?
            ' markers in order.
            CMS_SQL = CMS_SQL & "?,?,?,?," & UpdatePeriod

            '----- Summary of options to add to database field---
            CMS_SQL = CMS_SQL & ")"

            myCmd = New System.Data.OleDb.OleDbCommand(CMS_SQL, xConn.OLEConn)
            myCmd.Parameters.AddWithValue("?", String.Format(strTmpVersion, My.Application.Info.Version.Major, My.Application.Info.Version.Minor))
            myCmd.Parameters.AddWithValue("?", AD_URL)
            myCmd.Parameters.AddWithValue("?", Update_URL)
            myCmd.Parameters.AddWithValue("?", Host_URL)
            myCmd.Parameters.AddWithValue("?", Photo_URL)
            myCmd.ExecuteNonQuery()

            Application.DoEvents()
            Lastupdate = ""
            Return True
        Catch ex As Exception
        End Try

    End Function
    ''' <summary>
    ''' Loads settings from the first Info row into the module fields, then sets Db_update from the
    ''' newest Pill_Def cr_date. Returns True once the Info query has run, even with no row, in
    ''' which case the fields keep their earlier values.
    ''' </summary>
    Public Function ReadInfo() As Boolean
        ReadInfo = False
        Dim Sqlstr As String
        Dim dr As System.Data.OleDb.OleDbDataReader

        Try

            Sqlstr = " SELECT * from info "
            xConn.OLEComm.CommandText = Sqlstr
            xConn.OLEComm.Connection = xConn.OLEConn
            dr = xConn.OLEComm.ExecuteReader()

            If dr.Read Then
                Update_URL = "" & dr("update_url").ToString
                AD_URL = "" & dr("AD_URL").ToString

                Host_URL = "" & dr("host_url").ToString
                Photo_URL = "" & dr("Photo_URL").ToString
                UpdatePeriod = Val("" & dr("Update_Period").ToString)

                ' A null or empty DB_Update leaves Lastupdate as it was; otherwise the date is
                ' reformatted to yyyy-MM-dd for Main's string comparison.
                If "" & dr("db_update").ToString = "" Then

                Else
                    Lastupdate = Format$(Date.Parse(dr("db_update")), "yyyy-MM-dd")
                End If
            End If

            dr.Close()
            ReadInfo = True
        Catch ex As Exception

        End Try

        Try
            ' If this query or its formatting throws, Db_update becomes empty and the next feed
            ' request omits lastupdate.
            Sqlstr = "SELECT Max(cr_date) from Pill_Def "

            xConn.OLEComm.CommandText = Sqlstr
            xConn.OLEComm.Connection = xConn.OLEConn
            dr = xConn.OLEComm.ExecuteReader()
            If dr.Read Then
                Db_update = Format$(dr(0), "yyyy-MM-dd")
            End If

            dr.Close()
        Catch ex As Exception
            Db_update = ""
        End Try

    End Function
    ''' <summary>
    ''' Stores Tmp_Date plus UpdatePeriod days as Info.DB_Update, the due date Main compares with
    ''' today. For example, with UpdatePeriod 2, an update finishing today makes the next one due
    ''' two days later. The statement has no WHERE, so every Info row gets the date.
    ''' </summary>
    Public Function Update_Date(ByVal Tmp_Date As Date) As Boolean
        Update_Date = False

        Try
            If Tmp_Date.ToString = "" Then
                Return False
            End If
            Tmp_Date = DateAdd("d", UpdatePeriod, Tmp_Date)
            '-------------------------------------------------------------
            Dim strSqltmp = "Update Info set "
            strSqltmp = strSqltmp & "  Db_Update = '" & Tmp_Date & "'"

            Dim Comm As System.Data.OleDb.OleDbCommand

            Comm = New System.Data.OleDb.OleDbCommand(strSqltmp, xConn.OLEConn)
            Comm.ExecuteNonQuery()

            Application.DoEvents()
            Return True
        Catch ex As Exception
        End Try

    End Function

    ''' <summary>
    ''' Maps a photo name from the feed to a full path inside the PILL folder, or returns empty when
    ''' it cannot. Both paths are normalised first, so ..\x.jpg resolves outside the folder, fails
    ''' the prefix test and is rejected, while x.jpg gives PILL\x.jpg under the program folder. A
    ''' name GetFullPath cannot parse also yields empty.
    ''' </summary>
    Private Function PhotoLocalPath(ByVal PhotoName As String) As String
        Dim strBase As String
        Dim strFull As String
        Try
            strBase = Path.GetFullPath(My.Application.Info.DirectoryPath & "\PILL\")
            strFull = Path.GetFullPath(My.Application.Info.DirectoryPath & "\PILL\" & PhotoName)
        Catch ex As Exception
            Return ""
        End Try
        If Not strFull.StartsWith(strBase, StringComparison.OrdinalIgnoreCase) Then Return ""
        Return strFull
    End Function

    ''' <summary>
    ''' Returns a backslash plus the text after the last slash; for example, a/b/p.jpg gives \p.jpg,
    ''' and a URL with no slash gives an empty string.
    ''' </summary>
    Private Function GetFileNameFromURL(ByVal URL As String) As String
        If URL.IndexOf("/"c) = -1 Then Return String.Empty
        Return "\" & URL.Substring(URL.LastIndexOf("/"c) + 1)
    End Function

    ''' <summary>
    ''' Saves URL to Location, replacing any existing file, and returns False on any error, which
    ''' Check_Any logs as a failed photo.
    ''' </summary>
    Public Function DownloadPhoto(ByVal URL As String, ByVal Location As String) As Boolean
        Try
            Dim mywebc As New WebClient()
            mywebc.DownloadFile(URL, Location)
            System.Windows.Forms.Application.DoEvents()
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Returns the body at URL as UTF-8 text; an unreachable URL or a failure while reading gives
    ''' an empty string.
    ''' </summary>
    Public Function GetURL(ByVal URL As String) As String
        Dim mywebc As New WebClient()
        Dim myresponses As String = ""
        Dim tmpstream As IO.Stream

        Try
            tmpstream = mywebc.OpenRead(URL)

        Catch ex As Exception
            Return ""
        End Try

        Try
            Dim ReadStream As New StreamReader(tmpstream, System.Text.Encoding.UTF8, False)
            myresponses = ReadStream.ReadToEnd()
            ReadStream.Close()
        Catch ex As Exception
        End Try

        Return myresponses
    End Function
End Module
