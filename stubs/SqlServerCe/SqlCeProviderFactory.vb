' Stands in for System.Data.SqlServerCe.SqlCeProviderFactory, the ADO.NET provider registered as
' "System.Data.SqlServerCe.3.5" (DbProviderFactories entry in the program's app.config), and for
' SQL CE's Entity Framework provider services: SQL Server's own Entity Framework provider in
' System.Data.Entity writes the statements, which are then put into SQLite's dialect.
Imports System.Data.Common
Imports System.Data.Common.CommandTrees
Imports System.Data.Metadata.Edm
Imports System.Reflection
Imports System.Text.RegularExpressions

Namespace System.Data.SqlServerCe

    Public NotInheritable Class SqlCeProviderFactory
        Inherits DbProviderFactory
        Implements IServiceProvider

        Public Shared ReadOnly Instance As New SqlCeProviderFactory

        Public Overrides Function CreateConnection() As DbConnection
            Return New SqlCeConnection
        End Function

        Public Overrides Function CreateCommand() As DbCommand
            Return New SqlCeCommand
        End Function

        Public Overrides Function CreateParameter() As DbParameter
            Return New SqlCeParameter
        End Function

        Public Overrides Function CreateDataAdapter() As DbDataAdapter
            Return New SqlCeDataAdapter
        End Function

        Public Function GetService(serviceType As Type) As Object Implements IServiceProvider.GetService
            If serviceType Is GetType(DbProviderServices) Then Return SqlCeProviderServices.Instance
            Return Nothing
        End Function

    End Class

    Friend NotInheritable Class SqlCeProviderServices
        Inherits DbProviderServices

        Friend Shared ReadOnly Instance As New SqlCeProviderServices

        Private Shared ReadOnly SqlServices As DbProviderServices = CType(Type.GetType("System.Data.SqlClient.SqlProviderServices, System.Data.Entity, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b77a5c561934e089", True).GetProperty("SingletonInstance", BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic).GetValue(Nothing, Nothing), DbProviderServices)

        Protected Overrides Function GetDbProviderManifestToken(connection As DbConnection) As String
            Return "3.5"
        End Function

        ''' <summary>
        ''' The store types of SQL CE 3.5 (uniqueidentifier, nvarchar, int, image, ...) are those
        ''' of SQL Server 2005.
        ''' </summary>
        Protected Overrides Function GetDbProviderManifest(manifestToken As String) As DbProviderManifest
            Return SqlServices.GetProviderManifest("2005")
        End Function

        Protected Overrides Function CreateDbCommandDefinition(providerManifest As DbProviderManifest, commandTree As DbCommandTree) As DbCommandDefinition
            Dim lSqlCommand As DbCommand = SqlServices.CreateCommandDefinition(providerManifest, commandTree).CreateCommand()
            Dim lSql As String = lSqlCommand.CommandText
            ' SQL CE has no schemas: the tables stand unqualified, not under the store container.
            Dim lWorkspace = DirectCast(GetType(DbCommandTree).GetProperty("MetadataWorkspace", BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic).GetValue(commandTree, Nothing), MetadataWorkspace)
            For Each lContainer As EntityContainer In lWorkspace.GetItems(Of EntityContainer)(DataSpace.SSpace)
                lSql = lSql.Replace("[" & lContainer.Name & "].", "")
            Next
            Dim lCommand As New SqlCeCommand(ToSqlite(lSql))
            For Each lParameter As DbParameter In lSqlCommand.Parameters
                lCommand.Parameters.Add(New SqlCeParameter(lParameter.ParameterName, lParameter.Value) With {.DbType = lParameter.DbType, .Direction = lParameter.Direction, .IsNullable = lParameter.IsNullable, .Size = lParameter.Size})
            Next
            Return New SqlCeCommandDefinition(lCommand)
        End Function

        ''' <summary>
        ''' "insert [t]" and "delete [t]" get their INTO and FROM; each "SELECT TOP (n)" becomes
        ''' a LIMIT n at the end of its own SELECT (the whole text or its enclosing brackets).
        ''' </summary>
        Friend Shared Function ToSqlite(pSql As String) As String
            Dim lSql As String = Regex.Replace(pSql, "^(\s*)insert\s+\[", "$1insert into [", RegexOptions.IgnoreCase)
            lSql = Regex.Replace(lSql, "^(\s*)delete\s+\[", "$1delete from [", RegexOptions.IgnoreCase)
            Dim lTop As Match = Regex.Match(lSql, "SELECT\s+TOP\s*\((\d+)\)\s*", RegexOptions.IgnoreCase)
            While lTop.Success
                Dim lEnd As Integer = lSql.Length
                Dim lDepth As Integer = 0
                For i As Integer = lTop.Index + lTop.Length To lSql.Length - 1
                    If lSql(i) = "("c Then lDepth += 1
                    If lSql(i) = ")"c Then
                        If lDepth = 0 Then
                            lEnd = i
                            Exit For
                        End If
                        lDepth -= 1
                    End If
                Next
                lSql = lSql.Substring(0, lTop.Index) & "SELECT " & lSql.Substring(lTop.Index + lTop.Length, lEnd - lTop.Index - lTop.Length) & " LIMIT " & lTop.Groups(1).Value & lSql.Substring(lEnd)
                lTop = Regex.Match(lSql, "SELECT\s+TOP\s*\((\d+)\)\s*", RegexOptions.IgnoreCase)
            End While
            Return lSql
        End Function

    End Class

    Friend NotInheritable Class SqlCeCommandDefinition
        Inherits DbCommandDefinition

        Friend Sub New(pPrototype As DbCommand)
            MyBase.New(pPrototype)
        End Sub

    End Class

End Namespace
