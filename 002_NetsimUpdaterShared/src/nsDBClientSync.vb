Imports System
Imports System.Linq
Imports NetsimUpdaterShared.NetsimData
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Data
Imports System.Data.SqlServerCe
Imports System.Data.SqlClient
Imports log4net


Public Class nsDBClientSync
	Private Shared ReadOnly log As ILog = LogManager.GetLogger(GetType(nsDBClientSync))


	''' <summary>
	''' Most methods report failures through this event rather than throwing, so callers must
	''' subscribe to learn why a call returned False or Nothing.
	''' </summary>
	Public Event ClientSyncError(pMessage As String)
	''' <summary>
	''' Holds one list of ID strings per table, index-aligned with _TableNames. ProcessDBDescription
	''' rebuilds it on each call, and the delete steps read it, so they need one entry per table.
	''' </summary>
	Private _RecordsToDelete As List(Of List(Of String)) = New List(Of List(Of String))


	Public ReadOnly Property TableNames() As String()
		Get
			Return _TableNames
		End Get
	End Property

	Private _TableNames As String()
	Public ReadOnly Property ClientConnectionString() As String
		Get
			Return _ClientConnectionString
		End Get
	End Property
	Private _ClientConnectionString As String
	''' <summary>
	''' Returns True as soon as any table's newest client modified_utc is older than the server time
	''' at the same index. It falls through to False when no table is older or when an error occurs,
	''' and in that case the error is raised as an event.
	''' </summary>
	Public Function IsUpdates(pLastServerChange As DateTime()) As Boolean
		Dim Conn As SqlCeConnection = New SqlCeConnection
		Dim Cmd As SqlCeCommand = New SqlCeCommand
		Try
			Conn.ConnectionString = _ClientConnectionString
			Conn.Open()
			Cmd.Connection = Conn
			Cmd.CommandType = CommandType.Text
			For I As Integer = 0 To _TableNames.Count() - 1
				Cmd.CommandText = "select max(modified_utc) from " & _TableNames(I)
				Dim ClientLastChange As DateTime
				Dim oModified As Object = Cmd.ExecuteScalar
				If TypeOf oModified Is DateTime Then
					ClientLastChange = DirectCast(oModified, DateTime)
				Else
					' On an empty table MAX returns DBNull, which does not parse. ClientLastChange
					' then stays DateTime.MinValue, so any server time counts as newer and the
					' method reports updates.
					DateTime.TryParse(oModified.ToString, ClientLastChange)
				End If
				If ClientLastChange < pLastServerChange(I) Then
					Return True 'there are updates to the client! so we can quit the check for updates
				End If
			Next
		Catch ex As Exception
			RaiseEvent ClientSyncError(ex.ToString)
		Finally
			Conn.Close()
		End Try
	End Function

	''' <summary>
	''' Returns, per table, the IDs the client must fetch from the server, and stores the IDs to
	''' delete in _RecordsToDelete. Each step sits in its own Try, so a failed step leaves that
	''' table's list empty instead of stopping the other tables.
	''' </summary>
	Public Function ProcessDBDescription(pDBDescription As List(Of List(Of nsDBDescriptor))) As List(Of List(Of String))
		log.Info("THIS IS A TEST LOG MESSAGE")
		Dim clientDB As List(Of nsDBDescriptor)
		Dim RecordsToUpdate As List(Of List(Of String)) = New List(Of List(Of String))
		_RecordsToDelete = New List(Of List(Of String))
		Try
			For I As Integer = 0 To _TableNames.Count() - 1
				RecordsToUpdate.Add(New List(Of String))
				_RecordsToDelete.Add(New List(Of String))
				'
				'Compare the server DB description with the client DB description.
				' RemRecords contains the IDs of RECORDS TO REMOVE FROM CLIENT
				' AddRecords contains the IDs of RECORDS TO ADD
				' Answer: if a client record is in the client description but NOT in the server description, then remove it from the client.

				' the server decides which records to remove and which records to add
				' FIRST check to see if any records in the client ARE NOT in the server (then we would need 
				' to remove those records from the client).
				Dim clientSet As HashSet(Of nsDBDescriptor)
				Dim serverSet As HashSet(Of nsDBDescriptor)

				' If the read fails this is an empty list, so every server ID is then treated as
				' new and nothing is marked for deletion.
				clientDB = GetDBDescription(_TableNames(I))
				Try
					clientSet = New HashSet(Of nsDBDescriptor)(clientDB, New nsDbDescriptorComparer)
					serverSet = New HashSet(Of nsDBDescriptor)(pDBDescription(I), New nsDbDescriptorComparer)
					' When the comparer treats both sets as equal, the table keeps the empty lists
					' added above and the per-ID comparisons are skipped.
					If (clientSet.SetEquals(serverSet)) Then
						Continue For
					End If
				Catch ex As Exception
					log.Debug(ex.ToString)
				End Try
				Try
					' IDs are compared as strings. Client IDs that are absent from the server
					' description are marked for deletion.
					_RecordsToDelete(I) = clientDB.FindAll(Function(x) Not pDBDescription(I).Exists(Function(y) y.ID.ToString = x.ID.ToString)).Select(Function(z) z.ID.ToString).ToList
				Catch ex As Exception
					log.Debug(ex.ToString)
				End Try


				' SECOND check to see if there are any records in the server that AREN'T in the client 
				' (then we would need to add them to the client)
				Try
					' Server IDs that are absent from the client become records to fetch and
					' insert.
					RecordsToUpdate(I) = pDBDescription(I).FindAll(Function(x) Not clientDB.Exists(Function(y) y.ID.ToString = x.ID.ToString)).Select(Function(z) z.ID.ToString).ToList
				Catch ex As Exception
					log.Debug(ex.ToString)
				End Try

				'
				' AND last handle the case where the last changed TS is different.
				Dim UpdateRecs As New List(Of String)
				Try
					' IDs present on both sides with a different LastChanged are replaced rather
					' than edited: each is deleted and then fetched again. For example, client
					' {A,B,C} and server {B,C,D}, where C changed, give deletes [A,C] and fetches
					' [D,C].
					UpdateRecs = pDBDescription(I).FindAll(Function(x) clientDB.Exists(Function(y) (y.ID.ToString = x.ID.ToString) AndAlso (y.LastChanged <> x.LastChanged))).Select(Function(z) z.ID.ToString).ToList
					If Not UpdateRecs Is Nothing Then
						If UpdateRecs.Count > 0 Then
							_RecordsToDelete(I).AddRange(UpdateRecs)
							RecordsToUpdate(I).AddRange(UpdateRecs)
							' Distinct keeps an ID from appearing twice if it lands in a list by
							' more than one route.
							_RecordsToDelete(I) = _RecordsToDelete(I).Distinct.ToList
							RecordsToUpdate(I) = RecordsToUpdate(I).Distinct.ToList
						End If
					End If
				Catch ex As Exception
					log.Debug(ex.ToString)
				End Try
			Next
		Catch ex As Exception
			log.Debug(ex.ToString)
		End Try
		Return RecordsToUpdate
	End Function

	''' <summary>
	''' Reads ID as a Guid and ModifiedUTC as an Int32 for each row, ordered by id. On error it
	''' raises ClientSyncError and returns whatever rows were read before the failure.
	''' </summary>
	Private Function GetDBDescription(pTableName As String) As List(Of nsDBDescriptor)
		Dim Conn As SqlCeConnection = New SqlCeConnection
		Dim Cmd As SqlCeCommand = New SqlCeCommand
		Dim objReader As SqlCeDataReader
		Dim RetList As New List(Of nsDBDescriptor)
		log.Info("THIS IS A TEST MESSAGE, GETDBDESCRIPTION")
		Try
			Conn.ConnectionString = _ClientConnectionString
			Conn.Open()
			Cmd.Connection = Conn
			Cmd.CommandType = CommandType.Text
			Cmd.CommandText = "select ID, ModifiedUTC from " & pTableName & " order by id"
			objReader = Cmd.ExecuteReader
			While objReader.Read
				RetList.Add(New nsDBDescriptor(objReader.GetGuid(0), objReader.GetInt32(1)))
			End While
			objReader.Close()
		Catch ex As Exception
			RaiseEvent ClientSyncError(ex.ToString)
		Finally
			Conn.Close()
		End Try
		Return RetList

	End Function
	''' <summary>
	''' Supplies the table list directly; its order must match the index order of every per-table
	''' list passed in later.
	''' </summary>
	Public Sub New(pConnectionString As String, pTableNames As String())
		_ClientConnectionString = pConnectionString
		_TableNames = pTableNames
	End Sub
	Public Sub New(pConnectionString As String)
		_ClientConnectionString = pConnectionString
		' Falls back to the fixed eight-table list from GetTableNames.
		_TableNames = GetTableNames()
	End Sub

	''' <summary>
	''' Drops every foreign key listed in information_schema and then sets IDENTITY_INSERT OFF for
	''' each table. Both steps ignore individual failures, so it returns True unless something
	''' outside those inner handlers throws, in which case it raises the event and returns False.
	''' </summary>
	Public Function PrepareDatabase(conn As SqlCeConnection, t As SqlCeTransaction) As Boolean
		Try
			Dim Cmd As SqlCeCommand
			Dim objReader As SqlCeDataReader
			Dim ConstraintName, TableName As String
			Try
				Cmd = New SqlCeCommand
				Cmd.Connection = conn
				Cmd.CommandType = CommandType.Text
				Cmd.CommandText = "select * from information_schema.table_constraints where constraint_type = 'FOREIGN KEY'"
				objReader = Cmd.ExecuteReader
				While objReader.Read
					ConstraintName = CStr(objReader("CONSTRAINT_NAME"))
					TableName = CStr(objReader("TABLE_NAME"))
					Try
						' Each drop runs in its own Try, so one constraint that cannot be dropped
						' does not stop the remaining ones.
						Cmd.CommandText = "ALTER TABLE " & TableName & " DROP CONSTRAINT " & ConstraintName
						Cmd.ExecuteNonQuery()
					Catch ex As Exception
						log.Debug("Could not drop constraint " + ConstraintName + " from table " & TableName & " :: " + ex.Message)
					End Try
				End While
			Catch ex As Exception
				log.Info("Error trying to drop foreign key constraints: " + ex.Message)
			Finally
				If Not objReader Is Nothing Then
					objReader.Close()
				End If
				If Not Cmd Is Nothing Then
					Cmd.Dispose()
				End If
			End Try

			'now, let's turn off all identity inserts for all the tables



			For x As Integer = 0 To _TableNames.Count - 1
				Try
					If Cmd IsNot Nothing Then Cmd.Dispose()
					Cmd = New SqlCeCommand
					Cmd.Connection = conn
					Cmd.CommandType = CommandType.Text
					' Failures are swallowed, so a table without an identity column does not abort
					' the loop.
					Cmd.CommandText = "SET IDENTITY_INSERT " + _TableNames(x) + " OFF"
					Cmd.ExecuteNonQuery()
				Catch ex As Exception

				End Try
			Next
			If Not Cmd Is Nothing Then
				Cmd.Dispose()
			End If
			Return True
		Catch ex As Exception
			RaiseEvent ClientSyncError(ex.ToString)
		End Try

	End Function
	''' <summary>
	''' Needs ProcessDBDescription to have filled _RecordsToDelete. Returns False and stops at the
	''' first table whose deleted-row count differs from the number of IDs requested, leaving the
	''' commit or rollback of t to the caller.
	''' </summary>
	Public Function DeleteDatabaseRecords(conn As SqlCeConnection, t As SqlCeTransaction) As Boolean

		Try
			' _recordstodelete
			Dim Cmd As SqlCeCommand
			Dim RecordsToDelete As String()
			Dim RecordIds As String
			For I As Integer = 0 To _TableNames.Count() - 1
				RecordsToDelete = _RecordsToDelete(I).ToArray
				If RecordsToDelete.Count > 0 Then
					Cmd = New SqlCeCommand
					Cmd.Connection = conn
					Cmd.Transaction = t
					Cmd.CommandType = CommandType.Text
					RecordIds = Join(RecordsToDelete, ",")
					' Turns the IDs ["a","b"] into 'a','b', giving "delete from T where id in
					' ('a','b')", which must report exactly 2 rows deleted.
					RecordIds = "'" + Replace(RecordIds, ",", "','") + "'"
					Cmd.CommandText = "delete from " & _TableNames(I) & " where id in (" & RecordIds & ")"
					Dim delcount As Integer = Cmd.ExecuteNonQuery
					Cmd.Dispose()
					If delcount <> RecordsToDelete.Count Then
						RaiseEvent ClientSyncError("Error deleting old records.")
						Return False
					End If
				End If

			Next
			Return True
		Catch ex As Exception
			RaiseEvent ClientSyncError(ex.ToString)
			Return False
		End Try
	End Function
	''' <summary>
	''' Inserts one row, with explicit identity values, through an updatable TableDirect result set.
	''' Returns False when recordData is Nothing or empty, or when the insert fails.
	''' </summary>
	Public Function InsertDatabaseRecord(conn As SqlCeConnection, t As SqlCeTransaction, tableName As String, recordId As String, recordData As Object()) As Boolean
		Try
			If Not recordData Is Nothing Then
				If recordData.Count > 0 Then
					Dim cmd As SqlCeCommand = New SqlCeCommand
					cmd.Connection = conn
					cmd.Transaction = t
					cmd.CommandType = CommandType.Text
					Try
						' Turns IDENTITY_INSERT on so values supplied for identity columns are
						' kept. Errors are ignored because not every table has an identity column.
						cmd.CommandText = "SET IDENTITY_INSERT " + tableName + " ON"
						cmd.ExecuteNonQuery()
					Catch ex As Exception
					End Try

					cmd.CommandType = CommandType.TableDirect
					cmd.CommandText = tableName
					Dim rs As SqlCeResultSet = cmd.ExecuteResultSet(ResultSetOptions.Updatable Or ResultSetOptions.Scrollable)
					Dim rec As SqlCeUpdatableRecord = rs.CreateRecord
					Dim s(rs.FieldCount - 1) As Object
					Dim oType As Type
					Dim byteArray As Byte()
					' This replaces the sized array with the caller's array itself, so the values
					' must already be in the table's column order, and the byte-array substitution
					' below also changes recordData.
					s = recordData
					For I As Integer = 0 To s.Count - 1
						oType = s(I).GetType
						If oType Is GetType(Byte()) Then
							byteArray = TryCast(s(I), Byte())
							If byteArray IsNot Nothing AndAlso byteArray.Length < 1 Then
								' A zero-length byte array is stored as the single byte {0}.
								s(I) = New Byte() {0}
							End If
						End If
					Next
					rec.SetValues(s)


					Try
						rs.Insert(rec)
					Catch ex As Exception
						log.Debug("Error inserting record. " + ex.ToString)
						rs.Close()
						cmd.Dispose()
						rs.Dispose()
						Return False
					End Try
					rs.Close()

					Try
						cmd.CommandType = CommandType.Text
						cmd.CommandText = "SET IDENTITY_INSERT " + tableName + " OFF"
						cmd.ExecuteNonQuery()
					Catch ex As Exception
					End Try

					cmd.Dispose()
					rs.Dispose()
					Return True
				End If
			End If
		Catch ex As Exception
			RaiseEvent ClientSyncError(ex.ToString)
			Return False
		End Try
	End Function
	''' <summary>
	''' Runs the full apply in one transaction: drop foreign keys, reset identity inserts, then for
	''' each table delete its marked IDs and insert its new rows. The transaction is committed only
	''' if no exception escapes.
	''' </summary>
	Public Sub UpdateDatabase(pRecords As List(Of List(Of Object)))
		Dim Conn As SqlCeConnection = New SqlCeConnection
		Try
			Conn.ConnectionString = _ClientConnectionString
			Conn.Open()

			'Now do the delete and then the add
			Dim t As SqlCeTransaction = Conn.BeginTransaction()
			Dim Cmd As SqlCeCommand
			Dim objReader As SqlCeDataReader
			Dim RecordsToDelete As String()
			Dim RecordIds As String
			Try
				Cmd = New SqlCeCommand
				Cmd.Connection = Conn
				Cmd.CommandType = CommandType.Text
				Cmd.CommandText = "select * from information_schema.table_constraints where constraint_type = 'FOREIGN KEY'"
				objReader = Cmd.ExecuteReader
				Dim ConstraintName, TableName As String
				While objReader.Read
					ConstraintName = CStr(objReader("CONSTRAINT_NAME"))
					TableName = CStr(objReader("TABLE_NAME"))
					Try
						Cmd.CommandText = "ALTER TABLE " & TableName & " DROP CONSTRAINT " & ConstraintName
						Cmd.ExecuteNonQuery()
					Catch ex As Exception
						log.Debug("Could not drop constraint " + ConstraintName + " from table " & TableName & " :: " + ex.Message)
					End Try
				End While
			Catch ex As Exception
				log.Info("Error trying to drop foreign key constraints: " + ex.Message)
			Finally
				If Not objReader Is Nothing Then
					objReader.Close()
				End If
				If Not Cmd Is Nothing Then
					Cmd.Dispose()
				End If
			End Try

			'now, let's turn off all identity inserts for all the tables

			For x As Integer = 0 To _TableNames.Count - 1
				Try
					If Cmd IsNot Nothing Then Cmd.Dispose()
					Cmd = New SqlCeCommand
					Cmd.Connection = Conn
					Cmd.CommandType = CommandType.Text
					Cmd.CommandText = "SET IDENTITY_INSERT " + _TableNames(x) + " OFF"
					Cmd.ExecuteNonQuery()
				Catch ex As Exception

				End Try
			Next
			If Not Cmd Is Nothing Then
				Cmd.Dispose()
			End If

			For I As Integer = 0 To _TableNames.Count() - 1
				' Needs ProcessDBDescription to have filled _RecordsToDelete for every table.
				RecordsToDelete = _RecordsToDelete(I).ToArray
				If RecordsToDelete.Count > 0 Then
					Cmd = New SqlCeCommand
					Cmd.Connection = Conn
					Cmd.Transaction = t
					Cmd.CommandType = CommandType.Text
					RecordIds = Join(RecordsToDelete, ",")
					RecordIds = "'" + Replace(RecordIds, ",", "','") + "'"
					Cmd.CommandText = "delete from " & _TableNames(I) & " where id in (" & RecordIds & ")"
					Dim delcount As Integer = Cmd.ExecuteNonQuery
					Cmd.Dispose()
					' Unlike DeleteDatabaseRecords, a count mismatch here only raises the event
					' and the update continues toward the commit.
					If delcount <> RecordsToDelete.Count Then
						RaiseEvent ClientSyncError("Error deleting old records.")
					End If
				End If
				'Now let's go pRecords
				If Not pRecords Is Nothing Then
					If pRecords.Count > 0 Then
						Cmd = New SqlCeCommand
						Cmd.Connection = Conn
						Cmd.Transaction = t
						Cmd.CommandType = CommandType.Text
						Try
							Cmd.CommandText = "SET IDENTITY_INSERT " + _TableNames(I) + " ON"
							Cmd.ExecuteNonQuery()
						Catch ex As Exception

						End Try
						Cmd.CommandType = CommandType.TableDirect
						Cmd.CommandText = _TableNames(I)
						Dim rs As SqlCeResultSet = Cmd.ExecuteResultSet(ResultSetOptions.Updatable Or ResultSetOptions.Scrollable)
						Dim rec As SqlCeUpdatableRecord = rs.CreateRecord
						Dim s(rs.FieldCount - 1) As Object
						Dim oType As Type
						Dim byteArray As Byte()
						If pRecords(I).Count > 0 Then
							For Each item In pRecords(I)
								' Each item must be an object array of column values in table
								' order. The byte-array fix-up below changes that array in place.
								s = item
								For J As Integer = 0 To s.Count - 1
									oType = s(J).GetType
									If oType Is GetType(Byte()) Then
										byteArray = TryCast(s(J), Byte())
										If byteArray IsNot Nothing AndAlso byteArray.Length < 1 Then
											s(J) = New Byte() {0}
										End If
									End If
								Next
								rec.SetValues(s)
								Try
									rs.Insert(rec)
								Catch ex As Exception
									log.Debug("Error inserting record. " + ex.ToString)
									' Rethrowing skips t.Commit, so one failed insert abandons
									' every delete and insert in this call.
									Throw
								End Try
							Next
							rs.Close()
						End If

						Try
							Cmd.CommandType = CommandType.Text
							Cmd.CommandText = "SET IDENTITY_INSERT " + _TableNames(I) + " OFF"
							Cmd.ExecuteNonQuery()
						Catch ex As Exception
						End Try
						Cmd.Dispose()
						rs.Dispose()

					End If

				End If
			Next
			t.Commit()
		Catch ex As Exception
			RaiseEvent ClientSyncError(ex.ToString)
		Finally
			Conn.Close()
		End Try

	End Sub

	''' <summary>
	''' Deserializes raw bytes, letting nsDBSerializationBinder resolve the serialized type names.
	''' Returns Nothing and raises the event on any failure.
	''' </summary>
	Public Function DeserializeObjectFromBytes(serializedObject As Byte()) As Object
		Dim memoryStream As MemoryStream = Nothing
		Try
			memoryStream = New MemoryStream(serializedObject)
			Dim binaryFormatter As New BinaryFormatter() With {.Binder = New nsDBSerializationBinder()}
			Return binaryFormatter.Deserialize(memoryStream)
		Catch ex As Exception
			RaiseEvent ClientSyncError(ex.ToString)
			Return Nothing
		Finally
			If memoryStream IsNot Nothing Then
				memoryStream.Close()
			End If
		End Try
	End Function
	''' <summary>
	''' Same as DeserializeObjectFromBytes, but first decodes Base64, so malformed Base64 also
	''' yields Nothing plus the event.
	''' </summary>
	Public Function DeserializeObject(serializedObject As String) As Object
		Dim memoryStream As MemoryStream = Nothing
		Try
			memoryStream = New MemoryStream(Convert.FromBase64String(serializedObject))
			Dim binaryFormatter As New BinaryFormatter() With {.Binder = New nsDBSerializationBinder()}
			Return binaryFormatter.Deserialize(memoryStream)
		Catch ex As Exception
			RaiseEvent ClientSyncError(ex.ToString)
			Return Nothing
		Finally
			If memoryStream IsNot Nothing Then
				memoryStream.Close()
			End If
		End Try
	End Function

	Private Function DeserializeObjectArray(serializedObject As String) As Object()
		Dim memoryStream As MemoryStream = Nothing
		Try
			memoryStream = New MemoryStream(Convert.FromBase64String(serializedObject))
			Dim binaryFormatter As New BinaryFormatter() With {.Binder = New nsDBSerializationBinder()}
			Return binaryFormatter.Deserialize(memoryStream)
		Catch ex As Exception
			RaiseEvent ClientSyncError(ex.ToString)
			Return Nothing
		Finally
			If memoryStream IsNot Nothing Then
				memoryStream.Close()
			End If
		End Try
	End Function
	''' <summary>
	''' Produces Base64 text that DeserializeObject can read back. Failures return String.Empty
	''' without raising the event.
	''' </summary>
	Public Function SerializeObject(obj As Object) As String
		Dim binaryFormatter As New BinaryFormatter()
		Dim memoryStream As New MemoryStream()
		Try
			binaryFormatter.Serialize(memoryStream, obj)
			Return Convert.ToBase64String(memoryStream.ToArray)
		Catch ex As Exception
			Return String.Empty
		Finally
			memoryStream.Close()

		End Try
	End Function
	Public Function SerializeObjectArray(obj As Object()) As String
		Dim binaryFormatter As New BinaryFormatter()
		Dim memoryStream As New MemoryStream()
		Try
			binaryFormatter.Serialize(memoryStream, obj)
			Return Convert.ToBase64String(memoryStream.ToArray)
		Catch ex As Exception
			Return String.Empty
		Finally
			memoryStream.Close()
		End Try
	End Function
	''' <summary>
	''' Yields Nothing both when deserialization fails and when the payload is some other type.
	''' </summary>
	Public Function DeserializeDbDescriptors(serializedDescriptors As String) As List(Of List(Of nsDBDescriptor))
		Return TryCast(DeserializeObject(serializedDescriptors), List(Of List(Of nsDBDescriptor)))
	End Function
#Region "Utility Methods"
	''' <summary>
	''' The order here fixes the index used by every per-table list, so server-side lists built for
	''' this client must follow the same order.
	''' </summary>
	Private Function GetTableNames() As String()
		Dim RetList As New List(Of String)
		RetList.Add("LabCurriculums")
		RetList.Add("SectionLabs")
		RetList.Add("Files")
		RetList.Add("Curriculums")
		RetList.Add("Labs")
		RetList.Add("Sections")
		RetList.Add("LabPacks")
		RetList.Add("Products")
		Return RetList.ToArray
	End Function
#End Region
End Class
