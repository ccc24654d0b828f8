' Stand-in for the lab content service (LabAccess, called through labaccesswcf.ILabAccess). It
' answers from the lab database <content>/labs.sdf (made from 003's Database/NetSimData.sql),
' read through the SQL Server Compact stand-in, in the formats the product's nsDBClientSync reads:
'   GetDBDescription2   the ID and ModifiedUtc of every row, table by table, in nsDBClientSync's
'                       table order (the whole database: the stand-in holds no per-product lists)
'   GetDBRecordsBytes   the rows asked for, table by table, as object arrays
Imports System.Data.SqlServerCe
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Xml.Linq
Imports NetsimUpdaterShared

Friend Module LabAccess

    Private ReadOnly TableNames As String() = New nsDBClientSync("").TableNames

    Friend Function Invoke(operation As XElement, database As String) As XElement
        Dim ns = operation.Name.Namespace
        Dim codec As New nsDBClientSync("")
        Using conn As New SqlCeConnection("datasource=" & database)
            conn.Open()
            Select Case operation.Name.LocalName
                Case "GetDBDescription2"
                    Dim description As New List(Of List(Of nsDBDescriptor))
                    For Each table In TableNames
                        Dim rows As New List(Of nsDBDescriptor)
                        For Each row In Query(conn, "select ID, ModifiedUtc from " & table & " order by ID", Nothing)
                            rows.Add(New nsDBDescriptor(New Guid(row(0).ToString()), CLng(row(1))))
                        Next
                        description.Add(rows)
                    Next
                    Return Answer(operation, codec.SerializeObject(description))
                Case "GetDBRecordsBytes"
                    Dim ids = CType(codec.DeserializeObject(operation.Element(ns + "serializedListOfRecords").Value), List(Of List(Of String)))
                    Dim records As New List(Of List(Of Object))
                    For i = 0 To TableNames.Length - 1
                        Dim rows As New List(Of Object)
                        For Each id In ids(i)
                            rows.AddRange(Query(conn, "select * from " & TableNames(i) & " where ID = @id", id))
                        Next
                        records.Add(rows)
                    Next
                    Using stream As New MemoryStream()
                        Dim formatter As New BinaryFormatter()
                        formatter.Serialize(stream, records)
                        Return Answer(operation, Convert.ToBase64String(stream.ToArray()))
                    End Using
            End Select
        End Using
        Throw New NotSupportedException(operation.Name.LocalName)
    End Function

    Private Function Query(conn As SqlCeConnection, sql As String, id As String) As List(Of Object())
        Dim rows As New List(Of Object())
        Using cmd As New SqlCeCommand(sql, conn)
            If id IsNot Nothing Then cmd.Parameters.Add(New SqlCeParameter("@id", id))
            Using reader = cmd.ExecuteReader()
                While reader.Read()
                    Dim values(reader.FieldCount - 1) As Object
                    reader.GetValues(values)
                    rows.Add(values)
                End While
            End Using
        End Using
        Return rows
    End Function

End Module
