-- Stand-in for the Oracle server: the Oracle built-ins that the SQL of clsSITZ uses, for
-- PostgreSQL. NVL resolves as Oracle does for a number, a text, and a text with a number.
CREATE FUNCTION nvl(numeric, numeric) RETURNS numeric LANGUAGE sql IMMUTABLE AS 'SELECT COALESCE($1, $2)';
CREATE FUNCTION nvl(text, text) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT COALESCE($1, $2)';
CREATE FUNCTION nvl(text, numeric) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT COALESCE($1, $2::text)';
-- DECODE(expr, search, result, default)
CREATE FUNCTION decode(numeric, numeric, numeric, numeric) RETURNS numeric LANGUAGE sql IMMUTABLE
  AS 'SELECT CASE WHEN $1 = $2 OR ($1 IS NULL AND $2 IS NULL) THEN $3 ELSE $4 END';
CREATE VIEW dual AS SELECT 'X'::varchar(1) AS dummy;
