' Stands in for System.Data.SqlServerCe.SqlCeResultSet, SqlCeUpdatableRecord and ResultSetOptions
' (SQL Server Compact 3.5): an updatable result set on one table, whose Insert writes a row into
' the SQLite table.
Namespace System.Data.SqlServerCe

    <Flags>
    Public Enum ResultSetOptions
        None = 0
        Updatable = 1
        Scrollable = 2
        Sensitive = 4
        Insensitive = 8
    End Enum

    Public NotInheritable Class SqlCeResultSet
        Implements IDisposable

        Private ReadOnly mCommand As SqlCeCommand
        Private ReadOnly mTableName As String
        Private ReadOnly mFieldNames As List(Of String)

        Friend Sub New(pCommand As SqlCeCommand, pTableName As String, pFieldNames As List(Of String))
            mCommand = pCommand
            mTableName = pTableName
            mFieldNames = pFieldNames
        End Sub

        Public ReadOnly Property FieldCount As Integer
            Get
                Return mFieldNames.Count
            End Get
        End Property

        Public Function CreateRecord() As SqlCeUpdatableRecord
            Return New SqlCeUpdatableRecord(FieldCount)
        End Function

        ''' <summary>
        ''' The record's values go to the table's columns in order, in the command's transaction.
        ''' </summary>
        Public Sub Insert(pRecord As SqlCeUpdatableRecord)
            Dim lInsert As New SqlCeCommand With {.Connection = mCommand.Connection, .Transaction = mCommand.Transaction}
            Dim lNames As New List(Of String)
            For i As Integer = 0 To FieldCount - 1
                lNames.Add("@p" & i)
                lInsert.Parameters.Add(New SqlCeParameter("@p" & i, If(pRecord.Values(i), DBNull.Value)))
            Next
            lInsert.CommandText = "INSERT INTO [" & mTableName & "] ([" & String.Join("], [", mFieldNames) & "]) VALUES (" & String.Join(", ", lNames) & ")"
            lInsert.ExecuteNonQuery()
        End Sub

        ' Each Insert runs and ends its own statement, so nothing stays open to close.
        Public Sub Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

    End Class

    Public NotInheritable Class SqlCeUpdatableRecord

        Friend ReadOnly Values() As Object

        Friend Sub New(pFieldCount As Integer)
            ReDim Values(pFieldCount - 1)
        End Sub

        ''' <summary>
        ''' Copies as many values as the record has fields and returns that count.
        ''' </summary>
        Public Function SetValues(ParamArray pValues() As Object) As Integer
            Dim lCount As Integer = Math.Min(pValues.Length, Values.Length)
            Array.Copy(pValues, Values, lCount)
            Return lCount
        End Function

    End Class

End Namespace
