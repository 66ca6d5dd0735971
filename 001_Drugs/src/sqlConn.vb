''' <summary>
''' The program's connection to its database file, which lives in the program's folder.
''' </summary>
Public Class sqlConn
    Public db As String = My.Application.Info.DirectoryPath & "\Drugs.mdb"
    Public xOLE As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source="
    Public OLEConn As New OleDb.OleDbConnection(xOLE & db)
    Public OLEComm As New OleDb.OleDbCommand

    ''' <summary>
    ''' Returns True once OLEConn is open. Main calls this twice on a first start, so an open
    ''' connection is closed and opened again.
    ''' </summary>
    Public Function connectMe() As Boolean
        Try
            OLEConn.Close()
            OLEConn.Open()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
End Class
