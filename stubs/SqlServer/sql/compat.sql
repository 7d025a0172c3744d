-- Stand-in: replaces SQL Server with PostgreSQL for this project's tests and tries.
-- Compatibility layer loaded (as superuser postgres) into each GT database before gt_schema.sql:
-- makes bit (boolean) and integer mix like SQL Server, adds the T-SQL functions the program uses,
-- string concatenation with +, sysobjects/object_id and sys.databases. Safe to run again.

CREATE SCHEMA IF NOT EXISTS dbo;
CREATE SCHEMA IF NOT EXISTS sys;
GRANT USAGE ON SCHEMA dbo, sys TO PUBLIC;

-- bit <-> int: 1/0 (literals, int parameters) can be stored in boolean columns and back
UPDATE pg_cast SET castcontext = 'a'
 WHERE (castsource = 'integer'::regtype AND casttarget = 'boolean'::regtype)
    OR (castsource = 'boolean'::regtype AND casttarget = 'integer'::regtype);

CREATE OR REPLACE FUNCTION dbo.bool_eq_int(boolean, integer) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT $1::integer = $2';
CREATE OR REPLACE FUNCTION dbo.bool_ne_int(boolean, integer) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT $1::integer <> $2';
CREATE OR REPLACE FUNCTION dbo.int_eq_bool(integer, boolean) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT $1 = $2::integer';
CREATE OR REPLACE FUNCTION dbo.int_ne_bool(integer, boolean) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT $1 <> $2::integer';
DO $$ BEGIN
  IF NOT EXISTS (SELECT 1 FROM pg_operator WHERE oprname = '=' AND oprleft = 'boolean'::regtype AND oprright = 'integer'::regtype) THEN
    CREATE OPERATOR dbo.= (LEFTARG = boolean, RIGHTARG = integer, FUNCTION = dbo.bool_eq_int, COMMUTATOR = OPERATOR(dbo.=), NEGATOR = OPERATOR(dbo.<>));
    CREATE OPERATOR dbo.<> (LEFTARG = boolean, RIGHTARG = integer, FUNCTION = dbo.bool_ne_int, COMMUTATOR = OPERATOR(dbo.<>), NEGATOR = OPERATOR(dbo.=));
    CREATE OPERATOR dbo.= (LEFTARG = integer, RIGHTARG = boolean, FUNCTION = dbo.int_eq_bool, COMMUTATOR = OPERATOR(dbo.=), NEGATOR = OPERATOR(dbo.<>));
    CREATE OPERATOR dbo.<> (LEFTARG = integer, RIGHTARG = boolean, FUNCTION = dbo.int_ne_bool, COMMUTATOR = OPERATOR(dbo.<>), NEGATOR = OPERATOR(dbo.=));
  END IF;
END $$;

-- 'a' + 'b' between string columns (the translator writes || where it can tell strings apart)
DO $$ BEGIN
  IF NOT EXISTS (SELECT 1 FROM pg_operator WHERE oprname = '+' AND oprleft = 'text'::regtype AND oprright = 'text'::regtype) THEN
    CREATE OPERATOR dbo.+ (LEFTARG = text, RIGHTARG = text, FUNCTION = textcat);
  END IF;
END $$;

-- T-SQL functions
CREATE OR REPLACE FUNCTION dbo.isnull(anycompatible, anycompatible) RETURNS anycompatible LANGUAGE sql IMMUTABLE AS 'SELECT coalesce($1, $2)';
CREATE OR REPLACE FUNCTION dbo.getdate() RETURNS timestamp LANGUAGE sql VOLATILE AS 'SELECT date_trunc(''milliseconds'', clock_timestamp()::timestamp)';
CREATE OR REPLACE FUNCTION dbo.len(text) RETURNS integer LANGUAGE sql IMMUTABLE AS 'SELECT length(rtrim($1))';
CREATE OR REPLACE FUNCTION dbo.stuff(text, integer, integer, text) RETURNS text LANGUAGE sql IMMUTABLE
  AS 'SELECT CASE WHEN $2 < 1 OR $2 > length($1) + 1 THEN NULL ELSE overlay($1 PLACING coalesce($4, '''') FROM $2 FOR $3) END';
CREATE OR REPLACE FUNCTION dbo.charindex(text, text) RETURNS integer LANGUAGE sql IMMUTABLE AS 'SELECT strpos($2, $1)';
CREATE OR REPLACE FUNCTION dbo.year(timestamp) RETURNS integer LANGUAGE sql IMMUTABLE AS 'SELECT extract(year FROM $1)::integer';
CREATE OR REPLACE FUNCTION dbo.month(timestamp) RETURNS integer LANGUAGE sql IMMUTABLE AS 'SELECT extract(month FROM $1)::integer';
CREATE OR REPLACE FUNCTION dbo.day(timestamp) RETURNS integer LANGUAGE sql IMMUTABLE AS 'SELECT extract(day FROM $1)::integer';
CREATE OR REPLACE FUNCTION dbo.fnMAKE_DOKPARAM(integer, integer) RETURNS integer LANGUAGE sql IMMUTABLE AS 'SELECT $1 * 65536 + $2';

-- object_id('dbo.x') / object_id('[dbo].[x]') and sysobjects (tables 'U', views 'V' of schema dbo)
CREATE OR REPLACE FUNCTION dbo.object_id(text) RETURNS bigint LANGUAGE sql STABLE
  AS 'SELECT to_regclass(translate($1, ''[]'', ''''))::oid::bigint';
CREATE OR REPLACE VIEW dbo.sysobjects AS
  SELECT c.oid::bigint AS id, c.relname::varchar AS name, CASE c.relkind WHEN 'v' THEN 'V' ELSE 'U' END::varchar AS xtype
    FROM pg_class c JOIN pg_namespace n ON n.oid = c.relnamespace
   WHERE n.nspname = 'dbo' AND c.relkind IN ('r', 'p', 'v');
GRANT SELECT ON dbo.sysobjects TO PUBLIC;

-- sys.databases: the databases the login may connect to (no templates, no 'postgres')
CREATE OR REPLACE VIEW sys.databases AS
  SELECT datname::varchar AS name FROM pg_database
   WHERE NOT datistemplate AND datname <> 'postgres' AND has_database_privilege(datname, 'CONNECT');
GRANT SELECT ON sys.databases TO PUBLIC;
