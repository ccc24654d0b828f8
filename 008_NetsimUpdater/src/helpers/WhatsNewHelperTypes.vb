Imports System.Xml.Serialization


Namespace helpers

   ''' <summary>
   ''' NOTE: if updating this class please also be sure to update the stand alone test engine
   ''' services (helpers.WhatsNewItem) to reflect the changes (XML Serialization, etc.) 
   ''' </summary>
   ''' <remarks></remarks>
   <System.SerializableAttribute(), _
   System.Diagnostics.DebuggerStepThroughAttribute(), _
   System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1"), _
   System.ComponentModel.DesignerCategoryAttribute("code"), _
   System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://services.example/StandAloneTestEngineServices/Helpers"), _
   System.Xml.Serialization.XmlIncludeAttribute(GetType(WhatsNewBugFixItem)), _
   System.Xml.Serialization.XmlIncludeAttribute(GetType(WhatsNewFeatureItem))> _
   Public Class WhatsNewItem

      ''' <summary>
      ''' This class is the XML contract for replies from the update service. Element names follow
      ''' the property names and the namespace follows XmlType, so renaming a property or changing
      ''' the namespace leaves those fields empty on read. The XmlInclude entries let BugFixes and
      ''' Features, though typed as the base class, carry the two subclasses tagged with xsi:type;
      ''' without them, serializing such an entry throws.
      ''' </summary>
      Private versionField As String

      ''' <summary>
      ''' Left at 0 when the element is missing from a reply.
      ''' </summary>
      Private whatsNewItemIdField As Long

      ''' <summary>
      ''' Left at Date.MinValue when the element is missing, so test for that before showing or
      ''' comparing dates.
      ''' </summary>
      Private theDateField As Date

      Private messageField As String

      ''' <summary>
      ''' Nothing when the reply has no such element, so check before looping. Entries can be any of
      ''' the three types and must be cast to reach ParentWhatsNewItemId.
      ''' </summary>
      Private bugFixesField() As WhatsNewItem

      ''' <summary>
      ''' Same rules as BugFixes: the array may be Nothing, and entries must be cast to
      ''' WhatsNewFeatureItem to reach ParentWhatsNewItemId.
      ''' </summary>
      Private featuresField() As WhatsNewItem

      '''<remarks/>
      Public Property Version() As String
         Get
            Return Me.versionField
         End Get
         Set(ByVal value As String)
            Me.versionField = value
         End Set
      End Property

      '''<remarks/>
      Public Property WhatsNewItemId() As Long
         Get
            Return Me.whatsNewItemIdField
         End Get
         Set(ByVal value As Long)
            Me.whatsNewItemIdField = value
         End Set
      End Property

      '''<remarks/>
      Public Property TheDate() As Date
         Get
            Return Me.theDateField
         End Get
         Set(ByVal value As Date)
            Me.theDateField = value
         End Set
      End Property

      '''<remarks/>
      Public Property Message() As String
         Get
            Return Me.messageField
         End Get
         Set(ByVal value As String)
            Me.messageField = value
         End Set
      End Property

      '''<remarks/>
      Public Property BugFixes() As WhatsNewItem()
         Get
            Return Me.bugFixesField
         End Get
         Set(ByVal value As WhatsNewItem())
            Me.bugFixesField = value
         End Set
      End Property

      '''<remarks/>
      Public Property Features() As WhatsNewItem()
         Get
            Return Me.featuresField
         End Get
         Set(ByVal value As WhatsNewItem())
            Me.featuresField = value
         End Set
      End Property

   End Class

   ''' <summary>
   ''' NOTE: WhatsNewFeatureItem and WhatsNewBugFixItem are currently the same objects
   ''' the WhatsNewBugFixItem.ParentWhatsNewItemId is the same property as 
   ''' WhatsNewFeatureItem.ParentWhatsNewItemId. They are separated to support being
   ''' XML serialized. If serialization lists are inadvertly reversed, it could cause
   ''' version issues when new features are introduced. This way the issue can be identified
   ''' for this volatile piece.
   ''' </summary>
   ''' <remarks></remarks>
   <System.SerializableAttribute(), _
   System.Diagnostics.DebuggerStepThroughAttribute(), _
   System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1"), _
   System.ComponentModel.DesignerCategoryAttribute("code"), _
   System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://services.example/StandAloneTestEngineServices/Helpers")> _
   Public Class WhatsNewFeatureItem
      Inherits WhatsNewItem

      ''' <summary>
      ''' Left at 0 when absent. Keep its name and type matched with
      ''' WhatsNewBugFixItem.ParentWhatsNewItemId, as the summary above requires both to stay alike.
      ''' </summary>
      Private parentWhatsNewItemIdField As Long

      '''<remarks/>
      Public Property ParentWhatsNewItemId() As Long
         Get
            Return Me.parentWhatsNewItemIdField
         End Get
         Set(ByVal value As Long)
            Me.parentWhatsNewItemIdField = value
         End Set
      End Property
   End Class

   ''' <summary>
   ''' NOTE: WhatsNewFeatureItem and WhatsNewBugFixItem are currently the same objects
   ''' the WhatsNewBugFixItem.ParentWhatsNewItemId is the same property as 
   ''' WhatsNewFeatureItem.ParentWhatsNewItemId. They are separated to support being
   ''' XML serialized. If serialization lists are inadvertly reversed, it could cause
   ''' version issues when new features are introduced. This way the issue can be identified
   ''' for this volatile piece.
   ''' </summary>
   ''' <remarks></remarks>
   <System.SerializableAttribute(), _
  System.Diagnostics.DebuggerStepThroughAttribute(), _
  System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1"), _
  System.ComponentModel.DesignerCategoryAttribute("code"), _
  System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://services.example/StandAloneTestEngineServices/Helpers")> _
   Public Class WhatsNewBugFixItem
      Inherits WhatsNewItem

      ''' <summary>
      ''' Left at 0 when absent. Keep this in step with WhatsNewFeatureItem.ParentWhatsNewItemId.
      ''' </summary>
      Private parentWhatsNewItemIdField As Long

      '''<remarks/>
      Public Property ParentWhatsNewItemId() As Long
         Get
            Return Me.parentWhatsNewItemIdField
         End Get
         Set(ByVal value As Long)
            Me.parentWhatsNewItemIdField = value
         End Set
      End Property
   End Class

End Namespace
