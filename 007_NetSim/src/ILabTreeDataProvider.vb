''' <summary>
''' interface for the lab tree data providers (eg alllabs file system or netsim.model file)
''' </summary>
''' <remarks></remarks>
Public Interface ILabTreeDataProvider
    ''' <summary>
    ''' Supplies the lab tree data as a DataSet, optionally narrowed by searhText.
    ''' </summary>
    Function GetDataSet(Optional ByVal searhText As String = "") As System.Data.DataSet
    Sub SetActivatedSkus(ByVal activatedProducts As List(Of String))
End Interface
