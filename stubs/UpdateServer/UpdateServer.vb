' Stand-in for the update web server (www.drugsinfo.example), which can't be had here. A small
' HttpListener on this machine's loopback that answers from its own data folder:
'   /software/update.php[?lastupdate=yyyy-MM-dd]  the drug feed, computed per request
'   /software                                     the banner page (index.html)
'   /software/<file>                              any other file under data/: PILL/<photo>,
'                                                 LiveUpdate's version.xml and files/<filename>
' Start: UpdateServer.exe [port] [data folder]; the port defaults to 80, the folder to data/.
Imports System.Net

Public Module UpdateServer

    Sub Main(ByVal args() As String)
        Dim port As Integer = If(args.Length > 0, CInt(args(0)), 80)
        Dim data As String = If(args.Length > 1, args(1), IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data"))
        Start(port, data)
        Console.WriteLine("Update server on http://localhost:" & port & "/software, data " & data)
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

    ''' <summary>
    ''' Starts answering on http://localhost:port/ from dataFolder; Stop the listener to end.
    ''' </summary>
    Public Function Start(ByVal port As Integer, ByVal dataFolder As String) As HttpListener
        Dim listener As New HttpListener
        listener.Prefixes.Add("http://localhost:" & port & "/")
        listener.Start()
        Dim worker As New Threading.Thread(Sub() Serve(listener, dataFolder)) With {.IsBackground = True}
        worker.Start()
        Return listener
    End Function

    Private Sub Serve(ByVal listener As HttpListener, ByVal dataFolder As String)
        While listener.IsListening
            Dim ctx As HttpListenerContext
            Try
                ctx = listener.GetContext()
            Catch ex As Exception
                Return
            End Try
            Try
                Answer(ctx, dataFolder)
            Catch ex As Exception
                ctx.Response.StatusCode = 500
            End Try
            ctx.Response.Close()
        End While
    End Sub

    Private Sub Answer(ByVal ctx As HttpListenerContext, ByVal dataFolder As String)
        Dim path As String = ctx.Request.Url.AbsolutePath.TrimEnd("/"c)
        Dim body As Byte()
        If path = "/software/update.php" Then
            body = Text.Encoding.UTF8.GetBytes(Feed(dataFolder, ctx.Request.QueryString("lastupdate")))
            ctx.Response.ContentType = "text/xml; charset=utf-8"
        ElseIf path = "/software" OrElse path.StartsWith("/software/") Then
            Dim relative As String = If(path = "/software", "index.html", path.Substring("/software/".Length))
            Dim file As String = IO.Path.GetFullPath(IO.Path.Combine(dataFolder, relative))
            ' Only files inside the data folder are served.
            If Not file.StartsWith(IO.Path.GetFullPath(dataFolder)) OrElse Not IO.File.Exists(file) Then
                ctx.Response.StatusCode = 404
                Return
            End If
            body = IO.File.ReadAllBytes(file)
        Else
            ctx.Response.StatusCode = 404
            Return
        End If
        ctx.Response.OutputStream.Write(body, 0, body.Length)
    End Sub

    ''' <summary>
    ''' The feed: table 0 one summary row with the counts sent, table 1 the drugs whose cr_date is
    ''' after lastupdate (all without it), table 2 the categories likewise, left out when there are
    ''' none. The schema is written inline, so that table 1 is the drugs even when none are sent.
    ''' </summary>
    Public Function Feed(ByVal dataFolder As String, ByVal lastupdate As String) As String
        Dim source As New DataSet
        source.ReadXml(IO.Path.Combine(dataFolder, "drugs.xml"), XmlReadMode.InferSchema)
        Dim feedSet As New DataSet("update")
        Dim summary As DataTable = feedSet.Tables.Add("summary")
        Dim drugs As DataTable = Changed(source.Tables("drug"), lastupdate)
        Dim categories As DataTable = Changed(source.Tables("category"), lastupdate)
        feedSet.Tables.Add(drugs)
        If categories.Rows.Count > 0 Then feedSet.Tables.Add(categories)
        summary.Columns.Add("UpdateTotal", GetType(Integer))
        summary.Columns.Add("updatephoto", GetType(Integer))
        summary.Columns.Add("updatecat", GetType(Integer))
        summary.Rows.Add(drugs.Rows.Count, drugs.Select("photo_path <> ''").Length, categories.Rows.Count)

        Dim text As New IO.StringWriter
        Using writer = Xml.XmlWriter.Create(text, New Xml.XmlWriterSettings With {.OmitXmlDeclaration = True, .Indent = True})
            feedSet.WriteXml(writer, XmlWriteMode.WriteSchema)
        End Using
        Return text.ToString()
    End Function

    Private Function Changed(ByVal table As DataTable, ByVal lastupdate As String) As DataTable
        Dim result As DataTable = table.Clone()
        For Each row As DataRow In table.Rows
            If String.IsNullOrEmpty(lastupdate) OrElse Date.Parse(row("cr_date").ToString) > Date.Parse(lastupdate) Then result.ImportRow(row)
        Next
        Return result
    End Function

End Module
