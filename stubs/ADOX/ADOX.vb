' Stand-in for ADOX (ADO Ext. for DDL, a COM library that can't be had here). It holds only the
' members that Drugs.CreateDB calls, and makes the database file and its tables through the same
' SQLite as the OLE DB stand-in, with the types that stand-in reads back as Jet's.
Imports System.Collections.ObjectModel
Imports Mono.Data.Sqlite

Namespace Global.ADOX

    Public Enum DataTypeEnum
        adInteger = 3
        adDate = 7
        adVarWChar = 202
        adLongVarWChar = 203
    End Enum

    Public Enum ColumnAttributesEnum
        adColNullable = 2
    End Enum

    Public Class Catalog
        Friend ConnectionString As String
        Public ReadOnly Tables As New Tables(Me)

        Public Sub Create(ByVal connectString As String)
            ConnectionString = connectString
            SqliteConnection.CreateFile(Global.System.Data.OleDb.Jet.DataSource(connectString))
        End Sub
    End Class

    Public Class Tables
        Private ReadOnly Catalog As Catalog

        Friend Sub New(ByVal catalog As Catalog)
            Me.Catalog = catalog
        End Sub

        ''' <summary>
        ''' For example, a table with Pill_ID (adInteger) under a primary-key index gives
        ''' "CREATE TABLE [Pill_Def] ([Pill_ID] INT NOT NULL, PRIMARY KEY ([Pill_ID]))".
        ''' </summary>
        Public Sub Append(ByVal table As Table)
            Dim parts As New List(Of String)
            For Each col As Column In table.Columns
                parts.Add("[" & col.Name & "] " & SqlType(col) & If(col.Attributes And ColumnAttributesEnum.adColNullable, " NULL", " NOT NULL"))
            Next
            For Each index As Index In table.Indexes
                If index.PrimaryKey Then parts.Add("PRIMARY KEY (" & String.Join(", ", index.Columns.Select(Function(c) "[" & c.Name & "]")) & ")")
            Next
            Using conn As New SqliteConnection(Global.System.Data.OleDb.Jet.SqliteConnectionString(Catalog.ConnectionString, True))
                conn.Open()
                Using cmd As New SqliteCommand("CREATE TABLE [" & table.Name & "] (" & String.Join(", ", parts) & ")", conn)
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        End Sub

        ''' <summary>
        ''' Mono.Data.Sqlite reads INT as Int32 (Jet's Long Integer), DATETIME as Date, and VARCHAR
        ''' and TEXT (Jet's Memo) as String.
        ''' </summary>
        Private Shared Function SqlType(ByVal col As Column) As String
            Select Case col.Type
                Case DataTypeEnum.adInteger : Return "INT"
                Case DataTypeEnum.adDate : Return "DATETIME"
                Case DataTypeEnum.adVarWChar : Return "VARCHAR(" & col.DefinedSize & ")"
                Case Else : Return "TEXT"
            End Select
        End Function
    End Class

    Public Class Table
        Public Name As String
        Public ReadOnly Columns As New Columns
        Public ReadOnly Indexes As New Indexes
    End Class

    Public Class Column
        Public Name As String
        Public Type As DataTypeEnum
        Public DefinedSize As Integer
        Public Attributes As ColumnAttributesEnum
    End Class

    Public Class Columns
        Inherits Collection(Of Column)

        Public Sub Append(ByVal name As String, Optional ByVal type As DataTypeEnum = DataTypeEnum.adVarWChar, Optional ByVal definedSize As Integer = 0)
            Add(New Column With {.Name = name, .Type = type, .DefinedSize = definedSize})
        End Sub
    End Class

    Public Class Index
        Public Name As String
        Public PrimaryKey As Boolean
        Public ReadOnly Columns As New Columns
    End Class

    Public Class Indexes
        Inherits Collection(Of Index)

        Public Sub Append(ByVal index As Index)
            Add(index)
        End Sub
    End Class

End Namespace
