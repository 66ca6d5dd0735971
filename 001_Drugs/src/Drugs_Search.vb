' Loads drug records from DS1 into a flat list and a category tree, and shows the selected drug as
' a generated HTML page in WebBrowser1, with an ad page in WebBrowser2. On load the form paints a
' blank page, fetches the ad, sets the title and count, then calls ReadData. Picking a drug in the
' tree sets ListBox1's index from the node's Tag, which raises SelectedIndexChanged and so
' CreateWWW. This only works while list index, tree Tag and row index of Pill_Def1 all agree. The
' update menu runs the Update dialog and then rebuilds both controls with ReadData.
Imports System.Net
Imports System.IO
Public Class Drugs_Search
    ''' <summary>
    ''' Holds the HTML last built by CreateWWW, which resets it to empty on every call.
    ''' </summary>
    Public TempWWW As String
    Public DS As DataSet

    ''' <summary>
    ''' Closes the OLE connection kept in Module2.xConn when the form goes away; exceptions are
    ''' swallowed, so a connection that is already closed does not stop disposal.
    ''' </summary>
    Private Sub Drugs_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        Try
            Module2.xConn.OLEConn.Close()
            Module2.xConn.OLEConn.Dispose()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub Drugs_Search_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Validating
        GetHTMLPage()
    End Sub

    Private Sub Drugs_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim strHTML As String = "<HTML><HEAD></HEAD><BODY bgcolor='#FFFFCC' ></BODY></HTML>"

        Try
            ' Any old document is cleared before the blank pale-yellow page is written; the page
            ' is set both through DocumentText and Write, and any failure is ignored so loading
            ' goes on.
            If Me.WebBrowser1.Document IsNot Nothing Then Me.WebBrowser1.Document.OpenNew(False)
            WebBrowser1.DocumentText = strHTML
            Me.WebBrowser1.Document.Write(strHTML)
        Catch ex As Exception

        End Try


        GetHTMLPage()

        Dim fvi As String = " Version {0}.{1:0}"
        Me.Text = "Drugs Dictionary 藥名通 " & String.Format(fvi, My.Application.Info.Version.Major, My.Application.Info.Version.Minor)
        Me.StatusStrip1.Items(0).Text = "現存藥名數量: 0"

        Call ReadData()

    End Sub

    ''' <summary>
    ''' Returns False when DS1 holds no tables or when any step throws, and True otherwise. Both
    ''' controls are cleared first, so running it again after an update does not duplicate entries.
    ''' </summary>
    Function ReadData() As Boolean
        Try
            ListBox1.Items.Clear()
            TreeView1.Nodes.Clear()
            If DS1.Tables.Count = 0 Then Return False
            Dim strItem As String


            ' Sorting the DefaultView does not reorder the table's Rows collection, and the loops
            ' below read Rows by index, so the list keeps table order rather than Name order.
            DS1.Tables("Pill_Def1").DefaultView.ApplyDefaultSort = True
            DS1.Tables("Pill_Def1").DefaultView.Sort = "Name"
            DS1.Tables("Pill_Def1").DefaultView.ApplyDefaultSort = True
            StatusStrip1.Items(0).Text = "現存藥名數量: " & DS1.Tables("Pill_Def1").Rows.Count

            ' Each category becomes a root node at position i, tagged "Parent" so it can be told
            ' apart from drug nodes, whose Tag is a row index.
            For i = 0 To DS1.Tables("Pill_Cat").Rows.Count - 1
                TreeView1.Nodes.Add(i, DS1.Tables("Pill_Cat").Rows(i).Item("Name_chi").ToString)
                TreeView1.Nodes(i).Tag = "Parent"
                TreeView1.Nodes(i).ForeColor = Color.Navy
            Next

            ' With sorting off, item i of ListBox1 stays row i of Pill_Def1, which CreateWWW
            ' relies on when it is given SelectedIndex.
            ListBox1.Sorted = False
            ListBox1.Font = New Font("Arial", 9.75, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))

            For i = 0 To DS1.Tables("Pill_Def1").Rows.Count - 1
                strItem = DS1.Tables("Pill_Def1").Rows(i).Item("Name").ToString

                '若有相片則顯示是/否
                If DS1.Tables("Pill_Def1").Rows(i).Item("Photo_path").ToString <> "" Then
                    ' Rows with a photo path are marked with a trailing star, e.g. "Aspirin"
                    ' becomes "Aspirin *".
                    strItem = strItem & " *"
                End If

                ListBox1.Items.Add(strItem)
                ' A drug is filed under the first root node whose text equals its Cat_Name
                ' exactly. A row whose Cat_Name matches no category appears only in the list. This
                ' matching must run before the counts are appended below, or no text would match.
                For j = 0 To TreeView1.Nodes.Count - 1
                    DS1.GetChanges()
                    If TreeView1.Nodes(j).Text = DS1.Tables("Pill_Def1").Rows(i).Item("Cat_Name").ToString Then
                        TreeView1.Nodes(j).Nodes.Add(i, strItem)
                        TreeView1.Nodes(j).Nodes(TreeView1.Nodes(j).Nodes.Count - 1).NodeFont = New Font("Arial", 9.75, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
                        ' The row index is kept in the Tag so AfterSelect can select the same
                        ' entry in ListBox1.
                        TreeView1.Nodes(j).Nodes(TreeView1.Nodes(j).Nodes.Count - 1).Tag = i
                        Exit For
                    End If
                Next
            Next

            For i = 0 To TreeView1.Nodes.Count - 1
                ' Appends each category's child count to its text, e.g. a category holding 3 drugs
                ' reads "Name (3)".
                TreeView1.Nodes(i).Text = TreeView1.Nodes(i).Text & " (" & TreeView1.Nodes(i).Nodes.Count & ")"
            Next

            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    Private Sub SplitContainer1_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles SplitContainer1.Resize
        Dim A As Long = SplitContainer1.Panel1.Width
        Dim B As Long = SplitContainer1.Panel1.Height

        B = B - 40 - 20
        If B > 0 Then
        End If

    End Sub

    Private Sub TabControl1_Resize(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim A As Long = TabControl1.Width
        Dim B As Long = TabControl1.Height
        A = A - 25
        If A > 0 Then
        End If

        B = B - 45
        If B > 0 Then
        End If

    End Sub

    Sub GetHTMLPage()
        Dim ADImage As String = My.Application.Info.DirectoryPath & "/Ad.GIF"

        If AD_URL <> "" Then
            Try
                Dns.GetHostEntry(Host_URL)
                WebBrowser2.Navigate("http://" & Host_URL & "/" & AD_URL)
            Catch ex As Exception
                If File.Exists(ADImage) = True Then
                    WebBrowser2.Navigate(ADImage)
                End If
            End Try
        End If
    End Sub

    Private Sub TreeView1_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeView1.AfterSelect
        Try
            ' Level 1 means a direct child of a category, i.e. a drug. Category nodes give 0, so
            ' selecting them does nothing.
            Dim LevelX As Double = GetNodeLevel(e.Node)
            If LevelX = 1 Then
                ListBox1.SelectedIndex = Val(Me.TreeView1.SelectedNode.Tag)
            End If
        Catch ex As Exception
        End Try
    End Sub


    Private Sub FindNodeCode()
        Try
            If TreeView1.SelectedNode.Tag.ToString = "Parent" Then
                Exit Sub
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Counts the steps from the node up to its root. For a root node no Return is reached and the
    ''' default 0 comes back. A null node throws inside the Try and also yields 0.
    ''' </summary>
    Function GetNodeLevel(ByVal objNode As TreeNode) As Double

        Dim X As Integer = 0
        Dim y As TreeNode
        Try
            y = objNode
            While y.Parent IsNot Nothing
                X += 1
                y = y.Parent

            End While
            If X > 0 Then
                Return X
            End If
        Catch ex As Exception
        End Try

    End Function

    Private Sub ExitMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitMenuItem.Click
        Application.Exit()
    End Sub

    Private Sub AboutMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AboutMenuItem.Click
        Dim form1 As SplashScreen1 = New SplashScreen1()
        Try
            form1.ShowDialog()
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Replaces each carriage return (code 13) with &lt;BR&gt; and copies every other character,
    ''' line feeds included. For example, "a" CR LF "b" becomes "a&lt;BR&gt;" LF "b". An empty
    ''' input, or any exception, gives an empty string.
    ''' </summary>
    Function MemoToHTML(ByVal Input_Text As String) As String
        Dim I As Integer
        Dim Ret_Text As String = ""
        Try
            '建立適當格式
            If Input_Text <> "" Then
                For I = 0 To Len(Input_Text) - 1
                    If Asc(Input_Text(I)) = 13 Then
                        Ret_Text &= "<BR>"
                    Else
                        Ret_Text &= Input_Text(I)
                    End If
                Next I
            End If
        Catch ex As Exception
            Ret_Text = ""
        End Try

        Return Ret_Text
    End Function

    ''' <summary>
    ''' Builds the detail page for row nRow of Pill_Def1. An index of -1 (nothing selected) or one
    ''' past the last row shows a message and leaves TempWWW empty.
    ''' </summary>
    Private Sub CreateWWW(ByVal nRow As Integer)

        TempWWW = ""

        If nRow = -1 Or nRow >= DS1.Tables("Pill_Def1").Rows.Count Then
            MsgBox("No Match Found!", , "Program Error")
            Exit Sub
        End If

        '相片
        TempWWW &= "<FONT COLOR='RED'><B>*所有資料或圖片只供參考，如有疑問應向醫生查詢。</B></FONT><P>"

        ' The picture is looked up by file name under the PILL folder beside the program and
        ' floated to the right of the text.
        If DS1.Tables("Pill_Def1").Rows(nRow).Item("Photo_Path").ToString <> "" Then
            TempWWW &= "<img src='" & My.Application.Info.DirectoryPath & "\\PILL\" &
            DS1.Tables("Pill_Def1").Rows(nRow).Item("Photo_Path").ToString & "' align='right'>"
        End If

        '藥名
        TempWWW &= "<b><font size='4'>" & DS1.Tables("Pill_Def1").Rows(nRow).Item("Name").ToString
        If Not DS1.Tables("Pill_Def1").Rows(nRow).Item("Name_chi").ToString = "" Then
            TempWWW &= " (" & DS1.Tables("Pill_Def1").Rows(nRow).Item("Name_chi").ToString & ")"
        End If
        TempWWW &= "</font></b>"

        '分類
        If DS1.Tables("Pill_Def1").Rows(nRow).Item("cat_name").ToString <> "" Then
            ' Each section below is added only when its field is non-empty, and its text goes
            ' through MemoToHTML so stored line breaks survive in the page.
            TempWWW &= "<p><b><font size='4'>【藥物分類】</font></b>"
            TempWWW &= "<BR> " & MemoToHTML(DS1.Tables("Pill_Def1").Rows(nRow).Item("cat_name").ToString) & "</P>"
        End If

        '適應症
        If DS1.Tables("Pill_Def1").Rows(nRow).Item("Objects").ToString <> "" Then
            TempWWW &= "<p><b><font size='4'>【適應症】</font></b>"
            TempWWW &= "<BR> " & MemoToHTML(DS1.Tables("Pill_Def1").Rows(nRow).Item("Objects").ToString) & "</P>"
        End If

        '藥理作用
        If DS1.Tables("Pill_Def1").Rows(nRow).Item("Purpose").ToString <> "" Then
            TempWWW &= "<p><b><font size='4'>【藥理作用】</font></b>"
            TempWWW &= "<BR> " & MemoToHTML(DS1.Tables("Pill_Def1").Rows(nRow).Item("Purpose").ToString) & "</P>"
        End If

        '劑型
        If DS1.Tables("Pill_Def1").Rows(nRow).Item("Unit_Type").ToString <> "" Then
            TempWWW &= "<p><b><font size='4'>【劑型/劑量】</font></b>"
            TempWWW &= "<BR>" & MemoToHTML(DS1.Tables("Pill_Def1").Rows(nRow).Item("Unit_Type").ToString) & "</P>"
        End If

        '用法
        If DS1.Tables("Pill_Def1").Rows(nRow).Item("Direction").ToString <> "" Then
            TempWWW &= "<p><b><font size='4'>【用法/用量】</font></b>"
            TempWWW &= "<BR>" & MemoToHTML(DS1.Tables("Pill_Def1").Rows(nRow).Item("Direction").ToString) & "</P>"
        End If

        '副作用
        If DS1.Tables("Pill_Def1").Rows(nRow).Item("Effects").ToString <> "" Then
            TempWWW &= "<p><b><font size='4'>【副作用】</font></b>"
            TempWWW &= "<BR>" & MemoToHTML(DS1.Tables("Pill_Def1").Rows(nRow).Item("Effects").ToString) & "</P>"
        End If

        '交互作用
        If DS1.Tables("Pill_Def1").Rows(nRow).Item("others").ToString <> "" Then
            TempWWW &= "<p><b><font size='4'>【交互作用】</font></b>"
            TempWWW &= "<BR>" & MemoToHTML(DS1.Tables("Pill_Def1").Rows(nRow).Item("others").ToString) & "</P>"
        End If

        '注意事項
        If DS1.Tables("Pill_Def1").Rows(nRow).Item("caution").ToString <> "" Then
            TempWWW &= "<p><b><font size='4'>【注意事項】</font></b>"
            TempWWW &= "<BR>" & MemoToHTML(DS1.Tables("Pill_Def1").Rows(nRow).Item("caution").ToString) & "</P>"
        End If

        '使用禁忌
        If DS1.Tables("Pill_Def1").Rows(nRow).Item("indications").ToString <> "" Then
            TempWWW &= "<p><b><font size='4'>【使用禁忌】</font></b>"
            TempWWW &= "<BR>" & MemoToHTML(DS1.Tables("Pill_Def1").Rows(nRow).Item("indications").ToString) & "</P>"
        End If

        '參考編號
        If DS1.Tables("Pill_Def1").Rows(nRow).Item("Pill_ID").ToString <> "" Then
            TempWWW &= "<br><I><font size=1>參考編號: "
            TempWWW &= DS1.Tables("Pill_Def1").Rows(nRow).Item("Pill_ID").ToString & "</font></I>"
        End If

        '更新時間
        If DS1.Tables("Pill_Def1").Rows(nRow).Item("cr_date").ToString <> "" Then
            TempWWW &= "<br><I><font size=1>更新日期: "
            ' The update date is written as year-month-day, e.g. 2-digit month and day such as
            ' 2020-03-07.
            TempWWW &= Format(DS1.Tables("Pill_Def1").Rows(nRow).Item("cr_date"), "yyyy-MM-dd") & "</font></I>"
        End If

        TempWWW &= "<br><br>"
        ' The body is wrapped last, inside a page that declares UTF-8, so the Chinese headings
        ' render.
        TempWWW = "<HTML><HEAD><meta content='text/html; charset=UTF-8' /></HEAD><BODY bgcolor='#FFFFCC' >" & TempWWW & "</BODY></HTML>"


        Try
            ' Clearing the old document may fail when none exists yet; that error is ignored so
            ' the new page is still written.
            WebBrowser1.Document.OpenNew(False)
        Catch exc As Exception : End Try

        Try
            WebBrowser1.DocumentText = TempWWW
            WebBrowser1.Document.Write(TempWWW)
        Catch ex As Exception
        End Try

    End Sub

    Private Sub UpdateMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UpdateMenuItem.Click
        Dim frm As New Update()
        ' The dialog is modal, so ReadData runs only after it closes and rebuilds the list and
        ' tree from DS1.
        frm.ShowDialog()
        Application.DoEvents()
        ReadData()
    End Sub

    Private Sub ListBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox1.SelectedIndexChanged
        Try
            ' An empty list is skipped. A -1 selection that gets through is rejected inside
            ' CreateWWW.
            If ListBox1.Items.Count > 0 Then
                Call CreateWWW(ListBox1.SelectedIndex)
            End If
        Catch ex As Exception
        End Try


    End Sub

    Private Sub WebBrowser1_DocumentCompleted(ByVal sender As System.Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) Handles WebBrowser1.DocumentCompleted
    End Sub

    Private Sub WebBrowser2_DocumentCompleted(ByVal sender As System.Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) Handles WebBrowser2.DocumentCompleted

    End Sub

    Private Sub BackgroundWorker1_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
    End Sub

    Private Sub MenuStrip1_ItemClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles MenuStrip1.ItemClicked

    End Sub
End Class
