-- Part of the SQL Server stand-in for the ERP's databases: the compatibility layer that the
-- translated T-SQL relies on. The stand-in runs this in each database on its first connection
-- after start; every statement is safe to run again.
SELECT pg_advisory_xact_lock(7357001);
CREATE EXTENSION IF NOT EXISTS citext SCHEMA public;
CREATE SCHEMA IF NOT EXISTS dbo;
CREATE SCHEMA IF NOT EXISTS sys;

-- bit columns are boolean: 0/1 may be assigned to them (INSERT ... VALUES (0), SET b = 1).
UPDATE pg_catalog.pg_cast SET castcontext = 'a'
 WHERE castsource = 'integer'::regtype AND casttarget = 'boolean'::regtype AND castcontext = 'e';

-- bit compared with 0/1 (Param_1 = 0, DfC_Nieaktywna <> 1)
CREATE OR REPLACE FUNCTION sys.bool_int_eq(boolean, integer) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT $1::int = $2';
CREATE OR REPLACE FUNCTION sys.bool_int_ne(boolean, integer) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT $1::int <> $2';
CREATE OR REPLACE FUNCTION sys.int_bool_eq(integer, boolean) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT $1 = $2::int';
CREATE OR REPLACE FUNCTION sys.int_bool_ne(integer, boolean) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT $1 <> $2::int';
-- text compared with a number: the text is converted (ParamT_1 = 3); '' counts as 0
CREATE OR REPLACE FUNCTION sys.to_num(citext) RETURNS numeric LANGUAGE sql IMMUTABLE AS
  'SELECT CASE WHEN btrim($1::text) = '''' THEN 0 ELSE btrim($1::text)::numeric END';
CREATE OR REPLACE FUNCTION sys.text_int_eq(citext, integer) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT sys.to_num($1) = $2';
CREATE OR REPLACE FUNCTION sys.text_int_ne(citext, integer) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT sys.to_num($1) <> $2';
CREATE OR REPLACE FUNCTION sys.int_text_eq(integer, citext) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT $1 = sys.to_num($2)';
CREATE OR REPLACE FUNCTION sys.int_text_ne(integer, citext) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT $1 <> sys.to_num($2)';
-- + between strings concatenates (NULL + 'x' is NULL, as in SQL Server); the result compares
-- case-insensitively like the text columns.
CREATE OR REPLACE FUNCTION sys.concat_tt(text, text) RETURNS citext LANGUAGE sql IMMUTABLE AS 'SELECT ($1 || $2)::citext';
CREATE OR REPLACE FUNCTION sys.concat_cc(citext, citext) RETURNS citext LANGUAGE sql IMMUTABLE AS 'SELECT ($1::text || $2::text)::citext';

DO $$
DECLARE d text;
BEGIN
  FOREACH d IN ARRAY ARRAY[
    'OPERATOR public.= (LEFTARG = boolean, RIGHTARG = integer, FUNCTION = sys.bool_int_eq)',
    'OPERATOR public.<> (LEFTARG = boolean, RIGHTARG = integer, FUNCTION = sys.bool_int_ne)',
    'OPERATOR public.= (LEFTARG = integer, RIGHTARG = boolean, FUNCTION = sys.int_bool_eq)',
    'OPERATOR public.<> (LEFTARG = integer, RIGHTARG = boolean, FUNCTION = sys.int_bool_ne)',
    'OPERATOR public.= (LEFTARG = citext, RIGHTARG = integer, FUNCTION = sys.text_int_eq)',
    'OPERATOR public.<> (LEFTARG = citext, RIGHTARG = integer, FUNCTION = sys.text_int_ne)',
    'OPERATOR public.= (LEFTARG = integer, RIGHTARG = citext, FUNCTION = sys.int_text_eq)',
    'OPERATOR public.<> (LEFTARG = integer, RIGHTARG = citext, FUNCTION = sys.int_text_ne)',
    'OPERATOR public.+ (LEFTARG = text, RIGHTARG = text, FUNCTION = sys.concat_tt)',
    'OPERATOR public.+ (LEFTARG = citext, RIGHTARG = citext, FUNCTION = sys.concat_cc)']
  LOOP
    BEGIN
      EXECUTE 'CREATE ' || d;
    EXCEPTION WHEN duplicate_function OR duplicate_object THEN NULL;
    END;
  END LOOP;
END $$;

-- string functions keep citext case-insensitive
CREATE OR REPLACE FUNCTION public.rtrim(citext) RETURNS citext LANGUAGE sql IMMUTABLE AS 'SELECT pg_catalog.rtrim($1::text)::citext';
CREATE OR REPLACE FUNCTION public.ltrim(citext) RETURNS citext LANGUAGE sql IMMUTABLE AS 'SELECT pg_catalog.ltrim($1::text)::citext';
CREATE OR REPLACE FUNCTION public."left"(citext, integer) RETURNS citext LANGUAGE sql IMMUTABLE AS 'SELECT pg_catalog."left"($1::text, $2)::citext';
CREATE OR REPLACE FUNCTION public."right"(citext, integer) RETURNS citext LANGUAGE sql IMMUTABLE AS 'SELECT pg_catalog."right"($1::text, $2)::citext';
CREATE OR REPLACE FUNCTION public.substring(citext, integer, integer) RETURNS citext LANGUAGE sql IMMUTABLE AS 'SELECT pg_catalog.substr($1::text, $2, $3)::citext';
CREATE OR REPLACE FUNCTION public.round(double precision, integer) RETURNS double precision LANGUAGE sql IMMUTABLE AS 'SELECT pg_catalog.round($1::numeric, $2)::double precision';

-- LEN, YEAR, MONTH, DAY, DATEADD, DATEDIFF
CREATE OR REPLACE FUNCTION sys.len(text) RETURNS integer LANGUAGE sql IMMUTABLE AS 'SELECT length(rtrim($1))';
CREATE OR REPLACE FUNCTION sys.year(timestamp) RETURNS integer LANGUAGE sql IMMUTABLE AS 'SELECT extract(year FROM $1)::int';
CREATE OR REPLACE FUNCTION sys.month(timestamp) RETURNS integer LANGUAGE sql IMMUTABLE AS 'SELECT extract(month FROM $1)::int';
CREATE OR REPLACE FUNCTION sys.day(timestamp) RETURNS integer LANGUAGE sql IMMUTABLE AS 'SELECT extract(day FROM $1)::int';
CREATE OR REPLACE FUNCTION sys.dateadd(text, double precision, timestamp) RETURNS timestamp LANGUAGE sql IMMUTABLE AS
$f$SELECT CASE WHEN lower($1) IN ('year','yy','yyyy','month','mm','m','quarter','qq','q')
  THEN $3 + make_interval(months => (trunc($2) * CASE WHEN lower($1) IN ('year','yy','yyyy') THEN 12 WHEN lower($1) IN ('quarter','qq','q') THEN 3 ELSE 1 END)::int)
  ELSE $3 + trunc($2) * CASE lower($1) WHEN 'week' THEN interval '7 days' WHEN 'wk' THEN interval '7 days' WHEN 'hour' THEN interval '1 hour'
    WHEN 'hh' THEN interval '1 hour' WHEN 'minute' THEN interval '1 minute' WHEN 'mi' THEN interval '1 minute' WHEN 'n' THEN interval '1 minute'
    WHEN 'second' THEN interval '1 second' WHEN 'ss' THEN interval '1 second' WHEN 's' THEN interval '1 second'
    WHEN 'millisecond' THEN interval '1 millisecond' WHEN 'ms' THEN interval '1 millisecond' ELSE interval '1 day' END END$f$;
CREATE OR REPLACE FUNCTION sys.datediff(text, timestamp, timestamp) RETURNS integer LANGUAGE sql IMMUTABLE AS
$f$SELECT (CASE WHEN lower($1) IN ('year','yy','yyyy') THEN extract(year FROM $3) - extract(year FROM $2)
  WHEN lower($1) IN ('month','mm','m') THEN (extract(year FROM $3) - extract(year FROM $2)) * 12 + extract(month FROM $3) - extract(month FROM $2)
  WHEN lower($1) IN ('hour','hh') THEN floor(extract(epoch FROM date_trunc('hour', $3)) / 3600) - floor(extract(epoch FROM date_trunc('hour', $2)) / 3600)
  WHEN lower($1) IN ('minute','mi','n') THEN floor(extract(epoch FROM date_trunc('minute', $3)) / 60) - floor(extract(epoch FROM date_trunc('minute', $2)) / 60)
  WHEN lower($1) IN ('second','ss','s') THEN extract(epoch FROM date_trunc('second', $3)) - extract(epoch FROM date_trunc('second', $2))
  ELSE $3::date - $2::date END)::int$f$;

-- CONVERT(varchar(n), x, style) and CONVERT(datetime, x, style)
CREATE OR REPLACE FUNCTION sys.convert_text(timestamp, integer) RETURNS text LANGUAGE sql IMMUTABLE AS
$f$SELECT CASE $2
  WHEN 20 THEN to_char($1, 'YYYY-MM-DD HH24:MI:SS') WHEN 120 THEN to_char($1, 'YYYY-MM-DD HH24:MI:SS')
  WHEN 21 THEN to_char($1, 'YYYY-MM-DD HH24:MI:SS.MS') WHEN 121 THEN to_char($1, 'YYYY-MM-DD HH24:MI:SS.MS')
  WHEN 23 THEN to_char($1, 'YYYY-MM-DD') WHEN 126 THEN to_char($1, 'YYYY-MM-DD"T"HH24:MI:SS.MS')
  WHEN 101 THEN to_char($1, 'MM/DD/YYYY') WHEN 102 THEN to_char($1, 'YYYY.MM.DD') WHEN 103 THEN to_char($1, 'DD/MM/YYYY')
  WHEN 104 THEN to_char($1, 'DD.MM.YYYY') WHEN 105 THEN to_char($1, 'DD-MM-YYYY') WHEN 108 THEN to_char($1, 'HH24:MI:SS')
  WHEN 111 THEN to_char($1, 'YYYY/MM/DD') WHEN 112 THEN to_char($1, 'YYYYMMDD')
  ELSE to_char($1, 'Mon ') || lpad(to_char($1, 'FMDD'), 2) || to_char($1, ' YYYY ') || lpad(to_char($1, 'FMHH12:MI'), 5) || to_char($1, 'AM') END$f$;
CREATE OR REPLACE FUNCTION sys.convert_text(text, integer) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT $1';
CREATE OR REPLACE FUNCTION sys.convert_text(numeric, integer) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT $1::text';
CREATE OR REPLACE FUNCTION sys.convert_text(double precision, integer) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT $1::text';
CREATE OR REPLACE FUNCTION sys.to_datetime(timestamp, integer) RETURNS timestamp LANGUAGE sql IMMUTABLE AS 'SELECT $1';
CREATE OR REPLACE FUNCTION sys.to_datetime(text, integer) RETURNS timestamp LANGUAGE sql STABLE AS
$f$SELECT CASE WHEN $2 IN (3, 103) THEN to_timestamp(btrim($1), 'DD/MM/YYYY HH24:MI:SS')::timestamp
  WHEN $2 IN (4, 104) THEN to_timestamp(btrim($1), 'DD.MM.YYYY HH24:MI:SS')::timestamp
  WHEN $2 IN (5, 105) THEN to_timestamp(btrim($1), 'DD-MM-YYYY HH24:MI:SS')::timestamp
  ELSE btrim($1)::timestamp END$f$;

-- @@IDENTITY / SCOPE_IDENTITY(): the last value an identity column generated in this session
CREATE OR REPLACE FUNCTION sys.identity() RETURNS bigint LANGUAGE plpgsql VOLATILE AS
$f$BEGIN RETURN lastval(); EXCEPTION WHEN object_not_in_prerequisite_state THEN RETURN NULL; END$f$;

-- sys.objects and OBJECT_ID(): tables ('U'), views ('V'), inline table functions ('IF'),
-- other table functions ('TF') and scalar functions ('FN')
CREATE OR REPLACE VIEW sys.objects AS
SELECT c.oid::int AS object_id, c.relname::citext AS name, c.relnamespace::int AS schema_id,
       (CASE c.relkind WHEN 'v' THEN 'V' WHEN 'm' THEN 'V' ELSE 'U' END)::citext AS type,
       (CASE c.relkind WHEN 'v' THEN 'VIEW' WHEN 'm' THEN 'VIEW' ELSE 'USER_TABLE' END)::citext AS type_desc
  FROM pg_class c JOIN pg_namespace n ON n.oid = c.relnamespace
 WHERE c.relkind IN ('r', 'p', 'v', 'm', 'f') AND n.nspname !~ '^pg_' AND n.nspname NOT IN ('information_schema', 'sys')
UNION ALL
SELECT p.oid::int, p.proname::citext, p.pronamespace::int,
       (CASE WHEN p.proretset AND l.lanname = 'sql' THEN 'IF' WHEN p.proretset THEN 'TF' ELSE 'FN' END)::citext,
       (CASE WHEN p.proretset AND l.lanname = 'sql' THEN 'SQL_INLINE_TABLE_VALUED_FUNCTION'
             WHEN p.proretset THEN 'SQL_TABLE_VALUED_FUNCTION' ELSE 'SQL_SCALAR_FUNCTION' END)::citext
  FROM pg_proc p JOIN pg_namespace n ON n.oid = p.pronamespace JOIN pg_language l ON l.oid = p.prolang
 WHERE p.prokind = 'f' AND n.nspname !~ '^pg_' AND n.nspname NOT IN ('information_schema', 'sys', 'public');

CREATE OR REPLACE FUNCTION sys.object_id(text, text DEFAULT NULL) RETURNS integer LANGUAGE sql STABLE AS
$f$SELECT o.object_id FROM sys.objects o JOIN pg_namespace n ON n.oid::int = o.schema_id
  CROSS JOIN LATERAL (SELECT string_to_array(translate($1, '[]"', ''), '.') AS p) a
 WHERE lower(o.name::text) = lower(a.p[cardinality(a.p)])
   AND lower(n.nspname) = lower(CASE WHEN cardinality(a.p) > 1 THEN a.p[cardinality(a.p) - 1] ELSE 'dbo' END)
   AND ($2 IS NULL OR o.type = btrim($2))
 LIMIT 1$f$;
