-- The site's database (PostgreSQL).
-- Each GenericFieldN_Settings value is one semicolon-separated string of eight parts:
--   0 the field's name, 1 its type (Free Text, Password, URL, Date or Select List),
--   2 shown (True or False), 3 required (True or False), 4 default value,
--   5 the choices of a Select List (comma-separated), 6 column width in pixels,
--   7 encrypted (True or False): its values are stored encrypted with the key in web.config.

CREATE TABLE PasswordListTemplates (
    PasswordListTemplateID serial PRIMARY KEY,
    PasswordListTemplateName text NOT NULL,
    GenericField1_Settings text NOT NULL DEFAULT 'Generic Field 1;Free Text;True;False;;;100;False',
    GenericField2_Settings text NOT NULL DEFAULT 'Generic Field 2;Free Text;True;False;;;100;False',
    GenericField3_Settings text NOT NULL DEFAULT 'Generic Field 3;Free Text;True;False;;;100;False',
    GenericField4_Settings text NOT NULL DEFAULT 'Generic Field 4;Free Text;True;False;;;100;False',
    GenericField5_Settings text NOT NULL DEFAULT 'Generic Field 5;Free Text;True;False;;;100;False',
    GenericField6_Settings text NOT NULL DEFAULT 'Generic Field 6;Free Text;True;False;;;100;False',
    GenericField7_Settings text NOT NULL DEFAULT 'Generic Field 7;Free Text;True;False;;;100;False',
    GenericField8_Settings text NOT NULL DEFAULT 'Generic Field 8;Free Text;True;False;;;100;False',
    GenericField9_Settings text NOT NULL DEFAULT 'Generic Field 9;Free Text;True;False;;;100;False',
    GenericField10_Settings text NOT NULL DEFAULT 'Generic Field 10;Free Text;True;False;;;100;False'
);

-- TreePath is the folder of the list, "\" at the root. PasswordListTemplateID is NULL where unlinked.
CREATE TABLE PasswordLists (
    PasswordListID serial PRIMARY KEY,
    PasswordList text NOT NULL,
    TreePath text NOT NULL DEFAULT '\',
    Description text NOT NULL DEFAULT '',
    PrivatePasswordList boolean NOT NULL DEFAULT false,
    ImageFileName text NOT NULL DEFAULT '',
    PasswordListTemplateID integer REFERENCES PasswordListTemplates,
    GenericField1_Settings text NOT NULL DEFAULT 'Generic Field 1;Free Text;True;False;;;100;False',
    GenericField2_Settings text NOT NULL DEFAULT 'Generic Field 2;Free Text;True;False;;;100;False',
    GenericField3_Settings text NOT NULL DEFAULT 'Generic Field 3;Free Text;True;False;;;100;False',
    GenericField4_Settings text NOT NULL DEFAULT 'Generic Field 4;Free Text;True;False;;;100;False',
    GenericField5_Settings text NOT NULL DEFAULT 'Generic Field 5;Free Text;True;False;;;100;False',
    GenericField6_Settings text NOT NULL DEFAULT 'Generic Field 6;Free Text;True;False;;;100;False',
    GenericField7_Settings text NOT NULL DEFAULT 'Generic Field 7;Free Text;True;False;;;100;False',
    GenericField8_Settings text NOT NULL DEFAULT 'Generic Field 8;Free Text;True;False;;;100;False',
    GenericField9_Settings text NOT NULL DEFAULT 'Generic Field 9;Free Text;True;False;;;100;False',
    GenericField10_Settings text NOT NULL DEFAULT 'Generic Field 10;Free Text;True;False;;;100;False'
);

CREATE TABLE Passwords (
    PasswordID serial PRIMARY KEY,
    PasswordListID integer NOT NULL REFERENCES PasswordLists ON DELETE CASCADE,
    Title text NOT NULL,
    GenericField1 text,
    GenericField2 text,
    GenericField3 text,
    GenericField4 text,
    GenericField5 text,
    GenericField6 text,
    GenericField7 text,
    GenericField8 text,
    GenericField9 text,
    GenericField10 text
);
