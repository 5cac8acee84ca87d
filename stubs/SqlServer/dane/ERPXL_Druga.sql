CREATE TABLE CDN.Firma (Frm_GidFirma INTEGER, Frm_GidNumer INTEGER, Frm_NIP TEXT, Frm_Nazwa1 TEXT);
INSERT INTO CDN.Firma VALUES (551200, 1, '222-222-22-22', 'Druga');
CREATE TABLE CDN.KntKarty (Knt_GIDTyp INTEGER, Knt_GIDNumer INTEGER, Knt_Akronim TEXT, Knt_Nazwa1 TEXT, Knt_Nip TEXT);
INSERT INTO CDN.KntKarty VALUES (32, 1, 'JEDNORAZOWY', 'Kontrahent jednorazowy', '');
