' Wraps a lab entity and gives typed access to its files, sorting them by file type into topology,
' lab text, loading and completed NWC and RTR slots. Each slot is a cached LabFile wrapper. The
' constructors can fill every slot in one ordered pass over the entity's files, or leave the slots
' empty so each getter queries the entity on first read. Setters and the two
' Set...NetworkConfigurations methods write through to the entity's Files collection: they detach
' the file that held the slot, attach the new one and then cache it. When built from a section
' link, the lock state and ordinal come from that link.
Option Strict On
Option Explicit On

Imports System.Collections.ObjectModel
Imports System.Linq

''' <summary>
''' Represents a lab and the files that belong to it.
''' </summary>
''' <remarks>
''' Created - 2012_02_16
''' </remarks>
Public Class Lab
    Implements IEquatable(Of Lab)
    Implements IOrderable

#Region "Member Variables"
    ''' <summary>
    ''' Per-slot caches. Nothing means the slot has not been read yet or holds no file, and the
    ''' getters then query mEntity.Files.
    ''' </summary>
    Private mTopology As LabFile
    Private mLoadingNwc As LabFile
    Private mLoadingRtrs As List(Of LabFile)
    Private mCompletedNwc As LabFile
    Private mCompletedRtrs As List(Of LabFile)
    Private mLabText As LabFile
    Private mEntity As Entities.Lab
    Private mContext As Entities.NetSimDataEntities
    ''' <summary>
    ''' Set only by the section-link constructor. Labs not placed in a section keep Nothing here,
    ''' which makes IsLocked False and the IOrderable ordinal 0.
    ''' </summary>
    Private mLabToSectionEntity As Entities.SectionLab
    Private mCurricula As List(Of Curriculum)
    Private mFiles As List(Of LabFile)
#End Region

#Region "Properties"

    Public ReadOnly Property ID As Guid
        Get
            Return mEntity.ID
        End Get
    End Property

    Public Property ModifiedUtc As Integer
        Get
            Return mEntity.ModifiedUtc
        End Get
        Set(value As Integer)
            mEntity.ModifiedUtc = value
        End Set
    End Property

    ''' <summary>
    ''' Built once on first read, with one wrapper per file in the entity's own order. The eager
    ''' constructor fills it in Ordinal order instead.
    ''' </summary>
    Public ReadOnly Property LabFiles As List(Of LabFile)
        Get
            If mFiles Is Nothing Then
                Dim tmpLabList As New List(Of LabFile)
                For Each f As Entities.File In mEntity.Files
                    tmpLabList.Add(New LabFile(f))
                Next

                mFiles = tmpLabList
            End If
            Return mFiles
        End Get
    End Property
    ''' <summary>
    ''' Gets or sets the topology file that will be passed to the simulator
    ''' </summary>
    Public Property Topology As LabFile
        Get
            ' SingleOrDefault throws if the entity holds two Topology files. With none it yields
            ' Nothing, so the cache stays empty and the next read queries again.
            If mTopology Is Nothing Then
                Dim tmpEntity = (From f In mEntity.Files
                    Where f.FileType = FileType.Topology
                    Select f).SingleOrDefault
                If Not tmpEntity Is Nothing Then mTopology = New LabFile(tmpEntity)
            End If
            Return mTopology
        End Get
        Set(value As LabFile)
            ' The replaced file is retyped to Deleted before it is detached, so a later query for
            ' Topology cannot match it. The LabText setter does no such retyping.
            If mTopology Is Nothing Then mTopology = (From f In mEntity.Files Where f.FileType = FileType.Topology AndAlso f IsNot value.Entity Select New LabFile(f)).SingleOrDefault
            If Not mTopology Is Nothing Then
                mTopology.Entity.FileType = FileType.Deleted
                mEntity.Files.Remove(mTopology.Entity)
            End If
            mTopology = value
            mEntity.Files.Add(value.Entity)
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the name of the lab.
    ''' </summary>
    Public Property Name As String
        Get
            Return mEntity.Name
        End Get
        Set(value As String)
            mEntity.Name = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the text file of the lab.
    ''' </summary>
    Public Property LabText As LabFile
        Get
            If mLabText Is Nothing Then
                ' At most one file of type LabText may exist, or SingleOrDefault throws.
                Dim tmpEntity = (From f In mEntity.Files
                    Where f.FileType = FileType.LabText
                    Select f).SingleOrDefault
                If Not tmpEntity Is Nothing Then mLabText = New LabFile(tmpEntity)
            End If
            Return mLabText
        End Get
        Set(value As LabFile)
            ' Same lookup as in the Topology setter, skipping value's own entity.
            If mLabText Is Nothing Then mLabText = (From f In mEntity.Files Where f.FileType = FileType.LabText AndAlso f IsNot value.Entity Select New LabFile(f)).SingleOrDefault
            If Not mLabText Is Nothing Then
                mEntity.Files.Remove(mLabText.Entity)
            End If
            mLabText = value

            mEntity.Files.Add(value.Entity)
        End Set
    End Property

    ''' <summary>
    ''' Gets the loading NWC file for the lab
    ''' </summary>
    ''' <returns>mLoadingNwc</returns>
    Public ReadOnly Property LoadingNwc As LabFile
        Get
            If mLoadingNwc Is Nothing Then
                Dim tmpEntity = (From f In mEntity.Files
                    Where f.FileType = FileType.LoadingNWC
                    Select f).SingleOrDefault
                If Not tmpEntity Is Nothing Then mLoadingNwc = New LabFile(tmpEntity)
            End If
            Return mLoadingNwc
        End Get
    End Property

    ''' <summary>
    ''' Gets the loading RTR files for the lab.
    ''' </summary>
    Public ReadOnly Property LoadingRtrs As ReadOnlyCollection(Of LabFile)
        Get
            ' Fills the list in Ordinal order. An empty result is reset to Nothing so the entity
            ' is queried again next time, while the caller still receives an empty collection.
            If mLoadingRtrs Is Nothing Then
                mLoadingRtrs = New List(Of LabFile)
                For Each f As Entities.File In (From file In mEntity.Files
                    Where file.FileType = FileType.LoadingRTR
                    Order By file.Ordinal)
                    mLoadingRtrs.Add(New LabFile(f))
                Next
                If mLoadingRtrs.Count = 0 Then mLoadingRtrs = Nothing
            End If
            ' Each call returns a new read-only view that wraps the cached list, so later changes
            ' to that list show through it.
            Return New ReadOnlyCollection(Of LabFile)(If(mLoadingRtrs, New List(Of LabFile)))
        End Get
    End Property

    ''' <summary>
    ''' Gets the completed NWC file for the lab
    ''' </summary>
    ''' <returns>mCompletedNwc</returns>
    Public ReadOnly Property CompletedNwc As LabFile
        Get
            ' The completed slots map to the GradingNWC file type here and to GradingRTR in
            ' CompletedRtrs below.
            If mCompletedNwc Is Nothing Then
                Dim tmpEntity = (From f In mEntity.Files
                    Where f.FileType = FileType.GradingNWC
                    Select f).SingleOrDefault
                If Not tmpEntity Is Nothing Then mCompletedNwc = New LabFile(tmpEntity)
            End If
            Return mCompletedNwc
        End Get
    End Property

    ''' <summary>
    ''' Gets the completed RTR files for the lab.
    ''' </summary>
    Public ReadOnly Property CompletedRtrs As ReadOnlyCollection(Of LabFile)
        Get
            If mCompletedRtrs Is Nothing Then
                mCompletedRtrs = New List(Of LabFile)
                For Each f As Entities.File In (From file In mEntity.Files
                    Where file.FileType = FileType.GradingRTR
                    Order By file.Ordinal)
                    mCompletedRtrs.Add(New LabFile(f))
                Next
                If mCompletedRtrs.Count = 0 Then mCompletedRtrs = Nothing
            End If
            Return New ReadOnlyCollection(Of LabFile)(If(mCompletedRtrs, New List(Of LabFile)))
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the description of the lab
    ''' </summary>
    Public Property Description As String
        Get
            Return mEntity.Description
        End Get
        Set(value As String)
            mEntity.Description = value
        End Set
    End Property

    ''' <summary>
    ''' Gets the entity for this lab.
    ''' </summary>
    Friend ReadOnly Property Entity As Entities.Lab
        Get
            Return mEntity
        End Get
    End Property

    ''' <summary>
    ''' Returns the Section to Lab entity
    ''' </summary>
    Friend ReadOnly Property SectionLabEntity As Entities.SectionLab
        Get
            Return mLabToSectionEntity
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets whether or not the lab is locked within the section
    ''' </summary>
    Public Property IsLocked As Boolean
        Get
            ' The lock is stored as a number. The setter's CInt(True) writes -1 and CInt(False)
            ' writes 0, and the getter treats any nonzero value as locked. Without a section link,
            ' reads give False and writes are dropped.
            Return Not mLabToSectionEntity Is Nothing AndAlso CBool(mLabToSectionEntity.IsLocked)
        End Get
        Set(value As Boolean)
            If Not mLabToSectionEntity Is Nothing Then mLabToSectionEntity.IsLocked = CInt(value)
        End Set
    End Property

    ''' <summary>
    ''' Gets the curricula list where this lab is relevant.
    ''' </summary>
    Public ReadOnly Property Curricula As ReadOnlyCollection(Of Curriculum)
        Get
            ' Built once from the lab's LabCurriculum link entities, wrapping the Curriculum on
            ' each link.
            If mCurricula Is Nothing Then
                Dim labCurrEntities As New List(Of Entities.LabCurriculum)
                labCurrEntities = (From lc In mEntity.LabCurriculums).ToList

                mCurricula = New List(Of Curriculum)

                For Each lcEntity In labCurrEntities
                    mCurricula.Add(New Curriculum(lcEntity.Curriculum))
                Next
            End If
            Return New ReadOnlyCollection(Of Curriculum)(mCurricula)
        End Get
    End Property

#End Region

#Region "Constructors"

    Friend Sub New()
        mLoadingRtrs = New List(Of LabFile)
        mCompletedRtrs = New List(Of LabFile)
    End Sub

    Friend Sub New(ByRef pEntityLab As Entities.Lab)
        ' The single-argument form always loads eagerly.
        Me.New(pEntityLab, True)
    End Sub

    ''' <summary>
    ''' With pLazyLoadDisabled True, one pass in Ordinal order fills LabFiles and every slot, so the
    ''' RTR lists come out ordered. For single-file slots, a later duplicate overwrites an earlier
    ''' one rather than throwing as the getters' SingleOrDefault would. With False, only mEntity is
    ''' set and each getter loads on first read.
    ''' </summary>
    Friend Sub New(ByRef pEntityLab As Entities.Lab, pLazyLoadDisabled As Boolean)
        Dim tmpLabFiles As New List(Of LabFile)
        mEntity = pEntityLab
        If pLazyLoadDisabled Then
            ' These lists stay non-Nothing even when empty, so their getters never query again in
            ' this mode.
            mLoadingRtrs = New List(Of LabFile)
            mCompletedRtrs = New List(Of LabFile)
            mFiles = New List(Of LabFile)
            For Each f As Entities.File In (From file In pEntityLab.Files
                Order By file.Ordinal)
                mFiles.Add(New LabFile(f))

                If f.FileType = FileType.LoadingNWC Then
                    mLoadingNwc = New LabFile(f)
                ElseIf f.FileType = FileType.LoadingRTR Then
                    mLoadingRtrs.Add(New LabFile(f))
                ElseIf f.FileType = FileType.GradingNWC Then
                    mCompletedNwc = New LabFile(f)
                ElseIf f.FileType = FileType.GradingRTR Then
                    mCompletedRtrs.Add(New LabFile(f))
                ElseIf f.FileType = FileType.LabText Then
                    mLabText = New LabFile(f)
                ElseIf f.FileType = FileType.Topology Then
                    mTopology = New LabFile(f)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' A lab as placed in a section: the link carries its lock state and its ordinal there.
    ''' </summary>
    Friend Sub New(ByRef pSectionLab As Entities.SectionLab)
        Me.New(pSectionLab.Lab, True)
        ' Stored after the eager load. IsLocked and the IOrderable ordinal read and write this
        ' link, not the lab entity.
        mLabToSectionEntity = pSectionLab
    End Sub

#End Region

#Region "Methods"
    ''' <summary>
    ''' Sets the loading nwc file and the loading rtr files.
    ''' </summary>
    ''' <param name="pNwcFile"></param>
    ''' <param name="pRtrFiles"></param>
    Public Function SetLoadingNetworkConfigurations(pNwcFile As LabFile, ByVal pRtrFiles As IEnumerable(Of LabFile)) As Boolean
        ' Replaces the loading configuration in two steps, NWC then RTRs, each detaching the
        ' previous files before attaching and caching the new ones; the function returns True on
        ' every path. Example: with R1 and R2 attached, passing R2b and R3 removes R1 and R2 and
        ' adds R2b and R3.
        If mLoadingNwc Is Nothing Then mLoadingNwc = (From f In mEntity.Files Where f.FileType = FileType.LoadingNWC AndAlso f IsNot pNwcFile.Entity Select New LabFile(f)).SingleOrDefault
        If Not mLoadingNwc Is Nothing Then mEntity.Files.Remove(mLoadingNwc.Entity)
        mEntity.Files.Add(pNwcFile.Entity)
        mLoadingNwc = pNwcFile

        ' When the RTR slot was never read, existing LoadingRTR files are found by query, skipping
        ' any entity passed in pRtrFiles so that those are not detached.
        If mLoadingRtrs Is Nothing Then mLoadingRtrs = (From f In mEntity.Files Where f.FileType = FileType.LoadingRTR AndAlso Not pRtrFiles.Any(Function(r) r.Entity Is f) Select New LabFile(f)).ToList
        If mLoadingRtrs.Count > 0 Then
            For Each f As LabFile In mLoadingRtrs
                mEntity.Files.Remove(f.Entity)
            Next
        End If
        For Each f As LabFile In pRtrFiles
            mEntity.Files.Add(f.Entity)
        Next
        ' pRtrFiles must be a List(Of LabFile) at run time, or this cast throws
        ' InvalidCastException. The caller's list itself becomes the cache, so later changes to it
        ' show through LoadingRtrs.
        mLoadingRtrs = CType(pRtrFiles, List(Of LabFile))
        Return True
    End Function
    ''' <summary>
    ''' Same steps as SetLoadingNetworkConfigurations, applied to the GradingNWC and GradingRTR
    ''' files behind CompletedNwc and CompletedRtrs, with the same List(Of LabFile) requirement on
    ''' pRtrFiles.
    ''' </summary>
    Public Function SetCompletedNetworkConfigurations(pNwcFile As LabFile, pRtrFiles As IEnumerable(Of LabFile)) As Boolean
        If mCompletedNwc Is Nothing Then mCompletedNwc = (From f In mEntity.Files Where f.FileType = FileType.GradingNWC AndAlso f IsNot pNwcFile.Entity Select New LabFile(f)).SingleOrDefault
        If Not mCompletedNwc Is Nothing Then mEntity.Files.Remove(mCompletedNwc.Entity)
        mEntity.Files.Add(pNwcFile.Entity)
        mCompletedNwc = pNwcFile
        If mCompletedRtrs Is Nothing Then mCompletedRtrs = (From f In mEntity.Files Where f.FileType = FileType.GradingRTR AndAlso Not pRtrFiles.Any(Function(r) r.Entity Is f) Select New LabFile(f)).ToList
        If mCompletedRtrs.Count > 0 Then
            For Each f As LabFile In mCompletedRtrs
                mEntity.Files.Remove(f.Entity)
            Next
        End If
        For Each f As LabFile In pRtrFiles
            mEntity.Files.Add(f.Entity)
        Next
        mCompletedRtrs = CType(pRtrFiles, List(Of LabFile))
        Return True
    End Function

    ''' <summary>
    ''' Labs are equal when their entities share an ID, so two wrappers around one entity match.
    ''' Through IEquatable, the default equality comparer used by lookups such as Contains picks
    ''' this method up.
    ''' </summary>
    Public Overloads Function Equals(other As Lab) As Boolean _
      Implements IEquatable(Of Lab).Equals
        Return Me.mEntity.ID = other.mEntity.ID
    End Function

#End Region

#Region "IOrderable Implementation"
    ''' <summary>
    ''' Private, so it is reachable only through IOrderable, as OrderableRepository uses it.
    ''' </summary>
    Private Property Ordinal As Integer Implements IOrderable.Ordinal
        Get
            If Not mLabToSectionEntity Is Nothing Then Return mLabToSectionEntity.Ordinal
            Return 0
        End Get
        Set(value As Integer)
            If Not mLabToSectionEntity Is Nothing Then mLabToSectionEntity.Ordinal = value

        End Set
    End Property
#End Region

End Class
