' Data holder for one test script, stored with XmlSerializer. Name and Results are marked
' XmlIgnore, so they are neither written nor read. PostTest raises TestComplete, while PreTest
' does nothing. XML deserialization needs the parameterless constructor.
#Region  "usings"

Imports NetSim.Data
Imports System.Windows.Forms
Imports System.Xml.Serialization
#End Region


Namespace NetSim.AutomatedRegressionTester

  Public Class TestScript
    Implements ITestScript

#Region " Variables "

    Public Property Recorded As Date

#End Region

#Region " Constructors "

    Public Sub New()
    End Sub

#End Region


#Region " ITestScript Interface "

    Public Event TestComplete As ITestScript.TestCompleteEventHandler Implements ITestScript.TestComplete

    Public Property ID As Guid Implements ITestScript.ID
    ''' <summary>
    ''' This starts as an empty list, so serialized scripts with no tests never leave Tests as
    ''' Nothing.
    ''' </summary>
    Public Property Tests As List(Of BaseCommand) = New List(Of BaseCommand) Implements ITestScript.Tests
    ''' <summary>
    ''' After deserialization this holds a fresh TestResults from the initializer.
    ''' </summary>
    <XmlIgnoreAttribute> Public Property Results() As New TestResults Implements ITestScript.Results
    Public Property ManualTestFlag As Boolean Implements ITestScript.ManualTestFlag

    <XmlIgnoreAttribute> _
    Public Property Name As String Implements ITestScript.Name

    Public Sub PostTest() Implements ITestScript.PostTest
      ' With no handlers attached, RaiseEvent does nothing.
      RaiseEvent TestComplete()
    End Sub
    Public Sub PreTest() Implements ITestScript.PreTest
    End Sub

    Public Property ProductID As String Implements ITestScript.ProductID
    Public Property ProductType As String Implements ITestScript.ProductType

#End Region

  End Class

End Namespace
