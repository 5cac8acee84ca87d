CREATE TABLE CDN.Firma (Frm_GidFirma INTEGER, Frm_GidNumer INTEGER, Frm_NIP TEXT, Frm_Nazwa1 TEXT);
INSERT INTO CDN.Firma VALUES (449892, 1, '111-111-11-11', 'GarlaTo'), (449892, 7, '526-104 08-28', 'GarlaTo'), (449892, 9, '999-999-99-99', 'Inna'), (449892, 3, '333-333-33-33', 'Bar ''Pod Lipą''');
CREATE TABLE CDN.KntKarty (Knt_GIDTyp INTEGER, Knt_GIDNumer INTEGER, Knt_Akronim TEXT, Knt_Nazwa1 TEXT, Knt_Nip TEXT);
INSERT INTO CDN.KntKarty VALUES (32, 1, 'JEDNORAZOWY', 'Kontrahent jednorazowy', ''), (32, 2, 'HURTOWNIA', 'Hurtownia Papieru Sp. z o.o.', '1234567890'), (32, 3, 'DRUKARNIA', 'Drukarnia Nowak', '5252525252');
