-- Stand-in for Comarch Optima's SQL Server databases (used by the SQL Server stand-in in
-- stubs/SqlServer). Drops the stand-in databases and builds jk_template, the PostgreSQL
-- template every one of them is made from, with what the T-SQL translation relies on:
-- citext (case-insensitive text, as SQL Server's CI collation), the schemas CDN and dbo,
-- '+' on strings, LEN, GETDATE, sys.objects and OBJECT_ID.
\connect postgres
DROP DATABASE IF EXISTS cdn_demo WITH (FORCE);
DROP DATABASE IF EXISTS cdn_demo2 WITH (FORCE);
DROP DATABASE IF EXISTS cdn_knf_konfiguracja WITH (FORCE);
DROP DATABASE IF EXISTS jk_company WITH (FORCE);
DROP DATABASE IF EXISTS jk_template WITH (FORCE);
CREATE DATABASE jk_template;
\connect jk_template

CREATE EXTENSION citext;
CREATE SCHEMA cdn;
CREATE SCHEMA dbo;
CREATE SCHEMA sys;

-- Spelling of the names created through the stand-in (CREATE TABLE, CREATE FUNCTION).
CREATE TABLE public.jk_names (lname text PRIMARY KEY, name text NOT NULL);

-- T-SQL '+' on strings: concatenation that gives NULL when an operand is NULL (numbers still add).
CREATE FUNCTION public.jk_cat(text, text) RETURNS text LANGUAGE sql IMMUTABLE STRICT AS $$ SELECT $1 || $2 $$;
CREATE FUNCTION public.jk_cat(citext, citext) RETURNS citext LANGUAGE sql IMMUTABLE STRICT AS $$ SELECT ($1::text || $2::text)::citext $$;
CREATE FUNCTION public.jk_cat(citext, text) RETURNS citext LANGUAGE sql IMMUTABLE STRICT AS $$ SELECT ($1::text || $2)::citext $$;
CREATE FUNCTION public.jk_cat(text, citext) RETURNS citext LANGUAGE sql IMMUTABLE STRICT AS $$ SELECT ($1 || $2::text)::citext $$;
CREATE OPERATOR public.+ (LEFTARG = text, RIGHTARG = text, FUNCTION = public.jk_cat);
CREATE OPERATOR public.+ (LEFTARG = citext, RIGHTARG = citext, FUNCTION = public.jk_cat);
CREATE OPERATOR public.+ (LEFTARG = citext, RIGHTARG = text, FUNCTION = public.jk_cat);
CREATE OPERATOR public.+ (LEFTARG = text, RIGHTARG = citext, FUNCTION = public.jk_cat);

-- LEN ignores trailing spaces; GETDATE is the local time.
CREATE FUNCTION public.len(text) RETURNS integer LANGUAGE sql IMMUTABLE STRICT AS $$ SELECT length(rtrim($1)) $$;
CREATE FUNCTION public.getdate() RETURNS timestamp LANGUAGE sql STABLE AS $$ SELECT localtimestamp(3) $$;

-- sys.objects: user tables (type U) of the schemas cdn and dbo, scalar functions (FN) of dbo.
CREATE VIEW sys.objects AS
SELECT c.oid::integer AS object_id, coalesce(j.name, c.relname::text)::citext AS name, c.relnamespace::integer AS schema_id,
       'U'::citext AS type, 'USER_TABLE'::citext AS type_desc
  FROM pg_class c JOIN pg_namespace n ON n.oid = c.relnamespace LEFT JOIN public.jk_names j ON j.lname = c.relname::text
 WHERE n.nspname IN ('cdn', 'dbo') AND c.relkind = 'r'
UNION ALL
SELECT p.oid::integer, coalesce(j.name, p.proname::text)::citext, p.pronamespace::integer, 'FN', 'SQL_SCALAR_FUNCTION'
  FROM pg_proc p JOIN pg_namespace n ON n.oid = p.pronamespace LEFT JOIN public.jk_names j ON j.lname = p.proname::text
 WHERE n.nspname = 'dbo';

-- OBJECT_ID(N'[dbo].[name]'), OBJECT_ID('CDN.Towary'); a name without schema is looked up in dbo.
CREATE FUNCTION public.object_id(text) RETURNS integer LANGUAGE sql STABLE AS $$
  SELECT o.object_id FROM sys.objects o JOIN pg_namespace n ON n.oid = o.schema_id
   WHERE lower(o.name) = lower(split_part(replace(replace($1, '[', ''), ']', ''), '.', -1))
     AND n.nspname = CASE WHEN strpos($1, '.') > 0 THEN lower(split_part(replace(replace($1, '[', ''), ']', ''), '.', -2)) ELSE 'dbo' END
   LIMIT 1 $$;

-- After sample rows with explicit ids: every identity column continues past the highest id.
CREATE FUNCTION public.jk_fix_identities() RETURNS void LANGUAGE plpgsql AS $$
DECLARE r record;
BEGIN
  FOR r IN SELECT n.nspname, c.relname, a.attname
             FROM pg_attribute a JOIN pg_class c ON c.oid = a.attrelid JOIN pg_namespace n ON n.oid = c.relnamespace
            WHERE a.attidentity <> '' AND n.nspname IN ('cdn', 'dbo') LOOP
    EXECUTE format('SELECT setval(pg_get_serial_sequence(%L, %L), coalesce((SELECT max(%I) FROM %I.%I), 0) + 1, false)',
                   r.nspname || '.' || r.relname, r.attname, r.attname, r.nspname, r.relname);
  END LOOP;
END $$;
