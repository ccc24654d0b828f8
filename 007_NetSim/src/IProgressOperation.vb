''' <summary>
''' Interface that allows an object that implements progress to be readily discoverable via the IOC extensions
''' </summary>
''' <remarks></remarks>
Public Interface IProgressOperation
    Inherits IThreadedOperation


    ''' <summary>
    ''' These events carry no arguments, so handlers read the current state from the operation
    ''' itself.
    ''' </summary>
    Event ProgressChanged()
    Event ProgressTotalChanged()
    Event CurrentTaskChanged()
    Event ErrorOccured(ByVal pError As String)

    Property CurrentTask As String
    Property Current As Integer
    Property Total As Integer
End Interface
