-- Stand-in for the SQL Server calendar database administracionOnline: run in a PostgreSQL database
-- named administraciononline. It holds only the two tables the calendar queries read, filled for a
-- few years around today.
CREATE SCHEMA IF NOT EXISTS dbo;

DROP TABLE IF EXISTS dbo.fechas, dbo.DiasLaborablesPais;

CREATE TABLE dbo.fechas (
    fecha  date PRIMARY KEY,
    semana int  NOT NULL,
    mes    int  NOT NULL
);

CREATE TABLE dbo.DiasLaborablesPais (
    FECHA     date    NOT NULL,
    PAIS      char(2) NOT NULL,
    LABORABLE int     NOT NULL,
    PRIMARY KEY (FECHA, PAIS)
);

INSERT INTO dbo.fechas (fecha, semana, mes)
SELECT d::date, extract(week FROM d), extract(month FROM d)
FROM generate_series(date_trunc('year', current_date) - interval '5 years',
                     date_trunc('year', current_date) + interval '5 years' - interval '1 day',
                     interval '1 day') AS d;

INSERT INTO dbo.DiasLaborablesPais (FECHA, PAIS, LABORABLE)
SELECT fecha, 'ES', CASE WHEN extract(isodow FROM fecha) IN (6, 7) THEN 0 ELSE 1 END
FROM dbo.fechas;

-- SQL Server turns text into a date implicitly; the queries compare date columns with text parameters.
DO $$ BEGIN
    CREATE CAST (text AS date) WITH INOUT AS IMPLICIT;
EXCEPTION WHEN duplicate_object THEN NULL;
END $$;
