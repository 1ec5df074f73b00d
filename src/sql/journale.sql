-- Journal database (PostgreSQL): every journal entry of EDKB12WS.
CREATE TABLE journal (
    eintragnr serial PRIMARY KEY, journalnr integer, datumzeit timestamp, eintrag text
);

CREATE FUNCTION pr_journaleintrag_insert(journalnr integer, datumzeit timestamp, eintrag text)
RETURNS void LANGUAGE sql AS $$
INSERT INTO journal (journalnr, datumzeit, eintrag) VALUES ($1, $2, $3)
$$;
