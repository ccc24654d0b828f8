' Builds a three-level DataSet of device types, series and device models for a device browser.
' Outside the designer, the series and model rows come from the shared NVDataTable instance.
' Series rows get sequential integer IDs, and each model row stores the ID of the series being
' processed. Two DataRelations then link the tables into a DeviceTypes → Series → Device
' hierarchy, and a custom comparer orders the series names.
Imports System.Linq
Imports System.Collections.Generic
Imports System.ComponentModel
Imports Selnero.NetworkDesigner.Miscellaneous

Public Class DeviceDataProvider

    Public Shared Function CreateDataSet() As DataSet

        ' In design mode the designer gets an empty DataSet, so NVDataTable is never touched while
        ' a form is being designed.
        If LicenseManager.UsageMode = LicenseUsageMode.Designtime Then
            Return GetSampleData()
        Else
            Return GetDataSetForData()
        End If

    End Function

    Private Shared Function GetSampleData() As DataSet

        ' The DataSet has no tables or relations, so designer-time consumers see an empty
        ' structure.
        Dim ds As New DataSet

        Return ds

    End Function

    Private Shared Function GetDataSetForData() As DataSet
        Dim ds As DataSet
        Dim db As NVDataTable = NVDataTable.GetInstance

        ' The ID values Router, Switch and PC are the parent keys that every Series row's
        ' DeviceTypeID must match once the relation is added. The integer DeviceType column is not
        ' part of any relation.
        Dim DeviceTypesTable As New DataTable("DeviceTypes")
        DeviceTypesTable.Columns.Add("ID")
        DeviceTypesTable.Columns.Add("Name")
        DeviceTypesTable.Columns.Add("DeviceType", GetType(Integer))
        DeviceTypesTable.Columns.Add("IsDraggable", GetType(Boolean))

        Dim NewRow As DataRow = DeviceTypesTable.NewRow    'sample1
        NewRow("ID") = "Router"
        NewRow("Name") = "Available Routers"
        NewRow("DeviceType") = 1
        NewRow("IsDraggable") = False
        DeviceTypesTable.Rows.Add(NewRow)

        NewRow = DeviceTypesTable.NewRow
        NewRow("ID") = "Switch"
        NewRow("Name") = "Available Switches"
        NewRow("DeviceType") = 2
        NewRow("IsDraggable") = False
        DeviceTypesTable.Rows.Add(NewRow)

        NewRow = DeviceTypesTable.NewRow
        NewRow("ID") = "PC"
        NewRow("Name") = "Other Devices"
        NewRow("DeviceType") = 3
        NewRow("IsDraggable") = False
        DeviceTypesTable.Rows.Add(NewRow)

        Dim SeriesTable As New DataTable("Series")
        SeriesTable.Columns.Add("ID", GetType(Integer))
        SeriesTable.Columns.Add("DeviceTypeID")
        SeriesTable.Columns.Add("Name")
        SeriesTable.Columns.Add("IsDraggable", GetType(Boolean))
        Dim DevicesTable As New DataTable("Device")
        DevicesTable.Columns.Add("ID")
        DevicesTable.Columns.Add("SeriesID", GetType(Integer))
        DevicesTable.Columns.Add("Name")
        DevicesTable.Columns.Add("IsDraggable", GetType(Boolean))

        ' Distinct works on (Series, DeviceType) pairs, so a series name found under both Router
        ' and Switch yields two series rows. The series are then ordered with DeviceSeriesComparer
        ' rather than plain string order.
        Dim SeriesList = (From SeriesRow As NVDataRow In db
                          Where SeriesRow.CiscoModel _
                          And SeriesRow.Series <> "IP Phone" _
                          And (SeriesRow.DeviceType = "Router" Or SeriesRow.DeviceType = "Switch")
                          Select SeriesRow.Series, SeriesRow.DeviceType
                          Distinct).OrderBy(Function(x) x.Series, New DeviceSeriesComparer)

        ' Series IDs start at 0 and rise by one per series row. The two PC series take the next
        ' two values after the loop.
        Dim SeriesRecID As Integer = 0
        Dim ModelList As IOrderedEnumerable(Of NVDataRow)
        Dim NVRow As NVDataRow
        For Each Series In SeriesList
            NewRow = SeriesTable.NewRow
            NewRow("ID") = SeriesRecID
            NewRow("DeviceTypeID") = Series.DeviceType
            NewRow("Name") = Series.Series & " Series"
            NewRow("IsDraggable") = False
            SeriesTable.Rows.Add(NewRow)
            'The scope of the variable SeriesName will be with in the method.
            'This is done to make sure that the variable will be cleaned up from the memory at the end of execution.
            Dim SeriesName = Series.Series
            ' Models are picked by series name alone, without the CiscoModel or device-type
            ' filters used for the series list. A name listed under two device types therefore has
            ' its models added under each.
            ModelList = From ModelRow As NVDataRow In db
                              Where ModelRow.Series = SeriesName
                              Select ModelRow
                              Order By ModelRow.Model
            For Each NVRow In ModelList
                NewRow = DevicesTable.NewRow
                NewRow("ID") = NVRow.Model
                ' Each model row is linked to the series row just added, through the current
                ' counter value, before it is incremented.
                NewRow("SeriesID") = SeriesRecID
                NewRow("Name") = NVRow.Model
                NewRow("IsDraggable") = True
                DevicesTable.Rows.Add(NewRow)
            Next
            SeriesRecID += 1
        Next

        'Adding the PC Series for "Other Devices" Device Type
        NewRow = SeriesTable.NewRow
        ' The two PC series are added by hand because the query above only returns Router and
        ' Switch series. Their IDs continue the counter, for example 5 and 6 if five series came
        ' from the query.
        NewRow("ID") = SeriesRecID
        NewRow("DeviceTypeID") = "PC"
        NewRow("Name") = "WinPC"
        NewRow("IsDraggable") = True
        SeriesTable.Rows.Add(NewRow)
        SeriesRecID += 1
        NewRow = SeriesTable.NewRow
        NewRow("ID") = SeriesRecID
        NewRow("DeviceTypeID") = "PC"
        NewRow("Name") = "IP Phone"
        NewRow("IsDraggable") = True
        SeriesTable.Rows.Add(NewRow)
        'Adding the PC Series for "Other Devices" Device Type


        ds = New DataSet

        ' The tables must be in the DataSet before the relations below can refer to them by name.
        ds.Tables.Add(DeviceTypesTable)
        ds.Tables.Add(SeriesTable)
        ds.Tables.Add(DevicesTable)

        ' Adding a relation by default puts a unique constraint on the parent column and a
        ' foreign-key constraint on the child. A series or device row whose key has no parent row
        ' would make this call fail.
        ds.Relations.Add("DeviceTypesToSeries", ds.Tables("DeviceTypes").Columns("ID"), ds.Tables("Series").Columns("DeviceTypeID"))
        ds.Relations.Add("SeriesToDevices", ds.Tables("Series").Columns("ID"), ds.Tables("Device").Columns("SeriesID"))

        Return ds

    End Function

    ''' <summary>
    ''' Orders series names so numeric names sort by value, for example "800" before "1900", which
    ''' ordinal comparison would reverse.
    ''' </summary>
    Private Class DeviceSeriesComparer
        Implements IComparer(Of String)
        Private Shared Name As String = ""

        Public Function Compare(ByVal x As String, ByVal y As String) As Integer Implements System.Collections.Generic.IComparer(Of String).Compare

            Dim xVal As Integer = -1
            Dim yVal As Integer = -1
            Dim res As Integer = 0
            ' When exactly one name is numeric, the lengths decide. "Catalyst" against "2900"
            ' gives 8 - 4 = 4, so the non-numeric name sorts later, while names of equal length
            ' compare as equal.
            If [String].IsNullOrEmpty(x) OrElse Int32.TryParse(x, xVal) = False Then
                If [String].IsNullOrEmpty(y) OrElse Int32.TryParse(y, yVal) = False Then
                    'Comparing strings when both x and y are not integers.
                    res = String.CompareOrdinal(x, y)
                Else
                    'One of them is not integer. So giving higher weightage to non-integer values.
                    'So comparing based on length
                    res = x.Length - y.Length
                End If
            Else
                'x is integer
                If [String].IsNullOrEmpty(y) OrElse Int32.TryParse(y, yVal) = False Then
                    'x is integer but y is string.
                    'giving higher weightage to non-integer values.
                    'So comparing based on length
                    res = x.Length - y.Length

                Else
                    'Comparing both x and y as integers
                    res = xVal - yVal
                End If
            End If

            ' Only the sign of the result matters to the sort. With two numbers, xVal - yVal gives
            ' -1100 for "800" against "1900".
            Return res

        End Function

    End Class

End Class
