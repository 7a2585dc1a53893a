-- Stand-in for SQL Server's built-in functions and conversions, in PostgreSQL: the set-up SQL that
-- the SQL Server stand-in (SqlServerStandIn.vb) runs once on each database, the first time a
-- connection opens on it (it looks for the table ss_names, made last here).
CREATE EXTENSION IF NOT EXISTS citext;
SET datestyle = 'ISO, MDY';
DO $$BEGIN EXECUTE format('ALTER DATABASE %I SET datestyle = %L', current_database(), 'ISO, MDY'); END$$;
-- UNION, DISTINCT and GROUP BY drop duplicates by sorting (SQL Server's distinct sort), not by hashing: the rows
-- come in the order of their columns and keep it when one of them changes (Project Control pages a UNION with no ORDER BY).
SET enable_hashagg = off;
DO $$BEGIN EXECUTE format('ALTER DATABASE %I SET enable_hashagg = off', current_database()); END$$;

-- String joins with +: NULL if either side is NULL; the result compares without regard to case.
CREATE OR REPLACE FUNCTION ss_concat(text, text) RETURNS citext IMMUTABLE STRICT LANGUAGE sql AS 'SELECT ($1 || $2)::citext';
CREATE OPERATOR + (leftarg = text, rightarg = text, function = ss_concat);

-- Text compares as SQL Server's does, without regard to trailing blanks ('A ' = 'a'): citext's own
-- comparison functions are replaced in place, so =, <>, IN, joins, keys, sorting and hashing keep one rule.
DO $$DECLARE o text[];
BEGIN
  FOREACH o SLICE 1 IN ARRAY ARRAY[['eq', '='], ['ne', '<>'], ['lt', '<'], ['le', '<='], ['gt', '>'], ['ge', '>=']] LOOP
    EXECUTE format('CREATE OR REPLACE FUNCTION citext_%s(citext, citext) RETURNS boolean IMMUTABLE STRICT PARALLEL SAFE LANGUAGE plpgsql AS %L',
      o[1], 'BEGIN RETURN lower(rtrim($1::text)) ' || o[2] || ' lower(rtrim($2::text)); END');
  END LOOP;
END$$;
CREATE OR REPLACE FUNCTION citext_cmp(citext, citext) RETURNS integer IMMUTABLE STRICT PARALLEL SAFE LANGUAGE plpgsql AS 'BEGIN RETURN bttextcmp(lower(rtrim($1::text)), lower(rtrim($2::text))); END';
CREATE OR REPLACE FUNCTION citext_hash(citext) RETURNS integer IMMUTABLE STRICT PARALLEL SAFE LANGUAGE plpgsql AS 'BEGIN RETURN hashtext(lower(rtrim($1::text))); END';
CREATE OR REPLACE FUNCTION citext_hash_extended(citext, bigint) RETURNS bigint IMMUTABLE STRICT PARALLEL SAFE LANGUAGE plpgsql AS 'BEGIN RETURN hashtextextended(lower(rtrim($1::text)), $2); END';

-- Dates plus/minus whole days, a date compared with date text or with a whole number (days since 1/1/1900,
-- as SQL Server converts it), a date difference with days.
CREATE OR REPLACE FUNCTION ss_adddays(timestamp, integer) RETURNS timestamp IMMUTABLE LANGUAGE sql AS 'SELECT $1 + $2 * interval ''1 day''';
CREATE OR REPLACE FUNCTION ss_subdays(timestamp, integer) RETURNS timestamp IMMUTABLE LANGUAGE sql AS 'SELECT $1 - $2 * interval ''1 day''';
CREATE OPERATOR + (leftarg = timestamp, rightarg = integer, function = ss_adddays);
CREATE OPERATOR - (leftarg = timestamp, rightarg = integer, function = ss_subdays);
DO $$DECLARE o text; n int := 0;
BEGIN
  FOREACH o IN ARRAY ARRAY['=', '<>', '<', '<=', '>', '>='] LOOP
    n := n + 1;
    EXECUTE format('CREATE OR REPLACE FUNCTION ss_datecmp%s(timestamp, text) RETURNS boolean STABLE LANGUAGE sql AS %L', n, 'SELECT $1 ' || o || ' $2::timestamp');
    EXECUTE format('CREATE OPERATOR %s (leftarg = timestamp, rightarg = text, function = ss_datecmp%s)', o, n);
    EXECUTE format('CREATE OR REPLACE FUNCTION ss_datenumcmp%s(timestamp, integer) RETURNS boolean IMMUTABLE LANGUAGE sql AS %L', n, 'SELECT $1 ' || o || ' ss_adddays(''1900-01-01'', $2)');
    EXECUTE format('CREATE OPERATOR %s (leftarg = timestamp, rightarg = integer, function = ss_datenumcmp%s)', o, n);
    EXECUTE format('CREATE OR REPLACE FUNCTION ss_daycmp%s(interval, numeric) RETURNS boolean IMMUTABLE LANGUAGE sql AS %L', n, 'SELECT extract(epoch FROM $1) / 86400 ' || o || ' $2');
    EXECUTE format('CREATE OPERATOR %s (leftarg = interval, rightarg = numeric, function = ss_daycmp%s)', o, n);
  END LOOP;
END$$;

-- A GUID compared with GUID text (SQL Server converts the text).
CREATE OR REPLACE FUNCTION ss_uuideq(text, uuid) RETURNS boolean IMMUTABLE LANGUAGE sql AS 'SELECT $1::uuid = $2';
CREATE OR REPLACE FUNCTION ss_uuideq(uuid, text) RETURNS boolean IMMUTABLE LANGUAGE sql AS 'SELECT $1 = $2::uuid';
CREATE OPERATOR = (leftarg = text, rightarg = uuid, function = ss_uuideq, commutator = =);
CREATE OPERATOR = (leftarg = uuid, rightarg = text, function = ss_uuideq, commutator = =);

-- A number, date or GUID matched with LIKE (SQL Server converts it to text first: a date in its default
-- style, 'Jan  5 2024 12:00AM'; text matches without regard to case).
CREATE OR REPLACE FUNCTION ss_numlike(numeric, text) RETURNS boolean IMMUTABLE LANGUAGE sql AS 'SELECT $1::text LIKE $2';
CREATE OPERATOR ~~ (leftarg = numeric, rightarg = text, function = ss_numlike);
CREATE OR REPLACE FUNCTION ss_floatlike(float8, text) RETURNS boolean IMMUTABLE LANGUAGE sql AS 'SELECT $1::text LIKE $2';
CREATE OPERATOR ~~ (leftarg = float8, rightarg = text, function = ss_floatlike);
CREATE OR REPLACE FUNCTION ss_datelike(timestamp, text) RETURNS boolean STABLE LANGUAGE sql AS
  'SELECT (to_char($1, ''Mon '') || lpad(to_char($1, ''FMDD''), 2) || to_char($1, '' YYYY '') || lpad(to_char($1, ''FMHH12''), 2) || to_char($1, '':MIAM''))::citext LIKE $2';
CREATE OPERATOR ~~ (leftarg = timestamp, rightarg = text, function = ss_datelike);
CREATE OR REPLACE FUNCTION ss_uuidlike(uuid, text) RETURNS boolean IMMUTABLE LANGUAGE sql AS 'SELECT $1::text::citext LIKE $2';
CREATE OPERATOR ~~ (leftarg = uuid, rightarg = text, function = ss_uuidlike);

-- Functions of SQL Server that PostgreSQL lacks.
CREATE OR REPLACE FUNCTION getdate() RETURNS timestamp STABLE LANGUAGE sql AS 'SELECT localtimestamp';
CREATE OR REPLACE FUNCTION newid() RETURNS uuid VOLATILE LANGUAGE sql AS 'SELECT gen_random_uuid()';
CREATE OR REPLACE FUNCTION len(text) RETURNS integer IMMUTABLE LANGUAGE sql AS 'SELECT length(rtrim($1))';
CREATE OR REPLACE FUNCTION charindex(text, text) RETURNS integer IMMUTABLE LANGUAGE sql AS 'SELECT strpos(lower($2), lower($1))';
CREATE OR REPLACE FUNCTION round(float8, integer) RETURNS float8 IMMUTABLE LANGUAGE sql AS 'SELECT round($1::numeric, $2)::float8';
CREATE OR REPLACE FUNCTION "left"(citext, integer) RETURNS citext IMMUTABLE LANGUAGE sql AS 'SELECT left($1::text, $2)::citext';
CREATE OR REPLACE FUNCTION "right"(citext, integer) RETURNS citext IMMUTABLE LANGUAGE sql AS 'SELECT right($1::text, $2)::citext';
CREATE OR REPLACE FUNCTION year(timestamp) RETURNS integer IMMUTABLE LANGUAGE sql AS 'SELECT extract(year FROM $1)::integer';
CREATE OR REPLACE FUNCTION month(timestamp) RETURNS integer IMMUTABLE LANGUAGE sql AS 'SELECT extract(month FROM $1)::integer';

-- Names as the schema script spells them (PostgreSQL keeps them in lower case).
CREATE TABLE ss_names (lname text PRIMARY KEY, name text NOT NULL);
