Imports System
Imports System.IO
Imports System.Xml.Serialization
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Runtime.InteropServices

''' <summary>
''' Bridges COM callers to the reporting and access web services and keeps a local encrypted
''' activity file. logLicenseActivity appends entries to that file, and sendReportToService later
''' uploads the file's bytes and can delete it once the service accepts them. Errors raised inside
''' the Try blocks are logged and turned into a False, Nothing or -2 result rather than rethrown.
''' </summary>
<ComClass(LicenseServerReporting.ClassId, LicenseServerReporting.InterfaceId, LicenseServerReporting.EventsId)> _
Public Class LicenseServerReporting
#Region "COM GUIDs"
    Public Const ClassId As String = "8DEB9DAD-F1FE-4918-88E6-1CBA46C56A51"
    Public Const InterfaceId As String = "1A912E1A-AC61-42DA-AA56-9097B5733F44"
    Public Const EventsId As String = "80E7714D-BDDE-4DD0-8863-CA43D7C41A04"
#End Region

    ''' <summary>
    ''' Per-instance logger that receives the exception text caught by the methods below.
    ''' </summary>
    Dim log As New debugLogger
    Dim byteIV() As Byte = {&H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0}
    ''' <summary>
    ''' Key passed to every Encryption call here that takes one: decrypting and re-encrypting the
    ''' activity file in logLicenseActivity, and decryptSerializedBytes. All of these must keep
    ''' using the same value.
    ''' </summary>
    Dim XmlEncryptionKey() As Byte = {&H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0}

    ''' <summary>
    ''' Uploads the file's bytes as stored, with no decryption here, through
    ''' submitLicenseServerResults. Only a return value of 1 counts as success, and only then is the
    ''' file deleted, and only when deleteFileIfSuccess is True. A missing file, any other return
    ''' value or an exception gives False and leaves the file in place, so a later call can resend
    ''' it.
    ''' </summary>
    Public Function sendReportToService(ByVal pathToXmlFile As String, Optional ByVal deleteFileIfSuccess As Boolean = True) As Boolean
        ' Send to webservice
        If Not IO.File.Exists(pathToXmlFile) Then
            Return False
        End If
        Try
            Dim ls As New netsimReportingLocal.NetsimReporting()
            Dim reportBytes() As Byte
            ' VB array bounds are inclusive, so this buffer holds 2049 bytes. A 5000-byte file is
            ' read as 2049, 2049 and 902 bytes; the next Read then returns 0 and the loop exits.
            Dim MyByteArray(2048) As Byte
            Dim bytesread As Integer = 0
            Dim MemStream As New System.IO.MemoryStream
            Dim s As New System.IO.FileStream(pathToXmlFile, System.IO.FileMode.Open)

            While True
                bytesread = s.Read(MyByteArray, 0, MyByteArray.Length)
                If bytesread > 0 Then
                    MemStream.Write(MyByteArray, 0, bytesread)
                Else
                    Exit While
                End If
            End While
            s.Close()
            MemStream.Seek(0, IO.SeekOrigin.Begin)
            reportBytes = MemStream.ToArray()


            Dim returnValue As Integer = ls.submitLicenseServerResults("", "", reportBytes)

            log.debug("Value returned from submitlicenseserverresults: " & returnValue)
            If returnValue = 1 Then
                If deleteFileIfSuccess Then
                    log.debug("about to delete file " & pathToXmlFile)
                    ' Deletion comes only after the service accepted the bytes, so a rejected or
                    ' failed upload never removes the report.
                    IO.File.Delete(pathToXmlFile)
                End If
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            log.debug("Problem sending file to server -- " & ex.ToString())
            Return False
        End Try
    End Function

    ' Only methods below are for reading and writing files (serialization) and encrypting/decrypting.  The webservice will manage all security concerns.

    Public Function logLicenseActivity(ByVal pathToXmlFile As String, ByVal corporateCode As String, ByVal username As String, ByVal ipAddress As String, ByRef secondsConnected As Integer, ByVal dateTimeDisconnected As String, ByVal daysUntilCorpExpires As Integer, ByVal daysUntilUserExpires As Integer) As Boolean
        ' Add license activity to to the XML file.  Encrypt and save to hard disk for service to send (thread potentially)
        Try
            ' The file on disk holds the encrypted binary report. The method decrypts and
            ' deserializes it, appends one licenseInfoType entry, binary-serializes the whole
            ' report back to the same path, and then overwrites that plain form with encryptFile's
            ' result. A missing or undeserializable file starts a new report, which replaces the
            ' old contents. A failure returns False; if it comes before serialize, this method has
            ' not yet written to the file.
            log.info("log license activity")

            Dim licenseActivity As LicenseServerReportType
            Dim bytesFromFile() As Byte
            Dim encryptXML As New Encryption
            Dim LicenseInfo As New licenseInfoType
            If IO.File.Exists(pathToXmlFile) Then
                ' Decrypt
                bytesFromFile = encryptXML.getDecryptedBytes(pathToXmlFile, XmlEncryptionKey)
                ' The Object result is converted implicitly. A Nothing result falls through to the
                ' new report below; that happens for null input or for a stream that was corrupt
                ' or named a type the binder rejects.
                licenseActivity = deserialize(bytesFromFile)
            End If
            If licenseActivity Is Nothing Then
                licenseActivity = New LicenseServerReportType
            End If
            ' Corporate fields are overwritten on every call, so the report keeps only the latest
            ' values, while licenseInfo gains one entry per call.
            licenseActivity.corporateCode = corporateCode
            licenseActivity.daysUntilCorpExpires = daysUntilCorpExpires
            With LicenseInfo
                ' DateTime.Parse uses the current culture and throws FormatException on text it
                ' cannot read. That ends the call with False before anything is written.
                .dateTimeDisconnected = DateTime.Parse(dateTimeDisconnected)
                .daysUntilExpires = daysUntilUserExpires
                .ipAddress = ipAddress
                .username = username
                ' The Integer widens into the Long field; although secondsConnected is ByRef, it
                ' is only read here.
                .secondsConnected = secondsConnected
            End With
            licenseActivity.licenseInfo.Add(LicenseInfo)

            ' The plain binary form must be on disk first because encryptFile is given this path,
            ' not the bytes.
            serialize(licenseActivity, pathToXmlFile)

            Dim allBytes() As Byte
            allBytes = encryptXML.encryptFile(pathToXmlFile, "", XmlEncryptionKey)
            ' FileMode.Create truncates the file, so the encrypted bytes fully replace the plain
            ' form just written instead of being added after it.
            Dim s As New System.IO.FileStream(pathToXmlFile, System.IO.FileMode.Create)
            s.Write(allBytes, 0, allBytes.Length)
            s.Close()
            Return True

        Catch ex As Exception
            log.info("Something bad happened... " & ex.ToString())
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the deserialized graph, or Nothing when the input is Nothing or when Deserialize
    ''' throws. In the second case the Catch only logs and the function ends without a Return.
    ''' </summary>
    Public Function deserialize(ByVal serializedBytes() As Byte) As Object
        If serializedBytes Is Nothing Then
            log.info("serializedBytes is nothing")
            Return Nothing
        End If
        Dim formatter As New BinaryFormatter()
        ' ReportTypeBinder makes Deserialize throw for any type other than the report, entry and
        ' ArrayList types, and the Catch below absorbs that exception.
        formatter.Binder = New ReportTypeBinder()
        Dim obj As Object
        Dim MemStream As New IO.MemoryStream(serializedBytes)
        obj = New Object()
        Try
            obj = formatter.Deserialize(MemStream)
            Return obj
        Catch ex As Exception
            log.info(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Reads a binary report straight from a file through the reader's underlying stream. The
    ''' Finally closes the reader on both paths, and a failure yields Nothing, as in the byte-array
    ''' overload.
    ''' </summary>
    Public Function deserialize(ByVal pathToXmlFile As String) As Object
        Dim formatter As New BinaryFormatter
        formatter.Binder = New ReportTypeBinder()
        Dim obj As Object
        Dim strmReader As New StreamReader(pathToXmlFile)
        obj = New Object()
        Try
            obj = formatter.Deserialize(strmReader.BaseStream)
            strmReader.Close()
            Return obj
        Catch ex As Exception
            log.info(ex.Message)
        Finally
            strmReader.Close()
        End Try
    End Function

    Public Function serialize(ByVal obj As Object, ByVal pathToXmlFile As String) As Boolean
        ' IMPORTANT:
        '   Only common serializable classes/objects can be used with this function!!!
        '
        ' For serialization to work with .net framework 1.1
        '       no enumerator objects (key/value pairs)
        ' .net framework 2.0 and up and no such limitations

        ' XmlSerializer : Only public classes/properties will be serialized

        Dim serializer As New XmlSerializer(GetType(LicenseServerReportType))

        ' FileMode.Create empties any existing file before Serialize writes, so afterwards the
        ' path holds only this object's binary form, which the deserialize overloads can read
        ' back.
        Dim strmWriter As New FileStream(pathToXmlFile, FileMode.Create)
        Dim formatter As New BinaryFormatter()
        Try
            ' Every object reachable from obj must be serializable; LicenseServerReportType,
            ' licenseInfoType and their ArrayList all are.
            formatter.Serialize(strmWriter, obj)
            strmWriter.Close()
        Catch ex As Exception
            log.info(ex.Message)
        Finally
            strmWriter.Close()
        End Try
    End Function

    ''' <summary>
    ''' Decrypts with XmlEncryptionKey, the same key logLicenseActivity applies to the activity
    ''' file.
    ''' </summary>
    Public Function decryptSerializedBytes(ByVal encryptedBytes() As Byte) As Byte()
        Dim encryptXML As New Encryption
        Return encryptXML.decryptBytes(encryptedBytes, XmlEncryptionKey)
    End Function

    Public Function logCorpCode(ByVal pathToLogFile As String, ByVal corpCode As String) As Boolean
        ' Saves the corp code to the "log" file.

        Try
            Dim encryptedCode As String
            Dim encryptCode As New Encryption
            Dim w As IO.StreamWriter
            ' returnCorpCode runs this same SimpleCrypt call over the stored text to get the code
            ' back, so both methods must keep using the same routine.
            encryptedCode = encryptCode.SimpleCrypt(corpCode)
            ' Append is False, so each call replaces the file and only the latest code is kept.
            w = New IO.StreamWriter(pathToLogFile, False)
            w.Write(encryptedCode)
            w.Close()
            Return True
        Catch ex As Exception
            log.debug("Problem logging corporate code." & ex.ToString())
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads the whole file and passes it through SimpleCrypt again, mirroring logCorpCode. On any
    ''' error, such as a missing file, the Catch only logs and the function returns Nothing.
    ''' </summary>
    Public Function returnCorpCode(ByVal pathToLogFile As String) As String
        Try
            Dim r As IO.StreamReader
            Dim encryptedCode As String
            Dim encryptCode As New Encryption
            r = New IO.StreamReader(pathToLogFile)
            encryptedCode = r.ReadToEnd()
            r.Close()
            Return encryptCode.SimpleCrypt(encryptedCode)
        Catch ex As Exception
            log.debug("Problem returning corpCode from file -- " & ex.ToString())
        End Try

    End Function

    ''' <summary>
    ''' The service takes username, password and corpcode in that order, which differs from this
    ''' method's parameter order. Only a status of 6 yields True; any other status or an exception
    ''' yields False. This method only logs the signal and stops nothing itself.
    ''' </summary>
    Public Function shutdownLicenseServer(ByVal corpcode As String, ByVal username As String, ByVal password As String) As Boolean

        Try
            Dim shutdownStatus As Integer
            Dim ls As New netsimReportingLocal.NetsimReporting()
            shutdownStatus = ls.shutdownLicenseServer(username, password, corpcode)
            log.debug("webservice.shutdownLicenseServer = " & shutdownStatus)
            If shutdownStatus = 6 Then
                ' Tell the service to stop.
                log.info("sending signal to shutdown license server")
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            log.debug("Error retrieving shutdown signal" & ex.ToString())
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Downloads the license bytes and writes them to pathToFile, replacing any existing file. A
    ''' result shorter than 2 bytes is rejected before the file is touched. A Nothing result throws
    ''' on Length and is caught, which also gives False.
    ''' </summary>
    Public Function retrieveUserLicenseFile(ByVal pathToFile As String, ByVal corpCode As String, ByVal userName As String, ByVal password As String) As Boolean
        Dim licenseFile() As Byte
        Dim ls As New netsimReportingLocal.NetsimReporting()
        Try
            log.debug("username = " & userName & ", corpcode = " & corpCode)
            licenseFile = ls.retrieveUserLicenseFile(userName, password, corpCode)
            If licenseFile.Length < 2 Then
                log.debug("License file is corrupt or empty")
                Return False
            End If
            Dim os As New FileStream(pathToFile, System.IO.FileMode.Create)
            os.Write(licenseFile, 0, licenseFile.Length)
            os.Close()
            Return True
        Catch ex As Exception
            log.debug("Error retrieving user license file from server. " & ex.ToString())
            Return False
        End Try

    End Function

    Public Function uploadUserLicensesFile(ByVal pathToFile As String, ByVal corpCode As String, ByVal username As String, ByVal password As String) As Boolean
        ' This method uploads a user licenses file.
        If Not IO.File.Exists(pathToFile) Then
            log.debug(pathToFile & " not found.")
            Return False
        End If
        ' In VB, Nothing = "" is True, so a null corporate code is rejected here as well.
        If corpCode = "" Then
            log.debug("invalid corporate code submitted.")
            Return False
        End If

        Try
            Dim ls As New netsimReportingLocal.NetsimReporting()
            Dim s As New System.IO.FileStream(pathToFile, System.IO.FileMode.Open)
            Dim reportBytes() As Byte
            ' The same 2049-byte chunked read as in sendReportToService.
            Dim MyByteArray(2048) As Byte
            Dim bytesread As Integer = 0
            Dim MemStream As New System.IO.MemoryStream

            While True
                bytesread = s.Read(MyByteArray, 0, MyByteArray.Length)
                If bytesread > 0 Then
                    MemStream.Write(MyByteArray, 0, bytesread)
                Else
                    Exit While
                End If
            End While
            s.Close()
            MemStream.Seek(0, IO.SeekOrigin.Begin)
            reportBytes = MemStream.ToArray()


            ' Only a result of 1 returns True. Any other value is logged and the function then
            ' ends without a Return, which yields False for a Boolean.
            Dim result As Integer = ls.submitUserLicenseFile("", "", corpCode, reportBytes)
            If result = 1 Then
                Return True
            Else
                log.info("bad result from webservice.submituserlicensefile: " & result)
            End If


        Catch ex As Exception
            log.debug("Error uploading user license file. " & ex.ToString())
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Passes the service's integer through unchanged. The log messages treat -1 as an unknown
    ''' account and 0 as not purchased, and this method adds -2 for an exception, so callers must
    ''' tell these values apart from the others.
    ''' </summary>
    Public Function customerPurchasedProduct(ByVal productID As String, ByVal userName As String, ByVal password As String) As Integer
        Dim u As New netsimAccessLocal.NetsimAccess
        Try
            Dim result As Integer = u.customerPurchasedProduct(productID, userName, password)
            If result = -1 Then
                log.info(userName & " -- customer account not found)")
            ElseIf result = 0 Then
                log.info("customer " & userName & " has not purchased product " & productID)
            End If
            Return result
        Catch ex As Exception
            log.debug(ex.Message)
            Return -2
        End Try

    End Function

    ''' <summary>
    ''' Limits BinaryFormatter to the three types a stored report contains. It matches on full type
    ''' name and ignores the assembly name. Any other type throws SerializationException, which both
    ''' deserialize overloads catch and turn into Nothing. A new field of another class type in
    ''' either report class needs a matching line here before files holding it can load.
    ''' </summary>
    Private Class ReportTypeBinder
        Inherits SerializationBinder

        Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
            If typeName = GetType(LicenseServerReportType).FullName Then Return GetType(LicenseServerReportType)
            If typeName = GetType(licenseInfoType).FullName Then Return GetType(licenseInfoType)
            If typeName = GetType(System.Collections.ArrayList).FullName Then Return GetType(System.Collections.ArrayList)
            Throw New SerializationException("Type not allowed: " & typeName)
        End Function
    End Class

End Class

''' <summary>
''' Binary-serialized root of the activity file. licenseInfo is an untyped ArrayList that
''' logLicenseActivity fills with licenseInfoType entries, one per call.
''' </summary>
<Serializable()> _
Public Class LicenseServerReportType
    Public corporateCode As String
    ''' <summary>
    ''' Declared as String, although logLicenseActivity assigns an Integer, which converts to its
    ''' decimal text, so 30 is stored as "30".
    ''' </summary>
    Public daysUntilCorpExpires As String
    Public licenseInfo As New System.Collections.ArrayList()

End Class

''' <summary>
''' One connection record, added per logLicenseActivity call. secondsConnected is a Long, while the
''' caller supplies an Integer.
''' </summary>
<Serializable()> _
Public Class licenseInfoType
    Public ipAddress As String
    Public username As String
    Public secondsConnected As Long
    Public dateTimeDisconnected As DateTime
    Public daysUntilExpires As Integer
End Class
