Imports NetSim.Grade

Namespace NetSim.AutomatedRegressionTester
''' <summary>
'''     This class is a collection for objects that encapsulate the results of a regression test.
''' </summary>
Public Class TestResults
    ''' <summary>
    '''     A unique identifier.
    ''' </summary>
    Property ID As Guid

    ''' <summary>
    '''     The number of extra lines of output.
    ''' </summary>
    Property ExtraCount As Integer

    ''' <summary>
    '''     The number of missing lines.
    ''' </summary>
    Property MissingCount As Integer

    ''' <summary>
    '''     A collection of results for each line of output, compared to the expected results.
    ''' </summary>
    Property LineResults As List(Of LineResult)

    ''' <summary>
    '''     A list of <see cref="Result.File"/> objects that encapsulate the results of the grading.
    ''' </summary>
    ''' <value>The grade results.</value>
    Property GradeResults As List(Of Result.File)

    ''' <summary>
    '''     These are the device IDs for all the devices that were configured.
    ''' </summary>
    Property CompletedDeviceConfigurations As List(Of String)

    ''' <summary>
    '''     The actual output gathered from the devices.
    ''' </summary>
    Property Output As String

    ''' <summary>
    ''' How long it took to load the file and work with it in NetSim
    ''' </summary>
    <Xml.Serialization.XmlIgnore>
    Public Property LoadingTime As TimeSpan

    ''' <summary>
    ''' The <see cref="LoadingTime" /> property as a <see cref="String" /> so it
    ''' can be serialized to XSD's duration type.
    ''' </summary>
    ''' <remarks>
    ''' For more info, see:
    '''     http://msdn.microsoft.com/en-us/library/vstudio/ms131358
    ''' </remarks>
    <ComponentModel.Browsable(False)>
    <Xml.Serialization.XmlElement("LoadingTime", DataType:="duration")>
    Public Property LoadingTimeString() As String
        Get
            ' XmlConvert writes an ISO 8601 duration, e.g. 90 seconds becomes "PT1M30S", which
            ' matches the xs:duration type declared on the element.
            Return Xml.XmlConvert.ToString(LoadingTime)
        End Get

        Set
            ' A missing or empty element reads back as zero instead of making ToTimeSpan throw
            ' during deserialization.
            LoadingTime = If(String.IsNullOrEmpty(value), TimeSpan.Zero, Xml.XmlConvert.ToTimeSpan(value))
        End Set
    End Property


    ''' <summary>
    ''' How long the entire test run took (everything included)
    ''' </summary>
    <Xml.Serialization.XmlIgnore>
    Public Property TotalTime As TimeSpan

    ''' <summary>
    ''' The <see cref="TotalTime" /> property as a <see cref="String" /> so it
    ''' can be serialized to XSD's duration type.
    ''' </summary>
    ''' <remarks>
    ''' For more info, see:
    '''     http://msdn.microsoft.com/en-us/library/vstudio/ms131358
    ''' </remarks>
    <ComponentModel.Browsable(False)>
    <Xml.Serialization.XmlElement("TotalTime", DataType:="duration")>
    Public Property TotalTimeString() As String
        Get
            Return Xml.XmlConvert.ToString(TotalTime)
        End Get
        Set
            ' Same rule as LoadingTimeString: an empty value means zero.
            TotalTime = If(String.IsNullOrEmpty(value), TimeSpan.Zero, Xml.XmlConvert.ToTimeSpan(value))
        End Set
    End Property

    ''' <summary>
    ''' The actual result percentage.
    ''' </summary>
    <Xml.Serialization.XmlIgnore>
    Public ReadOnly Property ResultPercent As Double
        Get
            Dim successCount As Double
            ' With no line results, return 0 rather than dividing 0 by 0, which would give NaN.
            If (Me.LineResults Is Nothing OrElse Me.LineResults.Count = 0) Then
                Return 0
            Else

                ' successCount is a Double, so the division below is floating point: 3 passing
                ' lines out of 4 gives 0.75, a fraction and not a percentage scaled to 100.
                successCount = (From r As LineResult In Me.LineResults
                                Where r.Result).Count


                Return successCount / Me.LineResults.Count()
            End If
        End Get


    End Property

    ''' <summary>
    ''' One compared line of output; Result is True when that line passed.
    ''' </summary>
    <DebuggerDisplay("Result = {Result}")>
    Public Class LineResult
        Property Result As Boolean
        Property Output As String
    End Class

End Class
End Namespace
