' Stands in for System.Data.SqlServerCe.SqlCeConnection (SQL Server Compact 3.5, not to be had here):
' the database is an SQLite file, opened through Mono.Data.Sqlite.
Imports System.Data.Common
Imports Mono.Data.Sqlite

Namespace System.Data.SqlServerCe

    Public NotInheritable Class SqlCeConnection
        Inherits DbConnection

        Friend ReadOnly Inner As New SqliteConnection
        Private mConnectionString As String = ""

        Public Sub New()
        End Sub

        Public Sub New(pConnectionString As String)
            ConnectionString = pConnectionString
        End Sub

        ''' <summary>
        ''' Only the data source is handed on; password, encryption and size settings have no
        ''' meaning for SQLite. As with SQL CE, a missing database file fails on Open. Guids are
        ''' kept as text, so the SQL that compares IDs with quoted Guid strings matches.
        ''' </summary>
        Public Overrides Property ConnectionString As String
            Get
                Return mConnectionString
            End Get
            Set(value As String)
                mConnectionString = If(value, "")
                Dim lBuilder As New DbConnectionStringBuilder With {.ConnectionString = mConnectionString}
                Dim lSource As Object = Nothing
                If Not lBuilder.TryGetValue("data source", lSource) Then lBuilder.TryGetValue("datasource", lSource)
                Dim lPath As String = CStr(lSource)
                If lPath IsNot Nothing AndAlso lPath.Contains("|DataDirectory|") Then
                    lPath = lPath.Replace("|DataDirectory|", CStr(AppDomain.CurrentDomain.GetData("DataDirectory")))
                End If
                Inner.ConnectionString = "Data Source=" & lPath & ";Version=3;FailIfMissing=True;BinaryGUID=False"
            End Set
        End Property

        Public Overrides ReadOnly Property Database As String
            Get
                Return Inner.Database
            End Get
        End Property

        Public Overrides ReadOnly Property DataSource As String
            Get
                Return Inner.DataSource
            End Get
        End Property

        Public Overrides ReadOnly Property ServerVersion As String
            Get
                Return Inner.ServerVersion
            End Get
        End Property

        Public Overrides ReadOnly Property State As ConnectionState
            Get
                Return Inner.State
            End Get
        End Property

        Public Overrides Sub Open()
            Inner.Open()
        End Sub

        Public Overrides Sub Close()
            Inner.Close()
        End Sub

        Public Overrides Sub ChangeDatabase(databaseName As String)
            Inner.ChangeDatabase(databaseName)
        End Sub

        Public Shadows Function BeginTransaction() As SqlCeTransaction
            Return BeginDbTransaction(IsolationLevel.Unspecified)
        End Function

        Protected Overrides Function BeginDbTransaction(isolationLevel As IsolationLevel) As DbTransaction
            Return New SqlCeTransaction(Me, Inner.BeginTransaction())
        End Function

        Protected Overrides Function CreateDbCommand() As DbCommand
            Return New SqlCeCommand With {.Connection = Me}
        End Function

        Protected Overrides ReadOnly Property DbProviderFactory As DbProviderFactory
            Get
                Return SqlCeProviderFactory.Instance
            End Get
        End Property

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then Inner.Dispose()
            MyBase.Dispose(disposing)
        End Sub

    End Class

    Public NotInheritable Class SqlCeTransaction
        Inherits DbTransaction

        Private ReadOnly mConnection As SqlCeConnection
        Friend ReadOnly Inner As SqliteTransaction

        Friend Sub New(pConnection As SqlCeConnection, pInner As SqliteTransaction)
            mConnection = pConnection
            Inner = pInner
        End Sub

        Protected Overrides ReadOnly Property DbConnection As DbConnection
            Get
                Return mConnection
            End Get
        End Property

        Public Overrides ReadOnly Property IsolationLevel As IsolationLevel
            Get
                Return Inner.IsolationLevel
            End Get
        End Property

        Public Overrides Sub Commit()
            Inner.Commit()
        End Sub

        Public Overrides Sub Rollback()
            Inner.Rollback()
        End Sub

    End Class

End Namespace
