CREATE TABLE Bazy (Nazwa NVARCHAR(100), Baza NVARCHAR(100));
INSERT INTO Bazy VALUES ('Firma Demo', 'CDN_Firma_Demo');
INSERT INTO Bazy VALUES ('Handel Sp. z o.o.', 'CDN_Handel');
INSERT INTO Bazy VALUES ('Usługi Budowlane', 'CDN_Uslugi');
