-- The user-template database Data\Best61850User.dat (SQLite, read and written through the SQL
-- Server Compact stand-in). It starts with no templates.
CREATE TABLE TemplateSCD (ID uniqueidentifier PRIMARY KEY, Name nvarchar(100) NOT NULL UNIQUE, TreePosition int NOT NULL DEFAULT 0,
    DateModified datetime DEFAULT CURRENT_TIMESTAMP);
CREATE TABLE TemplateCID (ID uniqueidentifier PRIMARY KEY, TemplateSCDID uniqueidentifier REFERENCES TemplateSCD (ID),
    Name nvarchar(100) NOT NULL, XML image, TreePosition int NOT NULL DEFAULT 0, IsBasler bit NOT NULL DEFAULT 0,
    DevMode bit NOT NULL DEFAULT 0, DateModified datetime DEFAULT CURRENT_TIMESTAMP, UNIQUE (TemplateSCDID, Name));
