' Abstract statement base adding event and activity names; it leaves ToTinCanStatement for
' subclasses to implement.
Imports Selnero.OfflineDataCache.TinCan
Imports System.Runtime

Namespace Caching
Public MustInherit Class ApplicationEvent
    Inherits NetSimStatement

#Region "Serialized Properties"
    Public Property EventName As String
    Public Property ActivityName As String
#End Region

End Class
End Namespace
