-- The product database Data\Best61850.dat (SQLite, read through the SQL Server Compact stand-in).
-- The build runs this with sqlite3 in a folder holding BE1-11.icd.gz (BE1-11.icd, gzip'ed as
-- Basler.Utilities.ZipTools reads it).
CREATE TABLE Product (ID int PRIMARY KEY, Name nvarchar(50) NOT NULL, HasMultipleTemplates bit NOT NULL,
    TreePosition int NOT NULL, DefaultICDXML image);
CREATE TABLE ProductKey (ID int PRIMARY KEY, ProductID int NOT NULL, Name nvarchar(50) NOT NULL,
    DeviceKey nvarchar(20) NOT NULL);
CREATE TABLE DefaultICDUpdateTable (ID integer PRIMARY KEY, ProductID int NOT NULL, StyleNumber nvarchar(50) NOT NULL,
    lnType nvarchar(100) NOT NULL, inst nvarchar(10) NOT NULL DEFAULT '', prefix nvarchar(20) NOT NULL DEFAULT '',
    RemoveLogicNode bit NOT NULL DEFAULT 0, RemoveDataTemplate bit NOT NULL DEFAULT 0, RemoveEnum bit NOT NULL DEFAULT 0,
    RemoveDOType bit NOT NULL DEFAULT 0, RemoveDAType bit NOT NULL DEFAULT 0);
CREATE TABLE DeviceVersionData (ID int PRIMARY KEY, DeviceName nvarchar(50) NOT NULL, TemplateVersion int NOT NULL,
    VersionText nvarchar(100) NOT NULL);
CREATE TABLE StyleChart (ID int PRIMARY KEY, DeviceName nvarchar(50) NOT NULL, OptionName nvarchar(50) NOT NULL,
    OptionText nvarchar(100) NOT NULL, OptionTextID int NOT NULL, StyleIndex int NOT NULL, PartLength int NOT NULL,
    AlwaysDisabled bit NOT NULL, Editable bit NOT NULL);
CREATE TABLE StyleChartOptions (ID int PRIMARY KEY, DeviceName nvarchar(50) NOT NULL, OptionName nvarchar(50) NOT NULL,
    OptionIdentifier nvarchar(10) NOT NULL, HiddenOption bit NOT NULL, ApplicationField nvarchar(50),
    OptionText nvarchar(100) NOT NULL, OptionTextID int NOT NULL);
CREATE TABLE TemplateICD (Name nvarchar(100) PRIMARY KEY, XML image);

INSERT INTO Product VALUES (1, 'BE1-11', 1, 0, readfile('BE1-11.icd.gz'));

-- Device keys of the relay's binary protocol (the simulator serves these).
INSERT INTO ProductKey VALUES (1, 1, 'Version Number', '1001'), (2, 1, 'Style Number', '1002'), (3, 1, 'CID', '1003'),
    (4, 1, 'Login', '1004'), (5, 1, 'Logout', '1005'), (6, 1, 'Port Access', '1006'), (7, 1, 'Save', '1007'),
    (8, 1, 'IED Name', '1008'), (9, 1, 'Access Point', '1009'), (10, 1, 'Reset Device', '1010'),
    (11, 1, 'Ip Address', '1011'), (12, 1, 'Subnet', '1012'), (13, 1, 'Gateway', '1013'), (14, 1, 'Use DHCP', '1014');

-- Template versions of BE1_11DeviceRules.GetTemplateVersion, newest first (the first is preselected).
INSERT INTO DeviceVersionData VALUES (1, 'BE1-11', 5, 'Version 5 (CC 18 and later)'),
    (2, 'BE1-11', 4, 'Version 4 (CC 12 to 17)'), (3, 'BE1-11', 3, 'Version 3 (CC 11)'),
    (4, 'BE1-11', 2, 'Version 2 (CC 10)'), (5, 'BE1-11', 1, 'Version 1 (CC 8 and 9)');

-- The template name is "BE1-11-" and the options in ID order: 14 characters, style number positions 7 to 20.
-- Positions the rules mask with '*' (GenerateTemplateName) are fixed parts; 12 must be 5 or 6 (IEC 61850).
-- One combo a character: the Template Selection dialog sizes itself to its combos.
INSERT INTO StyleChart VALUES (1, 'BE1-11', 'Application', 'Application', 1, 7, 1, 0, 0),
    (2, 'BE1-11', 'PhaseCT', 'Phase Current Inputs', 2, 8, 1, 0, 1),
    (3, 'BE1-11', 'Fixed9', 'Not Part of the Template', 3, 9, 1, 1, 0),
    (4, 'BE1-11', 'Fixed10', 'Not Part of the Template', 3, 10, 1, 1, 0),
    (5, 'BE1-11', 'Fixed11', 'Not Part of the Template', 3, 11, 1, 1, 0),
    (6, 'BE1-11', 'Communication', 'Communication', 4, 12, 1, 0, 0),
    (7, 'BE1-11', 'Fixed13', 'Not Part of the Template', 3, 13, 1, 1, 0),
    (8, 'BE1-11', 'Fixed14', 'Not Part of the Template', 3, 14, 1, 1, 0),
    (9, 'BE1-11', 'Option1', 'Option 1', 5, 15, 1, 0, 0),
    (10, 'BE1-11', 'Fixed16', 'Not Part of the Template', 3, 16, 1, 1, 0),
    (11, 'BE1-11', 'Fixed17', 'Not Part of the Template', 3, 17, 1, 1, 0),
    (12, 'BE1-11', 'Fixed18', 'Not Part of the Template', 3, 18, 1, 1, 0),
    (13, 'BE1-11', 'Fixed19', 'Not Part of the Template', 3, 19, 1, 1, 0),
    (14, 'BE1-11', 'Fixed20', 'Not Part of the Template', 3, 20, 1, 1, 0);

-- ApplicationField lists the applications ("-M") an option is not offered for.
INSERT INTO StyleChartOptions VALUES (1, 'BE1-11', 'Application', 'F', 0, NULL, 'Feeder', 11),
    (2, 'BE1-11', 'Application', 'G', 0, NULL, 'Generator', 12),
    (3, 'BE1-11', 'Application', 'I', 0, NULL, 'Intertie', 13),
    (4, 'BE1-11', 'Application', 'T', 0, NULL, 'Transformer Backup', 14),
    (5, 'BE1-11', 'Application', 'M', 0, NULL, 'Motor', 15),
    (6, 'BE1-11', 'Application', 'D', 0, NULL, 'DC', 16),
    (7, 'BE1-11', 'PhaseCT', '1', 0, NULL, 'One Set of Phase CTs', 21),
    (8, 'BE1-11', 'PhaseCT', '2', 0, NULL, 'Two Sets of Phase CTs', 22),
    (9, 'BE1-11', 'PhaseCT', '6', 1, NULL, 'Two Sets of Phase CTs, Special', 23),
    (17, 'BE1-11', 'Fixed9', '*', 0, NULL, 'Any', 30),
    (18, 'BE1-11', 'Fixed10', '*', 0, NULL, 'Any', 30),
    (19, 'BE1-11', 'Fixed11', '*', 0, NULL, 'Any', 30),
    (11, 'BE1-11', 'Communication', '5', 0, NULL, 'Ethernet, IEC 61850', 41),
    (12, 'BE1-11', 'Communication', '6', 0, NULL, 'Ethernet, IEC 61850 and Modbus', 42),
    (21, 'BE1-11', 'Fixed13', '*', 0, NULL, 'Any', 30),
    (22, 'BE1-11', 'Fixed14', '*', 0, NULL, 'Any', 30),
    (14, 'BE1-11', 'Option1', '0', 0, NULL, 'None', 51),
    (15, 'BE1-11', 'Option1', 'E', 0, '-F-G-I-T-D', 'Reverse Power (40Q)', 52),
    (16, 'BE1-11', 'Option1', 'U', 0, '-F-G-I-T-D', 'Reverse Power (40Q), Unbalance', 53),
    (24, 'BE1-11', 'Fixed16', '*', 0, NULL, 'Any', 30),
    (25, 'BE1-11', 'Fixed17', '*', 0, NULL, 'Any', 30),
    (26, 'BE1-11', 'Fixed18', '*', 0, NULL, 'Any', 30),
    (27, 'BE1-11', 'Fixed19', '*', 0, NULL, 'Any', 30),
    (28, 'BE1-11', 'Fixed20', '*', 0, NULL, 'Any', 30);

-- Every style: one option per chart entry, skipping options the application excludes.
CREATE TEMP VIEW Styles AS
WITH RECURSIVE s(Chart, Name, App, CT, Opt1) AS (
    SELECT 0, 'BE1-11-', '', '', ''
    UNION ALL
    SELECT c.ID, s.Name || o.OptionIdentifier,
        CASE c.OptionName WHEN 'Application' THEN o.OptionIdentifier ELSE s.App END,
        CASE c.OptionName WHEN 'PhaseCT' THEN o.OptionIdentifier ELSE s.CT END,
        CASE c.OptionName WHEN 'Option1' THEN o.OptionIdentifier ELSE s.Opt1 END
    FROM s JOIN StyleChart c ON c.ID = s.Chart + 1 AND c.DeviceName = 'BE1-11'
    JOIN StyleChartOptions o ON o.DeviceName = c.DeviceName AND o.OptionName = c.OptionName
    WHERE IFNULL(o.ApplicationField, '') NOT LIKE '%-' || s.App || '%' OR s.App = '')
SELECT Name, App, CT, Opt1 FROM s WHERE Chart = (SELECT MAX(ID) FROM StyleChart WHERE DeviceName = 'BE1-11');

-- What each style lacks of the default ICD: the second MSQI (one set of phase CTs), P87N (all but
-- transformer backup) and P40Q with its type (all but motor with option E or U).
INSERT INTO DefaultICDUpdateTable (ProductID, StyleNumber, lnType, inst, prefix, RemoveLogicNode, RemoveDataTemplate)
    SELECT 1, Name, 'MSQI_0', '2', '', 1, 0 FROM Styles WHERE CT NOT IN ('2', '6')
    UNION ALL SELECT 1, Name, 'PDIF_0', '2', 'P87N', 1, 1 FROM Styles WHERE App <> 'T'
    UNION ALL SELECT 1, Name, 'PDUP_2', '1', 'P40Q', 1, 1 FROM Styles WHERE NOT (App = 'M' AND Opt1 IN ('E', 'U'))
    ORDER BY 2;
