' Helpers for loading lab files from disk. ReturnNewFile reads a path into a SimFile named after
' the file and stamps it with the file's last write time through GetUnixTimestamp.
' ReturnNetworkConfigurationDeviceCount reads the device count from the first line of a
' configuration file. ByteArraysEqual backs the change check when file data is assigned.
Imports System.IO

Public Module Common

    Enum MarkedOperationType
        None = 0
        Delete = 1
        Insert = 2
        Update = 3
    End Enum

    ''' <summary>
    ''' Compares contents rather than identity. The same reference, including two Nothing values, is
    ''' equal, and one Nothing is not; otherwise the lengths and then each byte must match.
    ''' </summary>
    Public Function ByteArraysEqual(ByRef first() As Byte, ByRef second() As Byte) As Boolean

        If first Is second Then
            Return True
        End If
        If first Is Nothing OrElse second Is Nothing Then
            Return False
        End If

        If first.Length <> second.Length Then
            Return False
        End If

        Dim index As Integer = 0
        Dim last As Integer = first.Length - 1
        For index = 0 To last
            If first(index) <> second(index) Then
                Return False
            End If
        Next

        Return True
    End Function

    ''' <summary>
    ''' Returns whole seconds from 1970-01-01 UTC. A date whose Kind is not Utc is read as local time
    ''' and converted to UTC first. Results outside the Int32 range throw OverflowException.
    ''' </summary>
    Public Function GetUnixTimestamp(ByVal pDate As DateTime) As Integer
        Dim myShortDate As Date = pDate.ToUniversalTime
        Dim start As Date = New DateTime(1970, 1, 1, 0, 0, 0, 0, DateTimeKind.Utc)
        Dim diff As TimeSpan = myShortDate - start
        ' CType rounds to the nearest integer with ties to even, so 10.5 seconds gives 10 and 11.5
        ' gives 12.
        Return CType((diff.TotalSeconds), Integer)
    End Function

    ''' <summary>
    ''' Any failure reading the file or its timestamp is swallowed and yields Nothing.
    ''' </summary>
    Public Function ReturnNewFile(ByVal pFilePath As String, ByVal pFileType As FileType) As SimFile
        Try
            Return New SimFile(Path.GetFileNameWithoutExtension(pFilePath), _
                               File.ReadAllBytes(pFilePath), _
                               pFileType, _
                               GetUnixTimestamp(File.GetLastWriteTimeUtc(pFilePath)))
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    Public Function ReturnNetworkConfigurationDeviceCount(ByVal pFilePath As String) As Integer
        If File.Exists(pFilePath) Then
            Dim doc() As String = File.ReadAllLines(pFilePath)
            ' Only a first line starting with these 17 characters counts. Its first 19 characters
            ' are dropped and the rest is trimmed, so a 20-character line keeps only its last
            ' character. A non-numeric remainder gives 0, and a missing file falls through to the
            ' function's default return of 0.
            If doc.Length > 0 AndAlso Left(doc(0), 17) = "Number of Devices" Then
                Dim temp As String = Trim(Right(doc(0), Math.Max(Len(doc(0)) - 19, 0)))
                If IsNumeric(temp) Then
                    Return CType(temp, Integer)
                Else
                    Return 0
                End If
            Else
                Return 0
            End If
        End If
    End Function

End Module
