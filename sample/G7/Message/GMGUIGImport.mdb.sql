-- Message file GMGUIGImport.mdb: the numbered texts (group, number) the code asks for.
CREATE TABLE Message (Domain INTEGER NOT NULL, Code INTEGER NOT NULL, Message TEXT NOT NULL, PRIMARY KEY (Domain, Code));
INSERT INTO Message (Domain, Code, Message) VALUES
(1, 1, 'Config'),
(1, 2, 'About'),
(1, 3, 'Exit'),
(1, 4, 'Help Summary'),
(1, 5, 'Design'),
(1, 12, 'Main'),
(1, 13, 'Config'),
(1, 14, 'Batch List'),
(2, 1, 'Cancel'),
(2, 2, 'OK'),
(2, 3, 'Company'),
(2, 4, 'Password'),
(2, 5, 'User Code'),
(2, 6, 'User'),
(3, 0, 'Title'),
(3, 1, 'OK'),
(3, 2, 'Cancel'),
(3, 4, 'Logo');
