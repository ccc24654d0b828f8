Namespace NetworkDesigner.Miscellaneous
''' <summary>
''' Holds one device model and cannot change after construction. Fields are assigned only in the
''' parameterized constructor and exposed through read-only properties, so a different configuration
''' needs a new instance.
''' </summary>
Public Class NVDataRow
    ''' <summary>
    ''' Model is argument 1 of the parameterized constructor and is kept as the same String
    ''' reference that was passed. .NET String values cannot change in place, so the text seen
    ''' through Model stays exactly as given, including any surrounding spaces or letter case.
    ''' </summary>
    Private m_Model As String
    ''' <summary>
    ''' Series is argument 2. Nothing in this class ties it to Model, so two instances may carry the
    ''' same Model with different Series values, or the reverse, and neither is rejected.
    ''' </summary>
    Private m_Series As String
    ''' <summary>
    ''' DeviceType is argument 3, the last required one. It is free text that the class never
    ''' compares with anything, so variants in spelling or case stay distinct values for any caller
    ''' that matches on it.
    ''' </summary>
    Private m_DeviceType As String
    ''' <summary>
    ''' Wans and Slots are stored independently of NumberOfOptions and the interface counts. No
    ''' relation between them is enforced here.
    ''' </summary>
    Private m_Wans As Integer
    ''' <summary>
    ''' Wans is argument 4 and Slots argument 5. Both are Integer, so a positional call that writes
    ''' them in swapped order still compiles and stores each value in the other field.
    ''' </summary>
    Private m_Slots As Integer
    ''' <summary>
    ''' Default counts describe the interfaces present without any option. They are kept separate
    ''' from the per-option counts, so a total for a configured device is the default count plus the
    ''' count on each chosen option.
    ''' </summary>
    Private m_DefaultEthernetInterfaces As Integer
    ''' <summary>
    ''' The six default counts take arguments 6 through 11 in the order Ethernet, FastEthernet,
    ''' Gigabit, Console, Serial, BRI. Console sits between Gigabit and Serial here, while each
    ''' option group goes straight from Gigabit to Serial. Reusing a default argument list as the
    ''' pattern for an option list therefore shifts Serial and BRI by one place.
    ''' </summary>
    Private m_DefaultFastEthernetInterfaces As Integer
    Private m_DefaultGigabitEthernetInterfaces As Integer
    ''' <summary>
    ''' Console appears only in this default set, so this field is the only console count an
    ''' instance holds. Code that walks the option groups finds no console value to add.
    ''' </summary>
    Private m_DefaultConsoleInterfaces As Integer
    Private m_DefaultSerialInterfaces As Integer
    Private m_DefaultBriInterface As Integer
    ''' <summary>
    ''' Argument 12, the last value before the option groups begin. For a device with three options,
    ''' a positional call lists 12 values up to this one and then 15 option counts in arguments 13
    ''' through 27, which is 3 groups of 5.
    ''' </summary>
    Private m_NumberOfOptions As Integer
    ''' <summary>
    ''' Nine fixed option groups of five counts each, 45 fields in all. Options carry no console
    ''' count; console interfaces appear only in the default set. A tenth option would need five new
    ''' fields, five properties and five constructor parameters, added after the option nine BRI
    ''' parameter to keep existing positional calls in place.
    ''' </summary>
    Private m_EthernetInterfacesOnOptionOne As Integer
    ''' <summary>
    ''' Option one fills arguments 13 to 17: Ethernet 13, FastEthernet 14, Gigabit 15, Serial 16,
    ''' BRI 17. A positional call that stops at argument 17 leaves all later groups at 0.
    ''' </summary>
    Private m_FastEthernetInterfacesOnOptionOne As Integer
    Private m_GigabitEthernetInterfacesOnOptionOne As Integer
    Private m_SerialInterfacesOnOptionOne As Integer
    Private m_BriInterfacesOnOptionOne As Integer
    ''' <summary>
    ''' Option two fills arguments 18 to 22. Its Ethernet count is at 13 + 5 × 1 = 18 and its BRI
    ''' count four places later at 22.
    ''' </summary>
    Private m_EthernetInterfacesOnOptionTwo As Integer
    Private m_FastEthernetInterfacesOnOptionTwo As Integer
    Private m_GigabitEthernetInterfacesOnOptionTwo As Integer
    Private m_SerialInterfacesOnOptionTwo As Integer
    Private m_BriInterfacesOnOptionTwo As Integer
    ''' <summary>
    ''' Option three fills arguments 23 to 27, and option four, which starts below, fills 28 to 32.
    ''' </summary>
    Private m_EthernetInterfacesOnOptionThree As Integer
    Private m_FastEthernetInterfacesOnOptionThree As Integer
    Private m_GigabitEthernetInterfacesOnOptionThree As Integer
    Private m_SerialInterfacesOnOptionThree As Integer
    Private m_BriInterfacesOnOptionThree As Integer
    Private m_EthernetInterfacesOnOptionFour As Integer
    Private m_FastEthernetInterfacesOnOptionFour As Integer
    Private m_GigabitEthernetInterfacesOnOptionFour As Integer
    Private m_SerialInterfacesOnOptionFour As Integer
    Private m_BriInterfacesOnOptionFour As Integer
    ''' <summary>
    ''' Option five fills arguments 33 to 37, where 33 is 13 + 5 × 4.
    ''' </summary>
    Private m_EthernetInterfacesOnOptionFive As Integer
    Private m_FastEthernetInterfacesOnOptionFive As Integer
    Private m_GigabitEthernetInterfacesOnOptionFive As Integer
    Private m_SerialInterfacesOnOptionFive As Integer
    Private m_BriInterfacesOnOptionFive As Integer
    ''' <summary>
    ''' Option six fills arguments 38 to 42, and option seven, below it, fills 43 to 47.
    ''' </summary>
    Private m_EthernetInterfacesOnOptionSix As Integer
    Private m_FastEthernetInterfacesOnOptionSix As Integer
    Private m_GigabitEthernetInterfacesOnOptionSix As Integer
    Private m_SerialInterfacesOnOptionSix As Integer
    Private m_BriInterfacesOnOptionSix As Integer
    Private m_EthernetInterfacesOnOptionSeven As Integer
    Private m_FastEthernetInterfacesOnOptionSeven As Integer
    Private m_GigabitEthernetInterfacesOnOptionSeven As Integer
    Private m_SerialInterfacesOnOptionSeven As Integer
    Private m_BriInterfacesOnOptionSeven As Integer
    ''' <summary>
    ''' Option eight fills arguments 48 to 52.
    ''' </summary>
    Private m_EthernetInterfacesOnOptionEight As Integer
    Private m_FastEthernetInterfacesOnOptionEight As Integer
    Private m_GigabitEthernetInterfacesOnOptionEight As Integer
    Private m_SerialInterfacesOnOptionEight As Integer
    Private m_BriInterfacesOnOptionEight As Integer
    ''' <summary>
    ''' Option nine fills arguments 53 to 57. Its BRI count is the last Integer parameter and sits
    ''' directly before the Boolean at 58.
    ''' </summary>
    Private m_EthernetInterfacesOnOptionNine As Integer
    Private m_FastEthernetInterfacesOnOptionNine As Integer
    Private m_GigabitEthernetInterfacesOnOptionNine As Integer
    Private m_SerialInterfacesOnOptionNine As Integer
    Private m_BriInterfacesOnOptionNine As Integer
    ''' <summary>
    ''' Set only through the last constructor parameter; False unless given.
    ''' </summary>
    Private m_CiscoModel As Boolean

    ''' <summary>
    ''' This and every other property here is ReadOnly with no setter. Assigning to it fails to
    ''' compile, including through an object initializer such as New NVDataRow With {.Model = ...},
    ''' so the value can come only from constructor argument 1.
    ''' </summary>
    Public ReadOnly Property Model() As String
        Get
            Return m_Model
        End Get
    End Property

    Public ReadOnly Property Series() As String
        Get
            Return m_Series
        End Get
    End Property

    Public ReadOnly Property DeviceType() As String
        Get
            Return m_DeviceType
        End Get
    End Property

    Public ReadOnly Property Wans() As Integer
        Get
            Return m_Wans
        End Get
    End Property

    Public ReadOnly Property Slots() As Integer
        Get
            Return m_Slots
        End Get
    End Property

    ''' <summary>
    ''' Each default property returns its own field and adds nothing from the options. A caller
    ''' wanting a combined figure sums them itself; for example, DefaultEthernetInterfaces 2 plus
    ''' EthernetInterfacesOnOptionOne 1 plus EthernetInterfacesOnOptionTwo 4 gives 7 with options
    ''' one and two chosen.
    ''' </summary>
    Public ReadOnly Property DefaultEthernetInterfaces() As Integer
        Get
            Return m_DefaultEthernetInterfaces
        End Get
    End Property

    ''' <summary>
    ''' Returns argument 7. DefaultGigabitEthernetInterfaces below returns argument 8; these Integer
    ''' neighbours can be exchanged in a positional call without any compile error.
    ''' </summary>
    Public ReadOnly Property DefaultFastEthernetInterfaces() As Integer
        Get
            Return m_DefaultFastEthernetInterfaces
        End Get
    End Property

    Public ReadOnly Property DefaultGigabitEthernetInterfaces() As Integer
        Get
            Return m_DefaultGigabitEthernetInterfaces
        End Get
    End Property

    Public ReadOnly Property DefaultConsoleInterfaces() As Integer
        Get
            Return m_DefaultConsoleInterfaces
        End Get
    End Property

    ''' <summary>
    ''' Returns argument 10. That is one place after the console count at 9, not directly after
    ''' Gigabit at 8.
    ''' </summary>
    Public ReadOnly Property DefaultSerialInterfaces() As Integer
        Get
            Return m_DefaultSerialInterfaces
        End Get
    End Property

    ''' <summary>
    ''' Reads m_DefaultBriInterface. The plural property name matches neither the field nor the
    ''' constructor parameter.
    ''' </summary>
    Public ReadOnly Property DefaultBriInterfaces() As Integer
        Get
            Return m_DefaultBriInterface
        End Get
    End Property

    ''' <summary>
    ''' The OnOption properties are separate names, not an indexed list, so code that loops from 1
    ''' to NumberOfOptions must map each number to its property group itself, for example 3 to the
    ''' OnOptionThree properties. With a value of 0, such a For loop from 1 runs no times.
    ''' </summary>
    Public ReadOnly Property NumberOfOptions() As Integer
        Get
            Return m_NumberOfOptions
        End Get
    End Property

    ''' <summary>
    ''' Every OnOption property returns the stored count even when its option number is greater than
    ''' NumberOfOptions. A 0 means either none on that option or a value never passed.
    ''' </summary>
    Public ReadOnly Property EthernetInterfacesOnOptionOne() As Integer
        Get
            Return m_EthernetInterfacesOnOptionOne
        End Get
    End Property

    Public ReadOnly Property FastEthernetInterfacesOnOptionOne() As Integer
        Get
            Return m_FastEthernetInterfacesOnOptionOne
        End Get
    End Property

    Public ReadOnly Property GigabitEthernetInterfacesOnOptionOne() As Integer
        Get
            Return m_GigabitEthernetInterfacesOnOptionOne
        End Get
    End Property

    Public ReadOnly Property SerialInterfacesOnOptionOne() As Integer
        Get
            Return m_SerialInterfacesOnOptionOne
        End Get
    End Property

    Public ReadOnly Property BriInterfacesOnOptionOne() As Integer
        Get
            Return m_BriInterfacesOnOptionOne
        End Get
    End Property

    Public ReadOnly Property EthernetInterfacesOnOptionTwo() As Integer
        Get
            Return m_EthernetInterfacesOnOptionTwo
        End Get
    End Property

    Public ReadOnly Property FastEthernetInterfacesOnOptionTwo() As Integer
        Get
            Return m_FastEthernetInterfacesOnOptionTwo
        End Get
    End Property

    Public ReadOnly Property GigabitEthernetInterfacesOnOptionTwo() As Integer
        Get
            Return m_GigabitEthernetInterfacesOnOptionTwo
        End Get
    End Property

    Public ReadOnly Property SerialInterfacesOnOptionTwo() As Integer
        Get
            ' Returns argument 21. Serial is the fourth count in every option group, at 13 + 5 ×
            ' (k − 1) + 3, which gives 16, 21, 26 and so on up to 56 for option nine.
            Return m_SerialInterfacesOnOptionTwo
        End Get
    End Property

    Public ReadOnly Property BriInterfacesOnOptionTwo() As Integer
        Get
            Return m_BriInterfacesOnOptionTwo
        End Get
    End Property

    Public ReadOnly Property EthernetInterfacesOnOptionThree() As Integer
        Get
            Return m_EthernetInterfacesOnOptionThree
        End Get
    End Property

    Public ReadOnly Property FastEthernetInterfacesOnOptionThree() As Integer
        Get
            Return m_FastEthernetInterfacesOnOptionThree
        End Get
    End Property

    Public ReadOnly Property GigabitEthernetInterfacesOnOptionThree() As Integer
        Get
            Return m_GigabitEthernetInterfacesOnOptionThree
        End Get
    End Property

    Public ReadOnly Property SerialInterfacesOnOptionThree() As Integer
        Get
            Return m_SerialInterfacesOnOptionThree
        End Get
    End Property

    Public ReadOnly Property BriInterfacesOnOptionThree() As Integer
        Get
            Return m_BriInterfacesOnOptionThree
        End Get
    End Property

    Public ReadOnly Property EthernetInterfacesOnOptionFour() As Integer
        Get
            Return m_EthernetInterfacesOnOptionFour
        End Get
    End Property

    Public ReadOnly Property FastEthernetInterfacesOnOptionFour() As Integer
        Get
            ' Returns argument 29, the second count of option four's group starting at 28.
            Return m_FastEthernetInterfacesOnOptionFour
        End Get
    End Property

    Public ReadOnly Property GigabitEthernetInterfacesOnOptionFour() As Integer
        Get
            Return m_GigabitEthernetInterfacesOnOptionFour
        End Get
    End Property

    Public ReadOnly Property SerialInterfacesOnOptionFour() As Integer
        Get
            Return m_SerialInterfacesOnOptionFour
        End Get
    End Property

    Public ReadOnly Property BriInterfacesOnOptionFour() As Integer
        Get
            Return m_BriInterfacesOnOptionFour
        End Get
    End Property

    Public ReadOnly Property EthernetInterfacesOnOptionFive() As Integer
        Get
            Return m_EthernetInterfacesOnOptionFive
        End Get
    End Property

    Public ReadOnly Property FastEthernetInterfacesOnOptionFive() As Integer
        Get
            Return m_FastEthernetInterfacesOnOptionFive
        End Get
    End Property

    Public ReadOnly Property GigabitEthernetInterfacesOnOptionFive() As Integer
        Get
            ' Returns argument 35, the third count of option five's group starting at 33.
            Return m_GigabitEthernetInterfacesOnOptionFive
        End Get
    End Property

    Public ReadOnly Property SerialInterfacesOnOptionFive() As Integer
        Get
            Return m_SerialInterfacesOnOptionFive
        End Get
    End Property

    Public ReadOnly Property BriInterfacesOnOptionFive() As Integer
        Get
            Return m_BriInterfacesOnOptionFive
        End Get
    End Property

    Public ReadOnly Property EthernetInterfacesOnOptionSix() As Integer
        Get
            Return m_EthernetInterfacesOnOptionSix
        End Get
    End Property

    Public ReadOnly Property FastEthernetInterfacesOnOptionSix() As Integer
        Get
            Return m_FastEthernetInterfacesOnOptionSix
        End Get
    End Property

    Public ReadOnly Property GigabitEthernetInterfacesOnOptionSix() As Integer
        Get
            Return m_GigabitEthernetInterfacesOnOptionSix
        End Get
    End Property

    Public ReadOnly Property SerialInterfacesOnOptionSix() As Integer
        Get
            Return m_SerialInterfacesOnOptionSix
        End Get
    End Property

    Public ReadOnly Property BriInterfacesOnOptionSix() As Integer
        Get
            ' Returns argument 42, the fifth and last count of option six's group starting at 38.
            Return m_BriInterfacesOnOptionSix
        End Get
    End Property

    Public ReadOnly Property EthernetInterfacesOnOptionSeven() As Integer
        Get
            Return m_EthernetInterfacesOnOptionSeven
        End Get
    End Property

    Public ReadOnly Property FastEthernetInterfacesOnOptionSeven() As Integer
        Get
            Return m_FastEthernetInterfacesOnOptionSeven
        End Get
    End Property

    Public ReadOnly Property GigabitEthernetInterfacesOnOptionSeven() As Integer
        Get
            Return m_GigabitEthernetInterfacesOnOptionSeven
        End Get
    End Property

    Public ReadOnly Property SerialInterfacesOnOptionSeven() As Integer
        Get
            Return m_SerialInterfacesOnOptionSeven
        End Get
    End Property

    Public ReadOnly Property BriInterfacesOnOptionSeven() As Integer
        Get
            ' Returns argument 47, the BRI count closing option seven's group of 43 to 47.
            Return m_BriInterfacesOnOptionSeven
        End Get
    End Property

    Public ReadOnly Property EthernetInterfacesOnOptionEight() As Integer
        Get
            Return m_EthernetInterfacesOnOptionEight
        End Get
    End Property

    Public ReadOnly Property FastEthernetInterfacesOnOptionEight() As Integer
        Get
            Return m_FastEthernetInterfacesOnOptionEight
        End Get
    End Property

    Public ReadOnly Property GigabitEthernetInterfacesOnOptionEight() As Integer
        Get
            ' Returns argument 50, the Gigabit count of option eight's group starting at 48.
            Return m_GigabitEthernetInterfacesOnOptionEight
        End Get
    End Property

    Public ReadOnly Property SerialInterfacesOnOptionEight() As Integer
        Get
            Return m_SerialInterfacesOnOptionEight
        End Get
    End Property

    Public ReadOnly Property BriInterfacesOnOptionEight() As Integer
        Get
            Return m_BriInterfacesOnOptionEight
        End Get
    End Property

    Public ReadOnly Property EthernetInterfacesOnOptionNine() As Integer
        Get
            ' Returns argument 53, the first count of the final option group.
            Return m_EthernetInterfacesOnOptionNine
        End Get
    End Property

    Public ReadOnly Property FastEthernetInterfacesOnOptionNine() As Integer
        Get
            Return m_FastEthernetInterfacesOnOptionNine
        End Get
    End Property

    Public ReadOnly Property GigabitEthernetInterfacesOnOptionNine() As Integer
        Get
            Return m_GigabitEthernetInterfacesOnOptionNine
        End Get
    End Property

    Public ReadOnly Property SerialInterfacesOnOptionNine() As Integer
        Get
            Return m_SerialInterfacesOnOptionNine
        End Get
    End Property

    Public ReadOnly Property BriInterfacesOnOptionNine() As Integer
        Get
            Return m_BriInterfacesOnOptionNine
        End Get
    End Property

    ''' <summary>
    ''' To set this positionally, a call must reach position 58, writing 57 earlier arguments or
    ''' empty comma placeholders. A named argument such as _CiscoModel:=True sets it alone and
    ''' leaves every count at its 0 default.
    ''' </summary>
    Public ReadOnly Property CiscoModel() As Boolean
        Get
            Return m_CiscoModel
        End Get
    End Property

    ''' <summary>
    ''' Leaves Model, Series and DeviceType as Nothing, every count at 0 and CiscoModel False.
    ''' Nothing in this class sets them afterwards, so such an instance keeps those values for its
    ''' lifetime.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Only the first three arguments are required. Every count defaults to 0 and CiscoModel
    ''' defaults to False. The 54 Integer parameters sit in a fixed order, so a positional call that
    ''' skips or swaps one still compiles and shifts every later value into the wrong field. Named
    ''' arguments avoid that. The five counts for option k start at argument 13 + 5 * (k - 1),
    ''' counting from 1, in the order Ethernet, FastEthernet, Gigabit, Serial, BRI. So option one
    ''' Ethernet is argument 13, option nine BRI is argument 57, and _CiscoModel is argument 58.
    ''' </summary>
    Public Sub New(ByVal _Model As [String], ByVal _Series As [String], ByVal _DeviceType As [String], _
    Optional ByVal _Wans As Integer = 0, Optional ByVal _Slots As Integer = 0, Optional ByVal _DefaultEthernetInterfaces As Integer = 0, _
    Optional ByVal _DefaultFastEthernetInterfaces As Integer = 0, Optional ByVal _DefaultGigabitEthernetInterfaces As Integer = 0, _
    Optional ByVal _DefaultConsoleInterfaces As Integer = 0, Optional ByVal _DefaultSerialInterfaces As Integer = 0, _
    Optional ByVal _DefaultBriInterface As Integer = 0, Optional ByVal _NumberOfOptions As Integer = 0, Optional ByVal _EthernetInterfacesOnOptionOne As Integer = 0, _
    Optional ByVal _FastEthernetInterfacesOnOptionOne As Integer = 0, Optional ByVal _GigabitEthernetInterfacesOnOptionOne As Integer = 0, _
    Optional ByVal _SerialInterfacesOnOptionOne As Integer = 0, Optional ByVal _BriInterfacesOnOptionOne As Integer = 0, _
    Optional ByVal _EthernetInterfacesOnOptionTwo As Integer = 0, Optional ByVal _FastEthernetInterfacesOnOptionTwo As Integer = 0, _
    Optional ByVal _GigabitEthernetInterfacesOnOptionTwo As Integer = 0, Optional ByVal _SerialInterfacesOnOptionTwo As Integer = 0, _
    Optional ByVal _BriInterfacesOnOptionTwo As Integer = 0, Optional ByVal _EthernetInterfacesOnOptionThree As Integer = 0, _
    Optional ByVal _FastEthernetInterfacesOnOptionThree As Integer = 0, Optional ByVal _GigabitEthernetInterfacesOnOptionThree As Integer = 0, _
    Optional ByVal _SerialInterfacesOnOptionThree As Integer = 0, Optional ByVal _BriInterfacesOnOptionThree As Integer = 0, _
    Optional ByVal _EthernetInterfacesOnOptionFour As Integer = 0, Optional ByVal _FastEthernetInterfacesOnOptionFour As Integer = 0, _
    Optional ByVal _GigabitEthernetInterfacesOnOptionFour As Integer = 0, Optional ByVal _SerialInterfacesOnOptionFour As Integer = 0, _
    Optional ByVal _BriInterfacesOnOptionFour As Integer = 0, Optional ByVal _EthernetInterfacesOnOptionFive As Integer = 0, _
    Optional ByVal _FastEthernetInterfacesOnOptionFive As Integer = 0, Optional ByVal _GigabitEthernetInterfacesOnOptionFive As Integer = 0, _
    Optional ByVal _SerialInterfacesOnOptionFive As Integer = 0, Optional ByVal _BriInterfacesOnOptionFive As Integer = 0, _
    Optional ByVal _EthernetInterfacesOnOptionSix As Integer = 0, Optional ByVal _FastEthernetInterfacesOnOptionSix As Integer = 0, _
    Optional ByVal _GigabitEthernetInterfacesOnOptionSix As Integer = 0, Optional ByVal _SerialInterfacesOnOptionSix As Integer = 0, _
    Optional ByVal _BriInterfacesOnOptionSix As Integer = 0, Optional ByVal _EthernetInterfacesOnOptionSeven As Integer = 0, _
    Optional ByVal _FastEthernetInterfacesOnOptionSeven As Integer = 0, Optional ByVal _GigabitEthernetInterfacesOnOptionSeven As Integer = 0, _
    Optional ByVal _SerialInterfacesOnOptionSeven As Integer = 0, Optional ByVal _BriInterfacesOnOptionSeven As Integer = 0, _
    Optional ByVal _EthernetInterfacesOnOptionEight As Integer = 0, Optional ByVal _FastEthernetInterfacesOnOptionEight As Integer = 0, _
    Optional ByVal _GigabitEthernetInterfacesOnOptionEight As Integer = 0, Optional ByVal _SerialInterfacesOnOptionEight As Integer = 0, _
    Optional ByVal _BriInterfacesOnOptionEight As Integer = 0, Optional ByVal _EthernetInterfacesOnOptionNine As Integer = 0, _
    Optional ByVal _FastEthernetInterfacesOnOptionNine As Integer = 0, Optional ByVal _GigabitEthernetInterfacesOnOptionNine As Integer = 0, _
    Optional ByVal _SerialInterfacesOnOptionNine As Integer = 0, Optional ByVal _BriInterfacesOnOptionNine As Integer = 0, Optional ByVal _CiscoModel As [Boolean] = False)
        ' No value is validated here. Nothing strings and negative counts are stored exactly as
        ' passed.
        m_Model = _Model
        ' Each field takes exactly its same-named parameter, and no assignment reads another
        ' field, so the order of these lines has no effect. Renaming a parameter does matter: it
        ' breaks every caller that passes that parameter by name.
        m_Series = _Series
        m_DeviceType = _DeviceType
        m_Wans = _Wans
        m_Slots = _Slots
        m_DefaultEthernetInterfaces = _DefaultEthernetInterfaces
        m_DefaultFastEthernetInterfaces = _DefaultFastEthernetInterfaces
        m_DefaultGigabitEthernetInterfaces = _DefaultGigabitEthernetInterfaces
        m_DefaultConsoleInterfaces = _DefaultConsoleInterfaces
        m_DefaultSerialInterfaces = _DefaultSerialInterfaces
        ' The parameter is spelled _DefaultBriInterface (singular), so a named-argument call must
        ' use that spelling rather than the property name DefaultBriInterfaces.
        m_DefaultBriInterface = _DefaultBriInterface
        ' NumberOfOptions is stored exactly as passed and is not checked against the option counts
        ' that follow. Counts for options beyond it are still stored and returned. Values above
        ' nine have no matching option fields.
        m_NumberOfOptions = _NumberOfOptions
        ' For example, New("M", "S", "T", _NumberOfOptions:=2, _SerialInterfacesOnOptionTwo:=4)
        ' stores 4 only in m_SerialInterfacesOnOptionTwo. Every other option field here receives
        ' its 0 default from the parameter list.
        m_EthernetInterfacesOnOptionOne = _EthernetInterfacesOnOptionOne
        m_FastEthernetInterfacesOnOptionOne = _FastEthernetInterfacesOnOptionOne
        m_GigabitEthernetInterfacesOnOptionOne = _GigabitEthernetInterfacesOnOptionOne
        m_SerialInterfacesOnOptionOne = _SerialInterfacesOnOptionOne
        m_BriInterfacesOnOptionOne = _BriInterfacesOnOptionOne
        m_EthernetInterfacesOnOptionTwo = _EthernetInterfacesOnOptionTwo
        m_FastEthernetInterfacesOnOptionTwo = _FastEthernetInterfacesOnOptionTwo
        m_GigabitEthernetInterfacesOnOptionTwo = _GigabitEthernetInterfacesOnOptionTwo
        m_SerialInterfacesOnOptionTwo = _SerialInterfacesOnOptionTwo
        m_BriInterfacesOnOptionTwo = _BriInterfacesOnOptionTwo
        m_EthernetInterfacesOnOptionThree = _EthernetInterfacesOnOptionThree
        m_FastEthernetInterfacesOnOptionThree = _FastEthernetInterfacesOnOptionThree
        m_GigabitEthernetInterfacesOnOptionThree = _GigabitEthernetInterfacesOnOptionThree
        m_SerialInterfacesOnOptionThree = _SerialInterfacesOnOptionThree
        m_BriInterfacesOnOptionThree = _BriInterfacesOnOptionThree
        m_EthernetInterfacesOnOptionFour = _EthernetInterfacesOnOptionFour
        m_FastEthernetInterfacesOnOptionFour = _FastEthernetInterfacesOnOptionFour
        m_GigabitEthernetInterfacesOnOptionFour = _GigabitEthernetInterfacesOnOptionFour
        m_SerialInterfacesOnOptionFour = _SerialInterfacesOnOptionFour
        m_BriInterfacesOnOptionFour = _BriInterfacesOnOptionFour
        ' Visual Basic matches named arguments by name, not by position, so
        ' _BriInterfacesOnOptionFive:=1 written before _Wans:=2 in a call still reaches
        ' m_BriInterfacesOnOptionFive and m_Wans respectively.
        m_EthernetInterfacesOnOptionFive = _EthernetInterfacesOnOptionFive
        m_FastEthernetInterfacesOnOptionFive = _FastEthernetInterfacesOnOptionFive
        m_GigabitEthernetInterfacesOnOptionFive = _GigabitEthernetInterfacesOnOptionFive
        m_SerialInterfacesOnOptionFive = _SerialInterfacesOnOptionFive
        m_BriInterfacesOnOptionFive = _BriInterfacesOnOptionFive
        m_EthernetInterfacesOnOptionSix = _EthernetInterfacesOnOptionSix
        m_FastEthernetInterfacesOnOptionSix = _FastEthernetInterfacesOnOptionSix
        m_GigabitEthernetInterfacesOnOptionSix = _GigabitEthernetInterfacesOnOptionSix
        m_SerialInterfacesOnOptionSix = _SerialInterfacesOnOptionSix
        m_BriInterfacesOnOptionSix = _BriInterfacesOnOptionSix
        m_EthernetInterfacesOnOptionSeven = _EthernetInterfacesOnOptionSeven
        m_FastEthernetInterfacesOnOptionSeven = _FastEthernetInterfacesOnOptionSeven
        m_GigabitEthernetInterfacesOnOptionSeven = _GigabitEthernetInterfacesOnOptionSeven
        m_SerialInterfacesOnOptionSeven = _SerialInterfacesOnOptionSeven
        m_BriInterfacesOnOptionSeven = _BriInterfacesOnOptionSeven
        m_EthernetInterfacesOnOptionEight = _EthernetInterfacesOnOptionEight
        m_FastEthernetInterfacesOnOptionEight = _FastEthernetInterfacesOnOptionEight
        m_GigabitEthernetInterfacesOnOptionEight = _GigabitEthernetInterfacesOnOptionEight
        m_SerialInterfacesOnOptionEight = _SerialInterfacesOnOptionEight
        m_BriInterfacesOnOptionEight = _BriInterfacesOnOptionEight
        m_EthernetInterfacesOnOptionNine = _EthernetInterfacesOnOptionNine
        m_FastEthernetInterfacesOnOptionNine = _FastEthernetInterfacesOnOptionNine
        m_GigabitEthernetInterfacesOnOptionNine = _GigabitEthernetInterfacesOnOptionNine
        m_SerialInterfacesOnOptionNine = _SerialInterfacesOnOptionNine
        m_BriInterfacesOnOptionNine = _BriInterfacesOnOptionNine
        ' The brackets in [String] and [Boolean] in the signature only escape the keyword names.
        ' They denote the same String and Boolean types as the unbracketed forms, so this is an
        ' ordinary Boolean copied into the field.
        m_CiscoModel = _CiscoModel
    End Sub
End Class
End Namespace
