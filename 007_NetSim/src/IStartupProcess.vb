''' <summary>
''' used to determine what version of netsim is running and setup OMM, skus and debug logging
''' </summary>
''' <remarks></remarks>
Public Interface IStartupProcess

    ''' <summary>
    ''' Performs the version check and the OMM, sku and debug logging setup.
    ''' </summary>
    Sub Run()

End Interface
