-- SIMDemo database: DRALAVO's SIM lists and SIMSample's entries.
CREATE TABLE SIMRef (RefId int PRIMARY KEY, RefName varchar(50) NOT NULL, FrmId int NOT NULL);
CREATE TABLE SIM (SimId int PRIMARY KEY, SimName varchar(100) NOT NULL, RefId int NOT NULL, UpDown int NOT NULL);
CREATE TABLE SIMDemo (Name varchar(100), Address1 varchar(100), Address2 varchar(100), CityId int, CountryId int);

CREATE VIEW Vw_City AS SELECT SimId AS CityId, SimName AS City FROM SIM, SIMRef WHERE SIM.RefId = SIMRef.RefId AND RefName = 'City';
CREATE VIEW Vw_Country AS SELECT SimId AS CountryId, SimName AS Country FROM SIM, SIMRef WHERE SIM.RefId = SIMRef.RefId AND RefName = 'Country';

INSERT INTO SIMRef VALUES (1, 'City', 1);
INSERT INTO SIMRef VALUES (2, 'Country', 1);
