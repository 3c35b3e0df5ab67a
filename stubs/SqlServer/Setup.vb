' Stand-in for Microsoft SQL Server: what PostgreSQL can hold of SQL Server, created once in each database.
' Schemas dbo and tsql; the stand-in's sessions search dbo, tsql, pg_catalog, public in that order, so the
' operators in tsql come before pg_catalog's: text compares as SQL Server's default collation does
' (case-insensitive, trailing spaces ignored, LIKE too), + joins text and - takes days from a datetime.
' Text columns get the case-insensitive collation tsql.ci (GROUP BY, DISTINCT). Functions isnull, getdate,
' len, str; bit (a smallint domain); batch variables (setvar/getvar); the views sysobjects, syscolumns and
' sysdatabases; the text of views and functions for sp_helptext.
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
CREATE FUNCTION tsql.str(n float8) RETURNS text LANGUAGE sql IMMUTABLE AS
 $$ SELECT CASE WHEN pg_catalog.length(s) > 10 THEN '**********' ELSE pg_catalog.lpad(s, 10) END FROM (SELECT pg_catalog.round(n::numeric)::text AS s) t $$;
CREATE FUNCTION tsql.datetime_minus(d timestamp, n float8) RETURNS timestamp LANGUAGE sql IMMUTABLE AS $$ SELECT d - n * interval '1 day' $$;
CREATE OPERATOR tsql.- (LEFTARG = timestamp, RIGHTARG = float8, FUNCTION = tsql.datetime_minus);
CREATE FUNCTION tsql.getvar(n text) RETURNS text LANGUAGE sql VOLATILE AS
 $$ SELECT CASE WHEN v OPERATOR(pg_catalog.=) '' THEN NULL ELSE pg_catalog.substr(v, 2) END FROM (SELECT pg_catalog.current_setting('tsqlvar.' || n, true) AS v) s $$;
CREATE FUNCTION tsql.setvar(n text, v text) RETURNS text LANGUAGE sql VOLATILE AS
 $$ SELECT pg_catalog.set_config('tsqlvar.' || n, CASE WHEN v IS NULL THEN '' ELSE 'v' || v END, false) $$;
CREATE VIEW tsql.sysobjects AS
 SELECT c.oid::int AS id, c.relname::text AS name
   FROM pg_catalog.pg_class c JOIN pg_catalog.pg_namespace s ON s.oid = c.relnamespace
  WHERE s.nspname IN ('dbo', 'public') AND c.relkind IN ('r', 'v');
CREATE VIEW tsql.syscolumns AS
 SELECT a.attrelid::int AS id, a.attname::text AS name
   FROM pg_catalog.pg_attribute a JOIN tsql.sysobjects o ON o.id = a.attrelid::int
  WHERE a.attnum > 0 AND NOT a.attisdropped;
CREATE VIEW tsql.sysdatabases AS
 SELECT CASE d.datname WHEN 'postgres' THEN 'master' ELSE d.datname::text END AS name
   FROM pg_catalog.pg_database d WHERE NOT d.datistemplate;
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
