-- Recruitment database (PostgreSQL): the tables and columns that Form1's SQL uses,
-- and the CV sources (Types rows of TypeIdentifier 7).
-- No ServiceType 22 row is shipped: the CV-parsing service subscription is the customer's record.
-- DateAttached is text because Form1 writes it as an N'' literal, which PostgreSQL types as character.
CREATE TABLE Services (
    ServiceId serial PRIMARY KEY,
    ServiceType integer NOT NULL,
    ConnectionString varchar(255),
    LogonName varchar(100),
    AuthorisationCode varchar(100),
    ExpiryDate date
);

CREATE TABLE Types (
    TypeId serial PRIMARY KEY,
    TypeIdentifier integer NOT NULL,
    TypeValue varchar(100) NOT NULL
);

CREATE TABLE Contacts (
    ContactId varchar(50) PRIMARY KEY,
    Descriptor integer,
    Type varchar(50),
    Username varchar(100),
    FirstName varchar(100),
    LastName varchar(100),
    DisplayName varchar(200),
    JobTitle varchar(200),
    Company varchar(200),
    Address1 varchar(255),
    City varchar(100),
    County varchar(100),
    Country varchar(100),
    Postcode varchar(20),
    MobileTel varchar(50),
    HomeTel varchar(50),
    Email varchar(200),
    RegDate date,
    HasSkills boolean,
    Comments text,
    ContactSource varchar(100)
);

CREATE TABLE Candidates (
    ContactId varchar(50) PRIMARY KEY REFERENCES Contacts (ContactId),
    Descriptor integer,
    Placed boolean,
    CurrentSalary numeric(12, 2)
);

CREATE TABLE Attachments (
    AttachmentId varchar(50) PRIMARY KEY,
    Id varchar(50),
    Type integer,
    AttachmentType integer,
    Ref varchar(255),
    Folder varchar(100),
    Filename varchar(255),
    DateAttached varchar(20)
);

INSERT INTO Types (TypeIdentifier, TypeValue) VALUES
    (7, 'Website'), (7, 'Job Board'), (7, 'Referral'), (7, 'Agency'), (7, 'LinkedIn');
