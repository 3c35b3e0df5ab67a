' Stand-in for Microsoft SQL Server: what PostgreSQL can hold of SQL Server, created once in each database.
' Schemas dbo and tsql; the stand-in's sessions search dbo, tsql, pg_catalog, public in that order, so the
' operators in tsql come before pg_catalog's: text compares as SQL Server's default collation does
' (case-insensitive, trailing spaces ignored, LIKE too), and + joins text and adds days to a datetime.
' Text columns get the case-insensitive collation tsql.ci (GROUP BY, DISTINCT); replace and charindex work
' around it. Functions isnull, getdate, len, str, replicate, space; bit (a smallint domain); batch variables
' (setvar/getvar); the views sysobjects, syscolumns, sysdatabases and INFORMATION_SCHEMA's TABLES and
' COLUMNS; the text of views and routines for sp_helptext.
Public Module Setup
    Private Const Script As String = "CREATE SCHEMA dbo;
CREATE SCHEMA tsql;
CREATE DOMAIN tsql.bit AS smallint;
CREATE COLLATION tsql.ci (provider = icu, locale = 'und-u-ks-level2', deterministic = false);
CREATE TABLE tsql.objtext (name text PRIMARY KEY, body text);
CREATE FUNCTION tsql.ci_eq(a text, b text) RETURNS boolean LANGUAGE sql IMMUTABLE AS
 $$ SELECT pg_catalog.lower(pg_catalog.rtrim(a, ' ')) OPERATOR(pg_catalog.=) pg_catalog.lower(pg_catalog.rtrim(b, ' ')) $$;
CREATE FUNCTION tsql.ci_ne(a text, b text) RETURNS boolean LANGUAGE sql IMMUTABLE AS
 $$ SELECT pg_catalog.lower(pg_catalog.rtrim(a, ' ')) OPERATOR(pg_catalog.<>) pg_catalog.lower(pg_catalog.rtrim(b, ' ')) $$;
CREATE FUNCTION tsql.ci_like(a text, b text) RETURNS boolean LANGUAGE sql IMMUTABLE AS
 $$ SELECT (a COLLATE ""und-x-icu"") OPERATOR(pg_catalog.~~*) b $$;
CREATE FUNCTION tsql.ci_notlike(a text, b text) RETURNS boolean LANGUAGE sql IMMUTABLE AS
 $$ SELECT (a COLLATE ""und-x-icu"") OPERATOR(pg_catalog.!~~*) b $$;
CREATE OPERATOR tsql.= (LEFTARG = text, RIGHTARG = text, FUNCTION = tsql.ci_eq, COMMUTATOR = OPERATOR(tsql.=), NEGATOR = OPERATOR(tsql.<>));
CREATE OPERATOR tsql.<> (LEFTARG = text, RIGHTARG = text, FUNCTION = tsql.ci_ne, COMMUTATOR = OPERATOR(tsql.<>), NEGATOR = OPERATOR(tsql.=));
CREATE OPERATOR tsql.~~ (LEFTARG = text, RIGHTARG = text, FUNCTION = tsql.ci_like, NEGATOR = OPERATOR(tsql.!~~));
CREATE OPERATOR tsql.!~~ (LEFTARG = text, RIGHTARG = text, FUNCTION = tsql.ci_notlike, NEGATOR = OPERATOR(tsql.~~));
CREATE OPERATOR tsql.+ (LEFTARG = text, RIGHTARG = text, FUNCTION = pg_catalog.textcat);
CREATE FUNCTION tsql.isnull(a anycompatible, b anycompatible) RETURNS anycompatible LANGUAGE sql IMMUTABLE AS $$ SELECT coalesce(a, b) $$;
CREATE FUNCTION tsql.getdate() RETURNS timestamp LANGUAGE sql STABLE AS $$ SELECT LOCALTIMESTAMP(3) $$;
CREATE FUNCTION tsql.len(a text) RETURNS integer LANGUAGE sql IMMUTABLE AS $$ SELECT pg_catalog.length(pg_catalog.rtrim(a, ' ')) $$;
CREATE FUNCTION tsql.str(n float8, width integer DEFAULT 10, decimals integer DEFAULT 0) RETURNS text LANGUAGE sql IMMUTABLE AS
 $$ SELECT CASE WHEN pg_catalog.length(s) > width THEN pg_catalog.repeat('*', width) ELSE pg_catalog.lpad(s, width) END
    FROM (SELECT pg_catalog.round(n::numeric, decimals)::text AS s) t $$;
CREATE FUNCTION tsql.replicate(a text, n integer) RETURNS text LANGUAGE sql IMMUTABLE AS $$ SELECT pg_catalog.repeat(a, n) $$;
CREATE FUNCTION tsql.space(n integer) RETURNS text LANGUAGE sql IMMUTABLE AS $$ SELECT pg_catalog.repeat(' ', n) $$;
CREATE FUNCTION tsql.replace(a text, b text, c text) RETURNS text LANGUAGE sql IMMUTABLE AS $$ SELECT pg_catalog.replace(a COLLATE ""und-x-icu"", b, c) $$;
CREATE FUNCTION tsql.charindex(a text, b text) RETURNS integer LANGUAGE sql IMMUTABLE AS
 $$ SELECT pg_catalog.strpos(pg_catalog.lower(b) COLLATE ""und-x-icu"", pg_catalog.lower(a)) $$;
CREATE FUNCTION tsql.datetime_plus(d timestamp, n float8) RETURNS timestamp LANGUAGE sql IMMUTABLE AS $$ SELECT d + n * interval '1 day' $$;
CREATE FUNCTION tsql.datetime_minus(d timestamp, n float8) RETURNS timestamp LANGUAGE sql IMMUTABLE AS $$ SELECT d - n * interval '1 day' $$;
CREATE OPERATOR tsql.+ (LEFTARG = timestamp, RIGHTARG = float8, FUNCTION = tsql.datetime_plus);
CREATE OPERATOR tsql.- (LEFTARG = timestamp, RIGHTARG = float8, FUNCTION = tsql.datetime_minus);
CREATE FUNCTION tsql.getvar(n text) RETURNS text LANGUAGE sql VOLATILE AS
 $$ SELECT CASE WHEN v OPERATOR(pg_catalog.=) '' THEN NULL ELSE pg_catalog.substr(v, 2) END FROM (SELECT pg_catalog.current_setting('tsqlvar.' || n, true) AS v) s $$;
CREATE FUNCTION tsql.setvar(n text, v text) RETURNS text LANGUAGE sql VOLATILE AS
 $$ SELECT pg_catalog.set_config('tsqlvar.' || n, CASE WHEN v IS NULL THEN '' ELSE 'v' || v END, false) $$;
CREATE VIEW tsql.sysobjects AS
 SELECT c.oid::int AS id, c.relname::text AS name, CASE c.relkind WHEN 'v' THEN 'V ' ELSE 'U ' END::text AS xtype,
        CASE c.relkind WHEN 'v' THEN 'V ' ELSE 'U ' END::text AS type, 1 AS uid, NULL::timestamp AS crdate
   FROM pg_catalog.pg_class c JOIN pg_catalog.pg_namespace s ON s.oid = c.relnamespace
  WHERE s.nspname IN ('dbo', 'public') AND c.relkind IN ('r', 'v', 'p')
 UNION ALL
 SELECT p.oid::int, p.proname::text, CASE p.prokind WHEN 'p' THEN 'P ' ELSE 'FN' END, CASE p.prokind WHEN 'p' THEN 'P ' ELSE 'FN' END, 1, NULL
   FROM pg_catalog.pg_proc p JOIN pg_catalog.pg_namespace s ON s.oid = p.pronamespace
  WHERE s.nspname IN ('dbo', 'public');
CREATE VIEW tsql.syscolumns AS
 SELECT a.attrelid::int AS id, a.attname::text AS name, a.attnum::smallint AS colid, pg_catalog.format_type(a.atttypid, a.atttypmod) AS typename,
        CASE WHEN a.attnotnull THEN 0 ELSE 1 END AS isnullable
   FROM pg_catalog.pg_attribute a JOIN tsql.sysobjects o ON o.id = a.attrelid::int
  WHERE a.attnum > 0 AND NOT a.attisdropped;
CREATE VIEW tsql.sysdatabases AS
 SELECT CASE d.datname WHEN 'postgres' THEN 'master' ELSE d.datname::text END AS name, d.oid::int AS dbid, NULL::timestamp AS crdate
   FROM pg_catalog.pg_database d WHERE NOT d.datistemplate;
CREATE VIEW tsql.tables AS
 SELECT pg_catalog.current_database()::text AS table_catalog, t.table_schema::text AS table_schema, t.table_name::text AS table_name,
        CASE t.table_type WHEN 'VIEW' THEN 'VIEW' ELSE 'BASE TABLE' END::text AS table_type
   FROM information_schema.tables t WHERE t.table_schema IN ('dbo', 'public');
CREATE VIEW tsql.columns AS
 SELECT pg_catalog.current_database()::text AS table_catalog, c.table_schema::text AS table_schema, c.table_name::text AS table_name,
        c.column_name::text AS column_name, c.ordinal_position::int AS ordinal_position, c.data_type::text AS data_type
   FROM information_schema.columns c WHERE c.table_schema IN ('dbo', 'public');
"

    Public Sub Ensure(ByVal pg As NpgsqlConnection)
        Using tx = pg.BeginTransaction()
            Using c As New NpgsqlCommand("SELECT pg_advisory_xact_lock(1433); SELECT count(*) FROM pg_namespace WHERE nspname = 'tsql'", pg, tx)
                Using r = c.ExecuteReader()
                    r.NextResult()
                    r.Read()
                    If r.GetInt64(0) > 0 Then Return
                End Using
            End Using
            Using c As New NpgsqlCommand(Script, pg, tx)
                c.ExecuteNonQuery()
            End Using
            tx.Commit()
        End Using
    End Sub
End Module
