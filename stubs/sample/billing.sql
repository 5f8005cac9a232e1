-- Sample records for the billing database (load after src/BillingSchema.sql). With company.xml, each
-- kind of record has a pair linked by its stored QuickBooks ID, a pair that auto-match links, and
-- records on one side only.

INSERT INTO contact (contact_id, contact_type, contact_name, company_name, first_name, middle_initial, last_name, QBLinkID, qb_id) VALUES
    ('CE1', 'Employee', 'Ann Lee', NULL, 'Ann', 'M', 'Lee', NULL, NULL),
    ('CE2', 'Employee', 'Bob Cole', NULL, 'Bob', NULL, 'Cole', NULL, NULL),
    ('CE3', 'Employee', 'Cara Diaz', NULL, 'Cara', NULL, 'Diaz', NULL, NULL),
    ('C1', 'Client', 'Acme Corp', 'Acme Corp', NULL, NULL, NULL, 'CU-1', NULL),
    ('C2', 'Client', 'Birch LLC', 'Birch LLC', 'Gail', NULL, 'Hunt', NULL, NULL),
    ('C3', 'Client', 'Cedar Inc', 'Cedar Inc', 'Hal', NULL, 'Ives', NULL, NULL),
    ('V1', 'Vendor', 'Paper Supply', 'Paper Supply', 'Ivan', NULL, 'Jones', NULL, 'VE-1'),
    ('V2', 'Consultant', 'Kim Lane', NULL, 'Kim', NULL, 'Lane', NULL, NULL),
    ('V3', 'Vendor', 'Nash Freight', 'Nash Freight', 'Mo', NULL, 'Nash', NULL, NULL);

INSERT INTO address (contact_id, first_name, middle_initial, last_name, mailing_flag, billing_flag) VALUES
    ('CE1', 'Ann', 'M', 'Lee', 1, 0),
    ('CE2', 'Bob', NULL, 'Cole', 1, 0),
    ('CE3', 'Cara', NULL, 'Diaz', 1, 0),
    ('C1', NULL, NULL, NULL, 1, 1),
    ('C2', 'Gail', NULL, 'Hunt', 1, 1),
    ('C3', 'Hal', NULL, 'Ives', 1, 1),
    ('V1', 'Ivan', NULL, 'Jones', 1, 0),
    ('V2', 'Kim', NULL, 'Lane', 1, 0),
    ('V3', 'Mo', NULL, 'Nash', 1, 0);

INSERT INTO user_table (user_id, contact_id, user_logon, status, QBLinkID) VALUES
    ('U1', 'CE1', 'ann', 'Active', 'E-1'),
    ('U2', 'CE2', 'bob', 'Active', NULL),
    ('U3', 'CE3', 'cara', 'Inactive', NULL);

INSERT INTO USER_HR (user_id, QBLinkID) VALUES ('U1', 'E-1'), ('U2', NULL), ('U3', NULL);
INSERT INTO user_contact (user_id, QBLinkID) VALUES ('U1', 'E-1'), ('U2', NULL), ('U3', NULL);

INSERT INTO project_table (project_id, project_name, project_number, contact_id, status, QBLinkID) VALUES
    ('P1', 'Tower', '2026-01', 'C1', 'Active', 'CU-10'),
    ('P2', 'Bridge', '2026-02', 'C2', 'Active', NULL),
    ('P3', 'Annex', '2026-03', 'C3', 'Active', NULL),
    ('P9', 'Standard', 'T-01', 'C1', 'Template', NULL);

-- Phase PH2 bears its project's name: it would auto-match the job that P1 is linked to. Phase PH3
-- auto-matches a job of its own.
INSERT INTO project_phase (project_phase_id, project_id, phase_name, flag_active, QBLinkID) VALUES
    ('PH1', 'P1', 'Design', 1, 'CU-12'),
    ('PH2', 'P1', 'Tower', 1, NULL),
    ('PH3', 'P2', 'Deck', 1, NULL);

INSERT INTO pref_job_codes (pref_job_code_id, description, active_flag, QBLinkID) VALUES
    ('DESIGN', 'Design work', 1, 'IS-1'),
    ('DRAFT', 'Drafting', 1, NULL),
    ('SURVEY', 'Site survey', NULL, NULL);

INSERT INTO project_job_code (project_job_code_id, pref_job_code_id, job_code_name, flag_active, QBLinkID) VALUES
    ('PJ-1', NULL, 'Permit review', 0, NULL),
    ('PJ-2', 'DESIGN', 'Design work', 1, NULL);

INSERT INTO account_code (account_code_id, code, name, QBLinkID) VALUES
    ('AC1', 'PRINT', 'Printing', 'OC-1'),
    ('AC2', 'MILEAGE', 'Mileage', NULL),
    ('AC3', 'TRAVEL', 'Travel', NULL);

INSERT INTO time_expense (time_expense_id, slip_type_id, clc_display_user_name, clc_display_jobcodename, clc_project_name, slip_date, hours, QBLinkID) VALUES
    ('T1', 1, 'Ann Lee', 'DESIGN', 'Tower', '2026-01-05', 2.5, 'TT-1'),
    ('T2', 1, 'Bob Cole', 'DRAFT', 'Bridge', '2026-01-06', 4, NULL),
    ('T3', 2, 'Bob Cole', 'MILEAGE', 'Bridge', '2026-01-06', 0, NULL);

INSERT INTO invoice (invoice_id, invoice_number, project_id, create_date, invoice_date, time_amount, invoice_amount, QBLinkID) VALUES
    ('I1', '1001', 'P1', '2026-01-31', '2026-01-31', 1000, 1000, 'IN-1'),
    ('I2', '1002', 'P1', '2026-02-01', '2026-02-01', 1500, 1650, NULL),
    ('I3', '1003', 'P3', '2026-02-15', '2026-02-15', 800, 800, NULL);

INSERT INTO transaction_table (trans_id, contact_id, transaction_date, clc_payment, clc_credit, clc_retainer, QBLinkID) VALUES
    ('PAY1', 'C1', '2026-02-10', 400, NULL, NULL, 'RP-1'),
    ('PAY2', 'C1', '2026-02-20', 650.5, NULL, NULL, NULL),
    ('PAY3', 'C3', '2026-03-05', NULL, NULL, 250, NULL);
