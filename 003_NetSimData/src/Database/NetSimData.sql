-- Lab database: the tables and columns the lab queries, the Entity Framework model
-- (Entities/NetSimDataModel.*) and the lab sync (nsDBClientSync) use. Run it on an empty
-- database to make a new one. Guids are kept as text in SQLite.
CREATE TABLE Products (
    ID uniqueidentifier NOT NULL,
    Sku nvarchar(100) NOT NULL,
    ModifiedUtc int NOT NULL,
    PRIMARY KEY (ID)
);
CREATE TABLE LabPacks (
    ID uniqueidentifier NOT NULL,
    ProductID uniqueidentifier NOT NULL,
    Name nvarchar(255) NOT NULL,
    Ordinal int NOT NULL,
    ModifiedUtc int NOT NULL,
    PRIMARY KEY (ID),
    FOREIGN KEY (ProductID) REFERENCES Products (ID)
);
CREATE TABLE Sections (
    ID uniqueidentifier NOT NULL,
    LabPackID uniqueidentifier NOT NULL,
    Name nvarchar(255) NOT NULL,
    Ordinal int NOT NULL,
    ModifiedUtc int NOT NULL,
    PRIMARY KEY (ID),
    FOREIGN KEY (LabPackID) REFERENCES LabPacks (ID)
);
CREATE TABLE Labs (
    ID uniqueidentifier NOT NULL,
    Name nvarchar(255) NOT NULL,
    Description ntext NOT NULL,
    ModifiedUtc int NOT NULL,
    PRIMARY KEY (ID)
);
CREATE TABLE SectionLabs (
    ID uniqueidentifier NOT NULL,
    SectionID uniqueidentifier NOT NULL,
    LabID uniqueidentifier NOT NULL,
    Ordinal int NOT NULL,
    IsLocked int NOT NULL,
    ModifiedUtc int NOT NULL,
    PRIMARY KEY (ID),
    FOREIGN KEY (SectionID) REFERENCES Sections (ID),
    FOREIGN KEY (LabID) REFERENCES Labs (ID)
);
CREATE TABLE Files (
    ID uniqueidentifier NOT NULL,
    LabID uniqueidentifier NOT NULL,
    Name nvarchar(255) NOT NULL,
    Size int NOT NULL,
    Data image NOT NULL,
    FileType int NOT NULL,
    Ordinal int NOT NULL,
    ModifiedUtc int NOT NULL,
    PRIMARY KEY (ID),
    FOREIGN KEY (LabID) REFERENCES Labs (ID)
);
CREATE TABLE Curriculums (
    ID uniqueidentifier NOT NULL,
    Name nvarchar(255) NOT NULL,
    ModifiedUtc int NOT NULL,
    PRIMARY KEY (ID)
);
CREATE TABLE LabCurriculums (
    LabID uniqueidentifier NOT NULL,
    CurriculumID uniqueidentifier NOT NULL,
    ModifiedUtc int NOT NULL,
    ID uniqueidentifier NOT NULL,
    PRIMARY KEY (LabID, CurriculumID),
    FOREIGN KEY (CurriculumID) REFERENCES Curriculums (ID),
    FOREIGN KEY (LabID) REFERENCES Labs (ID)
);
CREATE TABLE AppSettings (
    Category nvarchar(50) NOT NULL,
    [Key] nvarchar(100) NOT NULL,
    Value ntext,
    PRIMARY KEY (Category, [Key])
);
