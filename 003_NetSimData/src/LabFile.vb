''' <summary>
''' Wraps one file entity of a lab and passes each property straight through to it. The Entity
''' property hands that entity to Lab, which attaches it to or detaches it from a lab's Files
''' collection. The widening conversion turns a LabFile into a SimFile by copying its name, data,
''' ordinal, type and modified time.
''' </summary>
Public Class LabFile
    Implements IFile

    Private mEntity As Entities.File

#Region "Properties"
    Public ReadOnly Property ID As Guid
        Get
            Return mEntity.ID
        End Get
    End Property

    Public Property Data As Byte() Implements IFile.Data
        Get
            Return mEntity.Data
        End Get
        Set(value As Byte())
            ' Writes only when Common.ByteArraysEqual reports a difference, and then keeps Size
            ' equal to the new array's length.
            If Not Common.ByteArraysEqual(mEntity.Data, value) Then
                mEntity.Data = value
                mEntity.Size = value.Count
            End If
        End Set
    End Property

    Public Property Name As String Implements IFile.Name
        Get
            Return mEntity.Name
        End Get
        Set(value As String)
            mEntity.Name = value
        End Set
    End Property

    Property Ordinal As Integer Implements IFile.Ordinal
        Get

            Return mEntity.Ordinal
        End Get
        Set(value As Integer)
            mEntity.Ordinal = value
        End Set
    End Property
    Public ReadOnly Property Size As Integer Implements IFile.Size
        Get
            Return mEntity.Size

        End Get
    End Property
    Public Property Type As FileType Implements IFile.Type
        Get
            ' The entity stores the type in a form that needs a cast back to the FileType enum.
            Return CType(mEntity.FileType, FileType)
        End Get
        Set(value As FileType)
            mEntity.FileType = value
        End Set
    End Property
    Public Property ModifiedUtc As Integer
        Get
            Return mEntity.ModifiedUtc
        End Get
        Set(value As Integer)
            mEntity.ModifiedUtc = value
        End Set
    End Property

    Friend ReadOnly Property Entity As Entities.File
        Get
            Return mEntity
        End Get
    End Property


#End Region

#Region "Constructors"
    Friend Sub New()

    End Sub

    Friend Sub New(pEntity As Entities.File)
        If pEntity Is Nothing Then Throw New ArgumentNullException("pEntity")
        mEntity = pEntity
    End Sub
#End Region

#Region "Conversions"
    Public Shared Widening Operator CType(ByVal pLabFIle As LabFile) As SimFile
        ' A Nothing LabFile converts to Nothing. Being Widening, the conversion also applies
        ' implicitly wherever a SimFile is expected.
        Dim tmpFile As SimFile = Nothing
        If pLabFIle IsNot Nothing Then
            tmpFile = New SimFile
            tmpFile.Name = pLabFIle.Name
            tmpFile.Data = pLabFIle.Data
            tmpFile.Ordinal = pLabFIle.Ordinal
            tmpFile.Type = pLabFIle.Type
            tmpFile.ModifiedUtc = pLabFIle.ModifiedUtc
        End If
        Return tmpFile
    End Operator
#End Region
End Class
