-- NL_StandardAdminSave(@caption, @id, @name, @status, @fk_language_id): saves an entry of the list @caption names
-- (as NL_StandardAdminList, and InvestorType) in a language: new under that id, else changed.
UPDATE NL_JOB SET job = @name, status = @status WHERE @caption = 'Job' AND job_id = @id AND fk_language_id = @fk_language_id;
INSERT INTO NL_JOB (job_id, fk_language_id, job, status) SELECT @id, @fk_language_id, @name, @status WHERE @caption = 'Job'
    AND NOT EXISTS (SELECT 1 FROM NL_JOB WHERE job_id = @id AND fk_language_id = @fk_language_id);
UPDATE NL_TITLE SET title = @name, status = @status WHERE @caption = 'Title' AND title_id = @id AND fk_language_id = @fk_language_id;
INSERT INTO NL_TITLE (title_id, fk_language_id, title, status) SELECT @id, @fk_language_id, @name, @status WHERE @caption = 'Title'
    AND NOT EXISTS (SELECT 1 FROM NL_TITLE WHERE title_id = @id AND fk_language_id = @fk_language_id);
UPDATE NL_BRANCH SET branch = @name, status = @status WHERE @caption = 'Branch' AND branch_id = @id AND fk_language_id = @fk_language_id;
INSERT INTO NL_BRANCH (branch_id, fk_language_id, branch, status) SELECT @id, @fk_language_id, @name, @status WHERE @caption = 'Branch'
    AND NOT EXISTS (SELECT 1 FROM NL_BRANCH WHERE branch_id = @id AND fk_language_id = @fk_language_id);
UPDATE NL_INVESTORTYPE SET investorType = @name, status = @status WHERE @caption = 'InvestorType' AND investorType_Id = @id AND fk_language_id = @fk_language_id;
INSERT INTO NL_INVESTORTYPE (investorType_Id, fk_language_id, investorType, status) SELECT @id, @fk_language_id, @name, @status WHERE @caption = 'InvestorType'
    AND NOT EXISTS (SELECT 1 FROM NL_INVESTORTYPE WHERE investorType_Id = @id AND fk_language_id = @fk_language_id);
UPDATE NL_POSITION SET position_name = @name, status = @status WHERE @caption = 'Position' AND position_id = @id AND fk_language_id = @fk_language_id;
INSERT INTO NL_POSITION (position_id, fk_language_id, position_name, status) SELECT @id, @fk_language_id, @name, @status WHERE @caption = 'Position'
    AND NOT EXISTS (SELECT 1 FROM NL_POSITION WHERE position_id = @id AND fk_language_id = @fk_language_id);
UPDATE NL_DEPARTEMENT SET departement = @name, status = @status WHERE @caption = 'Departement' AND departement_id = @id AND fk_language_id = @fk_language_id;
INSERT INTO NL_DEPARTEMENT (departement_id, fk_language_id, departement, status) SELECT @id, @fk_language_id, @name, @status WHERE @caption = 'Departement'
    AND NOT EXISTS (SELECT 1 FROM NL_DEPARTEMENT WHERE departement_id = @id AND fk_language_id = @fk_language_id);
UPDATE NL_SEX SET sex = @name, status = @status WHERE @caption = 'Sex' AND sex_id = @id AND fk_language_id = @fk_language_id;
INSERT INTO NL_SEX (sex_id, fk_language_id, sex, status) SELECT @id, @fk_language_id, @name, @status WHERE @caption = 'Sex'
    AND NOT EXISTS (SELECT 1 FROM NL_SEX WHERE sex_id = @id AND fk_language_id = @fk_language_id);
UPDATE NL_MaritalStatus SET marital_status = @name, status = @status WHERE @caption = 'Maritalstatus' AND marital_status_id = @id AND fk_language_id = @fk_language_id;
INSERT INTO NL_MaritalStatus (marital_status_id, fk_language_id, marital_status, status) SELECT @id, @fk_language_id, @name, @status WHERE @caption = 'Maritalstatus'
    AND NOT EXISTS (SELECT 1 FROM NL_MaritalStatus WHERE marital_status_id = @id AND fk_language_id = @fk_language_id);
UPDATE NL_Region SET region = @name, status = @status WHERE @caption = 'Region' AND region_id = @id AND fk_language_id = @fk_language_id;
INSERT INTO NL_Region (region_id, fk_language_id, region, status) SELECT @id, @fk_language_id, @name, @status WHERE @caption = 'Region'
    AND NOT EXISTS (SELECT 1 FROM NL_Region WHERE region_id = @id AND fk_language_id = @fk_language_id);
UPDATE NL_DISTRICT SET district = @name, status = @status WHERE @caption = 'District' AND district_id = @id AND fk_language_id = @fk_language_id;
INSERT INTO NL_DISTRICT (district_id, fk_language_id, district, status) SELECT @id, @fk_language_id, @name, @status WHERE @caption = 'District'
    AND NOT EXISTS (SELECT 1 FROM NL_DISTRICT WHERE district_id = @id AND fk_language_id = @fk_language_id);
UPDATE NL_SUPPLEMENT1 SET supplement = @name, status = @status WHERE @caption = 'Supplement1' AND supplement_id = @id AND fk_language_id = @fk_language_id;
INSERT INTO NL_SUPPLEMENT1 (supplement_id, fk_language_id, supplement, status) SELECT @id, @fk_language_id, @name, @status WHERE @caption = 'Supplement1'
    AND NOT EXISTS (SELECT 1 FROM NL_SUPPLEMENT1 WHERE supplement_id = @id AND fk_language_id = @fk_language_id);
UPDATE NL_SUPPLEMENT2 SET supplement = @name, status = @status WHERE @caption = 'Supplement2' AND supplement_id = @id AND fk_language_id = @fk_language_id;
INSERT INTO NL_SUPPLEMENT2 (supplement_id, fk_language_id, supplement, status) SELECT @id, @fk_language_id, @name, @status WHERE @caption = 'Supplement2'
    AND NOT EXISTS (SELECT 1 FROM NL_SUPPLEMENT2 WHERE supplement_id = @id AND fk_language_id = @fk_language_id);
UPDATE NL_SUPPLEMENT3 SET supplement = @name, status = @status WHERE @caption = 'Supplement3' AND supplement_id = @id AND fk_language_id = @fk_language_id;
INSERT INTO NL_SUPPLEMENT3 (supplement_id, fk_language_id, supplement, status) SELECT @id, @fk_language_id, @name, @status WHERE @caption = 'Supplement3'
    AND NOT EXISTS (SELECT 1 FROM NL_SUPPLEMENT3 WHERE supplement_id = @id AND fk_language_id = @fk_language_id);
UPDATE NL_SUPPLEMENT4 SET supplement = @name, status = @status WHERE @caption = 'Supplement4' AND supplement_id = @id AND fk_language_id = @fk_language_id;
INSERT INTO NL_SUPPLEMENT4 (supplement_id, fk_language_id, supplement, status) SELECT @id, @fk_language_id, @name, @status WHERE @caption = 'Supplement4'
    AND NOT EXISTS (SELECT 1 FROM NL_SUPPLEMENT4 WHERE supplement_id = @id AND fk_language_id = @fk_language_id);
