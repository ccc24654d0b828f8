' Specialises the generic address pool and range for IPv4 and adds two text reports over pools. A
' range expands into its member addresses by converting its begin and end to numbers and counting
' between them, and the pool uses that expansion to fill its free list. PoolAddressesCommand
' writes one pool's summary rows by delegating to PoolSummaryCommand. It then lists the pool's
' free and in-use addresses with any session recorded against each. PoolSummaryCommand sorts the
' pools it is given by name and writes one table row per range.
Imports Api
Imports nsEngine

Namespace AddressPools

   Friend Class IPv4AddressPool
      Inherits AddressPoolBase(Of IPv4Address)

#Region "Constructor"

      Public Sub New(ByVal name As String)
         MyBase.New(name)
      End Sub

#End Region

   End Class

   Friend Class IPv4AddressRange
      Inherits AddressRange(Of IPv4Address)
      Implements IEquatable(Of IPv4AddressRange)

#Region "Constructor"

      Public Sub New()
         MyBase.New()
      End Sub

#End Region
      Public Overrides Function GetAddresses() As IEnumerable(Of IPv4Address)
         Dim gAddresses As New List(Of IPv4Address)
         Dim gBegin As Double
         Dim gEnd As Double
         Dim gCount As Double

         gBegin = IPv4Address.AddressToDecimal(Me.BeginAddress.ToString)
         gEnd = IPv4Address.AddressToDecimal(Me.EndAddress.ToString)

         For gCount = gBegin To gEnd
            gAddresses.Add(IPv4Address.DecimalToAddress(gCount))
         Next
         Return gAddresses
      End Function

#Region "System.IEquatable(Of IPv4AddressRange)"
      ''' <summary>
      ''' Two ranges are equal when both their begin and end addresses are equal by the addresses'
      ''' own Equals. A null argument is never equal, and the same instance always is.
      ''' </summary>
      Public Overloads Function Equals(ByVal other As IPv4AddressRange) As Boolean Implements IEquatable(Of IPv4AddressRange).Equals
         If Object.ReferenceEquals(other, Nothing) Then
            Return False
         End If

         If Object.ReferenceEquals(Me, other) Then
            Return True
         End If

         Return Me.BeginAddress.Equals(other.BeginAddress) AndAlso Me.EndAddress.Equals(other.EndAddress)
      End Function

      ''' <summary>
      ''' Any object that is not an IPv4AddressRange, including Nothing, compares unequal; otherwise
      ''' the typed overload decides.
      ''' </summary>
      Public Overrides Function Equals(ByVal obj As Object) As Boolean
         Dim gResult As IPv4AddressRange

         gResult = TryCast(obj, IPv4AddressRange)
         If gResult Is Nothing Then
            Return False
         Else
            Return Me.Equals(gResult)
         End If

      End Function

      ''' <summary>
      ''' Combines both ends so that ranges equal under Equals hash alike; ranges whose ends are
      ''' swapped also share a hash.
      ''' </summary>
      Public Overrides Function GetHashCode() As Integer
         Return Me.BeginAddress.GetHashCode Xor Me.EndAddress.GetHashCode
      End Function

#End Region
   End Class

   Friend Class PoolAddressesCommand
      Implements CommandBase

      Private ReadOnly mIpLocalPoolIPv4 As IPv4AddressPool

#Region "Constructor"
      Public Sub New(ByVal pool As IPv4AddressPool)
         MyBase.New()
         Me.mIpLocalPoolIPv4 = pool
      End Sub

#End Region


      ''' <summary>
      ''' Writes the pool's summary rows first, through a one-element PoolSummaryCommand, then an
      ''' available block and an in-use block, each printing None when empty. Addresses with a
      ''' recorded session are padded to 19 columns and followed by the session name.
      ''' </summary>
      Public Sub WriteRoutes(ByVal output As CommandOutput) Implements CommandBase.WriteRoutes
         Dim gEntry As ISessionRecord(Of IPv4Address)
         Dim gCollection As List(Of IPv4AddressPool)
         Dim gFunction As PoolSummaryCommand

         gCollection = New List(Of IPv4AddressPool)
         gCollection.Add(Me.mIpLocalPoolIPv4)
         gFunction = New PoolSummaryCommand(gCollection)

         gFunction.WriteRoutes(output)

         output.AppendLine().Append("Available addresses:")
         If Me.mIpLocalPoolIPv4.FreeAddresses.Count > 0 Then
            For Each Address As IPv4Address In Me.mIpLocalPoolIPv4.FreeAddresses
               ' A free address can still have a record, because releasing an address returns it
               ' to the free list without dropping its entry, so the last session name may be
               ' shown here.
               gEntry = Me.mIpLocalPoolIPv4.FindEntry(Address)
               If gEntry Is Nothing Then
                  output.AppendLine().AppendFormat("   {0}", New Object() {Address})
               Else
                  output.AppendLine().AppendFormat("   {0,-19} {1}", New Object() {Address, gEntry.SessionName})
               End If
            Next
         Else
            output.AppendLine().Append("   None")
         End If

         output.AppendLine().Append("Inuse addresses:")
         If Me.mIpLocalPoolIPv4.InUseAddresses.Count > 0 Then
            For Each Address As IPv4Address In Me.mIpLocalPoolIPv4.InUseAddresses
               ' Every in-use address is expected to have a recorded entry; one without an
               ' entry prints the address alone.
               gEntry = Me.mIpLocalPoolIPv4.FindEntry(Address)
               If gEntry Is Nothing Then
                  output.AppendLine().AppendFormat("   {0}", New Object() {Address})
               Else
                  output.AppendLine().AppendFormat("   {0,-19} {1}", New Object() {Address, gEntry.SessionName})
               End If
            Next
         Else
            output.AppendLine().Append("   None")
         End If

      End Sub

   End Class

   Friend Class PoolSummaryCommand
      Implements CommandBase

      Private ReadOnly mIpLocalPools As List(Of IPv4AddressPool)

#Region "Constructor"

      ''' <summary>
      ''' Copies the pools into a private list and sorts it by name at construction, so later
      ''' changes to the caller's collection do not affect the report or its order.
      ''' </summary>
      Public Sub New(ByVal pools As IEnumerable(Of IPv4AddressPool))
         MyBase.New()
         Me.mIpLocalPools = New List(Of IPv4AddressPool)(pools)
         Me.mIpLocalPools.Sort(AddressOf ComparePoolNames)
      End Sub

#End Region


      ''' <summary>
      ''' Prints a header and then one row per range of each pool, giving the range ends and its
      ''' free and in-use counts. The pool name appears only on a pool's first row, and a pool with
      ''' no ranges prints no row at all. With no pools only the message is written, without a
      ''' leading line break.
      ''' </summary>
      Public Sub WriteRoutes(ByVal output As CommandOutput) Implements CommandBase.WriteRoutes
         Dim gPoolName As String
         Dim gRangeCounter As Integer

         If Me.mIpLocalPools.Count > 0 Then
            output.AppendLine().AppendFormat(" {0,-25} {1,-15} {2,-15} {3,4} {4,7}", New Object() {"Pool", "Begin", "End", "Free", "In use"})
            For Each gPool As IPv4AddressPool In Me.mIpLocalPools
               gPoolName = gPool.Name
               For gRangeCounter = 0 To gPool.Ranges.Count - 1
                  If gRangeCounter > 0 Then
                     gPoolName = String.Empty
                  End If
                  output.AppendLine().AppendFormat(" {0,-25} {1,-15} {2,-15} {3,4} {4,7}", New Object() { _
                     gPoolName, _
                     gPool.Ranges(gRangeCounter).BeginAddress, _
                     gPool.Ranges(gRangeCounter).EndAddress, _
                     gPool.CountFreeAddresses(gPool.Ranges(gRangeCounter)), _
                     gPool.CountInUseAddresses(gPool.Ranges(gRangeCounter))})
               Next
            Next
         Else
            output.Append("No IP Local Pools configured")
         End If

      End Sub

      ''' <summary>
      ''' Orders by String.CompareTo, which compares using the current culture.
      ''' </summary>
      Private Shared Function ComparePoolNames(ByVal Pool1 As IPv4AddressPool, ByVal Pool2 As IPv4AddressPool) As Integer
         Return Pool1.Name.CompareTo(Pool2.Name)
      End Function

   End Class

End Namespace
