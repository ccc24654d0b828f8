' Stands in for System.Data.SqlServerCe.SqlCeCommand, SqlCeParameter and SqlCeParameterCollection
' (SQL Server Compact 3.5): each execution is handed on to a Mono.Data.Sqlite command on the
' connection's SQLite database.
Imports System.Data.Common
Imports Mono.Data.Sqlite

Namespace System.Data.SqlServerCe

    Public NotInheritable Class SqlCeCommand
        Inherits DbCommand
        Implements ICloneable

        Private mConnection As SqlCeConnection
        Private mTransaction As SqlCeTransaction
        Private ReadOnly mParameters As New SqlCeParameterCollection

        Public Sub New()
        End Sub

        Public Sub New(pCommandText As String, Optional pConnection As SqlCeConnection = Nothing)
            CommandText = pCommandText
            mConnection = pConnection
        End Sub

        Public Overrides Property CommandText As String = ""
        Public Overrides Property CommandTimeout As Integer = 30
        Public Overrides Property CommandType As CommandType = CommandType.Text
        Public Overrides Property DesignTimeVisible As Boolean
        Public Overrides Property UpdatedRowSource As UpdateRowSource

        Public Shadows Property Connection As SqlCeConnection
            Get
                Return mConnection
            End Get
            Set(value As SqlCeConnection)
                mConnection = value
            End Set
        End Property

        Protected Overrides Property DbConnection As DbConnection
            Get
                Return mConnection
            End Get
            Set(value As DbConnection)
                mConnection = value
            End Set
        End Property

        Public Shadows Property Transaction As SqlCeTransaction
            Get
                Return mTransaction
            End Get
            Set(value As SqlCeTransaction)
                mTransaction = value
            End Set
        End Property

        Protected Overrides Property DbTransaction As DbTransaction
            Get
                Return mTransaction
            End Get
            Set(value As DbTransaction)
                mTransaction = value
            End Set
        End Property

        Public Shadows ReadOnly Property Parameters As SqlCeParameterCollection
            Get
                Return mParameters
            End Get
        End Property

        Protected Overrides ReadOnly Property DbParameterCollection As DbParameterCollection
            Get
                Return mParameters
            End Get
        End Property

        Public Overrides Sub Cancel()
        End Sub

        Public Overrides Sub Prepare()
        End Sub

        Protected Overrides Function CreateDbParameter() As DbParameter
            Return New SqlCeParameter
        End Function

        ''' <summary>
        ''' TableDirect reads the whole table named by CommandText, as SQL CE does.
        ''' </summary>
        Private Function Build() As SqliteCommand
            If mConnection Is Nothing Then Throw New InvalidOperationException("Connection property has not been initialized.")
            Dim lCommand As SqliteCommand = mConnection.Inner.CreateCommand()
            lCommand.CommandText = If(CommandType = CommandType.TableDirect, "SELECT * FROM [" & CommandText & "]", CommandText)
            lCommand.CommandTimeout = CommandTimeout
            If mTransaction IsNot Nothing Then lCommand.Transaction = mTransaction.Inner
            For Each lParameter As SqlCeParameter In mParameters
                Dim lName As String = lParameter.ParameterName
                If Not (lName.StartsWith("@") OrElse lName.StartsWith(":") OrElse lName.StartsWith("$")) Then lName = "@" & lName
                lCommand.Parameters.Add(New SqliteParameter(lName, If(lParameter.Value, DBNull.Value)))
            Next
            Return lCommand
        End Function

        Public Overrides Function ExecuteNonQuery() As Integer
            Return Build().ExecuteNonQuery()
        End Function

        Public Overrides Function ExecuteScalar() As Object
            Using lReader As SqlCeDataReader = ExecuteReader()
                If lReader.Read() Then Return lReader.GetValue(0)
            End Using
            Return Nothing
        End Function

        Public Shadows Function ExecuteReader() As SqlCeDataReader
            Return ExecuteDbDataReader(CommandBehavior.Default)
        End Function

        Public Shadows Function ExecuteReader(behavior As CommandBehavior) As SqlCeDataReader
            Return ExecuteDbDataReader(behavior)
        End Function

        Protected Overrides Function ExecuteDbDataReader(behavior As CommandBehavior) As DbDataReader
            Return New SqlCeDataReader(Build().ExecuteReader(behavior))
        End Function

        ''' <summary>
        ''' An updatable result set over the table named by CommandText (TableDirect).
        ''' </summary>
        Public Function ExecuteResultSet(options As ResultSetOptions) As SqlCeResultSet
            Dim lNames As New List(Of String)
            Dim lCommand As SqliteCommand = Build()
            lCommand.CommandText = "SELECT * FROM [" & CommandText & "] WHERE 0"
            Using lReader As SqliteDataReader = lCommand.ExecuteReader()
                For i As Integer = 0 To lReader.FieldCount - 1
                    lNames.Add(lReader.GetName(i))
                Next
            End Using
            Return New SqlCeResultSet(Me, CommandText, lNames)
        End Function

        Public Function Clone() As Object Implements ICloneable.Clone
            Dim lClone As New SqlCeCommand(CommandText, mConnection) With {.CommandType = CommandType, .CommandTimeout = CommandTimeout, .Transaction = mTransaction}
            For Each lParameter As SqlCeParameter In mParameters
                lClone.Parameters.Add(New SqlCeParameter(lParameter.ParameterName, lParameter.Value) With {.DbType = lParameter.DbType, .Direction = lParameter.Direction, .IsNullable = lParameter.IsNullable, .Size = lParameter.Size})
            Next
            Return lClone
        End Function

    End Class

    Public NotInheritable Class SqlCeParameter
        Inherits DbParameter

        Public Sub New()
        End Sub

        Public Sub New(pName As String, pValue As Object)
            ParameterName = pName
            Value = pValue
        End Sub

        Public Overrides Property DbType As DbType = DbType.Object
        Public Overrides Property Direction As ParameterDirection = ParameterDirection.Input
        Public Overrides Property IsNullable As Boolean
        Public Overrides Property ParameterName As String = ""
        Public Overrides Property Size As Integer
        Public Overrides Property SourceColumn As String = ""
        Public Overrides Property SourceColumnNullMapping As Boolean
        Public Overrides Property SourceVersion As DataRowVersion = DataRowVersion.Current
        Public Overrides Property Value As Object

        Public Overrides Sub ResetDbType()
            DbType = DbType.Object
        End Sub

    End Class

    Public NotInheritable Class SqlCeParameterCollection
        Inherits DbParameterCollection

        Private ReadOnly mItems As New List(Of SqlCeParameter)

        Public Overrides ReadOnly Property Count As Integer
            Get
                Return mItems.Count
            End Get
        End Property

        Public Overrides ReadOnly Property SyncRoot As Object
            Get
                Return mItems
            End Get
        End Property

        Public Overloads Function Add(pParameter As SqlCeParameter) As SqlCeParameter
            mItems.Add(pParameter)
            Return pParameter
        End Function

        Public Overrides Function Add(value As Object) As Integer
            mItems.Add(DirectCast(value, SqlCeParameter))
            Return mItems.Count - 1
        End Function

        Public Overrides Sub AddRange(values As Array)
            For Each lValue As Object In values
                Add(lValue)
            Next
        End Sub

        Public Overrides Sub Clear()
            mItems.Clear()
        End Sub

        Public Overrides Function Contains(value As Object) As Boolean
            Return mItems.Contains(TryCast(value, SqlCeParameter))
        End Function

        Public Overrides Function Contains(value As String) As Boolean
            Return IndexOf(value) >= 0
        End Function

        Public Overrides Sub CopyTo(array As Array, index As Integer)
            DirectCast(mItems, ICollection).CopyTo(array, index)
        End Sub

        Public Overrides Function GetEnumerator() As IEnumerator
            Return mItems.GetEnumerator()
        End Function

        Public Overrides Function IndexOf(value As Object) As Integer
            Return mItems.IndexOf(TryCast(value, SqlCeParameter))
        End Function

        Public Overrides Function IndexOf(parameterName As String) As Integer
            Return mItems.FindIndex(Function(p) String.Equals(p.ParameterName.TrimStart("@"c), parameterName.TrimStart("@"c), StringComparison.OrdinalIgnoreCase))
        End Function

        Public Overrides Sub Insert(index As Integer, value As Object)
            mItems.Insert(index, DirectCast(value, SqlCeParameter))
        End Sub

        Public Overrides Sub Remove(value As Object)
            mItems.Remove(TryCast(value, SqlCeParameter))
        End Sub

        Public Overrides Sub RemoveAt(index As Integer)
            mItems.RemoveAt(index)
        End Sub

        Public Overrides Sub RemoveAt(parameterName As String)
            mItems.RemoveAt(IndexOf(parameterName))
        End Sub

        Protected Overrides Function GetParameter(index As Integer) As DbParameter
            Return mItems(index)
        End Function

        Protected Overrides Function GetParameter(parameterName As String) As DbParameter
            Return mItems(IndexOf(parameterName))
        End Function

        Protected Overrides Sub SetParameter(index As Integer, value As DbParameter)
            mItems(index) = DirectCast(value, SqlCeParameter)
        End Sub

        Protected Overrides Sub SetParameter(parameterName As String, value As DbParameter)
            mItems(IndexOf(parameterName)) = DirectCast(value, SqlCeParameter)
        End Sub

    End Class

End Namespace
