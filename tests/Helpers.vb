Imports Drugs

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Module Helpers

    ''' <summary>
    ''' A new database made as Main makes it on a first start.
    ''' </summary>
    Sub NewDatabase()
        If xConn IsNot Nothing Then xConn.OLEConn.Close()
        xConn = New sqlConn
        IO.File.Delete(xConn.db)
        CreateDB()
        xConn.connectMe()
        Add_Info()
    End Sub

    ''' <summary>
    ''' Starts the update server on a free loopback port, serving a new copy of its own data in data.
    ''' </summary>
    Function StartUpdateServer(ByVal data As String, ByRef port As Integer) As Net.HttpListener
        If IO.Directory.Exists(data) Then IO.Directory.Delete(data, True)
        My.Computer.FileSystem.CopyDirectory(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data"), data)
        Dim probe As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        probe.Start()
        port = CType(probe.LocalEndpoint, Net.IPEndPoint).Port
        probe.Stop()
        Return UpdateServer.UpdateServer.Start(port, data)
    End Function

    Sub Exec(ByVal sql As String)
        xConn.OLEComm.CommandText = sql
        xConn.OLEComm.Connection = xConn.OLEConn
        xConn.OLEComm.ExecuteNonQuery()
    End Sub

    Function Scalar(ByVal sql As String) As Object
        xConn.OLEComm.CommandText = sql
        xConn.OLEComm.Connection = xConn.OLEConn
        Dim dr = xConn.OLEComm.ExecuteReader()
        dr.Read()
        Scalar = dr(0)
        dr.Close()
    End Function

    ''' <summary>
    ''' Runs action; each form that opens meanwhile, a modal dialog or a message box, is handed to
    ''' onForm once and then closed, unless onForm closed it.
    ''' </summary>
    Sub WhileForms(ByVal action As Action, ByVal onForm As Action(Of Form))
        Dim seen As List(Of Form) = Application.OpenForms.Cast(Of Form).ToList()
        Dim t As New Timer With {.Interval = 200}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                   If f.Visible AndAlso Not seen.Contains(f) Then
                                       seen.Add(f)
                                       onForm(f)
                                       If Not f.IsDisposed AndAlso f.Visible Then f.Close()
                                   End If
                               Next
                           End Sub
        t.Start()
        Try
            action()
        Finally
            t.Dispose()
        End Try
    End Sub

End Module
