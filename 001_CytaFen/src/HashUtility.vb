Imports System.IO
Imports System.Security.Cryptography

''' <summary>Hashes of the command set, to check it against its licence and the service.</summary>
Public Class HashUtility
    Public Enum HashAlgorithmEnum
        MD5 = 1
        SHA1 = 2
    End Enum

    Public Shared Function ComputeHash(ByVal pathToFile As String, ByVal algorithm As HashAlgorithmEnum) As Byte()
        Using h As HashAlgorithm = If(algorithm = HashAlgorithmEnum.MD5, CType(MD5.Create(), HashAlgorithm), SHA1.Create())
            Using s As FileStream = File.OpenRead(pathToFile)
                Return h.ComputeHash(s)
            End Using
        End Using
    End Function

    ''' <summary>Equal when both are given and hold the same bytes.</summary>
    Public Shared Function CompareHashes(ByVal hash1() As Byte, ByVal hash2() As Byte) As Boolean
        If hash1 Is Nothing OrElse hash2 Is Nothing OrElse hash1.Length <> hash2.Length Then Return False
        For i As Integer = 0 To hash1.Length - 1
            If hash1(i) <> hash2(i) Then Return False
        Next
        Return True
    End Function
End Class

''' <summary>The hash algorithm as the updater names it; values as HashUtility.HashAlgorithmEnum.</summary>
Public Enum HashAlgoEnum
    MD5 = HashUtility.HashAlgorithmEnum.MD5
    SHA1 = HashUtility.HashAlgorithmEnum.SHA1
End Enum
