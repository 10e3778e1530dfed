-- Message file GMGUI.mdb: GUI's own texts (GU.Translator), group 1 numbered as EGGUIDglobalMessages.
CREATE TABLE Message (Domain INTEGER NOT NULL, Code INTEGER NOT NULL, Message TEXT NOT NULL, PRIMARY KEY (Domain, Code));
INSERT INTO Message (Domain, Code, Message) VALUES
(1, 1, 'OK'),
(1, 2, 'Cancel'),
(1, 3, 'Close'),
(1, 4, 'Open'),
(1, 5, 'Delete'),
(1, 6, 'Refresh'),
(1, 7, 'Progress'),
(1, 8, 'Transfer'),
(1, 9, 'Save As'),
(1, 10, 'Load File'),
(1, 11, 'Path');
