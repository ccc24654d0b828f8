Imports System.Data.Metadata.Edm
Imports System.Data.Objects.DataClasses

' The model's associations, as the navigation properties of the entity classes name them. The
' mapping resources are NetSimDataModel.csdl, .ssdl and .msl beside this file.
<Assembly: EdmSchemaAttribute()>
<Assembly: EdmRelationshipAttribute("NetSimDataModel", "ProductLabPacks", "Products", RelationshipMultiplicity.One, GetType(NetSim.Data.Entities.Product), "LabPacks", RelationshipMultiplicity.Many, GetType(NetSim.Data.Entities.LabPack), True)>
<Assembly: EdmRelationshipAttribute("NetSimDataModel", "LabPackSections", "LabPacks", RelationshipMultiplicity.One, GetType(NetSim.Data.Entities.LabPack), "Sections", RelationshipMultiplicity.Many, GetType(NetSim.Data.Entities.Section), True)>
<Assembly: EdmRelationshipAttribute("NetSimDataModel", "SectionLabs1", "Sections", RelationshipMultiplicity.One, GetType(NetSim.Data.Entities.Section), "SectionLabs", RelationshipMultiplicity.Many, GetType(NetSim.Data.Entities.SectionLab), True)>
<Assembly: EdmRelationshipAttribute("NetSimDataModel", "LabSections", "Labs", RelationshipMultiplicity.One, GetType(NetSim.Data.Entities.Lab), "SectionLabs", RelationshipMultiplicity.Many, GetType(NetSim.Data.Entities.SectionLab), True)>
<Assembly: EdmRelationshipAttribute("NetSimDataModel", "LabFiles", "Labs", RelationshipMultiplicity.One, GetType(NetSim.Data.Entities.Lab), "Files", RelationshipMultiplicity.Many, GetType(NetSim.Data.Entities.File), True)>
<Assembly: EdmRelationshipAttribute("NetSimDataModel", "CurriculumLabs", "Curriculums", RelationshipMultiplicity.One, GetType(NetSim.Data.Entities.Curriculum), "LabCurriculums", RelationshipMultiplicity.Many, GetType(NetSim.Data.Entities.LabCurriculum), True)>
<Assembly: EdmRelationshipAttribute("NetSimDataModel", "LabCurriculums1", "Labs", RelationshipMultiplicity.One, GetType(NetSim.Data.Entities.Lab), "LabCurriculums", RelationshipMultiplicity.Many, GetType(NetSim.Data.Entities.LabCurriculum), True)>
