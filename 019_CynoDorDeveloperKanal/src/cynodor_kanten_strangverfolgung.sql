-- cynodor_kanten_strangverfolgung.sql: the PostgreSQL functions of the sewer tools (019 CynoDor.Developer.Kanal), the
-- twins of the SQL Server procedures dbo.KantenStrangverfolgung / dbo.KantenStrangverfolgungGesamt.
--   Laengsschnitt.Verfolgung   -> cynodor_kanten_strangverfolgung(p_startkante, p_endkante, p_tmppraefix, p_sessionid)
--   Strangverfolgung.Verfolgung -> cynodor_kanten_strangverfolgung_gesamt(p_knoten, p_infliessrichtung, p_tmppraefix, p_sessionid)
-- Both read the sewer network in schema p_tmppraefix (the connection's default schema):
--   "Kanten" ("KantenID", "Objektbezeichnung", "KnotenZulauf", "KnotenAblauf", ...): an edge (Haltung, Leitung) runs
--            from the node named in "KnotenZulauf" to the node named in "KnotenAblauf" (the nodes' Objektbezeichnung);
--   "Knoten" ("KnotenID", "Objektbezeichnung", ...): the nodes (Schacht, Anschlusspunkt);
--   "KantenBefahrungZustand" ("KantenID", ...): the inspection findings of an edge.
-- They write their result into tables <Name>_<p_sessionid> of that schema and return the names of these tables; the
-- caller copies them into MapInfo and drops them (VerfolgungKantenIDs_ at once, the others when it closes them).
-- Load into the database of the sewer data: psql -d cynodor_test -f cynodor_kanten_strangverfolgung.sql

-- (Re)creates p_schema.p_name from a SELECT and returns p_name.
CREATE OR REPLACE FUNCTION cynodor_kanten_verfolgung_tabelle(p_schema text, p_name text, p_select text)
RETURNS text LANGUAGE plpgsql AS $$
BEGIN
    EXECUTE format('DROP TABLE IF EXISTS %I.%I CASCADE', p_schema, p_name);
    EXECUTE format('CREATE TABLE %I.%I AS ', p_schema, p_name) || p_select;
    RETURN p_name;
END $$;

-- Längsschnitt: the edges in flow direction from the start edge to the end edge (Objektbezeichnung), the shortest
-- course. No course in this direction: no rows (the caller then tries from the end edge).
-- Tables: VerfolgungKantenIDs_ ("KantenID", "Reihenfolge"), VerfolgungKanten_ (the edges), VerfolgungKnoten_ (the
-- nodes along the course, "Reihenfolge" 0 = the first inlet node), VerfolgungBefahrung_ (their findings),
-- VerfolgungZuAblauf_ (the other edges that flow into or out of the course's nodes).
CREATE OR REPLACE FUNCTION cynodor_kanten_strangverfolgung(p_startkante text, p_endkante text, p_tmppraefix text, p_sessionid text)
RETURNS SETOF text LANGUAGE plpgsql AS $$
DECLARE
    v_pfad bigint[];
    v_ids text := 'VerfolgungKantenIDs_' || p_sessionid;
BEGIN
    EXECUTE format($q$
        WITH RECURSIVE weg AS (
            SELECT k."KnotenAblauf", ARRAY[k."KantenID"]::bigint[] AS pfad, k."Objektbezeichnung" = $2 AS ziel
            FROM %1$I."Kanten" k WHERE k."Objektbezeichnung" = $1
          UNION ALL
            SELECT k."KnotenAblauf", w.pfad || k."KantenID"::bigint, k."Objektbezeichnung" = $2
            FROM weg w JOIN %1$I."Kanten" k ON k."KnotenZulauf" = w."KnotenAblauf"
            WHERE NOT w.ziel AND k."KantenID" <> ALL (w.pfad))
        SELECT pfad FROM weg WHERE ziel ORDER BY cardinality(pfad) LIMIT 1$q$, p_tmppraefix)
    INTO v_pfad USING p_startkante, p_endkante;
    IF v_pfad IS NULL THEN
        RETURN;
    END IF;

    EXECUTE format('DROP TABLE IF EXISTS %I.%I CASCADE', p_tmppraefix, v_ids);
    EXECUTE format('CREATE TABLE %I.%I ("KantenID" bigint, "Reihenfolge" integer)', p_tmppraefix, v_ids);
    EXECUTE format('INSERT INTO %I.%I SELECT id, nr FROM unnest($1) WITH ORDINALITY AS u(id, nr)', p_tmppraefix, v_ids) USING v_pfad;
    RETURN NEXT v_ids;

    RETURN NEXT cynodor_kanten_verfolgung_tabelle(p_tmppraefix, 'VerfolgungKanten_' || p_sessionid, format(
        'SELECT k.*, i."Reihenfolge" FROM %1$I."Kanten" k JOIN %1$I.%2$I i ON i."KantenID" = k."KantenID" ORDER BY i."Reihenfolge"',
        p_tmppraefix, v_ids));
    RETURN NEXT cynodor_kanten_verfolgung_tabelle(p_tmppraefix, 'VerfolgungKnoten_' || p_sessionid, format(
        'SELECT n.*, p."Reihenfolge" FROM %1$I."Knoten" n JOIN (
             SELECT k."KnotenZulauf" AS knoten, 0 AS "Reihenfolge" FROM %1$I."Kanten" k JOIN %1$I.%2$I i ON i."KantenID" = k."KantenID" AND i."Reihenfolge" = 1
             UNION ALL
             SELECT k."KnotenAblauf", i."Reihenfolge" FROM %1$I."Kanten" k JOIN %1$I.%2$I i ON i."KantenID" = k."KantenID") p
         ON n."Objektbezeichnung" = p.knoten ORDER BY p."Reihenfolge"',
        p_tmppraefix, v_ids));
    RETURN NEXT cynodor_kanten_verfolgung_tabelle(p_tmppraefix, 'VerfolgungBefahrung_' || p_sessionid, format(
        'SELECT b.* FROM %1$I."KantenBefahrungZustand" b JOIN %1$I.%2$I i ON i."KantenID" = b."KantenID" ORDER BY i."Reihenfolge"',
        p_tmppraefix, v_ids));
    RETURN NEXT cynodor_kanten_verfolgung_tabelle(p_tmppraefix, 'VerfolgungZuAblauf_' || p_sessionid, format(
        'WITH weg AS (SELECT k.* FROM %1$I."Kanten" k JOIN %1$I.%2$I i ON i."KantenID" = k."KantenID")
         SELECT k.* FROM %1$I."Kanten" k
         WHERE k."KantenID" NOT IN (SELECT "KantenID" FROM weg)
           AND (k."KnotenAblauf" IN (SELECT "KnotenZulauf" FROM weg UNION SELECT "KnotenAblauf" FROM weg)
             OR k."KnotenZulauf" IN (SELECT "KnotenZulauf" FROM weg UNION SELECT "KnotenAblauf" FROM weg))',
        p_tmppraefix, v_ids));
END $$;

-- Strangverfolgung: every edge reachable from node p_knoten ("KnotenID"), in flow direction (p_infliessrichtung) or
-- against it. Tables: VerfolgungKantenIDs_ ("KantenID", "Reihenfolge" = edges from the node) and VerfolgungKanten_
-- (the edges); both are made, empty when the node has no edge in that direction.
CREATE OR REPLACE FUNCTION cynodor_kanten_strangverfolgung_gesamt(p_knoten bigint, p_infliessrichtung boolean, p_tmppraefix text, p_sessionid text)
RETURNS SETOF text LANGUAGE plpgsql AS $$
DECLARE
    v_ids text := 'VerfolgungKantenIDs_' || p_sessionid;
BEGIN
    EXECUTE format('DROP TABLE IF EXISTS %I.%I CASCADE', p_tmppraefix, v_ids);
    EXECUTE format('CREATE TABLE %I.%I ("KantenID" bigint, "Reihenfolge" integer)', p_tmppraefix, v_ids);
    EXECUTE format($q$
        INSERT INTO %1$I.%2$I
        WITH RECURSIVE strang AS (
            SELECT k."KantenID"::bigint AS id, CASE WHEN $2 THEN k."KnotenAblauf" ELSE k."KnotenZulauf" END AS weiter,
                   ARRAY[k."KantenID"]::bigint[] AS pfad
            FROM %1$I."Kanten" k JOIN %1$I."Knoten" n ON n."KnotenID" = $1
            WHERE n."Objektbezeichnung" = CASE WHEN $2 THEN k."KnotenZulauf" ELSE k."KnotenAblauf" END
          UNION ALL
            SELECT k."KantenID", CASE WHEN $2 THEN k."KnotenAblauf" ELSE k."KnotenZulauf" END, s.pfad || k."KantenID"::bigint
            FROM strang s JOIN %1$I."Kanten" k ON s.weiter = CASE WHEN $2 THEN k."KnotenZulauf" ELSE k."KnotenAblauf" END
            WHERE k."KantenID" <> ALL (s.pfad))
        SELECT id, min(cardinality(pfad)) FROM strang GROUP BY id$q$, p_tmppraefix, v_ids)
    USING p_knoten, p_infliessrichtung;
    RETURN NEXT v_ids;

    RETURN NEXT cynodor_kanten_verfolgung_tabelle(p_tmppraefix, 'VerfolgungKanten_' || p_sessionid, format(
        'SELECT k.*, i."Reihenfolge" FROM %1$I."Kanten" k JOIN %1$I.%2$I i ON i."KantenID" = k."KantenID" ORDER BY i."Reihenfolge"',
        p_tmppraefix, v_ids));
END $$;
