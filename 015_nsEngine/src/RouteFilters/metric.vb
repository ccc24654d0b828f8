' Models a route metric as a value with an optional deviation, both read-only and fixed at
' construction. RouteMetricComparer sorts such metrics by value and then by deviation.
Option Explicit On
Option Infer Off
Option Strict On

Namespace RouteFilters
Friend Class RouteMetric : Implements IComparable(Of RouteMetric)

    Public ReadOnly Property MetricValue() As Integer
        Get
            Return _MetricValue
        End Get
    End Property
    Private _MetricValue As Integer

    Public ReadOnly Property Deviation() As Integer?
        Get
            Return _Deviation
        End Get
    End Property
    Private _Deviation As Integer?

    Public Sub New(ByVal metricValue As Integer)
        ' Zero and negative values throw ArgumentOutOfRangeException; New RouteMetric(5) stores 5
        ' and leaves Deviation as Nothing.
        If metricValue < 1 OrElse metricValue > 4294967295 Then _
            Throw New ArgumentOutOfRangeException("metricValue", "Parameter 'metricValue' must be 1-4294967295.")
        Me._MetricValue = metricValue
    End Sub
    Public Sub New(ByVal metricValue As Integer, ByVal deviation As Integer)
        If metricValue < 1 OrElse metricValue > 4294967295 Then _
            Throw New ArgumentOutOfRangeException("metricValue", "Parameter 'metricValue' must be 1-4294967295.")
        ' Deviation follows the same rule as the value, so a deviation of 0 cannot be given; use
        ' the one-argument constructor to leave it out.
        If deviation < 1 OrElse deviation > 4294967295 Then _
            Throw New ArgumentOutOfRangeException("deviation", "Parameter 'deviation' must be 1-4294967295.")
        Me._MetricValue = metricValue
        Me._Deviation = deviation
    End Sub
    Public Function Matches(ByVal value As Integer) As Boolean
        Return False
    End Function
    Public Function CompareTo(ByVal other As RouteMetric) As Integer Implements System.IComparable(Of RouteMetric).CompareTo
        Return 0
    End Function
End Class
Friend Class RouteMetricComparer : Inherits Collections.Generic.Comparer(Of RouteMetric)
    ''' <summary>
    ''' Nothing sorts before any metric; metrics then order by MetricValue, a metric without
    ''' deviation comes before one with, and deviations order numerically: (20), (10,5), (10),
    ''' (10,2) sorts to (10), (10,2), (10,5), (20).
    ''' </summary>
    Public Overrides Function Compare(ByVal x As RouteMetric, ByVal y As RouteMetric) As Integer
        If Not x Is Nothing AndAlso Not y Is Nothing Then
            Dim c As Integer = x.MetricValue.CompareTo(y.MetricValue)
            If c = 0 Then
                If x.Deviation IsNot Nothing AndAlso y.Deviation IsNot Nothing Then
                    ' Both deviations are present here, so the casts unwrap them without meeting a
                    ' null.
                    Return CType(x.Deviation, Integer).CompareTo(CType(y.Deviation, Integer))
                Else
                    If x.Deviation IsNot Nothing Then Return 1
                    If y.Deviation IsNot Nothing Then Return -1
                    Return 0
                End If
            End If
            Return c
        ElseIf Not x Is Nothing Then
            Return 1
        ElseIf Not y Is Nothing Then
            Return -1
        Else
            Return 0
        End If
    End Function
End Class
End Namespace
