-- The FileStore database: the tables and stored procedures FileStoreDB calls.
-- The start makes FileStore_Data.MDF in the program's folder from this script.

CREATE TABLE UserSettings (
    userName nvarchar(50) NOT NULL PRIMARY KEY,
    Password nvarchar(50) NULL,
    defaultDeleteFiles bit NULL,
    passwordHint nvarchar(100) NULL,
    dateFirstUsed datetime NULL,
    licenseKey nvarchar(50) NULL
);
GO

INSERT INTO UserSettings (userName, defaultDeleteFiles) VALUES ('Primary ', 0);
GO

CREATE TABLE Documents (
    RecordNumber int IDENTITY(1,1) PRIMARY KEY,
    DocumentName nvarchar(255) NOT NULL,
    Document image NULL,
    DocumentSize nvarchar(50) NULL,
    Keys nvarchar(1000) NULL,
    DateUploaded datetime NULL
);
GO

-- The trial's 31 days count from the first start.
CREATE PROCEDURE dateFirstUsed
AS
    UPDATE UserSettings SET dateFirstUsed = GETDATE()
        WHERE userName = 'Primary ' AND dateFirstUsed IS NULL;
GO

CREATE PROCEDURE insertDocument
    @DocumentName nvarchar(255),
    @Document image,
    @DocumentSize nvarchar(50),
    @Keys nvarchar(1000)
AS
    INSERT INTO Documents (DocumentName, Document, DocumentSize, Keys, DateUploaded)
        VALUES (@DocumentName, @Document, @DocumentSize, @Keys, GETDATE());
GO

CREATE PROCEDURE findKeys
    @strSearch nvarchar(1000)
AS
    SELECT DocumentName, Keys, DateUploaded, DocumentSize, RecordNumber FROM Documents
        WHERE CHARINDEX(@strSearch, Keys) > 0;
GO

CREATE PROCEDURE findAllRecords
AS
    SELECT DocumentName, Keys, DateUploaded, DocumentSize, RecordNumber FROM Documents;
GO

CREATE PROCEDURE retrieveDocument
    @RecordNumber int
AS
    SELECT DocumentName, Document, DocumentSize FROM Documents WHERE RecordNumber = @RecordNumber;
GO

CREATE PROCEDURE deleteDocument
    @RecordNumber int
AS
    DELETE FROM Documents WHERE RecordNumber = @RecordNumber;
GO

CREATE PROCEDURE saveProperties
    @defaultDeleteFiles bit,
    @Password nvarchar(50),
    @passwordHint nvarchar(100)
AS
    UPDATE UserSettings SET defaultDeleteFiles = @defaultDeleteFiles, Password = @Password,
        passwordHint = @passwordHint WHERE userName = 'Primary ';
GO
