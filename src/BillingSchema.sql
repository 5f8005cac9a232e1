-- The billing database, in SQLite's form, with the tables and columns that the program's
-- statements use. Employee, Client, Project, Activity, Expense, TimeEntry and TransactionTable are
-- the same records under the names that auto-match and funIsAlredyLinked use: views over the
-- tables, whose triggers store a link in the table it is read from. Project serves both: its
-- projects by project_id and ProjectID, and the phases' links too, for funIsAlredyLinked.

CREATE TABLE contact (
    contact_id      TEXT PRIMARY KEY,
    contact_type    TEXT,
    contact_name    TEXT,
    company_name    TEXT,
    first_name      TEXT,
    middle_initial  TEXT,
    last_name       TEXT,
    QBLinkID        TEXT,       -- link of a client
    qb_id           TEXT        -- link of a vendor
);

CREATE TABLE address (
    contact_id      TEXT REFERENCES contact,
    first_name      TEXT,
    middle_initial  TEXT,
    last_name       TEXT,
    mailing_flag    BIT,
    billing_flag    BIT
);

CREATE TABLE user_table (
    user_id         TEXT PRIMARY KEY,
    contact_id      TEXT REFERENCES contact,
    user_logon      TEXT,
    status          TEXT,
    QBLinkID        TEXT
);

CREATE TABLE USER_HR (
    user_id         TEXT REFERENCES user_table,
    QBLinkID        TEXT
);

CREATE TABLE user_contact (
    user_id         TEXT REFERENCES user_table,
    QBLinkID        TEXT
);

CREATE TABLE project_table (
    project_id      TEXT PRIMARY KEY,
    project_name    TEXT,
    project_number  TEXT,
    contact_id      TEXT REFERENCES contact,
    status          TEXT,
    QBLinkID        TEXT
);

CREATE TABLE project_phase (
    project_phase_id TEXT PRIMARY KEY,
    project_id      TEXT REFERENCES project_table,
    phase_name      TEXT,
    flag_active     BIT,
    QBLinkID        TEXT
);

CREATE TABLE pref_job_codes (
    pref_job_code_id TEXT PRIMARY KEY,
    description     TEXT,
    active_flag     BIT,
    QBLinkID        TEXT
);

CREATE TABLE project_job_code (
    project_job_code_id TEXT PRIMARY KEY,
    pref_job_code_id TEXT REFERENCES pref_job_codes,
    job_code_name   TEXT,
    flag_active     BIT,
    QBLinkID        TEXT
);

CREATE TABLE account_code (
    account_code_id TEXT PRIMARY KEY,
    code            TEXT,
    name            TEXT,
    QBLinkID        TEXT
);

CREATE TABLE time_expense (
    time_expense_id TEXT PRIMARY KEY,
    slip_type_id    INTEGER,    -- 1 for time
    clc_display_user_name TEXT,
    clc_display_jobcodename TEXT,
    clc_project_name TEXT,
    slip_date       DATETIME,
    hours           DOUBLE,
    QBLinkID        TEXT
);

CREATE TABLE invoice (
    invoice_id      TEXT PRIMARY KEY,
    invoice_number  TEXT,
    project_id      TEXT REFERENCES project_table,
    create_date     DATETIME,
    invoice_date    DATETIME,
    time_amount     DOUBLE,
    invoice_amount  DOUBLE,
    QBLinkID        TEXT
);

CREATE TABLE transaction_table (
    trans_id        TEXT PRIMARY KEY,
    contact_id      TEXT REFERENCES contact,
    transaction_date DATETIME,
    clc_payment     DOUBLE,
    clc_credit      DOUBLE,
    clc_retainer    DOUBLE,
    QBLinkID        TEXT
);

-- Employees (IsSub 0) are users; vendors (IsSub -1) are contacts, linked through qb_id, which
-- Link and auto-match write in contact.
CREATE VIEW Employee AS
    SELECT user_id AS EmployeeID, 0 AS IsSub, QBLinkID FROM user_table
    UNION ALL
    SELECT contact_id, -1, qb_id FROM contact;

CREATE TRIGGER Employee_Update INSTEAD OF UPDATE OF QBLinkID ON Employee
BEGIN
    UPDATE user_table SET QBLinkID = NEW.QBLinkID WHERE OLD.IsSub = 0 AND user_id = OLD.EmployeeID;
END;

CREATE VIEW Client AS
    SELECT contact_id AS ClientID, QBLinkID FROM contact;

CREATE TRIGGER Client_Update INSTEAD OF UPDATE OF QBLinkID ON Client
BEGIN
    UPDATE contact SET QBLinkID = NEW.QBLinkID WHERE contact_id = OLD.ClientID;
END;

-- A phase's row holds only its link, so only funIsAlredyLinked sees it; Link and auto-match
-- write a phase's link in project_phase.
CREATE VIEW Project AS
    SELECT project_id, project_id AS ProjectID, project_name, project_number, contact_id, status, QBLinkID FROM project_table
    UNION ALL
    SELECT NULL, NULL, NULL, NULL, NULL, NULL, QBLinkID FROM project_phase;

CREATE TRIGGER Project_Update INSTEAD OF UPDATE OF QBLinkID ON Project
BEGIN
    UPDATE project_table SET QBLinkID = NEW.QBLinkID WHERE project_id = OLD.project_id;
END;

CREATE VIEW Activity AS
    SELECT pref_job_code_id AS ActivityID, QBLinkID FROM pref_job_codes
    UNION ALL
    SELECT project_job_code_id, QBLinkID FROM project_job_code WHERE pref_job_code_id IS NULL;

CREATE TRIGGER Activity_Update INSTEAD OF UPDATE OF QBLinkID ON Activity
BEGIN
    UPDATE pref_job_codes SET QBLinkID = NEW.QBLinkID WHERE pref_job_code_id = OLD.ActivityID;
    UPDATE project_job_code SET QBLinkID = NEW.QBLinkID WHERE project_job_code_id = OLD.ActivityID;
END;

CREATE VIEW Expense AS
    SELECT code AS ExpID, QBLinkID FROM account_code;

CREATE TRIGGER Expense_Update INSTEAD OF UPDATE OF QBLinkID ON Expense
BEGIN
    UPDATE account_code SET QBLinkID = NEW.QBLinkID WHERE code = OLD.ExpID;
END;

CREATE VIEW TimeEntry AS
    SELECT time_expense_id AS TEID, QBLinkID FROM time_expense;

-- Invoices (PayID NULL) and payments, each TransactionID in braces.
CREATE VIEW TransactionTable AS
    SELECT '{' || invoice_id || '}' AS TransactionID, NULL AS PayID, QBLinkID FROM invoice
    UNION ALL
    SELECT '{' || trans_id || '}', trans_id, QBLinkID FROM transaction_table;

CREATE TRIGGER TransactionTable_Update INSTEAD OF UPDATE OF QBLinkID ON TransactionTable
BEGIN
    UPDATE invoice SET QBLinkID = NEW.QBLinkID WHERE OLD.PayID IS NULL AND '{' || invoice_id || '}' = OLD.TransactionID;
    UPDATE transaction_table SET QBLinkID = NEW.QBLinkID WHERE trans_id = OLD.PayID;
END;
