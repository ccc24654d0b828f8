Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports System.IO
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters.Binary
Imports NetSim.Data

Public Class nsDBServerSync
    ''' <summary>
    ''' Connection string for the database; each query method opens and closes its own SqlConnection
    ''' built from it rather than keeping one open between calls.
    ''' </summary>
    Private _ServerConnectionString As String
    ''' <summary>
    ''' The order of these names is the index order of the results of GetLastTimeChanged, GetRecords
    ''' and GetDescription. It is also the order in which GetRecords expects its inner ID lists.
    ''' GetRecord accepts only names found here.
    ''' </summary>
    Private _TableNames() As String


    ''' <summary>
    ''' Failures are reported through this event rather than thrown, and the method that raised it
    ''' still returns a value, which may be partial, empty or Nothing.
    ''' </summary>
    Public Event ServerSyncError(pMessage As String)
    ''' <summary>
    ''' initialize the server update object
    ''' </summary>
    ''' <param name="pConnectionString">db connection string</param>
    ''' <param name="pTableNames">list of table names to query</param>
    Public Sub New(ByVal pConnectionString As String, ByVal pTableNames() As String)
        Me._ServerConnectionString = pConnectionString
        ' The caller's array is kept as given, so its order fixes the index of each table in every
        ' result.
        Me._TableNames = pTableNames
    End Sub

    ''' <summary>
    ''' Overload of Sub New. Will set _TableNames to the default
    ''' list of tables.
    ''' </summary>
    ''' <param name="pConnectionString">db connection string</param>
    Public Sub New(ByVal pConnectionString As String)
      Me._ServerConnectionString = pConnectionString
      ' Without an explicit list the eight default tables are used, in the order GetTableNames
      ' builds them.
      Me._TableNames = GetTableNames()
    End Sub

    ''' <summary>
    ''' Builds the default table list in a fixed order: index 0 is LabCurriculums and index 7 is
    ''' Products. Callers that pair results with tables by index depend on this order.
    ''' </summary>
    Private Function GetTableNames() As String()
        Dim lTable As New List(Of String)
        lTable.Add("LabCurriculums")
        lTable.Add("SectionLabs")
        lTable.Add("Files")
        lTable.Add("Curriculums")
        lTable.Add("Labs")
        lTable.Add("Sections")
        lTable.Add("LabPacks")
        lTable.Add("Products")
        Return lTable.ToArray
    End Function

    ''' <summary>
    ''' Retrieve the most recent modification time of each of _TableNames
    ''' </summary>
    ''' <returns>An array containing the most recent modification time of each queried table</returns>
    Public Function GetLastTimeChanged() As Date()
        Dim nsNs As New SqlConnection
        Dim nsCmd As New SqlCommand
        ' There is one slot per table. A slot that is never filled keeps Date's default value,
        ' 1/1/0001 00:00.
        Dim dModifiedUtc(_TableNames.Count - 1) As Date
        Dim iIndex As Integer

        Try
            nsNs.ConnectionString = _ServerConnectionString
            ' A single connection serves every per-table query in the loop below.
            nsNs.Open()
            nsCmd.Connection = nsNs
            nsCmd.CommandType = CommandType.Text

            ' Slot iIndex of the result always belongs to _TableNames(iIndex).
            For iIndex = 0 To _TableNames.Count - 1
                ' The table name cannot be a SQL parameter, so it is placed into the command text.
                ' The names come from _TableNames.
                nsCmd.CommandText = "select max(modified_utc) from " + _TableNames(iIndex)
                Dim oModified As Object = nsCmd.ExecuteScalar()
                ' When the provider returns a Date it is used directly. Anything else goes through
                ' its text form.
                If TypeOf oModified Is Date Then
                    dModifiedUtc(iIndex) = DirectCast(oModified, Date)
                Else
                    ' TryParse writes straight into the array slot by reference. For an empty
                    ' table max() returns DBNull, whose text does not parse, so that slot ends as
                    ' Date.MinValue.
                    Date.TryParse(oModified.ToString(), dModifiedUtc(iIndex))
                End If
            Next

        Catch ex As Exception
            ' Slots for the failing table and all later ones stay at Date.MinValue, and the array
            ' is still returned. Only the event tells the caller that the query failed.
            RaiseEvent ServerSyncError(ex.ToString)
        Finally
            ' Runs on success and failure alike. Closing a connection that never opened does not
            ' throw.
            nsNs.Close()
        End Try

        Return dModifiedUtc
    End Function


    ''' <summary>
    ''' Retrieve the record from _tableNames that matches the guid in pID.
    ''' pID must be a string representation of a guid.
    ''' </summary>
    ''' <param name="pTableName">Name of the table that record will be retrieved from</param>
    ''' <param name="pID">The guid matching the desired record</param>
    ''' <returns> Record as an array of objects</returns>
    Public Function GetRecord(ByVal pTableName As String, ByVal pID As String) As Object()
        Dim nsNs As New SqlConnection
        Dim nsCmd As New SqlCommand
        Dim nsRec() As Object = Nothing

        ' Only names present in _TableNames reach the query text. The match is exact and
        ' case-sensitive.
        If Not _TableNames.Contains(pTableName) Then
            RaiseEvent ServerSyncError("Table " + pTableName + " does not exist in the database.")
            ' The method returns Nothing without opening a connection.
            GetRecord = Nothing
            Exit Function
        End If

        Try
            nsNs.ConnectionString = _ServerConnectionString
            nsNs.Open()
            nsCmd.Connection = nsNs
            nsCmd.CommandType = CommandType.Text
            ' The table name is concatenated into the text, while the id value is bound through
            ' @pid.
            nsCmd.CommandText = "select * from " + pTableName + " where id=@pid"
            Dim nsGuid As New SqlParameter
            nsGuid.ParameterName = "@pid"
            ' pID is bound as a string, so the parameter type is inferred from that value.
            nsGuid.Value = pID
            nsCmd.Parameters.Add(nsGuid)

            Using nsdr As SqlDataReader = nsCmd.ExecuteReader(CommandBehavior.SingleResult)
                ' The array is sized to the column count before Read. When no row matches, the
                ' result is therefore an array of Nothing of that length, not Nothing.
                ReDim nsRec(nsdr.FieldCount - 1)
                If nsdr.Read() Then
                    ' Columns come back in select * order, and database NULLs appear as
                    ' DBNull.Value.
                    nsdr.GetValues(nsRec)
                End If
            End Using

        Catch ex As Exception
            RaiseEvent ServerSyncError(ex.ToString)
        Finally
            nsNs.Close()
        End Try

        ' nsRec is still Nothing only when the failure happened before the reader opened.
        GetRecord = nsRec
    End Function

    ''' <summary>
    ''' Multi record version of getrecord. Uses the numbers of parameters in pIDS
    ''' to select which tables to query and what guids to use in those tables
    ''' </summary>
    ''' <param name="pIDs">A list of guids(as strings) to be used when querying the tables. Has to match the number of tables Available.</param>
    ''' <returns>An array of records that matches the guids in pIDS</returns>
    Public Function GetRecords(ByVal pIDs As List(Of List(Of String))) As List(Of List(Of Object))
        Dim nsNs As New SqlConnection
        Dim nsCmd As New SqlCommand
        Dim nsIDs As String
        Dim nsdr As SqlDataReader
        Dim nsLst As New List(Of List(Of Object))
        Dim values() As Object
        Dim provideSpecificValues() As Object
        Dim iIndex As Integer


        ' pIDs must hold exactly one inner list per table, in _TableNames order. For example, with
        ' the eight default tables pIDs needs eight lists. Otherwise an empty outer list is
        ' returned.
        If Not pIDs.Count = _TableNames.Count Then
            RaiseEvent ServerSyncError("Number of tables and size of parameter pIDS does not match.")
            GetRecords = nsLst
            Exit Function
        End If


        Try
            nsNs.ConnectionString = _ServerConnectionString
            nsNs.Open()
            nsCmd.Connection = nsNs
            nsCmd.CommandType = CommandType.Text

            For iIndex = 0 To _TableNames.Count - 1

                ' Builds a quoted text such as "'a','b'" from {"a","b"}. This text is used only
                ' for the emptiness test below.
                nsIDs = Join(pIDs(iIndex).ToArray, ",")

                nsIDs = "'" + Replace(nsIDs, ",", "','") + "'"

                ' The inner list is added before the emptiness test. A table with no IDs therefore
                ' still gets an empty list at its index, which keeps the result aligned with
                ' _TableNames.
                nsLst.Add(New List(Of Object))

                ' For an empty inner list Join gives nothing, the quoting gives "''", and trimming
                ' the quotes leaves nothing, so that table is not queried.
                If Not String.IsNullOrEmpty(nsIDs.Trim("'"c)) Then

                    ' Parameters left over from the previous table are removed before this table's
                    ' parameters are added.
                    nsCmd.Parameters.Clear()
                    ' Joining and then splitting again means an ID that itself contains a comma
                    ' becomes several values. For example, {"a,b","c"} yields three parameters,
                    ' @id0 to @id2.
                    Dim idList() As String = Split(Join(pIDs(iIndex).ToArray, ","), ",")
                    Dim paramNames(idList.Length - 1) As String
                    For pIndex As Integer = 0 To idList.Length - 1
                        paramNames(pIndex) = "@id" & pIndex
                        nsCmd.Parameters.AddWithValue(paramNames(pIndex), idList(pIndex))
                    Next

                    ' Gives text such as "select * from Labs where id in (@id0,@id1)", with one
                    ' placeholder per ID.
                    nsCmd.CommandText = "select * from " + _TableNames(iIndex) + " where id in (" + Join(paramNames, ",") + ")"

                    ' The reader is opened on the shared connection. It must be closed before the
                    ' next table's ExecuteReader, unless the connection string enables multiple
                    ' active result sets.
                    nsdr = nsCmd.ExecuteReader

                    ' The buffers are resized for each table because tables have different column
                    ' counts.
                    ReDim values(nsdr.FieldCount - 1)
                    ReDim provideSpecificValues(nsdr.FieldCount - 1)

                    Do While nsdr.Read()

                        nsdr.GetProviderSpecificValues(provideSpecificValues)

                        nsdr.GetValues(values)
                        ' The values buffer is reused for every row, so each row is stored as a
                        ' shallow Clone. Without the copy, every stored entry would be the same
                        ' array holding the last row read.
                        nsLst(iIndex).Add(values.Clone)

                    Loop

                    nsdr.Close()
                End If
            Next

        Catch ex As Exception
            ' The list keeps the tables already read, and may hold a partially read current table.
            ' Tables after the failing one have no inner list, so the result can be shorter than
            ' _TableNames.
            RaiseEvent ServerSyncError(ex.ToString)
        Finally
            nsNs.Close()
        End Try

        GetRecords = nsLst
    End Function

    ''' <summary>
    ''' Retrieve the array of descriptor objects needed to recreate 
    ''' the product released with the skus in product skus.
    ''' </summary>
    ''' <param name="productSkus">List of skus identifying which products are to be queried</param>
    ''' <returns>list of list of objectdescriptors</returns>
    Public Function GetDescription(ByVal productSkus As List(Of String)) As List(Of List(Of nsDBDescriptor))
        Dim DataManagementHandler As DataManagement
        Dim nsNs As New SqlConnection
        Dim nsCmd As New SqlCommand
        Dim nsLst As New List(Of List(Of nsDBDescriptor))
        Dim pTableNames As New List(Of String)
        Dim nsdr As SqlDataReader
        Dim iIndex As Integer
        Dim sku As String
        Dim product As NetSim.Data.Product
        Dim mProduct As NetSim.Data.Product
        Dim mLp As NetSim.Data.LabPack
        Dim td As nsDBDescriptor
        Dim mProduct1 As NetSim.Data.Product
        Dim mLp1 As NetSim.Data.LabPack
        Dim s As Section
        Dim mProduct2 As NetSim.Data.Product
        Dim mLp2 As NetSim.Data.LabPack
        Dim mS2 As Section
        Dim mL As NetSim.Data.Lab
        Dim mProduct3 As NetSim.Data.Product
        Dim mLp3 As NetSim.Data.LabPack
        Dim mS3 As Section
        Dim mL3 As Lab
        Dim f As NetSim.Data.LabFile
        Dim mProduct4 As NetSim.Data.Product
        Dim mLp4 As NetSim.Data.LabPack
        Dim mS4 As Section
        Dim mL4 As Lab
        Dim c As NetSim.Data.Curriculum

        ' Get list of table names
        pTableNames.Add("Products")
        pTableNames.Add("LabPacks")
        pTableNames.Add("Sections")
        pTableNames.Add("Labs")
        pTableNames.Add("Files")

        Try
            Try
                ' A failure to create the handler is rethrown to the outer Catch, which raises
                ' ServerSyncError and returns an empty list.
                DataManagementHandler = New DataManagement(_ServerConnectionString, DataManagement.RDBMS_Enum.SQL_Server)
            Catch ex As Exception
                Throw
            End Try

                ' Create list of product descriptors
                For iIndex = 0 To _TableNames.Count - 1

                    ' One descriptor list is created per configured table, in _TableNames order.
                    nsLst.Add(New List(Of nsDBDescriptor))

               ' GetProductBySku is called again for every table and every sku. Each case walks
               ' the product graph on its own.
               For Each sku In productSkus

                    ' Scratch list for this sku. It is sorted and merged into the table's list at
                    ' the end of each case.
                    Dim cachedDescriptorObjects As List(Of nsDBDescriptor) = New List(Of nsDBDescriptor)

                    ' A configured name that matches none of the cases exactly keeps an empty
                    ' list.
                    Select Case _TableNames(iIndex)

                        Case "Products"
                            product = DataManagementHandler.GetProductBySku(sku)
                            ' Products adds one descriptor per sku directly, without the Contains
                            ' check the other cases use.
                            nsLst(iIndex).Add(New nsDBDescriptor(product.ID, product.ModifiedUtc))

                        Case "LabPacks"
                            mProduct = DataManagementHandler.GetProductBySku(sku)
                            ' SqlGuid compares GUIDs the way SQL Server does, with the last six
                            ' bytes most significant. This ordering can differ from
                            ' Guid.CompareTo.
                            For Each mLp In From lpf In mProduct.LabPacks Order By New SqlGuid(lpf.ID)
                                cachedDescriptorObjects.Add(New nsDBDescriptor(mLp.ID, mLp.ModifiedUtc))
                            Next
                            For Each td In From fnsdbd In cachedDescriptorObjects Order By New SqlGuid(fnsdbd.ID)
                                ' Contains relies on nsDBDescriptor's Equals. An entry judged
                                ' equal to one already merged from an earlier sku is not added
                                ' again.
                                If Not nsLst(iIndex).Contains(td) Then
                                    nsLst(iIndex).Add(td)
                                End If
                            Next

                        Case "Sections"
                            mProduct1 = DataManagementHandler.GetProductBySku(sku)
                            For Each mLp1 In From lpf In mProduct1.LabPacks Order By New SqlGuid(lpf.ID)
                                ' Collects the sections of every lab pack of the product, so a
                                ' section reached through two lab packs appears twice in the
                                ' scratch list before the merge.
                                For Each s In From sf In mLp1.Sections Order By New SqlGuid(sf.ID)
                                    cachedDescriptorObjects.Add(New nsDBDescriptor(s.ID, s.ModifiedUtc))
                                Next
                            Next
                            For Each td In From fnsdbd In cachedDescriptorObjects Order By New SqlGuid(fnsdbd.ID)
                                If Not nsLst(iIndex).Contains(td) Then
                                    nsLst(iIndex).Add(td)
                                End If
                            Next

                        Case "Labs"
                            mProduct2 = DataManagementHandler.GetProductBySku(sku)
                            For Each mLp2 In From lpf In mProduct2.LabPacks Order By New SqlGuid(lpf.ID)
                                For Each mS2 In From sf In mLp2.Sections Order By New SqlGuid(sf.ID)
                                    For Each mL In From lf In mS2.Labs Order By New SqlGuid(lf.ID)
                                        cachedDescriptorObjects.Add(New nsDBDescriptor(mL.ID, mL.ModifiedUtc))
                                    Next
                                Next
                            Next
                            For Each td In From fnsdbd In cachedDescriptorObjects Order By New SqlGuid(fnsdbd.ID)
                                If Not nsLst(iIndex).Contains(td) Then
                                    nsLst(iIndex).Add(td)
                                End If
                            Next

                        Case "Files"
                            mProduct3 = DataManagementHandler.GetProductBySku(sku)
                            For Each mLp3 In From lpf In mProduct3.LabPacks Order By New SqlGuid(lpf.ID)
                                For Each mS3 In From sf In mLp3.Sections Order By New SqlGuid(sf.ID)
                                    For Each mL3 In From lf In mS3.Labs Order By New SqlGuid(lf.ID)
                                        For Each f In From ff In mL3.LabFiles Order By New SqlGuid(ff.ID)
                                            cachedDescriptorObjects.Add(New nsDBDescriptor(f.ID, f.ModifiedUtc))
                                        Next
                                    Next
                                Next
                            Next
                            For Each td In From fnsdbd In cachedDescriptorObjects Order By New SqlGuid(fnsdbd.ID)
                                If Not nsLst(iIndex).Contains(td) Then
                                    nsLst(iIndex).Add(td)
                                End If
                            Next

                        Case "Curriculums"
                            mProduct4 = DataManagementHandler.GetProductBySku(sku)
                            For Each mLp4 In From lpf In mProduct4.LabPacks Order By New SqlGuid(lpf.ID)
                                For Each mS4 In From sf In mLp4.Sections Order By New SqlGuid(sf.ID)
                                    For Each mL4 In From lf In mS4.Labs Order By New SqlGuid(lf.ID)

                                        ' Curricula are enumerated in their own order here; the
                                        ' ordering comes from the sort before merging and the
                                        ' final sort at the end.
                                        For Each c In mL4.Curricula

                                            cachedDescriptorObjects.Add(New nsDBDescriptor(c.ID, c.ModifiedUtc))

                                        Next
                                    Next
                                Next
                            Next
                            For Each td In From fnsdbd In cachedDescriptorObjects Order By New SqlGuid(fnsdbd.ID)
                                If Not nsLst(iIndex).Contains(td) Then
                                    nsLst(iIndex).Add(td)
                                End If
                            Next


                        Case "SectionLabs"
                            ' A new connection and command are created for each sku in this case.
                            ' Reassigning nsNs also means the outer Finally closes the most recent
                            ' one.
                            nsNs = New SqlConnection
                            nsCmd = New SqlCommand
                            Dim productX As NetSim.Data.Product
                            Dim lpX As NetSim.Data.LabPack
                            Dim sx As NetSim.Data.Section


                            Try
                                nsNs.ConnectionString = _ServerConnectionString
                                nsNs.Open()
                                nsCmd.Connection = nsNs
                                nsCmd.CommandType = CommandType.Text
                                ' The parameter is declared once as a uniqueidentifier, and its
                                ' value is replaced for each section below.
                                nsCmd.Parameters.Add("@tempsectionid", SqlDbType.UniqueIdentifier, 16)
                            Catch ex As Exception
                                ' When opening fails, the event is raised and the state check
                                ' below skips this sku for this table. The loop then continues
                                ' with the next sku.
                                RaiseEvent ServerSyncError("Could not initialize db connection: " + ex.ToString)
                            End Try

                            If nsNs.State = ConnectionState.Open Then

                                productX = DataManagementHandler.GetProductBySku(sku)

                                For Each lpX In From lpf In productX.LabPacks Order By New SqlGuid(lpf.ID)
                                    For Each sx In From sf In lpX.Sections Order By New SqlGuid(sf.ID)
                                        nsCmd.CommandText = "select id, modifiedutc from " + _TableNames(iIndex) + " where sectionid=@tempsectionid"
                                        ' Each section's ID is bound in turn, so there is one
                                        ' query per section.
                                        nsCmd.Parameters("@tempsectionid").Value = sx.ID


                                        nsdr = nsCmd.ExecuteReader()
                                        While nsdr.Read()
                                            ' Column 0 is read as a Guid and column 1 as an Int32.
                                            ' A column 1 that is not an int makes GetInt32 throw,
                                            ' which ends the whole method through the outer Catch.
                                            cachedDescriptorObjects.Add(New nsDBDescriptor(nsdr.GetGuid(0), nsdr.GetInt32(1)))
                                        End While
                                        ' The reader must be closed before the next ExecuteReader
                                        ' on this command and connection.
                                        nsdr.Close()
                                    Next
                                Next


                                For Each td In From fnsdbd In cachedDescriptorObjects Order By New SqlGuid(fnsdbd.ID)
                                    If Not nsLst(iIndex).Contains(td) Then
                                        nsLst(iIndex).Add(td)
                                    End If
                                Next

                                ' The per-sku connection is closed once its rows have been merged.
                                nsNs.Close()
                            End If

                        Case "LabCurriculums"
                            nsNs = New SqlConnection
                            nsCmd = New SqlCommand
                            Dim productX As NetSim.Data.Product
                            Dim lpX As NetSim.Data.LabPack
                            Dim sx As NetSim.Data.Section
                            Dim lx As NetSim.Data.Lab


                            Try
                                nsNs.ConnectionString = _ServerConnectionString
                                nsNs.Open()
                                nsCmd.Connection = nsNs
                                nsCmd.CommandType = CommandType.Text
                                ' The lab-level counterpart of the section parameter above,
                                ' rebound for every lab.
                                nsCmd.Parameters.Add("@templabid", SqlDbType.UniqueIdentifier, 16)
                            Catch ex As Exception
                                RaiseEvent ServerSyncError("Could not initialize db connection: " + ex.ToString)
                            End Try

                            If nsNs.State = ConnectionState.Open Then

                                productX = DataManagementHandler.GetProductBySku(sku)

                                For Each lpX In From lpf In productX.LabPacks Order By New SqlGuid(lpf.ID)
                                    For Each sx In From sf In lpX.Sections Order By New SqlGuid(sf.ID)
                                        For Each lx In From lf In sx.Labs Order By New SqlGuid(lf.ID)
                                            nsCmd.CommandText = "select id, modifiedutc from " + _TableNames(iIndex) + " where labid=@templabid"
                                            ' Each lab's ID is bound in turn, so there is one
                                            ' query per lab.
                                            nsCmd.Parameters("@templabid").Value = lx.ID


                                            nsdr = nsCmd.ExecuteReader()
                                            While nsdr.Read()
                                                cachedDescriptorObjects.Add(New nsDBDescriptor(nsdr.GetGuid(0), nsdr.GetInt32(1)))
                                            End While
                                            ' Closed before the next lab's query reuses nsCmd on
                                            ' the same connection.
                                            nsdr.Close()
                                        Next
                                    Next
                                Next

                                For Each td In From fnsdbd In cachedDescriptorObjects Order By New SqlGuid(fnsdbd.ID)
                                    If Not nsLst(iIndex).Contains(td) Then
                                        nsLst(iIndex).Add(td)
                                    End If
                                Next

                                ' The per-sku connection is closed once all labs of the product
                                ' have been read.
                                nsNs.Close()
                            End If


                    End Select

                Next

                    ' The final sort by SqlGuid makes the order independent of sku order. OrderBy
                    ' is stable, so entries with equal IDs keep their merge order.
                    nsLst(iIndex) = (From retnsdbd In nsLst(iIndex) Order By New SqlGuid(retnsdbd.ID)).ToList

            Next
        Catch ex As Exception
            ' Lists built so far are returned. Tables that were not reached have no inner list.
            RaiseEvent ServerSyncError(ex.ToString)
        Finally
            nsNs.Close()
            DataManagementHandler = Nothing
        End Try

        Return nsLst

    End Function

    ''' <summary>
    ''' Serialize the given object and return an array of bytes.
    ''' </summary>
    ''' <param name="obj">The object to be serialized</param>
    ''' <returns>bytes</returns>
    Public Function SerializeObjectToBytes(ByVal obj As Object) As Byte()
        ' BinaryFormatter needs obj and everything it references to be serializable. On failure
        ' the event is raised and Nothing is returned.
        Dim binaryFormatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
        Dim memoryStream As New IO.MemoryStream()

        Try
            binaryFormatter.Serialize(memoryStream, obj)
            ' The byte array is produced before the Finally closes the stream.
            Return memoryStream.ToArray
        Catch ex As Exception
            RaiseEvent ServerSyncError(ex.ToString)
            Return Nothing
        Finally
            ' CanRead becomes False once the stream is closed, so a stream is closed only once.
            If memoryStream.CanRead Then
                memoryStream.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Serialize the given object and return a string
    ''' </summary>
    ''' <param name="obj">Object to be serialized</param>
    ''' <returns>string</returns>
    Public Function SerializeObject(ByVal obj As Object) As String
        ' Produces the same bytes as SerializeObjectToBytes, as Base64 text. Unlike the other
        ' serializers, it returns String.Empty on failure without raising ServerSyncError.
        Dim binaryFormatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
        Dim memoryStream As New IO.MemoryStream()
        Dim iStream As New IO.MemoryStream()
        Dim iCnt As Integer = 0
        Dim iHalfSize As Integer = 2
        Dim iByte(iHalfSize) As Byte

        Try
            binaryFormatter.Serialize(memoryStream, obj)

            ' Base64 turns every 3 bytes into 4 characters, so the text is about a third larger
            ' than the bytes. DeserializeObject reverses this encoding.
            Return Convert.ToBase64String(memoryStream.ToArray)
        Catch ex As Exception
            Return String.Empty
        Finally
            If memoryStream.CanRead Then
                memoryStream.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Serializes an array to Base64 text. On failure it raises ServerSyncError and returns
    ''' String.Empty.
    ''' </summary>
    Public Function SerializeObjectArray(ByVal obj As Object()) As String
        Dim binaryFormatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
        Dim memoryStream As New IO.MemoryStream()

        Try
            binaryFormatter.Serialize(memoryStream, obj)
            Return Convert.ToBase64String(memoryStream.ToArray)
        Catch ex As Exception
            RaiseEvent ServerSyncError(ex.ToString)
            Return String.Empty
        Finally
            memoryStream.Close()
        End Try
    End Function

    ''' <summary>
    ''' Create an object from the given string
    ''' </summary>
    ''' <param name="serializedObject">String containing a serialized object</param>
    ''' <returns>Resulting object</returns>
    Public Function DeserializeObject(ByVal serializedObject As String) As Object
        ' Reverses SerializeObject and SerializeObjectArray: the Base64 text is decoded and then
        ' deserialized.
        Dim myFomatter As IFormatter
        Dim objectStream As MemoryStream = Nothing
        Dim myObject As Object

        Try
            ' Text that is not valid Base64 makes FromBase64String throw FormatException. The
            ' Catch below then returns Nothing.
            objectStream = New MemoryStream(Convert.FromBase64String(serializedObject))
            ' During Deserialize, type resolution goes through nsDBSerializationBinder, whose
            ' BindToType decides which types get created.
            myFomatter = New BinaryFormatter() With {.Binder = New nsDBSerializationBinder()}

            myObject = myFomatter.Deserialize(objectStream)
            Return myObject
        Catch ex As Exception
            ' No event is raised here, so a failure and a serialized Nothing look the same to the
            ' caller.
            Return Nothing
        Finally
            ' objectStream is still Nothing when the Base64 decoding threw before the stream was
            ' created.
            If Not objectStream Is Nothing Then
                objectStream.Close()
            End If
        End Try
    End Function
End Class
