-- NL_StandardAdminList(@caption, @fk_language_id): the entries of one of the address form's lists (001's standard.aspx,
-- @caption names it: Job, Title, Branch, Position, Departement, Sex, Maritalstatus, Region, District, Supplement1-4)
-- in a language, as its grid shows them.
SELECT job_id AS ID, job AS name, status FROM NL_JOB WHERE @caption = 'Job' AND fk_language_id = @fk_language_id
UNION ALL SELECT title_id AS ID, title AS name, status FROM NL_TITLE WHERE @caption = 'Title' AND fk_language_id = @fk_language_id
UNION ALL SELECT branch_id AS ID, branch AS name, status FROM NL_BRANCH WHERE @caption = 'Branch' AND fk_language_id = @fk_language_id
UNION ALL SELECT position_id AS ID, position_name AS name, status FROM NL_POSITION WHERE @caption = 'Position' AND fk_language_id = @fk_language_id
UNION ALL SELECT departement_id AS ID, departement AS name, status FROM NL_DEPARTEMENT WHERE @caption = 'Departement' AND fk_language_id = @fk_language_id
UNION ALL SELECT sex_id AS ID, sex AS name, status FROM NL_SEX WHERE @caption = 'Sex' AND fk_language_id = @fk_language_id
UNION ALL SELECT marital_status_id AS ID, marital_status AS name, status FROM NL_MaritalStatus WHERE @caption = 'Maritalstatus' AND fk_language_id = @fk_language_id
UNION ALL SELECT region_id AS ID, region AS name, status FROM NL_Region WHERE @caption = 'Region' AND fk_language_id = @fk_language_id
UNION ALL SELECT district_id AS ID, district AS name, status FROM NL_DISTRICT WHERE @caption = 'District' AND fk_language_id = @fk_language_id
UNION ALL SELECT supplement_id AS ID, supplement AS name, status FROM NL_SUPPLEMENT1 WHERE @caption = 'Supplement1' AND fk_language_id = @fk_language_id
UNION ALL SELECT supplement_id AS ID, supplement AS name, status FROM NL_SUPPLEMENT2 WHERE @caption = 'Supplement2' AND fk_language_id = @fk_language_id
UNION ALL SELECT supplement_id AS ID, supplement AS name, status FROM NL_SUPPLEMENT3 WHERE @caption = 'Supplement3' AND fk_language_id = @fk_language_id
UNION ALL SELECT supplement_id AS ID, supplement AS name, status FROM NL_SUPPLEMENT4 WHERE @caption = 'Supplement4' AND fk_language_id = @fk_language_id
ORDER BY ID;
