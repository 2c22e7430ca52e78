-- 037 Renmenex.Reporting (time and expense reporting, used by 033's tool/Reporting): the time entries (REPORT) and
-- what they point at, projects, sub-projects, services with their hourly rates, and the state and profitability
-- types; names and columns as Report, Project, SubProject, Service and ServiceType spell them. The companies are
-- 036's NL_CONTACT rows, the staff 005's CU_CONTACT.
CREATE TABLE IF NOT EXISTS MAIN_PROJECT (
    main_project_id INTEGER PRIMARY KEY AUTOINCREMENT,
    project_name NVARCHAR(255), fk_company_id INT, fk_contact_id INT, fk_cu_contact_id INT,
    project_state_type_id INT DEFAULT 1, startdate DATETIME, enddate DATETIME, expected_time INT,
    default_servicetype_id INT, default_profitability_type_id INT, description NVARCHAR(4000), active BIT DEFAULT 1,
    created DATETIME DEFAULT CURRENT_TIMESTAMP, created_uid INT, modified DATETIME, modified_uid INT
);
CREATE TABLE IF NOT EXISTS SUB_PROJECT (
    sub_project_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_main_project_id INT NOT NULL, sub_project_name NVARCHAR(255), description NVARCHAR(4000),
    fk_cu_contact_id INT, fk_responsibility_typ_id INT, project_state_type_id INT DEFAULT 1, fk_project_state_type_id INT DEFAULT 1,
    startdate DATETIME, enddate DATETIME, expected_time INT, default_servicetype_id INT, default_profitability_type_id INT,
    active BIT DEFAULT 1, created DATETIME DEFAULT CURRENT_TIMESTAMP, created_uid INT, modified DATETIME, modified_uid INT
);
CREATE TABLE IF NOT EXISTS SERVICE_TYPE (
    service_type_id INTEGER PRIMARY KEY AUTOINCREMENT,
    service_name NVARCHAR(255), description NVARCHAR(50), active BIT DEFAULT 1,
    created DATETIME DEFAULT CURRENT_TIMESTAMP, created_uid INT, modified DATETIME, modified_uid INT
);
-- A project's services: the rate of a service type in a project (REPORT.fk_service_type_id holds hourly_rate_id).
CREATE TABLE IF NOT EXISTS HOURLY_RATE (
    hourly_rate_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_main_project_id INT, fk_service_type_id INT, rate FLOAT DEFAULT 0, active BIT DEFAULT 1,
    created DATETIME DEFAULT CURRENT_TIMESTAMP, created_uid INT, modified DATETIME, modified_uid INT
);
CREATE TABLE IF NOT EXISTS REPORT_STATE_TYPE (
    report_state_type_id INT NOT NULL PRIMARY KEY, state_name NVARCHAR(100), reporting BIT DEFAULT 1
);
CREATE TABLE IF NOT EXISTS REPORT_PROFITABILITY_TYPE (
    report_profitability_type_id INT NOT NULL PRIMARY KEY, profitability_name NVARCHAR(100)
);
-- A time entry; duration is its length in minutes.
CREATE TABLE IF NOT EXISTS REPORT (
    report_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_cu_contact_id INT, username NVARCHAR(100), startdate DATETIME, enddate DATETIME,
    duration INT GENERATED ALWAYS AS (CAST(ROUND((julianday(enddate) - julianday(startdate)) * 1440) AS INT)) VIRTUAL,
    fk_report_state_type_id INT, reporttext NVARCHAR(255), fk_company_id INT, fk_main_project_id INT,
    fk_sub_project_id INT, fk_service_type_id INT, profitable INT, fk_support_id INT, fk_responsibility_typ_id INT,
    clearable BIT DEFAULT 1, reported_time INT, stamp DATETIME, createuser NVARCHAR(100), createdate DATETIME,
    mutationuser NVARCHAR(100), mutationdate DATETIME,
    created DATETIME DEFAULT CURRENT_TIMESTAMP, created_uid INT, modified DATETIME, modified_uid INT
);
-- An accounting run (Accounting.RunAccounting / GetAccountings): a customer's time entries, of one project or of all,
-- up to a date, set to a state.
CREATE TABLE IF NOT EXISTS AccountingOperation (
    id INTEGER PRIMARY KEY AUTOINCREMENT,
    customer_id INT, project_id INT, todate DATETIME, tostate INT, created DATETIME DEFAULT CURRENT_TIMESTAMP, created_uid INT
);
-- An expense of a staff member for a customer's project (Expenses); its total is quantity * amount.
CREATE TABLE IF NOT EXISTS EXPENSE (
    expense_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_cu_contact_id INT, username NVARCHAR(100), expense_date DATETIME, quantity INT, amount MONEY,
    description NVARCHAR(255), fk_expense_state_type_id INT, fk_company_id INT, fk_main_project_id INT,
    fk_sub_project_id INT, fk_service_type_id INT, fk_support_id INT, fk_responsibility_typ_id INT, profitable INT,
    stamp DATETIME, created DATETIME DEFAULT CURRENT_TIMESTAMP, created_uid INT, modified DATETIME, modified_uid INT
);
-- The states of a project (1 active), the responsibilities (Responsibility looks one up by name) and the values a
-- staff member keeps per page and list (CU_UserSettings, 033's ReportingService.AddUserSetting).
CREATE TABLE IF NOT EXISTS PROJECT_STATE_TYPE (project_state_type_id INT NOT NULL PRIMARY KEY, state_name NVARCHAR(100));
CREATE TABLE IF NOT EXISTS RESPONSIBILITY_TYP (responsibility_typ_id INTEGER PRIMARY KEY AUTOINCREMENT, name NVARCHAR(100));
CREATE TABLE IF NOT EXISTS CU_USER_SETTINGS (
    cu_user_settings_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_cu_contact_id INT, page_id NVARCHAR(50) COLLATE NOCASE, control_id NVARCHAR(50) COLLATE NOCASE,
    control_type NVARCHAR(50), value INT
);
-- A project with its customer and contact person (Project(id)), a sub-project with its state (SubProject(id)).
CREATE VIEW IF NOT EXISTS PROJECT_SEARCH_VIEW AS
SELECT p.main_project_id, p.fk_cu_contact_id, p.fk_company_id, p.fk_contact_id, p.project_name,
       p.startdate AS project_startdate, p.enddate AS project_enddate, p.description AS project_description,
       s.state_name AS project_status, p.project_state_type_id, p.default_servicetype_id, p.default_profitability_type_id,
       c.company AS company_name, c.address_1 AS company_address, c.postalcode AS company_plz, c.city AS company_ort,
       k.surname AS contact_surname, k.firstname AS contact_firstname, k.phone AS contact_phone, k.email AS contact_email
FROM MAIN_PROJECT p
LEFT JOIN PROJECT_STATE_TYPE s ON s.project_state_type_id = p.project_state_type_id
LEFT JOIN NL_CONTACT c ON c.contact_id = p.fk_company_id
LEFT JOIN NL_CONTACT k ON k.contact_id = p.fk_contact_id;
CREATE VIEW IF NOT EXISTS SUB_PROJECT_SEARCH_VIEW AS
SELECT sp.*, s.state_name AS status
FROM SUB_PROJECT sp LEFT JOIN PROJECT_STATE_TYPE s ON s.project_state_type_id = sp.project_state_type_id;
-- What a CU user may do in the reporting tool (Utility.IsTeamLeader: reporting_role 2, IsProjectManager,
-- IsAccountingEmployee: reporting, GetReportRole: report_role_id) on 005's CU_CONTACT.
ALTER TABLE CU_CONTACT ADD COLUMN reporting_role INT;
ALTER TABLE CU_CONTACT ADD COLUMN projectmanager BIT;
ALTER TABLE CU_CONTACT ADD COLUMN reporting BIT;
ALTER TABLE CU_CONTACT ADD COLUMN report_role_id INT;
