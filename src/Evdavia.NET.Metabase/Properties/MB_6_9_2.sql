-- Metabase update 6.9.2: records the metabase version.
IF OBJECT_ID('MetabaseVersion') IS NULL
    CREATE TABLE MetabaseVersion (Version NVARCHAR(20) NOT NULL PRIMARY KEY, Applied DATETIME NOT NULL);
IF NOT EXISTS (SELECT 1 FROM MetabaseVersion WHERE Version = '6.9.2')
    INSERT INTO MetabaseVersion (Version, Applied) VALUES ('6.9.2', GETDATE());
