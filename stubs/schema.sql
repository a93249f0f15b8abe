-- Stand-in for the outside database's tables (see README.md): only the columns MT0601B reads.
DROP TABLE IF EXISTS SYSTM;
DROP TABLE IF EXISTS SNAME;
CREATE TABLE SYSTM (
    KAISYA integer PRIMARY KEY,
    HASU integer NOT NULL DEFAULT 0,
    TADENGYO integer NOT NULL DEFAULT 0,
    IDDENGYO integer NOT NULL DEFAULT 0,
    SIDENGYO integer NOT NULL DEFAULT 0
);
CREATE TABLE SNAME (
    KAISYA integer NOT NULL,
    MAIN integer NOT NULL,
    SUB bigint NOT NULL,
    VALUE1 numeric NOT NULL DEFAULT 0,
    VALUE2 numeric NOT NULL DEFAULT 0,
    PRIMARY KEY (KAISYA, MAIN, SUB)
);
-- The system row of company 1, the company in clsCommDB.xml.
INSERT INTO SYSTM (KAISYA) VALUES (1);
