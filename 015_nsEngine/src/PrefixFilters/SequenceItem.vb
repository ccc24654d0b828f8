' Declares no members; all its behaviour is inherited from NegatableFlag.
Imports Api

Namespace PrefixFilters
    Friend Class SequenceItem
        Inherits NegatableFlag
    End Class
End Namespace
