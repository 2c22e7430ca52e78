-- 016 Renmenex.Labelling: the UI label texts per language and the languages, names as the code spells them.
-- UILabelling: Labelling.getString/addLabel/saveLabel/getLabels; keys compare case-insensitively, as in getString
-- and under SQL Server's default collation.
CREATE TABLE IF NOT EXISTS UILabelling (
    label_key NVARCHAR(255) NOT NULL COLLATE NOCASE,
    label_value NVARCHAR(4000),
    fk_language_id INT NOT NULL,
    PRIMARY KEY (label_key, fk_language_id)
);

-- LANGUAGE: 016 getLanguages, CU_AddLanguage; read by many parts (language_id, name, active; 001 ChangePassword
-- reads dir, 034 Utility.GetLanguageKey reads name2, the short key of image names such as uploadimage_de.gif).
-- Ids as 005's DefinedLanguageId gives them: 0 German, 1 French, 2 Italian, 3 English, 4 Spanish.
CREATE TABLE IF NOT EXISTS [LANGUAGE] (
    language_id INT NOT NULL PRIMARY KEY,
    name NVARCHAR(100),
    active BIT NOT NULL DEFAULT 0,
    dir NVARCHAR(50),
    name2 NVARCHAR(10)
);
