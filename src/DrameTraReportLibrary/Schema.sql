-- The SQL Server schema that SITemplateLibraryDataObjectRetrieval reads and writes.

CREATE TABLE pl_td_targetproduct (
    id INT IDENTITY(1,1) PRIMARY KEY,
    name NVARCHAR(255) NOT NULL,
    code NVARCHAR(50) NOT NULL
);

CREATE TABLE pl_libs (
    id INT IDENTITY(1,1) PRIMARY KEY,
    name NVARCHAR(255) NOT NULL,
    description NVARCHAR(MAX) NULL,
    type INT NOT NULL,
    active INT NOT NULL,
    [binary] VARBINARY(MAX) NULL,
    extra_1 NVARCHAR(MAX) NULL,
    extra_3 NVARCHAR(MAX) NULL,
    mod_dt_stamp DATETIME NOT NULL DEFAULT GETDATE()
);

CREATE TABLE pl_template_pack (
    id INT IDENTITY(1,1) PRIMARY KEY,
    name NVARCHAR(255) NOT NULL,
    description NVARCHAR(MAX) NULL
);

CREATE TABLE pl_template_pack_libs (
    pl_template_pack_id INT NOT NULL REFERENCES pl_template_pack (id),
    pl_lib_id INT NOT NULL REFERENCES pl_libs (id),
    PRIMARY KEY (pl_template_pack_id, pl_lib_id)
);

CREATE TABLE pl_td_template_push_directive (
    id INT IDENTITY(1,1) PRIMARY KEY,
    product_id INT NOT NULL REFERENCES pl_td_targetproduct (id),
    template_id INT NOT NULL REFERENCES pl_libs (id),
    targetconnection NVARCHAR(255) NOT NULL,
    targetfolder NVARCHAR(255) NOT NULL
);

CREATE TABLE pl_td_template_push_downloads (
    id INT IDENTITY(1,1) PRIMARY KEY,
    template_id INT NOT NULL,
    download_date DATETIME NOT NULL
);

CREATE TABLE pl_sirc_deployment (
    guid_id NVARCHAR(255) PRIMARY KEY,
    name NVARCHAR(255) NOT NULL
);

CREATE TABLE pl_sirc_action_stats (
    id INT IDENTITY(1,1) PRIMARY KEY,
    pl_sirc_deployment_guid_id NVARCHAR(255) NOT NULL,
    name NVARCHAR(255) NOT NULL,
    action_type NVARCHAR(50) NOT NULL,
    stat_date DATETIME NOT NULL DEFAULT GETDATE(),
    aditional_info_1 NVARCHAR(MAX) NULL,
    aditional_info_2 NVARCHAR(MAX) NULL,
    aditional_info_3 NVARCHAR(MAX) NULL
);
GO

CREATE PROCEDURE sp_log_sirc_action_stat
    @domain_identifier NVARCHAR(255),
    @name NVARCHAR(255),
    @action_type NVARCHAR(50),
    @aditional_info_1 NVARCHAR(MAX),
    @aditional_info_2 NVARCHAR(MAX),
    @aditional_info_3 NVARCHAR(MAX)
AS
BEGIN
    SET NOCOUNT ON;
    IF NOT EXISTS (SELECT 1 FROM pl_sirc_deployment WHERE guid_id = @domain_identifier)
        INSERT INTO pl_sirc_deployment (guid_id, name) VALUES (@domain_identifier, @domain_identifier);
    INSERT INTO pl_sirc_action_stats (pl_sirc_deployment_guid_id, name, action_type, stat_date,
        aditional_info_1, aditional_info_2, aditional_info_3)
    VALUES (@domain_identifier, @name, @action_type, GETDATE(),
        @aditional_info_1, @aditional_info_2, @aditional_info_3);
END
GO
