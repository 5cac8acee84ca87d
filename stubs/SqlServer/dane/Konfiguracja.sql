CREATE TABLE CDN.Bazy (Baz_Nazwa TEXT, Baz_NazwaBazy TEXT, Baz_Nieaktywna INTEGER);
INSERT INTO CDN.Bazy VALUES ('GarlaTo', 'ERPXL_GarlaTo', 0), ('Druga', 'ERPXL_Druga', 0), ('Archiwum', 'ERPXL_Archiwum', 1);
