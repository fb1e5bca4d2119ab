-- Stand-in for SQL Server: teaches PostgreSQL the T-SQL that the application's SQL uses, so that
-- the OleDb stand-in (stubs/OleDb.vb) can hand the statements on unchanged. Loaded before the schema.
CREATE EXTENSION IF NOT EXISTS citext;

-- Dates in SQL text are US month/day/year, as SQL Server with us_english reads them.
DO $$ BEGIN EXECUTE format('ALTER DATABASE %I SET DateStyle = %L', current_database(), 'ISO, MDY'); END $$;

-- ISNULL(a, b)
CREATE OR REPLACE FUNCTION isnull(anycompatible, anycompatible) RETURNS anycompatible
  LANGUAGE sql IMMUTABLE AS 'SELECT COALESCE($1, $2)';

-- String concatenation with +; NULL + 'x' is NULL, as in T-SQL.
CREATE OR REPLACE FUNCTION tsql_concat(text, text) RETURNS text
  LANGUAGE sql IMMUTABLE STRICT AS 'SELECT $1 || $2';
CREATE OPERATOR + (LEFTARG = text, RIGHTARG = text, FUNCTION = tsql_concat);

CREATE OR REPLACE FUNCTION getdate() RETURNS timestamp LANGUAGE sql STABLE AS 'SELECT localtimestamp(3)';
CREATE OR REPLACE FUNCTION len(text) RETURNS integer LANGUAGE sql IMMUTABLE STRICT AS $$SELECT length(rtrim($1, ' '))$$;

-- A date compared with a number: T-SQL reads the number as days since 1 January 1900.
CREATE OR REPLACE FUNCTION tsql_le_days(timestamp, numeric) RETURNS boolean
  LANGUAGE sql IMMUTABLE STRICT AS $$SELECT $1 <= timestamp '1900-01-01' + $2 * interval '1 day'$$;
CREATE OPERATOR <= (LEFTARG = timestamp, RIGHTARG = numeric, FUNCTION = tsql_le_days);

-- CONVERT(VARCHAR(n), x), which the OleDb stand-in renames to this function.
CREATE OR REPLACE FUNCTION tsql_convert_text(anyelement) RETURNS text
  LANGUAGE sql IMMUTABLE AS 'SELECT $1::text';
