' A StringWriter whose Encoding property reports the encoding passed to its constructor instead of
' the base class default.
Imports System.IO
Imports System.Text

Public Class StringWriterWithEncoding
    Inherits StringWriter

    Private _encoding As Encoding

    Public Sub New(encoding As Encoding)
        _encoding = encoding
    End Sub

    Public Overrides ReadOnly Property Encoding() As Encoding
        Get
            Return _encoding
        End Get
    End Property
End Class
