Namespace PrefixFilters
   Partial Friend MustInherit Class PrefixEntry
      ''' <summary>
      ''' "permit" or "deny", as the entry prints it.
      ''' </summary>
      Protected MustOverride ReadOnly Property Action As String Implements IPrefixEntry.Action
   End Class
End Namespace
