Imports System.Net
Imports System.IO

Public Class Autoupdate


    Private _oWebClient As WebClient
    ''' <summary>
    ''' Settings read from the first row of the "file" table in the local config.XML; each stays ""
    ''' if that table has no rows.
    ''' </summary>
    Private _sName As String = ""
    Private _sFileName As String = ""
    Private _sVersion As String = ""
    Private _sUpdateLocation As String = ""
    Private _sFilesLocation As String = ""

    ''' <summary>
    ''' Name, file name and version read from the first row of the descriptor found at
    ''' _sUpdateLocation.
    ''' </summary>
    Private _dName As String = ""
    Private _dFileName As String = ""
    Private _dVersion As String = ""

    ''' <summary>
    ''' The config file is expected next to the running executable.
    ''' </summary>
    Private XMLFile As String = My.Application.Info.DirectoryPath & "\config.XML"
    Private CurrentApp As FileStream

    ''' <summary>
    ''' Shows progress, then calls DoEvents so the text paints before the blocking check. The
    ''' configured file is launched whether or not CheckUpdate succeeded.
    ''' </summary>
    Private Sub Autoupdate_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        txtbox1.Text = "檢查更新系統...."
        txtbox1.Text += ControlChars.NewLine
        txtbox1.Text += "1. 連絡更新伺服器"
        Application.DoEvents()
        If CheckUpdate() Then

        End If

        Try
            Dim pro As New Process
            pro.StartInfo.Arguments = "REINSTALLMODE=voums REINSTALL=ALL /passive"
            If Environment.OSVersion.Platform = PlatformID.Win32Windows Then
                ' On the Win32Windows platform with minor version 10, the same arguments are used
                ' without /passive.
                If Environment.OSVersion.Version.Minor = 10 Then pro.StartInfo.Arguments = "REINSTALLMODE=voums REINSTALL=ALL"
            End If
            ' If the config could not be read, _sFileName is still "", so Start throws and the
            ' message is shown at the Catch below.
            pro.StartInfo.FileName = _sFileName
            pro.Start()

            ' End the application
            Application.Exit()
        Catch ex As Exception
            txtbox1.Text += ControlChars.NewLine & ex.Message
        End Try

    End Sub

    ''' <summary>
    ''' Returns False early if the config is missing or unreadable. After that, exceptions from the
    ''' remote read, version parsing or file operations are caught and reported in txtbox1.
    ''' </summary>
    Public Function ReadXML(ByVal iFilename As String) As Boolean
        Dim lReturn As Boolean = False
        Dim ds As New DataSet
        Dim du As New DataSet
        Dim dr As DataRow
        Dim sRemoteFile As String = "newfile.exe"

        Try
            If File.Exists(iFilename) Then
                ds.ReadXml(iFilename)
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try

        Try
            If ds.Tables("file").Rows.Count > 0 Then
                dr = ds.Tables("file").Rows(0)
                _sName = dr("name").ToString
                _sFileName = dr("filename").ToString
                _sVersion = dr("version").ToString
                _sUpdateLocation = dr("updatelocation").ToString
                _sFilesLocation = dr("fileslocation").ToString
            End If

            ' DataSet.ReadXml accepts a path or URL. An empty location throws and ends in the
            ' Catch.
            du.ReadXml(_sUpdateLocation)
            If du.Tables("file").Rows.Count > 0 Then
                dr = du.Tables("file").Rows(0)
                _dName = dr("name").ToString
                _dFileName = dr("filename").ToString
                _dVersion = dr("version").ToString
                lReturn = True
            End If

            'v1.0.0
            If New Version(_sVersion) < New Version(_dVersion) Then

                ' This is reached only when the local version is lower, for example 1.0.0 against
                ' 1.0.2, compared part by part. Any stale download is removed first.
                If File.Exists(sRemoteFile) = True Then
                    File.Delete(sRemoteFile)
                End If

                If DownloadFile(_sFilesLocation & "/" & _sFileName, sRemoteFile) Then
                    ' 20050425 將前一個檔案改名

                    Dim icounter As Integer = 1

                    ' Str puts a leading space before positive numbers. A name "App" gives the
                    ' backup "App 1", or "App 2" if that already exists.
                    While File.Exists(_sName & Str(icounter))
                        icounter = icounter + 1
                    End While
                    '更新的時候會將之前的app 檔名改 cp 前的下一版本 ex : 
                    File.Copy(_sFileName, _sName & Str(icounter))	'cp
                    ' The current file is removed only after the download has succeeded, so a
                    ' failed download leaves it untouched.
                    File.Delete(_sFileName)				'rm

                    ' only if successfully download then copy the file 

                    File.Copy(sRemoteFile, _sFileName)
                    File.Delete(sRemoteFile)
                End If
            End If
            ' Set to True even when no update was needed.
            lReturn = True
            ds.Dispose()
            du.Dispose()
        Catch ex As Exception
            txtbox1.Text += ControlChars.NewLine & ex.Message
            lReturn = False
        End Try

        Return lReturn
    End Function

    ''' <summary>
    ''' Creates a fresh WebClient for each call and turns any failure into False.
    ''' </summary>
    Public Function DownloadFile(ByVal URL As String, ByVal Location As String) As Boolean

        Try
            Dim oWebClient As New WebClient

            txtbox1.Text += "2. 下戴更新檔案"
            oWebClient.DownloadFile(URL, Location)
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    Public Function CheckUpdate() As Boolean

        Return ReadXML(XMLFile)
    End Function

    Private Sub PictureBox1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox1.Click

    End Sub

    Private Sub ProgressBar1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ProgressBar1.Click

    End Sub
End Class
