-- SAMPLE section database, in the shape SectionManagerStaad reads, for trying the program:
--   sqlite3 AMERICAN.mdb < stubs/AMERICAN.sql
-- [Field Units]: first column the table name, then the unit of each column of that table.
CREATE TABLE DBInfo (CountryAdj TEXT, Country TEXT, Standard TEXT);
INSERT INTO DBInfo VALUES ('AMERICAN', 'USA', 'AISC');
CREATE TABLE [Field Units] (TableName TEXT, Unit1 TEXT, Unit2 TEXT, Unit3 TEXT, Unit4 TEXT, Unit5 TEXT);
INSERT INTO [Field Units] VALUES ('W Shapes', 'TEXT', 'IN', 'IN', 'IN^2', 'LB/FT');
CREATE TABLE [W Shapes] (StaadName TEXT, D REAL, BF REAL, AX REAL, WEIGHT REAL);
INSERT INTO [W Shapes] VALUES ('W12X26', 12.2, 6.49, 7.65, 26);
INSERT INTO [W Shapes] VALUES ('W14X90', 14.0, 14.5, 26.5, 90);
INSERT INTO [W Shapes] VALUES ('W18X50', 18.0, 7.50, 14.7, 50);
