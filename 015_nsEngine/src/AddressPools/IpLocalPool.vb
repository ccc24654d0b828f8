' Keeps a named set of address ranges and tracks each address as free or in use, generic over the
' address type. Adding a range to Ranges fires the collection's change event, which expands the
' range into AllAddresses and the free list; removing one drops its addresses. AssignFreeAddress
' hands the first free address to a session record, files it as in use and subscribes to the
' record's release event. That event's handler returns the address to the free list if a current
' range still covers it. The counts and lookups read these lists and the address-to-record map,
' and a module finds a pool by name.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized

Namespace AddressPools
   Friend Class AddressPoolBase(Of TAddressFamily)

#Region "Member Variables"

      Protected ReadOnly PoolName As String
      ''' <summary>
      ''' Observable so that range edits made through Ranges reach RangeList_CollectionChanged,
      ''' which keeps the address lists in step with the ranges.
      ''' </summary>
      Protected ReadOnly RangeList As ObservableCollection(Of AddressRange(Of TAddressFamily))
      ''' <summary>
      ''' Every address of every current range, in the order added. Overlapping ranges put an
      ''' address in twice, and each List.Remove takes out one copy.
      ''' </summary>
      Protected ReadOnly AllAddresses As List(Of TAddressFamily)
      Protected ReadOnly FreeAddressList As List(Of TAddressFamily)
      Protected ReadOnly InUseAddressList As List(Of TAddressFamily)
      ''' <summary>
      ''' Maps an assigned address to the session record holding it. An entry is written on
      ''' assignment and removed only when a range containing the address is removed.
      ''' </summary>
      Protected ReadOnly EntriesByAddress As Dictionary(Of TAddressFamily, ISessionRecord(Of TAddressFamily))

#End Region

      Public ReadOnly Property Name As String
         Get
            Return PoolName
         End Get
      End Property


      ''' <summary>
      ''' Returns the live collection, so adding or removing through this property updates the
      ''' address lists.
      ''' </summary>
      Public ReadOnly Property Ranges As ICollection(Of AddressRange(Of TAddressFamily))
         Get
            Return RangeList
         End Get
      End Property

      Public ReadOnly Property FreeAddresses As IEnumerable(Of TAddressFamily)
         Get
            Return FreeAddressList
         End Get
      End Property

      Public ReadOnly Property InUseAddresses As IEnumerable(Of TAddressFamily)
         Get
            Return InUseAddressList
         End Get
      End Property

#Region "Constructor"

      Public Sub New(ByVal name As String)
         PoolName = name
         RangeList = New ObservableCollection(Of AddressRange(Of TAddressFamily))
         ' The handler is attached before any range can be added, so every range added later is
         ' expanded.
         AddHandler RangeList.CollectionChanged, AddressOf RangeList_CollectionChanged
         AllAddresses = New List(Of TAddressFamily)
         FreeAddressList = New List(Of TAddressFamily)
         InUseAddressList = New List(Of TAddressFamily)
         EntriesByAddress = New Dictionary(Of TAddressFamily, ISessionRecord(Of TAddressFamily))
      End Sub

#End Region


      Public Sub Refresh()
      End Sub

      ''' <summary>
      ''' An added range puts every address into AllAddresses, and each one not in use into FreeAddressList. A removed
      ''' range drops its addresses from those lists and from EntriesByAddress, but leaves
      ''' InUseAddressList as it is.
      ''' </summary>
      Private Sub RangeList_CollectionChanged(ByVal sender As Object, ByVal e As NotifyCollectionChangedEventArgs)
         Dim gFullRange As List(Of TAddressFamily)

         ' New items are handled before old ones. A new address already in use is kept out of the
         ' free list, so re-adding a range does not offer assigned addresses again.
         If (Not e.NewItems Is Nothing) Then
            For Each NewItem As AddressRange(Of TAddressFamily) In e.NewItems
               gFullRange = New List(Of TAddressFamily)(NewItem.GetAddresses)
               AllAddresses.AddRange(gFullRange)
               For Each Address As TAddressFamily In gFullRange
                  If Not InUseAddressList.Contains(Address) Then
                     FreeAddressList.Add(Address)
                  End If
               Next
            Next
         End If

         If (Not e.OldItems Is Nothing) Then
            For Each OldItem As AddressRange(Of TAddressFamily) In e.OldItems
               gFullRange = New List(Of TAddressFamily)(OldItem.GetAddresses)
               For Each Address As TAddressFamily In gFullRange
                  FreeAddressList.Remove(Address)
                  AllAddresses.Remove(Address)
                  EntriesByAddress.Remove(Address)
               Next
            Next
         End If
      End Sub

      ''' <summary>
      ''' Expands the range and tests each address with List.Contains, so the cost grows with range
      ''' size times free-list size. A range not held by this pool can still give a nonzero count.
      ''' </summary>
      Public Function CountFreeAddresses(ByVal range As AddressRange(Of TAddressFamily)) As Integer
         Dim gCount As Integer
         gCount = 0
         For Each gAddress As TAddressFamily In range.GetAddresses
            If FreeAddressList.Contains(gAddress) Then
               gCount += 1
            End If
         Next
         Return gCount
      End Function

      ''' <summary>
      ''' The same scan as CountFreeAddresses, run against the in-use list.
      ''' </summary>
      Public Function CountInUseAddresses(ByVal range As AddressRange(Of TAddressFamily)) As Integer
         Dim gCount As Integer
         gCount = 0
         For Each gAddress As TAddressFamily In range.GetAddresses
            If InUseAddressList.Contains(gAddress) Then
               gCount += 1
            End If
         Next
         Return gCount
      End Function

      ''' <summary>
      ''' Returns Nothing for an address never assigned. For an address that was assigned and later
      ''' released it still returns that last record.
      ''' </summary>
      Public Function FindEntry(ByVal address As TAddressFamily) As ISessionRecord(Of TAddressFamily)
         If EntriesByAddress.ContainsKey(address) Then
            Return EntriesByAddress.Item(address)
         End If
         Return Nothing
      End Function

      ''' <summary>
      ''' Takes the address at the front of the free list. Released addresses are appended at the
      ''' back, so they are reused only after the never-assigned ones. With no free address the
      ''' record is left untouched and no handler is attached.
      ''' </summary>
      Public Sub AssignFreeAddress(ByVal entry As ISessionRecord(Of TAddressFamily))
         If FreeAddressList.Count > 0 Then
            entry.Address = FreeAddressList(0)
            FreeAddressList.RemoveAt(0)
            AddHandler entry.AddressReleased, AddressOf Entry_AddressReleased

            ' The address is read back from the record after assignment, so the record's Address
            ' is what gets filed as in use and used as the map key.
            InUseAddressList.Add(entry.Address)
            EntriesByAddress(entry.Address) = entry
         End If
      End Sub

      ''' <summary>
      ''' Senders that are not session records are ignored. The record stays in EntriesByAddress.
      ''' The address rejoins the free list only if a current range still covers it, so addresses of
      ''' a removed range are dropped once released.
      ''' </summary>
      Private Sub Entry_AddressReleased(ByVal sender As Object, ByVal e As AddressEventArgs(Of TAddressFamily))
         Dim gEntry As ISessionRecord(Of TAddressFamily)

         gEntry = TryCast(sender, ISessionRecord(Of TAddressFamily))

         If gEntry IsNot Nothing Then
            RemoveHandler gEntry.AddressReleased, AddressOf Entry_AddressReleased
            InUseAddressList.Remove(e.Address)
            If AllAddresses.Contains(e.Address) Then
               FreeAddressList.Add(e.Address)
            End If
         End If
      End Sub

   End Class

   Friend MustInherit Class AddressRange(Of TAddressFamily)

#Region "Constructor"

      Protected Sub New()
      End Sub

#End Region

      Public MustOverride Function GetAddresses() As IEnumerable(Of TAddressFamily)

      Public Property BeginAddress As TAddressFamily
         Get
            Return mBegin
         End Get
         Set(ByVal value As TAddressFamily)
            mBegin = value
         End Set
      End Property
      Private mBegin As TAddressFamily

      Public Property EndAddress As TAddressFamily
         Get
            Return mEnd
         End Get
         Set(ByVal value As TAddressFamily)
            mEnd = value
         End Set
      End Property
      Private mEnd As TAddressFamily

   End Class

   Friend Class AddressEventArgs(Of TAddressFamily)
      Inherits EventArgs

#Region "Constructor"

      Public Sub New()
      End Sub

#End Region


      Public Property Address As TAddressFamily
         Get
            Return mAddress
         End Get
         Set(ByVal value As TAddressFamily)
            mAddress = value
         End Set
      End Property
      Private mAddress As TAddressFamily

   End Class

   Friend Module AddressPoolLookup
      ''' <summary>
      ''' Returns the first pool whose name equals the given one by the = operator, or Nothing when
      ''' none does or the sequence is empty.
      ''' </summary>
      Friend Function FindPoolByName(Of TAddressFamily)(ByVal pools As IEnumerable(Of AddressPoolBase(Of TAddressFamily)), ByVal name As String) As AddressPoolBase(Of TAddressFamily)
         For Each gPool As AddressPoolBase(Of TAddressFamily) In pools
            If gPool.Name = name Then
               Return gPool
            End If
         Next
         Return Nothing
      End Function
   End Module

End Namespace
