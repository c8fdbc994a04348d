-- The back end's database (SQLite). Dates are stored as text, yyyy-mm-dd.

-- user_id 0 holds a global option; any other id that user's own.
CREATE TABLE options (option_key TEXT NOT NULL, user_id INTEGER NOT NULL DEFAULT 0, option_value TEXT, PRIMARY KEY (option_key, user_id));
CREATE TABLE event_log (event_log_id INTEGER PRIMARY KEY, user_id INTEGER, event_type TEXT, description TEXT, logged_at TEXT NOT NULL DEFAULT CURRENT_TIMESTAMP);
-- password: Base64 of a 16-byte IV and the AES-256-CBC ciphertext (see README).
CREATE TABLE users (user_id INTEGER PRIMARY KEY, user_name TEXT NOT NULL UNIQUE, password TEXT NOT NULL);
CREATE TABLE user_security_keys (user_id INTEGER NOT NULL, security_key TEXT NOT NULL, PRIMARY KEY (user_id, security_key));
CREATE TABLE departments (department_id INTEGER PRIMARY KEY, name TEXT NOT NULL);
CREATE TABLE user_departments (user_id INTEGER NOT NULL, department_id INTEGER NOT NULL, PRIMARY KEY (user_id, department_id));
CREATE TABLE book_types (book_type_id INTEGER PRIMARY KEY, name TEXT NOT NULL);
CREATE TABLE classes (class_id INTEGER PRIMARY KEY, name TEXT NOT NULL);
CREATE TABLE customers (customer_id INTEGER PRIMARY KEY, name TEXT NOT NULL);
CREATE TABLE instrument_groups (instrument_group_id INTEGER PRIMARY KEY, name TEXT NOT NULL);

CREATE TABLE instrument_types (instrument_type_id INTEGER PRIMARY KEY, name TEXT NOT NULL, is_document_type INTEGER NOT NULL DEFAULT 0);
CREATE TABLE documents (document_id INTEGER PRIMARY KEY, document_number TEXT, instrument_type_id INTEGER, recorded_date TEXT);
CREATE TABLE document_fees (document_id INTEGER NOT NULL, revenue_account TEXT NOT NULL, amount NUMERIC NOT NULL);
CREATE TABLE document_workflow_states (document_workflow_state_id INTEGER PRIMARY KEY, document_id INTEGER NOT NULL, workflow_state TEXT NOT NULL, state_date TEXT NOT NULL);
-- party_type: 1 grantor, 2 grantee.
CREATE TABLE parties (party_id INTEGER PRIMARY KEY, document_id INTEGER NOT NULL, party_type INTEGER NOT NULL, name TEXT, address TEXT, is_primary INTEGER NOT NULL DEFAULT 0);
CREATE TABLE legals (legal_id INTEGER PRIMARY KEY, document_id INTEGER NOT NULL, survey_name TEXT, description TEXT);
-- document_id relates to related_document_id.
CREATE TABLE related_documents (document_id INTEGER NOT NULL, related_document_id INTEGER NOT NULL);

CREATE TABLE titles (title_id INTEGER PRIMARY KEY, title_number TEXT NOT NULL);
CREATE TABLE liens (lien_id INTEGER PRIMARY KEY, title_id INTEGER NOT NULL, document_id INTEGER NOT NULL, holder_name TEXT,
                    is_released INTEGER NOT NULL DEFAULT 0, termination_document_id INTEGER);

-- report_type: 1 CPL renewal, 2 business registration renewal, 3 business registration form.
CREATE TABLE report_definitions (report_definition_id INTEGER PRIMARY KEY, name TEXT NOT NULL, report_type INTEGER NOT NULL);
CREATE TABLE report_subdefinitions (report_subdefinition_id INTEGER PRIMARY KEY, report_definition_id INTEGER NOT NULL, name TEXT);
-- The report definition that an instrument type has chosen for a report type.
CREATE TABLE instrument_type_report_definitions (instrument_type_id INTEGER NOT NULL, report_type INTEGER NOT NULL, report_definition_id INTEGER NOT NULL,
                                                 PRIMARY KEY (instrument_type_id, report_type));
CREATE TABLE business_registrations (business_registration_id INTEGER PRIMARY KEY, business_name TEXT, owner_name TEXT, expiration_date TEXT);
CREATE TABLE cpls (cpl_id INTEGER PRIMARY KEY, license_number TEXT, holder_name TEXT, expiration_date TEXT);

-- marriage_state: 1 application, 2 license, 3 certificate; context: 1 setup, 2 entry.
CREATE TABLE marriage_field_types (marriage_field_type_id INTEGER PRIMARY KEY, name TEXT NOT NULL);
CREATE TABLE marriage_state_fields (marriage_state_field_id INTEGER PRIMARY KEY, marriage_state INTEGER NOT NULL, context INTEGER NOT NULL,
                                    field_name TEXT NOT NULL, marriage_field_type_id INTEGER, is_required INTEGER NOT NULL DEFAULT 0);

CREATE TABLE receipt_item_return_to (receipt_item_return_to_id INTEGER PRIMARY KEY, receipt_item_id INTEGER NOT NULL, name TEXT, address TEXT);
-- A fee structure's formula names the fee inputs that it uses by their one-letter codes.
CREATE TABLE fee_inputs (fee_input_code TEXT PRIMARY KEY, name TEXT NOT NULL);
CREATE TABLE fee_structures (fee_structure_id INTEGER PRIMARY KEY, name TEXT NOT NULL UNIQUE, formula TEXT);
