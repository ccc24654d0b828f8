Partial Public Class MainWindow

    ''' <summary>
    ''' What the startup process hands the main window once its loaders have finished.
    ''' </summary>
    Public Structure StartupData
        Public ActivationWizardFlag As Boolean
        Public ContinueDemoPromptFlag As Boolean
        Public SystemManager As nsEngine.SystemManager
        Public User As User
        Public NewsFeed As Xml.XmlNodeList
        Public RecentLabs As LimitedObservableCollection(Of RecentLabItem)
        Public SavedLabs As LimitedObservableCollection(Of SavedFileItem)
        Public RecentDevices As LimitedObservableCollection(Of Selnero.NetworkDesigner.Miscellaneous.RecentDevice)
        Public SavedTopologies As LimitedObservableCollection(Of SavedFileItem)
    End Structure

End Class
