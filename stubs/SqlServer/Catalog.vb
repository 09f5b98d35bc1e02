' Stand-in for SQL Server: what the stand-in keeps in PostgreSQL about the SQL Server side - databases
' (one schema each), logins (PostgreSQL roles), stored procedures (their T-SQL, run by the Executor),
' the spelling of names as created, the catalog views (sysdatabases, syslogins, sysobjects,
' INFORMATION_SCHEMA) and the T-SQL functions and operators PostgreSQL lacks.
Imports System.Collections.Concurrent
Imports Npgsql

''' <summary>
''' Keeps the SQL Server side in PostgreSQL. Setup runs each statement of SetupSql in turn,
''' splitting the text at lines that hold only ";;". It then loads tds_sys.names into Names, so that
''' names created in mixed case come back as they were spelled. RememberName adds to that map and
''' that table. It uses the thread's CurrentPg when one is set and a short-lived connection
''' otherwise, and it never stores names that are already lower case. Databases map to schemas by
''' their lower-cased name, so they are matched without regard to case. CheckLogin opens an unpooled
''' connection as the lower-cased user, so any failure to open, including an unreachable server,
''' reads as a wrong password.
''' </summary>
Public Module Catalog
    Public ConnectionString As String
    ''' <summary>Lower-case name -> the spelling used when the table, view or column was created.</summary>
    Public ReadOnly Names As New ConcurrentDictionary(Of String, String)()
    ''' <summary>The PostgreSQL connection of the session this thread serves.</summary>
    <ThreadStatic> Public CurrentPg As NpgsqlConnection

    Public Function OpenConnection() As NpgsqlConnection
        Dim c As New NpgsqlConnection(ConnectionString)
        c.Open()
        Return c
    End Function

    ''' <summary>A SQL login is a PostgreSQL role that may log in; the password is checked by PostgreSQL.</summary>
    Public Function CheckLogin(user As String, password As String) As Boolean
        Dim b As New NpgsqlConnectionStringBuilder(ConnectionString)
        b.Username = user.ToLowerInvariant()
        b.Password = password
        b.Pooling = False
        Try
            Using c As New NpgsqlConnection(b.ConnectionString)
                c.Open()
            End Using
            Return True
        Catch ex As PostgresException
            Return False
        Catch ex As NpgsqlException
            Return False
        End Try
    End Function

    ''' <summary>The name of a database as created, or Nothing when there is none.</summary>
    Public Function DatabaseName(pg As NpgsqlConnection, name As String) As String
        Using cmd As New NpgsqlCommand("select name from tds_sys.databases where lower(name) = lower(@n)", pg)
            cmd.Parameters.AddWithValue("n", name)
            Dim v = cmd.ExecuteScalar()
            Return If(v Is Nothing OrElse TypeOf v Is DBNull, Nothing, CStr(v))
        End Using
    End Function

    Public Function SchemaOf(database As String) As String
        Return Translator.QuoteIdent(database.ToLowerInvariant())
    End Function

    Public Sub RememberName(name As String)
        If String.IsNullOrEmpty(name) Then Return
        Dim key = name.ToLowerInvariant()
        If key = name Then Return
        If Names.TryAdd(key, name) Then
            Dim c = If(CurrentPg, OpenConnection())
            Try
                Using cmd As New NpgsqlCommand("insert into tds_sys.names(lname, name) values (@l, @n) on conflict do nothing", c)
                    cmd.Parameters.AddWithValue("l", key)
                    cmd.Parameters.AddWithValue("n", name)
                    cmd.ExecuteNonQuery()
                End Using
            Finally
                If c IsNot CurrentPg Then c.Dispose()
            End Try
        End If
    End Sub

    Public Sub Setup()
        Using c = OpenConnection()
            For Each stmt In SetupSql.Split(New String() {vbLf & ";;" & vbLf}, StringSplitOptions.RemoveEmptyEntries)
                If stmt.Trim() = "" Then Continue For
                Using cmd As New NpgsqlCommand(stmt, c)
                    cmd.ExecuteNonQuery()
                End Using
            Next
            ' citext may have just been created: let Npgsql learn the types again
            c.ReloadTypes()
            Using cmd As New NpgsqlCommand("select lname, name from tds_sys.names", c), rdr = cmd.ExecuteReader()
                While rdr.Read()
                    Names(rdr.GetString(0)) = rdr.GetString(1)
                End While
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Unlike SQL Server, several of these give fixed or approximate values. user_name() is always
    ''' dbo, and serverproperty gives fixed answers. object_id gives procedures negative ids.
    ''' datepart weekday counts from Sunday whatever SET DATEFIRST says. datalength(text) counts two
    ''' bytes a character, even for varchar data. isnumeric accepts only plain decimal and exponent
    ''' forms, so '$' gives 0 where SQL Server gives 1. sysobjects, syslogins and sysusers report
    ''' the current time as the creation date. sys_partitions takes its rows from the planner's
    ''' reltuples estimate, which can lag the real count.
    ''' </summary>
    Private Const SetupSql As String = "
create extension if not exists citext
;;
create schema if not exists tds_sys
;;
create table if not exists tds_sys.databases (name text primary key, dbid serial, crdate timestamp not null default localtimestamp(3))
;;
create table if not exists tds_sys.names (lname text primary key, name text not null)
;;
create table if not exists tds_sys.procedures (db text not null, name text not null, params text not null, body text not null,
  source text not null, created timestamp not null default localtimestamp(3), id serial, primary key (db, name))
;;
create table if not exists tds_sys.users (db text not null, name text not null, login text, primary key (db, name))
;;
insert into tds_sys.databases(name) values ('master') on conflict do nothing
;;
create schema if not exists master
;;
update pg_cast set castcontext = 'a' where castsource = 'integer'::regtype and casttarget = 'boolean'::regtype and castcontext = 'e'
;;
update pg_cast set castcontext = 'a' where castsource = 'boolean'::regtype and casttarget = 'integer'::regtype and castcontext = 'e'
;;
create or replace function public.getdate() returns timestamp language sql volatile as $$ select clock_timestamp()::timestamp(3) $$
;;
create or replace function public.getutcdate() returns timestamp language sql volatile as $$ select (clock_timestamp() at time zone 'utc')::timestamp(3) $$
;;
create or replace function public.sysdatetime() returns timestamp language sql volatile as $$ select clock_timestamp()::timestamp $$
;;
create or replace function public.newid() returns uuid language sql volatile as $$ select gen_random_uuid() $$
;;
create or replace function public.len(text) returns int language sql immutable as $$ select length(rtrim($1)) $$
;;
create or replace function public.len(numeric) returns int language sql immutable as $$ select length($1::text) $$
;;
create or replace function public.datalength(text) returns int language sql immutable as $$ select length($1) * 2 $$
;;
create or replace function public.datalength(bytea) returns int language sql immutable as $$ select length($1) $$
;;
create or replace function public.charindex(text, text) returns int language sql immutable as $$ select strpos(lower($2), lower($1)) $$
;;
create or replace function public.charindex(text, text, int) returns int language sql immutable as $$
  select case when strpos(lower(substr($2, greatest($3, 1))), lower($1)) = 0 then 0 else strpos(lower(substr($2, greatest($3, 1))), lower($1)) + greatest($3, 1) - 1 end $$
;;
create or replace function public.left(citext, int) returns citext language sql immutable as $$ select pg_catalog.left($1::text, $2)::citext $$
;;
create or replace function public.right(citext, int) returns citext language sql immutable as $$ select pg_catalog.right($1::text, $2)::citext $$
;;
create or replace function public.substr(citext, int, int) returns citext language sql immutable as $$ select pg_catalog.substr($1::text, $2, $3)::citext $$
;;
create or replace function public.ltrim(citext) returns citext language sql immutable as $$ select pg_catalog.ltrim($1::text)::citext $$
;;
create or replace function public.rtrim(citext) returns citext language sql immutable as $$ select pg_catalog.rtrim($1::text)::citext $$
;;
create or replace function public.upper(citext) returns citext language sql immutable as $$ select pg_catalog.upper($1::text)::citext $$
;;
create or replace function public.lower(citext) returns citext language sql immutable as $$ select pg_catalog.lower($1::text)::citext $$
;;
create or replace function public.tds_isnull(anycompatible, anycompatible) returns anycompatible language sql immutable as $$ select coalesce($1, $2) $$
;;
create or replace function public.tds_isnull(boolean, integer) returns boolean language sql immutable as $$ select coalesce($1, $2 <> 0) $$
;;
create or replace function public.round(double precision, int) returns double precision language sql immutable as $$ select round($1::numeric, $2)::double precision $$
;;
create or replace function public.round(numeric, int, int) returns numeric language sql immutable as $$ select case when $3 = 0 then round($1, $2) else trunc($1, $2) end $$
;;
create or replace function public.space(int) returns text language sql immutable as $$ select repeat(' ', $1) $$
;;
create or replace function public.replicate(text, int) returns text language sql immutable as $$ select repeat($1, $2) $$
;;
create or replace function public.year(timestamp) returns int language sql immutable as $$ select extract(year from $1)::int $$
;;
create or replace function public.month(timestamp) returns int language sql immutable as $$ select extract(month from $1)::int $$
;;
create or replace function public.day(timestamp) returns int language sql immutable as $$ select extract(day from $1)::int $$
;;
create or replace function public.isnumeric(text) returns int language sql immutable as $$ select case when $1 ~ '^\s*[-+]?(\d+\.?\d*|\.\d+)([eE][-+]?\d+)?\s*$' then 1 else 0 end $$
;;
create or replace function public.isnumeric(numeric) returns int language sql immutable as $$ select 1 $$
;;
create or replace function public.tds_ts(text) returns timestamp language plpgsql stable as $$
begin return $1::timestamp; exception when others then return ('1900-01-01 ' || $1)::timestamp; end $$
;;
create or replace function public.tds_part(text) returns text language sql immutable as $$
  select case lower($1) when 'yy' then 'year' when 'yyyy' then 'year' when 'qq' then 'quarter' when 'q' then 'quarter'
    when 'mm' then 'month' when 'm' then 'month' when 'dy' then 'dayofyear' when 'y' then 'dayofyear' when 'dd' then 'day' when 'd' then 'day'
    when 'wk' then 'week' when 'ww' then 'week' when 'dw' then 'weekday' when 'w' then 'weekday' when 'hh' then 'hour'
    when 'mi' then 'minute' when 'n' then 'minute' when 'ss' then 'second' when 's' then 'second' when 'ms' then 'millisecond'
    else lower($1) end $$
;;
create or replace function public.datepart(text, timestamp) returns int language sql immutable as $$
  select case tds_part($1)
    when 'year' then extract(year from $2) when 'quarter' then extract(quarter from $2) when 'month' then extract(month from $2)
    when 'dayofyear' then extract(doy from $2) when 'day' then extract(day from $2)
    when 'week' then (extract(doy from $2)::int + extract(dow from date_trunc('year', $2))::int - 1) / 7 + 1
    when 'weekday' then extract(dow from $2) + 1 when 'hour' then extract(hour from $2) when 'minute' then extract(minute from $2)
    when 'second' then floor(extract(second from $2)) when 'millisecond' then floor(extract(milliseconds from $2))::int % 1000
  end::int $$
;;
create or replace function public.datename(text, timestamp) returns text language sql immutable as $$
  select case tds_part($1) when 'month' then trim(to_char($2, 'Month')) when 'weekday' then trim(to_char($2, 'Day'))
    else datepart($1, $2)::text end $$
;;
create or replace function public.datediff(text, timestamp, timestamp) returns int language sql immutable as $$
  select case tds_part($1)
    when 'year' then extract(year from $3) - extract(year from $2)
    when 'quarter' then (extract(year from $3) - extract(year from $2)) * 4 + extract(quarter from $3) - extract(quarter from $2)
    when 'month' then (extract(year from $3) - extract(year from $2)) * 12 + extract(month from $3) - extract(month from $2)
    when 'day' then $3::date - $2::date
    when 'dayofyear' then $3::date - $2::date
    when 'week' then floor(($3::date - date '1900-01-07') / 7.0) - floor(($2::date - date '1900-01-07') / 7.0)
    when 'weekday' then $3::date - $2::date
    when 'hour' then floor(extract(epoch from date_trunc('hour', $3) - date_trunc('hour', $2)) / 3600)
    when 'minute' then floor(extract(epoch from date_trunc('minute', $3) - date_trunc('minute', $2)) / 60)
    when 'second' then floor(extract(epoch from date_trunc('second', $3) - date_trunc('second', $2)))
    when 'millisecond' then floor(extract(epoch from date_trunc('milliseconds', $3) - date_trunc('milliseconds', $2)) * 1000)
  end::int $$
;;
create or replace function public.dateadd(text, numeric, timestamp) returns timestamp language sql immutable as $$
  select case tds_part($1)
    when 'year' then $3 + make_interval(years => trunc($2)::int)
    when 'quarter' then $3 + make_interval(months => 3 * trunc($2)::int)
    when 'month' then $3 + make_interval(months => trunc($2)::int)
    when 'week' then $3 + make_interval(days => 7 * trunc($2)::int)
    when 'hour' then $3 + trunc($2) * interval '1 hour'
    when 'minute' then $3 + trunc($2) * interval '1 minute'
    when 'second' then $3 + trunc($2) * interval '1 second'
    when 'millisecond' then $3 + trunc($2) * interval '1 millisecond'
    else $3 + make_interval(days => trunc($2)::int)
  end $$
;;
create or replace function public.tds_fmt(timestamp, int) returns citext language sql immutable as $$
  select (case $2
    when 1 then to_char($1, 'MM/DD/YY') when 101 then to_char($1, 'MM/DD/YYYY')
    when 2 then to_char($1, 'YY.MM.DD') when 102 then to_char($1, 'YYYY.MM.DD')
    when 3 then to_char($1, 'DD/MM/YY') when 103 then to_char($1, 'DD/MM/YYYY')
    when 4 then to_char($1, 'DD.MM.YY') when 104 then to_char($1, 'DD.MM.YYYY')
    when 5 then to_char($1, 'DD-MM-YY') when 105 then to_char($1, 'DD-MM-YYYY')
    when 6 then to_char($1, 'DD Mon YY') when 106 then to_char($1, 'DD Mon YYYY')
    when 7 then to_char($1, 'Mon DD, YY') when 107 then to_char($1, 'Mon DD, YYYY')
    when 8 then to_char($1, 'HH24:MI:SS') when 108 then to_char($1, 'HH24:MI:SS')
    when 9 then to_char($1, 'Mon FMDD YYYY FMHH12:MI:SS:MSAM') when 109 then to_char($1, 'Mon FMDD YYYY FMHH12:MI:SS:MSAM')
    when 10 then to_char($1, 'MM-DD-YY') when 110 then to_char($1, 'MM-DD-YYYY')
    when 11 then to_char($1, 'YY/MM/DD') when 111 then to_char($1, 'YYYY/MM/DD')
    when 12 then to_char($1, 'YYMMDD') when 112 then to_char($1, 'YYYYMMDD')
    when 13 then to_char($1, 'DD Mon YYYY HH24:MI:SS:MS') when 113 then to_char($1, 'DD Mon YYYY HH24:MI:SS:MS')
    when 14 then to_char($1, 'HH24:MI:SS:MS') when 114 then to_char($1, 'HH24:MI:SS:MS')
    when 20 then to_char($1, 'YYYY-MM-DD HH24:MI:SS') when 120 then to_char($1, 'YYYY-MM-DD HH24:MI:SS')
    when 21 then to_char($1, 'YYYY-MM-DD HH24:MI:SS.MS') when 121 then to_char($1, 'YYYY-MM-DD HH24:MI:SS.MS')
    when 126 then to_char($1, 'YYYY-MM-DD""T""HH24:MI:SS.MS') when 127 then to_char($1, 'YYYY-MM-DD""T""HH24:MI:SS.MS')
    else to_char($1, 'Mon FMDD YYYY FMHH12:MIAM') end)::citext $$
;;
create or replace function public.tds_fmt(numeric, int) returns citext language sql immutable as $$ select $1::text::citext $$
;;
create or replace function public.tds_fmt(double precision, int) returns citext language sql immutable as $$ select $1::text::citext $$
;;
create or replace function public.tds_fmt(text, int) returns citext language sql immutable as $$ select $1::citext $$
;;
create or replace function public.tds_fmt(uuid, int) returns citext language sql immutable as $$ select upper($1::text)::citext $$
;;
create or replace function public.tds_fmt(boolean, int) returns citext language sql immutable as $$ select (case when $1 then '1' else '0' end)::citext $$
;;
create or replace function public.tds_todate(text, int) returns timestamp language sql stable as $$
  select case when $2 in (3, 103, 4, 104, 5, 105) then to_timestamp($1, 'DD/MM/YYYY HH24:MI:SS')::timestamp
    when $2 in (1, 101, 10, 110) then to_timestamp($1, 'MM/DD/YYYY HH24:MI:SS')::timestamp
    when $2 in (112, 12) then to_timestamp($1, 'YYYYMMDD')::timestamp
    else $1::timestamp end $$
;;
create or replace function public.tds_concat(text, text) returns citext language sql immutable as $$ select ($1 || $2)::citext $$
;;
create or replace function public.tds_concat(citext, citext) returns citext language sql immutable as $$ select ($1::text || $2::text)::citext $$
;;
create or replace function public.tds_bool_eq_int(boolean, int) returns boolean language sql immutable as $$ select $1 = ($2 <> 0) $$
;;
create or replace function public.tds_int_eq_bool(int, boolean) returns boolean language sql immutable as $$ select ($1 <> 0) = $2 $$
;;
create or replace function public.tds_bool_ne_int(boolean, int) returns boolean language sql immutable as $$ select $1 <> ($2 <> 0) $$
;;
create or replace function public.tds_int_ne_bool(int, boolean) returns boolean language sql immutable as $$ select ($1 <> 0) <> $2 $$
;;
create or replace function public.tds_ts_add(timestamp, numeric) returns timestamp language sql immutable as $$ select $1 + $2 * interval '1 day' $$
;;
create or replace function public.tds_ts_sub(timestamp, numeric) returns timestamp language sql immutable as $$ select $1 - $2 * interval '1 day' $$
;;
create or replace function public.tds_str_eq_num(citext, numeric) returns boolean language sql immutable as $$ select $1::text::numeric = $2 $$
;;
create or replace function public.tds_num_eq_str(numeric, citext) returns boolean language sql immutable as $$ select $1 = $2::text::numeric $$
;;
create or replace function public.tds_str_ne_num(citext, numeric) returns boolean language sql immutable as $$ select $1::text::numeric <> $2 $$
;;
create or replace function public.tds_num_ne_str(numeric, citext) returns boolean language sql immutable as $$ select $1 <> $2::text::numeric $$
;;
create or replace function public.tds_uuid_eq_str(uuid, citext) returns boolean language sql immutable as $$ select $1::text = lower($2::text) $$
;;
create or replace function public.tds_str_eq_uuid(citext, uuid) returns boolean language sql immutable as $$ select lower($1::text) = $2::text $$
;;
create or replace function public.tds_like_int(integer, text) returns boolean language sql immutable as $$ select $1::text ilike $2 $$
;;
create or replace function public.tds_notlike_int(integer, text) returns boolean language sql immutable as $$ select $1::text not ilike $2 $$
;;
create or replace function public.tds_like_bigint(bigint, text) returns boolean language sql immutable as $$ select $1::text ilike $2 $$
;;
create or replace function public.tds_notlike_bigint(bigint, text) returns boolean language sql immutable as $$ select $1::text not ilike $2 $$
;;
create or replace function public.tds_like_num(numeric, text) returns boolean language sql immutable as $$ select $1::text ilike $2 $$
;;
create or replace function public.tds_notlike_num(numeric, text) returns boolean language sql immutable as $$ select $1::text not ilike $2 $$
;;
create or replace function public.tds_like_uuid(uuid, text) returns boolean language sql immutable as $$ select $1::text ilike $2 $$
;;
create or replace function public.tds_notlike_uuid(uuid, text) returns boolean language sql immutable as $$ select $1::text not ilike $2 $$
;;
do $$ begin
  create operator public.~~* (leftarg = integer, rightarg = text, function = public.tds_like_int);
  create operator public.!~~* (leftarg = integer, rightarg = text, function = public.tds_notlike_int);
  create operator public.~~* (leftarg = bigint, rightarg = text, function = public.tds_like_bigint);
  create operator public.!~~* (leftarg = bigint, rightarg = text, function = public.tds_notlike_bigint);
  create operator public.~~* (leftarg = numeric, rightarg = text, function = public.tds_like_num);
  create operator public.!~~* (leftarg = numeric, rightarg = text, function = public.tds_notlike_num);
  create operator public.~~* (leftarg = uuid, rightarg = text, function = public.tds_like_uuid);
  create operator public.!~~* (leftarg = uuid, rightarg = text, function = public.tds_notlike_uuid);
exception when duplicate_function or duplicate_object then null;
end $$
;;
do $$ begin
  create operator public.= (leftarg = citext, rightarg = numeric, function = public.tds_str_eq_num, commutator = =);
  create operator public.= (leftarg = numeric, rightarg = citext, function = public.tds_num_eq_str, commutator = =);
  create operator public.<> (leftarg = citext, rightarg = numeric, function = public.tds_str_ne_num, commutator = <>);
  create operator public.<> (leftarg = numeric, rightarg = citext, function = public.tds_num_ne_str, commutator = <>);
  create operator public.= (leftarg = uuid, rightarg = citext, function = public.tds_uuid_eq_str, commutator = =);
  create operator public.= (leftarg = citext, rightarg = uuid, function = public.tds_str_eq_uuid, commutator = =);
exception when duplicate_function or duplicate_object then null;
end $$
;;
do $$ begin
  create operator public.+ (leftarg = text, rightarg = text, function = public.tds_concat);
  create operator public.+ (leftarg = citext, rightarg = citext, function = public.tds_concat);
  create operator public.= (leftarg = boolean, rightarg = int, function = public.tds_bool_eq_int, commutator = =);
  create operator public.= (leftarg = int, rightarg = boolean, function = public.tds_int_eq_bool, commutator = =);
  create operator public.<> (leftarg = boolean, rightarg = int, function = public.tds_bool_ne_int, commutator = <>);
  create operator public.<> (leftarg = int, rightarg = boolean, function = public.tds_int_ne_bool, commutator = <>);
  create operator public.+ (leftarg = timestamp, rightarg = numeric, function = public.tds_ts_add);
  create operator public.- (leftarg = timestamp, rightarg = numeric, function = public.tds_ts_sub);
exception when duplicate_function or duplicate_object then null;
end $$
;;
create or replace function public.tds_ts_eq_str(timestamp, citext) returns boolean language sql stable as $$ select $1 = tds_ts($2::text) $$
;;
create or replace function public.tds_str_eq_ts(citext, timestamp) returns boolean language sql stable as $$ select tds_ts($1::text) = $2 $$
;;
create or replace function public.tds_ts_ne_str(timestamp, citext) returns boolean language sql stable as $$ select $1 <> tds_ts($2::text) $$
;;
create or replace function public.tds_str_ne_ts(citext, timestamp) returns boolean language sql stable as $$ select tds_ts($1::text) <> $2 $$
;;
create or replace function public.tds_ts_lt_str(timestamp, citext) returns boolean language sql stable as $$ select $1 < tds_ts($2::text) $$
;;
create or replace function public.tds_str_lt_ts(citext, timestamp) returns boolean language sql stable as $$ select tds_ts($1::text) < $2 $$
;;
create or replace function public.tds_ts_le_str(timestamp, citext) returns boolean language sql stable as $$ select $1 <= tds_ts($2::text) $$
;;
create or replace function public.tds_str_le_ts(citext, timestamp) returns boolean language sql stable as $$ select tds_ts($1::text) <= $2 $$
;;
create or replace function public.tds_ts_gt_str(timestamp, citext) returns boolean language sql stable as $$ select $1 > tds_ts($2::text) $$
;;
create or replace function public.tds_str_gt_ts(citext, timestamp) returns boolean language sql stable as $$ select tds_ts($1::text) > $2 $$
;;
create or replace function public.tds_ts_ge_str(timestamp, citext) returns boolean language sql stable as $$ select $1 >= tds_ts($2::text) $$
;;
create or replace function public.tds_str_ge_ts(citext, timestamp) returns boolean language sql stable as $$ select tds_ts($1::text) >= $2 $$
;;
create or replace function public.tds_fmt(bytea, int) returns citext language sql immutable as $$ select convert_from($1, 'LATIN1')::citext $$
;;
do $$ begin
  create operator public.= (leftarg = timestamp, rightarg = citext, function = public.tds_ts_eq_str);
  create operator public.= (leftarg = citext, rightarg = timestamp, function = public.tds_str_eq_ts);
  create operator public.<> (leftarg = timestamp, rightarg = citext, function = public.tds_ts_ne_str);
  create operator public.<> (leftarg = citext, rightarg = timestamp, function = public.tds_str_ne_ts);
  create operator public.< (leftarg = timestamp, rightarg = citext, function = public.tds_ts_lt_str);
  create operator public.< (leftarg = citext, rightarg = timestamp, function = public.tds_str_lt_ts);
  create operator public.<= (leftarg = timestamp, rightarg = citext, function = public.tds_ts_le_str);
  create operator public.<= (leftarg = citext, rightarg = timestamp, function = public.tds_str_le_ts);
  create operator public.> (leftarg = timestamp, rightarg = citext, function = public.tds_ts_gt_str);
  create operator public.> (leftarg = citext, rightarg = timestamp, function = public.tds_str_gt_ts);
  create operator public.>= (leftarg = timestamp, rightarg = citext, function = public.tds_ts_ge_str);
  create operator public.>= (leftarg = citext, rightarg = timestamp, function = public.tds_str_ge_ts);
exception when duplicate_function or duplicate_object then null;
end $$
;;
do $$ begin
  create aggregate public.tds_sum(integer) (sfunc = int4pl, stype = integer);
  create aggregate public.tds_sum(bigint) (sfunc = int8pl, stype = bigint);
  create aggregate public.tds_sum(numeric) (sfunc = numeric_add, stype = numeric);
  create aggregate public.tds_sum(double precision) (sfunc = float8pl, stype = double precision);
exception when duplicate_function or duplicate_object then null;
end $$
;;
create or replace function public.tds_identity() returns numeric language plpgsql volatile as $$
begin return lastval(); exception when others then return null; end $$
;;
create or replace function public.scope_identity() returns numeric language sql volatile as $$ select tds_identity() $$
;;
create or replace function public.db_name() returns citext language sql stable as $$
  select coalesce((select name from tds_sys.databases where lower(name) = current_schema()), current_schema())::citext $$
;;
create or replace function public.suser_sname() returns citext language sql stable as $$ select current_setting('tds.login', true)::citext $$
;;
create or replace function public.user_name() returns citext language sql stable as $$ select 'dbo'::citext $$
;;
create or replace function public.object_id(text) returns int language sql stable as $$
  with n as (select lower(regexp_replace(regexp_replace($1, '[\[\]]', '', 'g'), '^(.*\.)?(dbo\.)', '')) as nm)
  select coalesce(
    (select c.oid::int from pg_class c join pg_namespace s on s.oid = c.relnamespace, n
      where s.nspname = current_schema() and c.relname = n.nm and c.relkind in ('r', 'v', 'i')),
    (select -p.id from tds_sys.procedures p, n where p.db = current_schema() and p.name = n.nm)) $$
;;
create or replace function public.objectproperty(int, text) returns int language sql stable as $$
  select case lower($2)
    when 'isusertable' then (select case when c.relkind = 'r' then 1 else 0 end from pg_class c where c.oid = $1::oid and $1 > 0)
    when 'isview' then (select case when c.relkind = 'v' then 1 else 0 end from pg_class c where c.oid = $1::oid and $1 > 0)
    when 'istable' then (select case when c.relkind = 'r' then 1 else 0 end from pg_class c where c.oid = $1::oid and $1 > 0)
    when 'isprocedure' then (select 1 from tds_sys.procedures p where -p.id = $1)
    else null end $$
;;
create or replace function public.object_id(text, text) returns int language sql stable as $$ select object_id($1) $$
;;
create or replace function public.serverproperty(text) returns citext language sql stable as $$
  select (case lower($1) when 'productversion' then current_setting('tds.version', true) when 'productlevel' then 'RTM'
    when 'edition' then 'Express Edition (64-bit)' when 'engineedition' then '4' when 'collation' then 'SQL_Latin1_General_CP1_CI_AS'
    when 'servername' then 'localhost' when 'machinename' then 'localhost' when 'isintegratedsecurityonly' then '0'
    when 'instancename' then null else null end)::citext $$
;;
create or replace view tds_sys.sysdatabases as
  select name::citext as name, dbid::smallint as dbid, 0::smallint as sid, 0::smallint as mode, 0 as status, crdate,
    110::smallint as cmptlevel, ('/var/opt/mssql/data/' || name || '.mdf')::citext as filename
  from tds_sys.databases
;;
create or replace view tds_sys.sys_databases as
  select name::citext as name, dbid as database_id, crdate as create_date, 110::smallint as compatibility_level, 0::smallint as state,
    'ONLINE'::citext as state_desc from tds_sys.databases
;;
create or replace view tds_sys.syslogins as
  select rolname::citext as name, rolname::citext as loginname, oid::int as sid, 'master'::citext as dbname,
    'us_english'::citext as language, case when rolsuper or rolname = 'sa' then 1 else 0 end as sysadmin,
    0 as isntname, 0 as isntgroup, 0 as isntuser, localtimestamp(3) as createdate, 1 as hasaccess,
    case when rolsuper or rolname = 'sa' then 1 else 0 end as serveradmin,
    case when rolsuper or rolcreatedb or rolname = 'sa' then 1 else 0 end as dbcreator
  from pg_roles where rolcanlogin
;;
create or replace view tds_sys.sysusers as
  select u.name::citext as name, (row_number() over (order by u.name) + 4)::smallint as uid, 1 as islogin, 1 as issqluser, 0 as isntuser,
    localtimestamp(3) as createdate
  from tds_sys.users u where u.db = current_schema()
  union all select 'dbo'::citext, 1::smallint, 1, 1, 0, localtimestamp(3)
  union all select 'guest'::citext, 2::smallint, 0, 1, 0, localtimestamp(3)
;;
create or replace view tds_sys.sys_database_principals as
  select name, uid::int as principal_id, 'S'::citext as type, 'SQL_USER'::citext as type_desc from tds_sys.sysusers
;;
create or replace view tds_sys.sys_server_principals as
  select rolname::citext as name, oid::int as principal_id, 'S'::citext as type, 'SQL_LOGIN'::citext as type_desc, false as is_disabled
  from pg_roles where rolcanlogin
;;
create or replace view tds_sys.sysobjects as
  select coalesce(nm.name, c.relname)::citext as name, c.oid::int as id,
    (case c.relkind when 'v' then 'V' else 'U' end)::citext as xtype, (case c.relkind when 'v' then 'V' else 'U' end)::citext as type,
    1::smallint as uid, 0 as parent_obj, localtimestamp(3) as crdate
  from pg_class c join pg_namespace s on s.oid = c.relnamespace left join tds_sys.names nm on nm.lname = c.relname
  where s.nspname = current_schema() and c.relkind in ('r', 'v')
  union all
  select coalesce(nm.name, p.name)::citext, -p.id, 'P'::citext, 'P'::citext, 1::smallint, 0, p.created
  from tds_sys.procedures p left join tds_sys.names nm on nm.lname = p.name where p.db = current_schema()
;;
create or replace view tds_sys.sys_objects as
  select name, id as object_id, 1 as schema_id, type, crdate as create_date from tds_sys.sysobjects
;;
create or replace view tds_sys.sys_tables as select name, object_id, schema_id, create_date, false as is_ms_shipped, type
  from tds_sys.sys_objects where type = 'U'
;;
create or replace function tds_sys.mssql_type(regtype) returns text language sql immutable as $$
  select case $1::text when 'integer' then 'int' when 'bigint' then 'bigint' when 'smallint' then 'smallint' when 'boolean' then 'bit'
    when 'citext' then 'nvarchar' when 'text' then 'nvarchar' when 'character varying' then 'nvarchar'
    when 'timestamp without time zone' then 'datetime' when 'date' then 'date' when 'uuid' then 'uniqueidentifier' when 'bytea' then 'varbinary'
    when 'numeric' then 'decimal' when 'double precision' then 'float' when 'real' then 'real' else $1::text end $$
;;
create or replace view tds_sys.sys_columns as
  select c.oid::int as object_id, coalesce(na.name, a.attname)::citext as name, a.attnum::int as column_id,
    not a.attnotnull as is_nullable, a.attidentity <> '' as is_identity, tds_sys.mssql_type(a.atttypid::regtype)::citext as type_name
  from pg_attribute a join pg_class c on c.oid = a.attrelid join pg_namespace s on s.oid = c.relnamespace
    left join tds_sys.names na on na.lname = a.attname
  where s.nspname = current_schema() and c.relkind in ('r', 'v') and a.attnum > 0 and not a.attisdropped
;;
create or replace view tds_sys.syscolumns as
  select object_id as id, name, column_id::smallint as colid, 0::smallint as xtype from tds_sys.sys_columns
;;
create or replace view tds_sys.sys_indexes as
  select c.oid::int as object_id, 1 as index_id, coalesce(nm.name, c.relname)::citext as name, 1::smallint as type
  from pg_class c join pg_namespace s on s.oid = c.relnamespace left join tds_sys.names nm on nm.lname = c.relname
  where s.nspname = current_schema() and c.relkind = 'r'
;;
create or replace view tds_sys.sys_partitions as
  select c.oid::bigint as partition_id, c.oid::int as object_id, 1 as index_id, 1 as partition_number,
    greatest(c.reltuples, 0)::bigint as rows
  from pg_class c join pg_namespace s on s.oid = c.relnamespace where s.nspname = current_schema() and c.relkind = 'r'
;;
create or replace view tds_sys.sys_allocation_units as
  select c.oid::bigint as allocation_unit_id, c.oid::bigint as container_id, 1::smallint as type,
    (pg_total_relation_size(c.oid) / 8192)::bigint as total_pages, (pg_total_relation_size(c.oid) / 8192)::bigint as used_pages,
    (pg_relation_size(c.oid) / 8192)::bigint as data_pages
  from pg_class c join pg_namespace s on s.oid = c.relnamespace where s.nspname = current_schema() and c.relkind = 'r'
;;
create or replace view tds_sys.sys_views as select name, object_id, schema_id, create_date from tds_sys.sys_objects where type = 'V'
;;
create or replace view tds_sys.sys_procedures as select name, object_id, schema_id, create_date from tds_sys.sys_objects where type = 'P'
;;
create or replace view tds_sys.is_columns as
  select db_name() as table_catalog, 'dbo'::citext as table_schema, coalesce(nt.name, c.relname)::citext as table_name,
    coalesce(na.name, a.attname)::citext as column_name, a.attnum::int as ordinal_position,
    pg_get_expr(d.adbin, d.adrelid)::citext as column_default,
    (case when a.attnotnull then 'NO' else 'YES' end)::citext as is_nullable,
    tds_sys.mssql_type(a.atttypid::regtype)::citext as data_type,
    (case when a.atttypid = 'citext'::regtype then -1 end) as character_maximum_length,
    (case when a.atttypid = 'numeric'::regtype then ((a.atttypmod - 4) >> 16) & 65535 end)::smallint as numeric_precision,
    (case when a.atttypid = 'numeric'::regtype then (a.atttypmod - 4) & 65535 end) as numeric_scale
  from pg_attribute a join pg_class c on c.oid = a.attrelid join pg_namespace s on s.oid = c.relnamespace
    left join pg_attrdef d on d.adrelid = a.attrelid and d.adnum = a.attnum
    left join tds_sys.names nt on nt.lname = c.relname left join tds_sys.names na on na.lname = a.attname
  where s.nspname = current_schema() and c.relkind in ('r', 'v') and a.attnum > 0 and not a.attisdropped
;;
create or replace view tds_sys.is_tables as
  select db_name() as table_catalog, 'dbo'::citext as table_schema, coalesce(nt.name, c.relname)::citext as table_name,
    (case c.relkind when 'v' then 'VIEW' else 'BASE TABLE' end)::citext as table_type
  from pg_class c join pg_namespace s on s.oid = c.relnamespace left join tds_sys.names nt on nt.lname = c.relname
  where s.nspname = current_schema() and c.relkind in ('r', 'v')
;;
create or replace view tds_sys.is_routines as
  select db_name() as routine_catalog, 'dbo'::citext as routine_schema, coalesce(nm.name, p.name)::citext as routine_name,
    'PROCEDURE'::citext as routine_type, p.source::citext as routine_definition, p.created
  from tds_sys.procedures p left join tds_sys.names nm on nm.lname = p.name where p.db = current_schema()
"
End Module
