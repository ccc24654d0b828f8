' Collects paths to a lab's files on disk and turns them into a new stored lab. Callers set Name,
' Topology, Document, Completed and, optionally, Loading. The Is*Valid methods check each value
' and record a reason on failure, and GetErrors gathers those reasons. Build reads every file into
' a SimFile and finds the numbered router files beside each network configuration. It then asks
' the data manager for a new lab, attaches the files and saves, after which the new lab's ID and
' device count are exposed.
Imports System.IO

Public Class LegacyLabBuilder

#Region "FIELDS"

    ''' <summary>
    ''' Supplied at construction and required; Build uses it to create the lab, wrap the files and
    ''' save.
    ''' </summary>
    Private mDataManager As DataManagement

#End Region

#Region "PROPERTIES"

    Private mID As Guid
    ''' <summary>
    ''' Set by Build from the completed configuration's device count, not the loading one, and zero
    ''' until Build runs.
    ''' </summary>
    Private mDeviceCount As Integer

    Public Property Completed As String
    Public Property Loading As String
    Public Property Topology As String
    Public Property Name As String
    Public Property Document As String

#End Region

#Region "CTOR"

    Friend Sub New(ByVal pDataManager As DataManagement)
        If pDataManager Is Nothing Then Throw New ArgumentNullException("pDataManager")
        mDataManager = pDataManager
    End Sub

#End Region

#Region "RETURNS"

    Public ReadOnly Property ID As Guid
        Get
            Return mID
        End Get
    End Property

    Public ReadOnly Property DeviceCount As Integer
        Get
            Return mDeviceCount
        End Get
    End Property

#End Region

#Region "METHODS"

    ''' <summary>
    ''' Returns one entry per check in a fixed order, with Nothing for any check that has not
    ''' failed. Reasons are set only on failure and never cleared, so the validators must run first,
    ''' and a reason stays even after its value is corrected.
    ''' </summary>
    Public Function GetErrors() As List(Of String)
        Dim errors As New List(Of String)
        errors.Add(Me.InvalidCompletedReason)
        errors.Add(Me.InvalidDocumentReasons)
        errors.Add(Me.InvalidLoadingReason)
        errors.Add(Me.InvalidNameReason)
        errors.Add(Me.InvalidTopologyReason)
        Return errors
    End Function

    ''' <summary>
    ''' Stops at the first failing check, so this call refreshes only that check's reason.
    ''' </summary>
    Public Function IsLabValid() As Boolean
        If Not Me.IsCompletedValid Then Return False
        If Not Me.IsDocumentValid Then Return False
        If Not Me.IsLoadingValid Then Return False
        If Not Me.IsNameValid Then Return False
        If Not Me.IsTopologyValid Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Build runs no validator itself. Any exception, whether from reading files or from the data
    ''' manager, is swallowed and reported only as False.
    ''' </summary>
    Public Function Build() As Boolean
        Try
            ' RETURN FILE OBJECTS
            Dim _topology As SimFile = NetSim.Data.Common.ReturnNewFile(Me.Topology, NetSim.Data.FileType.Topology)
            Dim _nwc As SimFile = NetSim.Data.Common.ReturnNewFile(Me.Completed, NetSim.Data.FileType.GradingNWC)
            ' RETURN COMPLETED RTR FILE OBJECTS
            Dim _rtrs As New List(Of SimFile)
            Dim rtr As SimFile = Nothing
            Dim totalRouters As Integer = Common.ReturnNetworkConfigurationDeviceCount(Me.Completed)
            mDeviceCount = totalRouters
            Dim filePath As String
            ' Router files are looked up by number beside the configuration: for labs\x.nwc with a
            ' count of 2 it tries labs\x1.rtr and labs\x2.rtr. Missing numbers are skipped, which
            ' leaves gaps in the ordinals.
            For index As Integer = 1 To totalRouters
                filePath = Path.GetDirectoryName(Completed) & Path.DirectorySeparatorChar & Path.GetFileNameWithoutExtension(Completed) & index & ".rtr"
                If File.Exists(filePath) Then
                    rtr = Common.ReturnNewFile(filePath, NetSim.Data.FileType.GradingRTR)
                    ' Ordinals are zero-based, so x3.rtr gets 2. A Nothing from ReturnNewFile
                    ' makes this assignment throw, and the Catch turns that into False.
                    rtr.Ordinal = index - 1
                    _rtrs.Add(rtr)
                End If
            Next
            ' RETURN LOADING CONFIGURATION
            Dim _tnwc As SimFile = Nothing
            Dim _trtrs As List(Of SimFile) = Nothing
            ' Loading is optional; without it the loading file and list stay Nothing and are never
            ' attached.
            If Not String.IsNullOrEmpty(Me.Loading) Then
                ' RETURN LOADING NWC FILE OBJECT
                _tnwc = NetSim.Data.Common.ReturnNewFile(Me.Loading, NetSim.Data.FileType.LoadingNWC)
                ' RETURN LOADING RTR FILE OBJECTS
                _trtrs = New List(Of SimFile)
                Dim trtr As SimFile = Nothing
                ' Reuses totalRouters after mDeviceCount was set, so the exposed count stays the
                ' completed one.
                totalRouters = Common.ReturnNetworkConfigurationDeviceCount(Me.Loading)
                Dim lpath As String
                For index As Integer = 1 To totalRouters
                    lpath = Path.GetDirectoryName(Loading) & Path.DirectorySeparatorChar & Path.GetFileNameWithoutExtension(Loading) & index & ".rtr"
                    If File.Exists(lpath) Then
                        trtr = Common.ReturnNewFile(lpath, NetSim.Data.FileType.LoadingRTR)
                        trtr.Ordinal = index - 1
                        _trtrs.Add(trtr)
                    End If
                Next
            End If
            ' RETURN LAB TEXT
            Dim _doc As SimFile = NetSim.Data.Common.ReturnNewFile(Me.Document, NetSim.Data.FileType.LabText)
            ' CREATE SIM DB OBJECT
            Dim newLab As Lab = mDataManager.GetNewLab
            ' An exception after this point still returns False, even though this first Save has
            ' already run.
            mDataManager.Save()
            ' SET ID
            mID = newLab.ID
            ' SAVE FILES TO DB
            newLab.Name = Me.Name
            newLab.Topology = mDataManager.GetNewFileForLab(newLab.ID, _topology)
            newLab.SetCompletedNetworkConfigurations(mDataManager.GetNewFileForLab(newLab.ID, _nwc), mDataManager.GetNewFileCollectionForLab(newLab.ID, _rtrs))
            If Not String.IsNullOrEmpty(Me.Loading) Then ' ADD LOADING FILES IF THEY EXIST
                newLab.SetLoadingNetworkConfigurations(mDataManager.GetNewFileForLab(newLab.ID, _tnwc), mDataManager.GetNewFileCollectionForLab(newLab.ID, _trtrs))
            End If
            newLab.LabText = mDataManager.GetNewFileForLab(newLab.ID, _doc)
            mDataManager.Save()
            Return True
        Catch ex As Exception
        End Try
        Return False
    End Function

#End Region

#Region "VALIDATORS"

    Public Function IsCompletedValid() As Boolean
        ' Completed is required and must exist on disk, because Build reads its device count and
        ' looks for router files beside it.
        If String.IsNullOrEmpty(Completed) Then
            mInvalidCompletedReason = "A completed network is required."
            Return False
        End If
        If Not System.IO.File.Exists(Completed) Then
            mInvalidCompletedReason = "The completed network path does not exist."
            Return False
        End If
        Return True
    End Function
    Private mInvalidCompletedReason As String
    Public ReadOnly Property InvalidCompletedReason As String
        Get
            Return mInvalidCompletedReason
        End Get
    End Property

    Public Function IsLoadingValid() As Boolean
        ' An empty Loading passes because it is optional; only a non-empty path has to exist.
        If Not String.IsNullOrEmpty(Loading) Then
            If Not System.IO.File.Exists(Loading) Then
                mInvalidLoadingReason = "The loading network path does not exist."
                Return False
            End If
        End If
        Return True
    End Function
    Private mInvalidLoadingReason As String
    Public ReadOnly Property InvalidLoadingReason As String
        Get
            Return mInvalidLoadingReason
        End Get
    End Property

    Public Function IsNameValid() As Boolean
        ' Only checks that a title is present; nothing is read from disk.
        If String.IsNullOrEmpty(Name) Then
            mInvalidNameReason = "A lab title is required."
            Return False
        End If
        Return True
    End Function
    Private mInvalidNameReason As String
    Public ReadOnly Property InvalidNameReason As String
        Get
            Return mInvalidNameReason
        End Get
    End Property

    Public Function IsDocumentValid() As Boolean
        ' Build reads this file as the lab text, so it must be present and exist.
        If String.IsNullOrEmpty(Document) Then
            mInvalidDocumentReason = "A lab document is required."
            Return False
        End If
        If Not System.IO.File.Exists(Document) Then
            mInvalidDocumentReason = "The lab document path does not exist."
            Return False
        End If
        Return True
    End Function
    Private mInvalidDocumentReason As String
    Public ReadOnly Property InvalidDocumentReasons As String
        Get
            Return mInvalidDocumentReason
        End Get
    End Property

    Public Function IsTopologyValid() As Boolean
        ' Build reads this file as the topology, so it must be present and exist.
        If String.IsNullOrEmpty(Topology) Then
            mInvalidTopologyReason = "A topology is required."
            Return False
        End If
        If Not System.IO.File.Exists(Topology) Then
            mInvalidTopologyReason = "The topology path does not exist."
            Return False
        End If
        Return True
    End Function
    Private mInvalidTopologyReason As String
    Public ReadOnly Property InvalidTopologyReason As String
        Get
            Return mInvalidTopologyReason
        End Get
    End Property

#End Region

End Class
