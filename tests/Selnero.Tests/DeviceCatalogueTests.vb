Imports Selnero
Imports Selnero.NetworkDesigner.Miscellaneous

Public Class DeviceCatalogueTests

    <Fact>
    Public Sub DeviceSeriesComparer_PutsNumbersFirstInNumericOrder()
        Dim series As New List(Of String) From {"generic", "2600", "IP Phone", "800", "10", "Generic2"}
        series.Sort(New DeviceSeriesComparer)
        Assert.Equal({"10", "800", "2600", "generic", "Generic2", "IP Phone"}, series.ToArray)
        Assert.Equal(0, New DeviceSeriesComparer().Compare("ip phone", "IP PHONE"))
    End Sub

    <Fact>
    Public Sub CreateDataSet_ListsEachSeriesInOrderWithItsModels()
        Dim ds As DataSet = DeviceDataProvider.CreateDataSet
        Dim series As DataTable = ds.Tables("Series")
        Dim names = series.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Name"))).ToList
        Assert.Equal({"1900 Series", "2600 Series", "2800 Series", "2900 Series", "3500 Series", "3700 Series", "WinPC", "IP Phone"}, names.ToArray)
        Dim series2600 As DataRow = series.Rows.Cast(Of DataRow).Single(Function(r) CStr(r("Name")) = "2600 Series")
        Assert.Equal("Router", CStr(series2600("DeviceTypeID")))
        Dim models = series2600.GetChildRows("SeriesToDevices").Select(Function(r) CStr(r("Name"))).ToArray
        Assert.Equal({"2620", "2621"}, models)
    End Sub

End Class
