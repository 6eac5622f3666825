-- Stand-in for the IBM i: the libraries (one schema each), the DB2 for i functions that the code's
-- SQL uses, the system record and user that the start needs, and ixneRa.dtp300r.
-- Programs: "call ixneRa.PGM(?,..)" runs the procedure ixnera.pgm of that argument count (all its
-- parameters INOUT, in the order of the call; its reply fills the InputOutput parameters). A program
-- that answers with rows leaves them in the temporary table "reply", or is a function returning them.
set client_min_messages = warning;
create schema ixnera;
create schema ixnera_f;
create schema dsb_mazd;
create schema devdata;
create schema kimdata;
create schema bilsalg;
-- The libraries that the system record names.
create schema qs36f;
create schema dagvdta;
create schema tidrdta;
create schema lvsqldta;

create function public.ifnull(anycompatible, anycompatible) returns anycompatible
  language sql immutable as 'select coalesce($1, $2)';
create function public.ucase(text) returns text language sql immutable as 'select upper($1)';
create function public.days(date) returns integer
  language sql immutable as $$select ($1 - date '0001-01-01') + 1$$;
-- The identity value that this session's last insert took, or null before any; and the one-row table.
create function public.identity_val_local() returns bigint language plpgsql volatile as $$
  begin return lastval(); exception when object_not_in_prerequisite_state then return null; end $$;
create schema sysibm;
create view sysibm.sysdummy1 as select 'Y'::char(1) ibmreqd;

-- A KID: the digits given, then their MOD10 check digit.
create function ixnera.mod10(s text) returns text language sql immutable as $$
  select s || (10 - sum(case when i % 2 = 0 then d when d * 2 > 9 then d * 2 - 9 else d * 2 end) % 10) % 10
  from (select i, substr(reverse(s), i, 1)::int d from generate_series(1, length(s)) i) x $$;

-- The system record (one row) and the users that sign on.
create table ixnera.sysrec (
  sysname char(8) not null default '', dsb_tidr char(1) not null default '',
  lib_dagv char(10) not null default '', lib_tid char(10) not null default '',
  lib_qs36f char(10) not null default '', prefix_qs36f char(1) not null default '',
  kli_bil char(6) not null default '', kli_okonomi char(6) not null default '',
  kundeservice char(1) not null default '', firmanavn char(30) not null default '',
  firmaadresse char(30) not null default '', postadresse char(30) not null default '',
  i5_release char(6) not null default '', wgversion char(10) not null default '',
  sqllib char(10) not null default '', edosid char(10) not null default '');
insert into ixnera.sysrec values ('LORDEVAN', 'J', 'DAGVDTA', 'TIDRDTA', 'QS36F', 'D', '000001',
  'R01', 'N', 'LordeVan Bil AS', 'Verkstedveien 1', '0150 OSLO', 'V7R4M0', '01950', 'LVSQLDTA', 'EDOS01');

create table ixnera.brukere (
  brukerid char(10) not null primary key, navn char(50) not null default '',
  wsid char(2) not null default '', selgernr char(3) not null default '',
  lagernr char(2) not null default '');
insert into ixnera.brukere values ('LORDEVAN', 'Lorde Van', 'W1', '001', '01');

-- dtp300r: the session's fixed-width record (system, user, libraries, company), as GetInfo cuts it.
create procedure ixnera.dtp300r(inout data text) language sql as $$
  select rpad(s.sysname, 8) || rpad(upper(current_user), 10) || rpad(s.dsb_tidr, 1)
    || rpad(s.lib_dagv, 10) || rpad(s.lib_tid, 10) || rpad(s.lib_qs36f, 10) || rpad(s.prefix_qs36f, 1)
    || rpad(s.kli_bil, 6) || rpad(s.kli_okonomi, 6) || rpad(s.kundeservice, 1)
    || rpad(coalesce(b.wsid, ''), 2) || rpad(coalesce(b.selgernr, ''), 3)
    || rpad(s.firmanavn, 30) || rpad(s.firmaadresse, 30) || rpad(s.postadresse, 30)
    || rpad(coalesce(b.navn, ''), 50) || rpad(s.i5_release, 6) || rpad(s.wgversion, 10)
    || rpad(coalesce(host(inet_client_addr()), ''), 15) || rpad(s.sqllib, 10)
    || rpad(coalesce(b.lagernr, ''), 2) || rpad(s.edosid, 10)
  from ixnera.sysrec s left join ixnera.brukere b on b.brukerid = upper(current_user)
$$;
