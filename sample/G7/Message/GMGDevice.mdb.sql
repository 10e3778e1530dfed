-- Message file GMGDevice.mdb: the numbered texts (group, number) the code asks for.
CREATE TABLE Message (Domain INTEGER NOT NULL, Code INTEGER NOT NULL, Message TEXT NOT NULL, PRIMARY KEY (Domain, Code));
INSERT INTO Message (Domain, Code, Message) VALUES
(3, 255, 'Message 3-255'),
(14, 0, 'Title'),
(14, 1, 'Question');
