' Drives the wizard screen where product keys are entered and activated, and also holds three
' status-to-brush converters plus the generated resource and settings accessors. The constructor
' splits the processor's keys into previously activated keys and current-session keys, then
' appends blank slots. Keys exposes a rebuilt collection with the session keys first, optionally
' followed by the activated ones. ActivationStatus is the shared gate: while it is Activating or
' PreFetching, every displayed slot is locked and adding fields and going back are refused, as is
' continuing outside offline mode. Processor events move the status, and a finished prefetch
' merges fetched products into the session list.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows.Input
Imports NetSim.Activation.UI.Common
Imports NetSim.Activation.UI.Model

Namespace ViewModel

    Partial Public Class ActivateKeysViewModel
        Inherits ViewModelBase
        Implements NetSim.Activation.UI.Model.IWizardScreen


#Region "Members"


        ''' <summary>
        ''' Supplies the keys and performs activation; the constructor subscribes to its
        ''' PrefetchKeysFinished and ActivationModeChanged events.
        ''' </summary>
        Private mWizardProcessor As ActivationWizardProcessor
        Private mIsCurrentlyActivatedKeysHidden As Boolean
        ''' <summary>
        ''' The collection the view binds to through Keys; it is replaced rather than cleared, so
        ''' each replacement is followed by a Keys notification.
        ''' </summary>
        Private mDisplayedKeySlots As ObservableCollection(Of ActivationKeyViewModel)
        ''' <summary>
        ''' Keys not yet activated plus blank entry slots, in display order; a blank slot is one
        ''' whose Key is null or empty.
        ''' </summary>
        Private mCurrentSessionKeys As ObservableCollection(Of ActivationKeyViewModel)
        ''' <summary>
        ''' Keys the processor reported as Activated when the screen was built; they are appended
        ''' after the session keys whenever the displayed list includes them.
        ''' </summary>
        Private mPreviouslyActivatedKeys As List(Of ActivationKeyViewModel)
        Private mActivationStatus As ActivationStatus
        Private mAddFieldCommand As ICommand


#End Region


#Region "Properties"

        Public ReadOnly Property Keys() As ObservableCollection(Of ActivationKeyViewModel)
            Get
                Return mDisplayedKeySlots
            End Get
        End Property

        Public Property IsCurrentlyActivatedKeysHidden() As Boolean
            Get
                Return mIsCurrentlyActivatedKeysHidden
            End Get
            Set(ByVal value As Boolean)
                ' Only a real change rebuilds the list, so assigning the current value raises no
                ' notifications.
                If value <> mIsCurrentlyActivatedKeysHidden Then
                    If value Then
                        ' Hiding keeps only the session entries. Showing appends the activated
                        ' entries after them: 6 session and 2 activated entries give 8 slots, with
                        ' the activated two last.
                        mDisplayedKeySlots = New ObservableCollection(Of ActivationKeyViewModel)(mCurrentSessionKeys)
                    Else
                        Dim items = New List(Of ActivationKeyViewModel)
                        items.AddRange(mCurrentSessionKeys)
                        items.AddRange(mPreviouslyActivatedKeys)
                        mDisplayedKeySlots = New ObservableCollection(Of ActivationKeyViewModel)(items)
                    End If

                    mIsCurrentlyActivatedKeysHidden = value
                    NotifyPropertyChanged("IsCurrentlyActivatedKeysHidden")
                    ' Keys is re-announced because the collection object itself was swapped, not
                    ' just its contents.
                    NotifyPropertyChanged("Keys")
                End If

            End Set
        End Property

        Public ReadOnly Property ActivatedKeys() As IEnumerable(Of ActivationKey)
            Get
                Dim items = New List(Of ActivationKey)
                For Each return_item In mPreviouslyActivatedKeys
                    ' Only entries still in the Activated state are counted; an entry whose key
                    ' status is no longer Activated is left out.
                    If return_item.ActivationKey.Status = ActivationKey.ActivationKeyState.Activated Then items.Add(return_item.ActivationKey)
                Next
                Return items
            End Get
        End Property

        Public ReadOnly Property CurrentSessionKeys() As ObservableCollection(Of ActivationKey)
            Get
                ' Builds a new collection of the underlying model keys on every call, so changes
                ' to the returned collection do not reach the screen.
                Dim items = New ObservableCollection(Of ActivationKey)
                For Each return_item In mCurrentSessionKeys
                    items.Add(return_item.ActivationKey)
                Next
                Return items
            End Get
        End Property

        Public Property ActivationStatus() As ActivationStatus
            Get
                Return mActivationStatus
            End Get
            Set(ByVal value As ActivationStatus)
                ' Returning early on an unchanged value skips both the slot loop and the
                ' notification.
                If value = mActivationStatus Then Return

                ' Both Activating and PreFetching lock every displayed slot; None and Finished
                ' unlock them.
                If value = ActivationStatus.Activating OrElse value = ActivationStatus.PreFetching Then
                    ' Walks mDisplayedKeySlots, so that collection must exist before the first
                    ' assignment. Entries not currently displayed keep their previous IsActivating
                    ' value.
                    For Each itm In mDisplayedKeySlots
                        itm.IsActivating = True
                    Next
                Else
                    For Each itm In mDisplayedKeySlots
                        itm.IsActivating = False
                    Next
                End If


                mActivationStatus = value
                NotifyPropertyChanged("ActivationStatus")

            End Set
        End Property

#End Region

        Public Sub New(ByVal wizardProcessor As ActivationWizardProcessor)

            ' Gathers the session entries before they are copied into mCurrentSessionKeys; inside
            ' this method it shadows the CurrentSessionKeys property.
            Dim CurrentSessionKeys = New List(Of ActivationKeyViewModel)
            mWizardProcessor = wizardProcessor

            mIsCurrentlyActivatedKeysHidden = True
            mCurrentSessionKeys = New ObservableCollection(Of ActivationKeyViewModel)
            mPreviouslyActivatedKeys = New List(Of ActivationKeyViewModel)

            For Each key In mWizardProcessor.ActivationKeys

                Dim vm = New ActivationKeyViewModel(key)
                AddHandler vm.RemoveKey, AddressOf RemoveKey_Clicked

                ' Keys already Activated go to the separate list; a key with any other status
                ' becomes a session entry that can still be edited or removed.
                If key.Status = ActivationKey.ActivationKeyState.Activated Then
                    mPreviouslyActivatedKeys.Add(vm)
                Else
                    CurrentSessionKeys.Add(vm)
                End If

            Next

            ' Five blank slots are always added, so a processor holding 2 activated keys and 1
            ' failed key yields 6 session entries and 2 activated entries.
            For counter = 0 To 4

                Dim vm = New ActivationKeyViewModel(New ActivationKey)
                AddHandler vm.RemoveKey, AddressOf RemoveKey_Clicked

                CurrentSessionKeys.Add(vm)

            Next

            mCurrentSessionKeys = New ObservableCollection(Of ActivationKeyViewModel)(CurrentSessionKeys)

            ' The flag was set to True above, so the displayed list starts with only the session
            ' entries.
            If Not mIsCurrentlyActivatedKeysHidden Then
                CurrentSessionKeys.AddRange(mPreviouslyActivatedKeys)
            End If

            ' Must be built before any status assignment below, because the ActivationStatus
            ' setter iterates this collection.
            mDisplayedKeySlots = New ObservableCollection(Of ActivationKeyViewModel)(CurrentSessionKeys)

            ' Offline mode never waits for the prefetch. When online and the prefetch is done, the
            ' status is left at its zero value, None.
            If mWizardProcessor.ActivationMode = ActivationMode.Offline Then
                ActivationStatus = ActivationStatus.None
            ElseIf Not mWizardProcessor.PrefetchKeysComplete Then
                ' Locks the slots and waits for the fetch result. If the prefetch had already
                ' completed, no handler is attached and this screen merges no fetched keys.
                ActivationStatus = ActivationStatus.PreFetching
                'Add event handler, async task is still executing
                AddHandler mWizardProcessor.PrefetchKeysFinished, AddressOf WizardProcessor_PrefetchKeysFinished
            End If

            ' Subscribed in every mode so that a later switch between online and offline
            ' re-evaluates the lock.
            AddHandler mWizardProcessor.ActivationModeChanged, AddressOf WizardProcessor_ActivationModeChanged

        End Sub

#Region "Commands"

#Region "Add Field Command"

        Public ReadOnly Property AddFieldCommand() As ICommand
            Get
                ' Created on first access and reused afterwards, with CanAddField as its
                ' CanExecute check.
                If mAddFieldCommand Is Nothing Then
                    mAddFieldCommand = New CommandBase(New Action(Of Object)(AddressOf AddField), New Predicate(Of Object)(AddressOf CanAddField))
                End If
                Return mAddFieldCommand
            End Get
        End Property

        Private Sub AddField(ByVal parameters As Object)

            Dim vm = New ActivationKeyViewModel(New ActivationKey)
            AddHandler vm.RemoveKey, AddressOf RemoveKey_Clicked

            mCurrentSessionKeys.Add(vm)
            ' The index equals the old session count, which is right after the existing session
            ' entries and before any activated entries shown. For example, with 6 session and 2
            ' activated entries displayed, the new entry lands at index 6. This relies on the
            ' displayed list starting with the session entries in the same order.
            mDisplayedKeySlots.Insert(mCurrentSessionKeys.Count - 1, mCurrentSessionKeys(mCurrentSessionKeys.Count - 1))

            NotifyPropertyChanged("Keys")

        End Sub

        Private Function CanAddField(ByVal parameters As Object) As Boolean
            ' Adding is refused while the slots are locked; only other states allow it.
            If mActivationStatus = ActivationStatus.Activating OrElse mActivationStatus = ActivationStatus.PreFetching Then
                Return False
            Else
                Return True
            End If
        End Function

#End Region

#End Region

#Region "Event Handlers"

        Private Sub WizardProcessor_ActivationModeChanged(ByVal sender As Object, ByVal e As ActivationModeChangedEventArgs)

            ' Offline mode, or any mode once the prefetch is complete, unlocks the slots;
            ' otherwise the screen locks again until the prefetch finishes.
            If e.NewValue = ActivationMode.Offline OrElse mWizardProcessor.PrefetchKeysComplete Then
                ActivationStatus = ActivationStatus.None
            ElseIf Not mWizardProcessor.PrefetchKeysComplete Then
                ActivationStatus = ActivationStatus.PreFetching
            End If

        End Sub

        Public Sub RefreshKeys()

            ' When hidden, only the session entries are shown. Otherwise the tail is rebuilt from
            ' every key the processor currently holds, wrapped in new view models instead of the
            ' stored activated entries.
            If mIsCurrentlyActivatedKeysHidden Then
                mDisplayedKeySlots = New ObservableCollection(Of ActivationKeyViewModel)(mCurrentSessionKeys)
            Else
                Dim items = New List(Of ActivationKeyViewModel)
                items.AddRange(mCurrentSessionKeys)
                For Each key In mWizardProcessor.ActivationKeys
                    items.Add(New ActivationKeyViewModel(key))
                Next
                mDisplayedKeySlots = New ObservableCollection(Of ActivationKeyViewModel)(items)
            End If

            NotifyPropertyChanged("Keys")

        End Sub

        Private Sub RemoveKey_Clicked(ByVal sender As Object, ByVal e As ActivationKeyRemovedEventArgs)

            Dim vm = TryCast(sender, ActivationKeyViewModel)
            If vm IsNot Nothing Then
                'Remove from collection
                mWizardProcessor.RemoveFailedKey(vm.ActivationKey)
                mDisplayedKeySlots.Remove(vm)
                mCurrentSessionKeys.Remove(vm)
                NotifyPropertyChanged("Keys")
                ' Detaching stops this screen's handler from keeping a reference to the removed
                ' view model.
                RemoveHandler vm.RemoveKey, AddressOf RemoveKey_Clicked
            End If

        End Sub


        Private Sub WizardProcessor_PrefetchKeysFinished(ByVal sender As Object, ByVal e As PrefetchKeysFinishedEventArgs)

            ' Copies the fetched products so that matched products can be removed from this list
            ' as duplicates are found.
            Dim products = New List(Of nsEngine.Activation.Product)(e.Keys)
            Try
                ' Set first so the slots unlock even if the merge below throws and the exception
                ' is swallowed.
                ActivationStatus = ActivationStatus.None


                ' Drops fetched products that are already shown as activated keys, so they are not
                ' added twice.
                For Each key In mPreviouslyActivatedKeys
                    ' SingleOrDefault throws if two fetched products share a key, and the Catch
                    ' below then ends the merge early.
                    Dim product = products.Where(Function(p) p.Key = key.Key).SingleOrDefault
                    If product IsNot Nothing Then products.Remove(product)
                Next

                For Each key In mCurrentSessionKeys
                    ' Blank slots have no key to match against and are skipped.
                    If key.Key Is Nothing Then Continue For
                    Dim product = products.Where(Function(p) p.Key = key.Key).SingleOrDefault
                    If product IsNot Nothing Then products.Remove(product)
                Next


                Dim insertPosition As Integer

                ' Finds the first session entry with a null or empty key, so fetched keys go above
                ' the blank slots. With 1 typed key followed by 5 blanks, insertPosition is 1.
                For counter = 0 To mCurrentSessionKeys.Count
                    If String.IsNullOrEmpty(mCurrentSessionKeys(counter).Key) Then
                        insertPosition = counter
                        Exit For
                    End If
                Next


                For Each product In products
                    Dim view_model = New ActivationKeyViewModel(New ActivationKey With {.Key = product.Key, .Sku = product.Sku})
                    AddHandler view_model.RemoveKey, AddressOf RemoveKey_Clicked
                    ' Every product is inserted at the same index, so later products push earlier
                    ' ones down: inserting A and then B at index 1 gives the typed key, B, A, then
                    ' the blanks.
                    mCurrentSessionKeys.Insert(insertPosition, view_model)
                Next

                Dim items = New List(Of ActivationKeyViewModel)
                items.AddRange(mCurrentSessionKeys)
                items.AddRange(mPreviouslyActivatedKeys)
                ' Rebuilt with the activated entries appended after the merged session entries,
                ' then re-announced.
                mDisplayedKeySlots = New ObservableCollection(Of ActivationKeyViewModel)(items)
                NotifyPropertyChanged("Keys")

            Catch ex As Exception
                'Ignore
            End Try

        End Sub


#End Region

#Region "IWizardScreen Implementation"

        Public Function CanContinue() As Boolean Implements IWizardScreen.CanContinue
            ' Offline mode can always continue; any other mode is blocked while the status is
            ' Activating or PreFetching.
            If mWizardProcessor.ActivationMode <> ActivationMode.Offline AndAlso _
                    (mActivationStatus = ActivationStatus.Activating OrElse mActivationStatus = ActivationStatus.PreFetching) Then
                Return False
            Else
                Return True
            End If
        End Function

        Public Sub SetNextScreen(screens As IEnumerable(Of IWizardScreen), ByRef nextScreen As IWizardScreen) Implements IWizardScreen.SetNextScreen

            ' Moving forward starts work on the processor rather than choosing nextScreen: online
            ' mode activates the keys, and any other mode creates an activation request.
            If mWizardProcessor.ActivationMode = ActivationMode.Online Then
                mWizardProcessor.ActivateKeys()
            Else
                mWizardProcessor.CreateRequest()
            End If

        End Sub

        Public Sub SetPreviousScreen(screens As IEnumerable(Of IWizardScreen), ByRef previousScreen As IWizardScreen) Implements IWizardScreen.SetPreviousScreen

            ' Online mode goes back to the usage-mode screen and any other mode to the
            ' activation-request screen, each taken from the screens passed in.
            If mWizardProcessor.ActivationMode = ActivationMode.Online Then
                previousScreen = WizardExtensions.GetInstance(Of UsageModeViewModel)(screens)
            Else
                previousScreen = WizardExtensions.GetInstance(Of ActivationRequestViewModel)(screens)
            End If

        End Sub

        Public Function CanGoBack() As Boolean Implements IWizardScreen.CanGoBack
            ' Applies the same lock rule as CanContinue.
            If mWizardProcessor.ActivationMode <> ActivationMode.Offline AndAlso
                    (mActivationStatus = ActivationStatus.Activating OrElse mActivationStatus = ActivationStatus.PreFetching) Then
                Return False
            Else
                Return True
            End If
        End Function

#End Region

    End Class

End Namespace

#Region "Other stuff"


Namespace Common


    ''' <summary>
    ''' Maps an ActivationKey's status to a background brush: separate tints for Activated and
    ''' Failed, and white for None, any other status, or a value that is not an ActivationKey.
    ''' </summary>
    Public Class StateToBackgroundColorConverter
        Implements System.Windows.Data.IValueConverter

        ''' <summary>
        ''' Creates a new brush on every call.
        ''' </summary>
        Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
            Dim key = TryCast(value, Model.ActivationKey)
            If key IsNot Nothing Then
                Select Case key.Status
                    Case Model.ActivationKey.ActivationKeyState.Activated
                        Return New Windows.Media.SolidColorBrush(Windows.Media.Color.FromRgb(223, 240, 216))
                    Case Model.ActivationKey.ActivationKeyState.Failed
                        Return New Windows.Media.SolidColorBrush(Windows.Media.Color.FromRgb(242, 222, 222))
                    Case Model.ActivationKey.ActivationKeyState.None
                        Return New Windows.Media.SolidColorBrush(Windows.Media.Colors.White)
                End Select
            End If
            Return New Windows.Media.SolidColorBrush(Windows.Media.Colors.White)
        End Function

        ''' <summary>
        ''' Converting back is not supported and returns Nothing, so bindings using this converter
        ''' are one-way.
        ''' </summary>
        Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
            Return Nothing
        End Function

    End Class

End Namespace

Namespace Common

    ''' <summary>
    ''' Follows the background converter's pattern, but None and unmatched values return the default
    ''' value registered for Control.BorderBrush, so the control keeps its ordinary border.
    ''' </summary>
    Public Class StateToBorderColorConverter
        Implements System.Windows.Data.IValueConverter

        Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
            Dim key = TryCast(value, Model.ActivationKey)
            If key IsNot Nothing Then
                Select Case key.Status
                    Case Model.ActivationKey.ActivationKeyState.Activated
                        Return New Windows.Media.SolidColorBrush(Windows.Media.Color.FromRgb(214, 233, 198))
                    Case Model.ActivationKey.ActivationKeyState.Failed
                        Return New Windows.Media.SolidColorBrush(Windows.Media.Color.FromRgb(235, 204, 209))
                    Case Model.ActivationKey.ActivationKeyState.None
                        Return Windows.Controls.Control.BorderBrushProperty.DefaultMetadata.DefaultValue
                End Select
            End If
            Return Windows.Controls.Control.BorderBrushProperty.DefaultMetadata.DefaultValue
        End Function

        Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
            Return Nothing
        End Function
    End Class

End Namespace

Namespace Common


    ''' <summary>
    ''' Follows the same pattern for text: None and unmatched values fall back to the default value
    ''' registered for Control.Foreground.
    ''' </summary>
    Public Class StateToForegroundColorConverter
        Implements System.Windows.Data.IValueConverter

        Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
            Dim key = TryCast(value, Model.ActivationKey)
            If key IsNot Nothing Then
                Select Case key.Status
                    Case Model.ActivationKey.ActivationKeyState.Activated
                        Return New Windows.Media.SolidColorBrush(Windows.Media.Color.FromRgb(60, 118, 61))
                    Case Model.ActivationKey.ActivationKeyState.Failed
                        Return New Windows.Media.SolidColorBrush(Windows.Media.Color.FromRgb(169, 68, 66))
                    Case Model.ActivationKey.ActivationKeyState.None
                        Return Windows.Controls.Control.ForegroundProperty.DefaultMetadata.DefaultValue
                End Select
            End If
            Return Windows.Controls.Control.ForegroundProperty.DefaultMetadata.DefaultValue
        End Function

        Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
            Return Nothing
        End Function
    End Class


End Namespace

Namespace My.Resources
    '''<summary>
    '''A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        ''' <summary>
        ''' Created on first use by ResourceManager and cached afterwards.
        ''' </summary>
        Private resourceMan As Global.System.Resources.ResourceManager

        ''' <summary>
        ''' Remains Nothing until Culture is assigned.
        ''' </summary>
        Private resourceCulture As Global.System.Globalization.CultureInfo

        '''<summary>
        '''Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    ' Looks up resources under the base name NetSim.Activation.UI.Resources in
                    ' this module's assembly.
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("NetSim.Activation.UI.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''Overrides the current thread's CurrentUICulture property for all
        '''resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property
    End Module
End Namespace

<Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
 Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "10.0.0.0"), _
 Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
Partial Friend NotInheritable Class MySettings
    Inherits Global.System.Configuration.ApplicationSettingsBase

    ''' <summary>
    ''' Created once when the class initializes, and wrapped by ApplicationSettingsBase.Synchronized
    ''' so that access from several threads is synchronized.
    ''' </summary>
    Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings), MySettings)

    Public Shared ReadOnly Property [Default]() As MySettings
        Get
            Return defaultInstance
        End Get
    End Property
End Class

Namespace My
<Global.Microsoft.VisualBasic.HideModuleNameAttribute(), _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
 Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()> _
Friend Module MySettingsProperty

    <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")> _
    Friend ReadOnly Property Settings() As Global.NetSim.Activation.UI.MySettings
        Get
            ' My.Settings therefore returns the same shared instance as MySettings.Default.
            Return Global.NetSim.Activation.UI.MySettings.Default
        End Get
    End Property
End Module
End Namespace

#End Region
