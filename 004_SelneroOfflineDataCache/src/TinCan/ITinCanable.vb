' Lets cached items become TinCan statements; DataCacher and DataCacherV2 convert each item
' through this before uploading.
Imports TinCan

Namespace TinCan

Public Interface ITinCanable

    Function ToTinCanStatement() As Statement

End Interface

End Namespace
