-- Document database (PostgreSQL): the tables and stored procedures that EDKB12WS calls.
-- Procedures are functions called with named arguments; their parameters are the
-- SQL Server parameter names without @.

CREATE TABLE edk_data (
    rowid serial PRIMARY KEY, status integer NOT NULL DEFAULT 0,
    erstellt_am timestamp NOT NULL DEFAULT now(), mutiert_am timestamp, dateiname text,
    edkdaten bytea
);
CREATE TABLE edk_meldung (
    meldungnr serial PRIMARY KEY, status integer, mitarbeiter integer, betreff text,
    meldung text, dokumentid text, erstellt_am timestamp NOT NULL DEFAULT now()
);
CREATE TABLE key_tabelle (beschreibung text PRIMARY KEY, keyvalue bigint NOT NULL);
CREATE TABLE applikation (
    applikationsnr integer PRIMARY KEY, passwort_wordvorlagen text, barcode_font text,
    bcfont_groesse integer
);
CREATE TABLE mitarbeiter (mitarbeiternr integer PRIMARY KEY, tgnummer text, name text);
CREATE TABLE team (teamnr integer PRIMARY KEY, bezeichnung text);
CREATE TABLE profil (
    profilnr integer PRIMARY KEY, mitarbeiternr integer, teamnr integer,
    unterschriftlinks integer, unterschriftrechts integer
);
CREATE TABLE partner (nrpar00 integer PRIMARY KEY, name text);
CREATE TABLE office_vorlage (
    office_vorlagenr integer PRIMARY KEY, anwendungnr integer, prefix_dokumentname text,
    kopfzeile_generieren boolean
);
CREATE TABLE office_vorlage_datei (
    office_vorlage_dateinr integer PRIMARY KEY, bezeichnung text, datei bytea
);
CREATE TABLE office2010_vorlage_datei (
    office_vorlage_dateinr integer PRIMARY KEY, bezeichnung text, datei bytea,
    applikationnr integer
);
CREATE TABLE dokumenttyp (
    dokumenttypnr integer PRIMARY KEY, bezeichnung text, office_vorlagenr integer,
    zu_retournieren boolean, aufbewahrungsfrist_elektronisch integer,
    aufbewahrungsfrist_physisch integer, tage_mutation integer, dbearbeitungszeit integer,
    anzahl_tage integer, doktypbedingteretournierung integer, coldfolder text, coldschema text
);
CREATE TABLE dokumenttyp_status (
    dokumenttypnr integer, sequenz integer, statustyp integer, bezeichnung text,
    blsequenz integer NOT NULL DEFAULT 0
);
CREATE TABLE vorlagenfeld (
    vorlagenfeldnr integer PRIMARY KEY, dokumenttypnr integer, feldname text,
    cold_indexfeld integer
);
CREATE TABLE idv_makro (
    dokumenttypnr integer, reihenfolge integer, makro text, ist_in_dll boolean
);
CREATE TABLE doks (dokumentid text PRIMARY KEY, dokument bytea);
CREATE TABLE dokumentinformation (
    dokumentid text, vorlagenfeldnr integer, wert text, PRIMARY KEY (dokumentid, vorlagenfeldnr)
);
CREATE TABLE dokument_coldindex (
    dokumentid text, indextyp integer, indexfeld integer, wert text,
    PRIMARY KEY (dokumentid, indextyp, indexfeld)
);
CREATE TABLE status (
    statusnr serial PRIMARY KEY, dokumentid text, bezeichnung text, statustyp integer,
    sequenz integer, bck integer
);
CREATE TABLE statushistory (
    statushistorynr integer PRIMARY KEY, status integer, mandantnr integer, mutierer integer,
    aktiv boolean, erstellt_am timestamp, mutiert_am timestamp, dokumentid text,
    verantwortlich integer
);

CREATE TABLE dokument (
    dokumentid text, mitarbeiternr integer, mitarbeiternr1 integer, nrpar00 integer,
    dokumentidn text, dokumentname text, ersteller integer, erstellerteam integer,
    erstelltam timestamp, mutierer integer, mutierertieam integer, mutiertam timestamp,
    speicherort text, gesperrt boolean, gesperrt_durch integer, gesperrtam timestamp,
    bezeichnung text, bemerkung text, auserstuebernahme boolean, dokumenttypnr integer,
    unvollstaendig boolean, bemerkunguvm text, bereit_zur_archivierung boolean,
    ausgangsarchiviert boolean, datum_ausgangsarchivierung timestamp,
    ma_ausgangsarchivierung integer, zu_retournieren boolean, eingangsarchiviert boolean,
    datum_eingangsarchivierung timestamp, ma_eingangsarchivierung integer,
    status_edoka_batch_ausgang integer, status_edoka_batch_eingang integer, loeschgrund text,
    coldstatus integer, versandadresse text, barcodenr integer, colddokumentid text,
    amsdokument boolean, verantwortlich integer, zustaendiger integer, unterschriftlinks integer,
    unterschriftrechts integer, postzustellung integer, aktiv boolean, statusnr integer,
    zustaendig_kube boolean, zustelladresse text, vertraulich boolean, erstellungsdatum timestamp,
    archivierungsdatum timestamp, termin timestamp, mutiererteam integer,
    anredezustelladresse text, dokdurchkubeweitergegeben integer, bck integer,
    bearbeitungszeit_in_minuten integer, monierung_in_tagen integer,
    aufbewahrung_elektronisch integer, aufbewahrung_phaysisch integer, in_edoka_datenbank integer,
    bearbeitung_nach_abschluss integer, coldfolder text, coldschema text, erinnerungam timestamp,
    fanummer1 text, fanummer2 text, fapartnerwechsel boolean, fastatuswechsel boolean,
    faverantwortlicherwechsel boolean, bedrdokumentid text, bedrretourniert boolean,
    brvernichtungnachtagen integer, officedokumentgeloescht boolean, fanummer3 text, vvnr text,
    anzeigestatus integer, bl_scan boolean, bldossier boolean,
    PRIMARY KEY (dokumentid)
);

-- @fnkt 1: the waiting requests, oldest first; @fnkt 2: sets the status of request @rowid.
CREATE FUNCTION sp_edkb12(fnkt integer, rowid integer, status integer)
RETURNS TABLE ("RowId" integer) LANGUAGE plpgsql AS $$
BEGIN
    IF fnkt = 1 THEN
        RETURN QUERY SELECT e.rowid FROM edk_data e WHERE e.status = 0 ORDER BY e.rowid;
    ELSIF fnkt = 2 THEN
        UPDATE edk_data e SET status = sp_edkb12.status, mutiert_am = now()
        WHERE e.rowid = sp_edkb12.rowid;
    END IF;
END $$;

CREATE FUNCTION sp_edkb12_meldung(status integer, mitarbeiter integer, betreff text,
    meldung text, dokumentid text) RETURNS void LANGUAGE sql AS $$
INSERT INTO edk_meldung (status, mitarbeiter, betreff, meldung, dokumentid)
VALUES ($1, $2, $3, $4, $5)
$$;

CREATE FUNCTION sp_edkb12_profil(mitarbeiternr integer)
RETURNS SETOF profil LANGUAGE sql AS $$
SELECT * FROM profil WHERE mitarbeiternr = $1 ORDER BY profilnr
$$;

CREATE FUNCTION sp_dokumentbearbeitung_team(profilnr integer, mitarbeiternr integer)
RETURNS SETOF team LANGUAGE sql AS $$
SELECT t.* FROM team t JOIN profil p ON p.teamnr = t.teamnr
WHERE p.profilnr = $1 OR p.mitarbeiternr = $2 ORDER BY p.profilnr <> $1, t.teamnr
$$;

CREATE FUNCTION sp_edoka_import_update_fanummer(dokumentid text, fanummer1 text,
    fanummer2 text, fanummer3 text) RETURNS void LANGUAGE sql AS $$
UPDATE dokument SET fanummer1 = $2, fanummer2 = $3, fanummer3 = $4 WHERE dokumentid = $1
$$;

CREATE FUNCTION sp_archiv_getschema_doc(dokumenttypnr text)
RETURNS TABLE (coldfolder text, coldschema text) LANGUAGE sql AS $$
SELECT d.coldfolder, d.coldschema FROM dokumenttyp d WHERE d.dokumenttypnr = $1::integer
$$;

-- COLD index of type @indextyp: 1 document id, 2 partner, 3 document type, 4 date, 5 name.
CREATE FUNCTION sp_dokument_cold_index(dokumentid text, indextyp integer)
RETURNS void LANGUAGE sql AS $$
DELETE FROM dokument_coldindex WHERE dokumentid = $1 AND indextyp = $2;
INSERT INTO dokument_coldindex (dokumentid, indextyp, indexfeld, wert)
SELECT d.dokumentid, $2, f.nr, f.wert FROM dokument d, LATERAL (VALUES
    (1, d.dokumentid), (2, d.nrpar00::text), (3, d.dokumenttypnr::text),
    (4, to_char(d.erstellungsdatum, 'DD.MM.YYYY')), (5, d.bezeichnung)) AS f(nr, wert)
WHERE d.dokumentid = $1
$$;

CREATE FUNCTION sp_archiv_update_dokumentcoldindexwert(dokumentid text, indextyp integer,
    indexfeld integer, wert text) RETURNS void LANGUAGE sql AS $$
INSERT INTO dokument_coldindex (dokumentid, indextyp, indexfeld, wert) VALUES ($1, $2, $3, $4)
ON CONFLICT (dokumentid, indextyp, indexfeld) DO UPDATE SET wert = EXCLUDED.wert
$$;

-- The fields of the document type, with the stored values of the document (none when
-- @createnew is 1).
CREATE FUNCTION sp_dokumentbearbeitung_dokumentwerte(dokumentid text, dokumenttypnr integer,
    createnew integer) RETURNS TABLE (feldname text, vorlagenfeldnr integer, feldwert text,
    cold_indexfeld integer) LANGUAGE sql AS $$
SELECT v.feldname, v.vorlagenfeldnr, CASE WHEN $3 = 1 THEN NULL ELSE i.wert END, v.cold_indexfeld
FROM vorlagenfeld v LEFT JOIN dokumentinformation i
    ON i.vorlagenfeldnr = v.vorlagenfeldnr AND i.dokumentid = $1
WHERE v.dokumenttypnr = $2 ORDER BY v.vorlagenfeldnr
$$;

CREATE FUNCTION sp_dokument_information_wert(dokumentid text, vorlagenfeldnr integer,
    value text) RETURNS void LANGUAGE sql AS $$
INSERT INTO dokumentinformation (dokumentid, vorlagenfeldnr, wert) VALUES ($1, $2, $3)
ON CONFLICT (dokumentid, vorlagenfeldnr) DO UPDATE SET wert = EXCLUDED.wert
$$;

-- The stored values of the document, with their field names.
CREATE FUNCTION sp_dokumentwerte(dokumentid text, ierrorcode integer)
RETURNS TABLE (feldname text, vorlagenfeldnr integer, feldwert text, cold_indexfeld integer)
LANGUAGE sql AS $$
SELECT v.feldname, v.vorlagenfeldnr, i.wert, v.cold_indexfeld
FROM dokumentinformation i JOIN vorlagenfeld v ON v.vorlagenfeldnr = i.vorlagenfeldnr
WHERE i.dokumentid = $1 ORDER BY v.vorlagenfeldnr
$$;

-- Creates the document's status rows from those of its type (@blsequenz 1: the BL sequence).
CREATE FUNCTION sp_dokumentberabeigung_status_erstellen(dokumentid text, bck integer,
    blsequenz integer) RETURNS void LANGUAGE sql AS $$
INSERT INTO status (dokumentid, bezeichnung, statustyp, sequenz, bck)
SELECT d.dokumentid, s.bezeichnung, s.statustyp, s.sequenz, $2
FROM dokument d JOIN dokumenttyp_status s ON s.dokumenttypnr = d.dokumenttypnr
WHERE d.dokumentid = $1 AND s.blsequenz = $3 ORDER BY s.sequenz
$$;

CREATE FUNCTION sp_edoka_import_get_dokumentstatus(dokumentid text)
RETURNS TABLE (statusnr integer, bezeichnung text, statustyp integer, sequenz integer)
LANGUAGE sql AS $$
SELECT s.statusnr, s.bezeichnung, s.statustyp, s.sequenz FROM status s
WHERE s.dokumentid = $1 ORDER BY s.sequenz, s.statusnr
$$;

-- Procedures of the edokadb classes.
CREATE FUNCTION pr_key_tabelle_get_dbkey(beschreibung text) RETURNS bigint LANGUAGE sql AS $$
INSERT INTO key_tabelle (beschreibung, keyvalue) VALUES ($1, 1)
ON CONFLICT (beschreibung) DO UPDATE SET keyvalue = key_tabelle.keyvalue + 1
RETURNING keyvalue
$$;

CREATE FUNCTION pr_applikation_selectone(applikationsnr integer)
RETURNS SETOF applikation LANGUAGE sql AS $$
SELECT * FROM applikation WHERE applikationsnr = $1
$$;

CREATE FUNCTION pr_mitarbeiter_selectone(mitarbeiternr integer)
RETURNS SETOF mitarbeiter LANGUAGE sql AS $$
SELECT * FROM mitarbeiter WHERE mitarbeiternr = $1
$$;

CREATE FUNCTION pr_mitarbeiter_selectwithtgnummer(tgnummer text)
RETURNS SETOF mitarbeiter LANGUAGE sql AS $$
SELECT * FROM mitarbeiter WHERE tgnummer = $1
$$;

CREATE FUNCTION pr_partner_selectone(nrpar00 integer)
RETURNS SETOF partner LANGUAGE sql AS $$
SELECT * FROM partner WHERE nrpar00 = $1
$$;

CREATE FUNCTION pr_dokumenttyp_selectone(dokumenttypnr integer)
RETURNS SETOF dokumenttyp LANGUAGE sql AS $$
SELECT * FROM dokumenttyp WHERE dokumenttypnr = $1
$$;

CREATE FUNCTION pr_office_vorlage_selectone(office_vorlagenr integer)
RETURNS SETOF office_vorlage LANGUAGE sql AS $$
SELECT * FROM office_vorlage WHERE office_vorlagenr = $1
$$;

CREATE FUNCTION pr_idv_makro_select(dokumenttypnr integer)
RETURNS TABLE (makro text, ist_in_dll boolean) LANGUAGE sql AS $$
SELECT m.makro, m.ist_in_dll FROM idv_makro m WHERE m.dokumenttypnr = $1 ORDER BY m.reihenfolge
$$;

CREATE FUNCTION pr_statushistory_insert(statushistorynr integer, status integer,
    mandantnr integer, mutierer integer, aktiv boolean, erstellt_am timestamp,
    mutiert_am timestamp, dokumentid text, verantwortlich integer) RETURNS void LANGUAGE sql AS $$
INSERT INTO statushistory VALUES ($1, $2, $3, $4, $5, $6, $7, $8, $9)
$$;

CREATE FUNCTION pr_dokument_selectone(dokumentid text)
RETURNS SETOF dokument LANGUAGE sql AS $$
SELECT * FROM dokument WHERE dokumentid = $1
$$;

CREATE FUNCTION pr_dokument_insert(
    dokumentid text, mitarbeiternr integer, mitarbeiternr1 integer, nrpar00 integer,
    dokumentidn text, dokumentname text, ersteller integer, erstellerteam integer,
    erstelltam timestamp, mutierer integer, mutierertieam integer, mutiertam timestamp,
    speicherort text, gesperrt boolean, gesperrt_durch integer, gesperrtam timestamp,
    bezeichnung text, bemerkung text, auserstuebernahme boolean, dokumenttypnr integer,
    unvollstaendig boolean, bemerkunguvm text, bereit_zur_archivierung boolean,
    ausgangsarchiviert boolean, datum_ausgangsarchivierung timestamp,
    ma_ausgangsarchivierung integer, zu_retournieren boolean, eingangsarchiviert boolean,
    datum_eingangsarchivierung timestamp, ma_eingangsarchivierung integer,
    status_edoka_batch_ausgang integer, status_edoka_batch_eingang integer, loeschgrund text,
    coldstatus integer, versandadresse text, barcodenr integer, colddokumentid text,
    amsdokument boolean, verantwortlich integer, zustaendiger integer, unterschriftlinks integer,
    unterschriftrechts integer, postzustellung integer, aktiv boolean, statusnr integer,
    zustaendig_kube boolean, zustelladresse text, vertraulich boolean, erstellungsdatum timestamp,
    archivierungsdatum timestamp, termin timestamp, mutiererteam integer,
    anredezustelladresse text, dokdurchkubeweitergegeben integer, bck integer,
    bearbeitungszeit_in_minuten integer, monierung_in_tagen integer,
    aufbewahrung_elektronisch integer, aufbewahrung_phaysisch integer, in_edoka_datenbank integer,
    bearbeitung_nach_abschluss integer, coldfolder text, coldschema text, erinnerungam timestamp,
    fanummer1 text, fanummer2 text, fapartnerwechsel boolean, fastatuswechsel boolean,
    faverantwortlicherwechsel boolean, bedrdokumentid text, bedrretourniert boolean,
    brvernichtungnachtagen integer, officedokumentgeloescht boolean, fanummer3 text, vvnr text,
    anzeigestatus integer, bl_scan boolean, bldossier boolean) RETURNS void LANGUAGE sql AS $$
INSERT INTO dokument (
    dokumentid, mitarbeiternr, mitarbeiternr1, nrpar00, dokumentidn, dokumentname, ersteller,
    erstellerteam, erstelltam, mutierer, mutierertieam, mutiertam, speicherort, gesperrt,
    gesperrt_durch, gesperrtam, bezeichnung, bemerkung, auserstuebernahme, dokumenttypnr,
    unvollstaendig, bemerkunguvm, bereit_zur_archivierung, ausgangsarchiviert,
    datum_ausgangsarchivierung, ma_ausgangsarchivierung, zu_retournieren, eingangsarchiviert,
    datum_eingangsarchivierung, ma_eingangsarchivierung, status_edoka_batch_ausgang,
    status_edoka_batch_eingang, loeschgrund, coldstatus, versandadresse, barcodenr, colddokumentid,
    amsdokument, verantwortlich, zustaendiger, unterschriftlinks, unterschriftrechts,
    postzustellung, aktiv, statusnr, zustaendig_kube, zustelladresse, vertraulich,
    erstellungsdatum, archivierungsdatum, termin, mutiererteam, anredezustelladresse,
    dokdurchkubeweitergegeben, bck, bearbeitungszeit_in_minuten, monierung_in_tagen,
    aufbewahrung_elektronisch, aufbewahrung_phaysisch, in_edoka_datenbank,
    bearbeitung_nach_abschluss, coldfolder, coldschema, erinnerungam, fanummer1, fanummer2,
    fapartnerwechsel, fastatuswechsel, faverantwortlicherwechsel, bedrdokumentid, bedrretourniert,
    brvernichtungnachtagen, officedokumentgeloescht, fanummer3, vvnr, anzeigestatus, bl_scan,
    bldossier)
VALUES (
    $1, $2, $3, $4, $5, $6, $7, $8, $9, $10, $11, $12, $13, $14, $15, $16, $17, $18, $19, $20, $21,
    $22, $23, $24, $25, $26, $27, $28, $29, $30, $31, $32, $33, $34, $35, $36, $37, $38, $39, $40,
    $41, $42, $43, $44, $45, $46, $47, $48, $49, $50, $51, $52, $53, $54, $55, $56, $57, $58, $59,
    $60, $61, $62, $63, $64, $65, $66, $67, $68, $69, $70, $71, $72, $73, $74, $75, $76, $77, $78)
$$;

CREATE FUNCTION pr_dokument_update(
    dokumentid text, mitarbeiternr integer, mitarbeiternr1 integer, nrpar00 integer,
    dokumentidn text, dokumentname text, ersteller integer, erstellerteam integer,
    erstelltam timestamp, mutierer integer, mutierertieam integer, mutiertam timestamp,
    speicherort text, gesperrt boolean, gesperrt_durch integer, gesperrtam timestamp,
    bezeichnung text, bemerkung text, auserstuebernahme boolean, dokumenttypnr integer,
    unvollstaendig boolean, bemerkunguvm text, bereit_zur_archivierung boolean,
    ausgangsarchiviert boolean, datum_ausgangsarchivierung timestamp,
    ma_ausgangsarchivierung integer, zu_retournieren boolean, eingangsarchiviert boolean,
    datum_eingangsarchivierung timestamp, ma_eingangsarchivierung integer,
    status_edoka_batch_ausgang integer, status_edoka_batch_eingang integer, loeschgrund text,
    coldstatus integer, versandadresse text, barcodenr integer, colddokumentid text,
    amsdokument boolean, verantwortlich integer, zustaendiger integer, unterschriftlinks integer,
    unterschriftrechts integer, postzustellung integer, aktiv boolean, statusnr integer,
    zustaendig_kube boolean, zustelladresse text, vertraulich boolean, erstellungsdatum timestamp,
    archivierungsdatum timestamp, termin timestamp, mutiererteam integer,
    anredezustelladresse text, dokdurchkubeweitergegeben integer, bck integer,
    bearbeitungszeit_in_minuten integer, monierung_in_tagen integer,
    aufbewahrung_elektronisch integer, aufbewahrung_phaysisch integer, in_edoka_datenbank integer,
    bearbeitung_nach_abschluss integer, coldfolder text, coldschema text, erinnerungam timestamp,
    fanummer1 text, fanummer2 text, fapartnerwechsel boolean, fastatuswechsel boolean,
    faverantwortlicherwechsel boolean, bedrdokumentid text, bedrretourniert boolean,
    brvernichtungnachtagen integer, officedokumentgeloescht boolean, fanummer3 text, vvnr text,
    anzeigestatus integer, bl_scan boolean, bldossier boolean) RETURNS void LANGUAGE sql AS $$
UPDATE dokument SET
    mitarbeiternr = $2, mitarbeiternr1 = $3, nrpar00 = $4, dokumentidn = $5, dokumentname = $6,
    ersteller = $7, erstellerteam = $8, erstelltam = $9, mutierer = $10, mutierertieam = $11,
    mutiertam = $12, speicherort = $13, gesperrt = $14, gesperrt_durch = $15, gesperrtam = $16,
    bezeichnung = $17, bemerkung = $18, auserstuebernahme = $19, dokumenttypnr = $20,
    unvollstaendig = $21, bemerkunguvm = $22, bereit_zur_archivierung = $23,
    ausgangsarchiviert = $24, datum_ausgangsarchivierung = $25, ma_ausgangsarchivierung = $26,
    zu_retournieren = $27, eingangsarchiviert = $28, datum_eingangsarchivierung = $29,
    ma_eingangsarchivierung = $30, status_edoka_batch_ausgang = $31,
    status_edoka_batch_eingang = $32, loeschgrund = $33, coldstatus = $34, versandadresse = $35,
    barcodenr = $36, colddokumentid = $37, amsdokument = $38, verantwortlich = $39,
    zustaendiger = $40, unterschriftlinks = $41, unterschriftrechts = $42, postzustellung = $43,
    aktiv = $44, statusnr = $45, zustaendig_kube = $46, zustelladresse = $47, vertraulich = $48,
    erstellungsdatum = $49, archivierungsdatum = $50, termin = $51, mutiererteam = $52,
    anredezustelladresse = $53, dokdurchkubeweitergegeben = $54, bck = $55,
    bearbeitungszeit_in_minuten = $56, monierung_in_tagen = $57, aufbewahrung_elektronisch = $58,
    aufbewahrung_phaysisch = $59, in_edoka_datenbank = $60, bearbeitung_nach_abschluss = $61,
    coldfolder = $62, coldschema = $63, erinnerungam = $64, fanummer1 = $65, fanummer2 = $66,
    fapartnerwechsel = $67, fastatuswechsel = $68, faverantwortlicherwechsel = $69,
    bedrdokumentid = $70, bedrretourniert = $71, brvernichtungnachtagen = $72,
    officedokumentgeloescht = $73, fanummer3 = $74, vvnr = $75, anzeigestatus = $76, bl_scan = $77,
    bldossier = $78
WHERE dokumentid = $1
$$;
