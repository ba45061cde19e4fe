-- PostgreSQL table and procedures of a cListaLabel (ClassiBase): the labels of a value.
-- SelectQuery: SELECT * FROM etichette ORDER BY id
-- InsertSP etichette_insert, UpdateSP etichette_update, DeleteSP etichette_delete.
-- The parameter names are those of cListaLabel.CompilaParametri / CompilaParametriDelete.
-- "RESULT" of the update: 0 saved, 1 the row is gone, 2 the row was changed since it was read.

CREATE TABLE IF NOT EXISTS etichette (
    id               integer     PRIMARY KEY,
    nome             varchar(50) NOT NULL,
    primooperatore   smallint    NOT NULL,
    primolimite      real        NOT NULL,
    secondooperatore smallint    NOT NULL,
    secondolimite    real        NOT NULL,
    concurrency      timestamp   NOT NULL
);

CREATE OR REPLACE FUNCTION etichette_insert("ID" integer, "Nome" varchar, "PrimoOperatore" smallint, "PrimoLimite" real,
    "SecondoOperatore" smallint, "SecondoLimite" real, INOUT "Concurrency" timestamp, OUT "RESULT" integer) AS $$
BEGIN
    INSERT INTO etichette VALUES ("ID", "Nome", "PrimoOperatore", "PrimoLimite", "SecondoOperatore", "SecondoLimite", clock_timestamp())
        RETURNING concurrency INTO "Concurrency";
    "RESULT" := 0;
END $$ LANGUAGE plpgsql;

CREATE OR REPLACE FUNCTION etichette_update("ID" integer, "Nome" varchar, "PrimoOperatore" smallint, "PrimoLimite" real,
    "SecondoOperatore" smallint, "SecondoLimite" real, INOUT "Concurrency" timestamp, OUT "RESULT" integer) AS $$
DECLARE
    stored timestamp;
BEGIN
    SELECT concurrency INTO stored FROM etichette WHERE id = "ID" FOR UPDATE;
    IF NOT FOUND THEN
        "RESULT" := 1;
    ELSIF stored IS DISTINCT FROM "Concurrency" THEN
        "RESULT" := 2;
    ELSE
        UPDATE etichette SET nome = "Nome", primooperatore = "PrimoOperatore", primolimite = "PrimoLimite",
            secondooperatore = "SecondoOperatore", secondolimite = "SecondoLimite", concurrency = clock_timestamp()
            WHERE id = "ID" RETURNING concurrency INTO "Concurrency";
        "RESULT" := 0;
    END IF;
END $$ LANGUAGE plpgsql;

CREATE OR REPLACE FUNCTION etichette_delete("ID" integer) RETURNS void AS $$
    DELETE FROM etichette WHERE id = "ID";
$$ LANGUAGE sql;
