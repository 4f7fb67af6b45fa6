DELETE FROM KDSTableZone;
DELETE FROM TableZone;
DELETE FROM ComputerKDS;
DELETE FROM ProductLevel;
INSERT INTO ProductLevel VALUES (1, 'S01', 'Main Shop'), (2, 'S02', 'River Shop');
INSERT INTO ComputerKDS VALUES (1, 'Kitchen KDS'), (2, 'Bar KDS'), (3, 'Dessert KDS');
INSERT INTO TableZone VALUES (1, 1, 'Garden'), (2, 1, 'Hall'), (3, 2, 'Terrace');
INSERT INTO KDSTableZone VALUES (1, 1, 2), (3, 3, 1);
