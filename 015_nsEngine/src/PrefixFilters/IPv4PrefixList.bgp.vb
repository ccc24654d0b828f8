Namespace PrefixFilters
   ''' <summary>
   ''' A prefix list as the filter of a BGP neighbor ("neighbor A prefix-list NAME in|out"): a path
   ''' passes when the list includes its prefix.
   ''' </summary>
   Partial Friend Class IPv4PrefixList
      Implements BgpRib.IAccessList

      Private ReadOnly Property Identifier As String Implements BgpRib.IAccessList.Identifier
         Get
            Return Name
         End Get
      End Property

      Private Function ApplyFilter(ByVal path As BgpRib.BgpPath) As Boolean Implements BgpRib.IAccessList.ApplyFilter
         Return IsSubnetIncluded(New nsEngine.IPv4Subnet(path.Destination, path.Mask))
      End Function

   End Class
End Namespace
