-- Reference data for the README's example request (document type 1 = DokumentTypNr 900000001).
INSERT INTO applikation VALUES (1, 'pw', 'Barcode 25i', 24);
INSERT INTO mitarbeiter VALUES (7, 'TG7', 'Muster'), (1, 'TG1', 'Support');
INSERT INTO team VALUES (5, 'Team 5');
INSERT INTO profil VALUES (8, 7, 5, 11, 12);
INSERT INTO partner VALUES (4711, 'Partner');
INSERT INTO office_vorlage VALUES (1, 1, 'EDK_', true);
INSERT INTO office_vorlage_datei VALUES (1, 'Vorlage', convert_to(
    E'PROTECTION|2|pw\nPAGE|Kopf\nFIELD|Kunde||\nPAGE|\nBOOKMARK|Betrag|\n', 'UTF8'));
INSERT INTO dokumenttyp VALUES (1, 'Vertrag', 1, true, 10, 5, 3, 30, 14, 0, 'folder', 'schema');
INSERT INTO vorlagenfeld VALUES (11, 1, 'Kunde', 0), (12, 1, 'Betrag', 0);
INSERT INTO dokumenttyp_status (dokumenttypnr, sequenz, statustyp, bezeichnung)
VALUES (1, 1, 1, 'erfasst'), (1, 2, 3, 'erstellt');
