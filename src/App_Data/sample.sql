-- Sample data, loaded by the start command into a new database.
INSERT INTO PasswordListTemplates (PasswordListTemplateName, GenericField1_Settings, GenericField2_Settings) VALUES
    ('Windows Servers', 'Host Name;Free Text;True;True;;;150;False', 'Admin PIN;Password;True;False;;;100;True'),
    ('Web Sites', 'Login URL;URL;True;False;;;200;False', 'Generic Field 2;Free Text;True;False;;;100;False'),
    ('Network Devices', 'Device;Free Text;True;False;;;150;True', 'Generic Field 2;Free Text;True;False;;;100;False');

INSERT INTO PasswordLists (PasswordList, TreePath, Description, PrivatePasswordList, PasswordListTemplateID) VALUES
    ('Domain Accounts', '\', 'Accounts of the Windows domain', false, NULL),
    ('Servers', '\Infra', 'Local administrator accounts', false, 1),
    ('Hypervisors', '\Infra', 'Hosts of the virtual machines', false, 1),
    ('Web Logins', '\', 'Logins to public web sites', false, 2),
    ('Routers', '\Infra\Network', 'Routers and switches', false, NULL),
    ('My Accounts', '\', 'My own accounts', true, NULL);

INSERT INTO Passwords (PasswordListID, Title, GenericField1, GenericField2) VALUES
    (1, 'Domain administrator', 'dc01', '4711'),
    (1, 'Backup service', 'dc02', '0815'),
    (5, 'Core router', 'rt-core-01', 'rack 3'),
    (6, 'Mail', 'mail.example.org', '');

-- Lists linked to a template carry its settings.
UPDATE PasswordLists l SET GenericField1_Settings = t.GenericField1_Settings, GenericField2_Settings = t.GenericField2_Settings
    FROM PasswordListTemplates t WHERE t.PasswordListTemplateID = l.PasswordListTemplateID;
