-- Stand-in for the IBM i side of parts, stock operations, purchasing, part invoices and the customer and vehicle queries.
\o /dev/null
-- Host tables the code names are declared additively. ixnera.delefelt, deleinfo, lagerbevegelse, lagerinngang, edoslinje,
-- pakkseddel, bestforslag and kreditnota are this stand-in's own keeping for what the programs store. Numbers go back as
-- text with a decimal comma; dates in host files are yyyymmdd numbers; ixnera.dtp_nr and dtp_dato (11_journal.sql) read values.
set client_min_messages = warning;

-- Parts (vkodff 'U' deleted, vsorff the sort key, vseqff/vsmnff the last alternative number's sequence, vvkaff/vvkiff the
-- workshop sales channels external/internal) and stock per store (lkodfv 'U' deleted, lsodfv count date, lsbdfv last movement).
create table if not exists qs36f."D.VARE" (vvnrff char(20) not null default '');
alter table qs36f."D.VARE" add column if not exists vtxtff char(30) not null default '',
  add column if not exists vsprff numeric(11,2) not null default 0, add column if not exists vmrkff char(3) not null default '',
  add column if not exists vgrnff char(5) not null default '', add column if not exists vvspff numeric(11,2) not null default 0,
  add column if not exists vkodff char(1) not null default '', add column if not exists vsorff char(20) not null default '',
  add column if not exists vseqff numeric(3) not null default 0, add column if not exists vsmnff numeric(3) not null default 0,
  add column if not exists vvkaff char(2) not null default '', add column if not exists vvkiff char(2) not null default '';
create table if not exists qs36f."D.LAGER" (lvnrfv char(20) not null default '');
alter table qs36f."D.LAGER" add column if not exists llnrfv numeric(2) not null default 0,
  add column if not exists lbehfv numeric(9,2) not null default 0, add column if not exists lkstfv numeric(11,2) not null default 0,
  add column if not exists llplfv char(10) not null default '', add column if not exists lsodfv numeric(8) not null default 0,
  add column if not exists lprgfv char(2) not null default '', add column if not exists lsbdfv numeric(8) not null default 0,
  add column if not exists lkodfv char(1) not null default '';
-- Customer back orders and purchase orders (obnrfv the order, obtpfv its type, olevfv the supplier).
create table if not exists qs36f."D.REST" (evnrfv char(20) not null default '');
alter table qs36f."D.REST" add column if not exists eknrfv numeric(6) not null default 0,
  add column if not exists enrfv numeric(7) not null default 0, add column if not exists ebtpfv char(1) not null default '',
  add column if not exists ebesfv numeric(9,2) not null default 0, add column if not exists elevfv numeric(9,2) not null default 0,
  add column if not exists edatfv date not null default '0001-01-01', add column if not exists estpfv char(1) not null default '',
  add column if not exists etxtfv char(30) not null default '', add column if not exists eflvfv date not null default '0001-01-01',
  add column if not exists eflbfv char(3) not null default '', add column if not exists erstfv numeric(9,2) not null default 0,
  add column if not exists elnrfv numeric(2) not null default 0;
create table if not exists qs36f."D.BESTR" (ovnrfv char(20) not null default '');
alter table qs36f."D.BESTR" add column if not exists okodfv char(1) not null default '',
  add column if not exists odatfv numeric(8) not null default 0, add column if not exists oantfv numeric(9,2) not null default 0,
  add column if not exists olntfv numeric(9,2) not null default 0, add column if not exists orstfv numeric(9,2) not null default 0,
  add column if not exists olukfv numeric(4) not null default 0, add column if not exists olevfv numeric(5) not null default 0,
  add column if not exists olnrfv numeric(2) not null default 0, add column if not exists obnrfv numeric(7) not null default 0,
  add column if not exists obtpfv char(1) not null default '';
-- Kits, barcodes, alternative numbers and count lists (ttnrfv list, tsidfv/tlinfv page and line, tlplfv/tbehfv location
-- and stock when laid out, tnlpfv/tnbhfv as counted, tdtofv/tdtefv laid out and changed).
create table if not exists qs36f."D.VARM" (mkodfv char(1) not null default '');
alter table qs36f."D.VARM" add column if not exists mfvnfv char(20) not null default '',
  add column if not exists mseqfv numeric(3) not null default 0, add column if not exists mtvnfv char(20) not null default '',
  add column if not exists mantfv numeric(7,2) not null default 0;
create table if not exists qs36f."D.VEAN" (ceanff char(20) not null default '');
alter table qs36f."D.VEAN" add column if not exists cvnrff char(20) not null default '';
create table if not exists qs36f."D.ALTN" (akodff char(1) not null default '');
alter table qs36f."D.ALTN" add column if not exists avnrff char(20) not null default '',
  add column if not exists aseqff numeric(3) not null default 0, add column if not exists aantff char(20) not null default '',
  add column if not exists agrpff char(5) not null default '';
create table if not exists qs36f."D.LTEL" (ttnrfv numeric(5) not null default 0);
alter table qs36f."D.LTEL" add column if not exists tsidfv numeric(3) not null default 0,
  add column if not exists tlinfv numeric(3) not null default 0, add column if not exists tvnrfv char(20) not null default '',
  add column if not exists tlnrfv numeric(2) not null default 0, add column if not exists tlplfv char(10) not null default '',
  add column if not exists tbehfv numeric(9,2) not null default 0, add column if not exists tnlpfv char(10) not null default '',
  add column if not exists tnbhfv numeric(9,2) not null default 0, add column if not exists tdtofv numeric(8) not null default 0,
  add column if not exists tdtefv numeric(8) not null default 0;
-- Part orders, open (DHEAD, DDET) and invoiced (DHHD, DHDT): the open and invoiced tables keep one column order.
create table if not exists qs36f."D.DHEAD" (ponrfv numeric(7) not null default 0);
create table if not exists qs36f."D.DHHD" (ponrfv numeric(7) not null default 0);
create table if not exists qs36f."D.DDET" (qonrfv numeric(7) not null default 0);
create table if not exists qs36f."D.DHDT" (qonrfv numeric(7) not null default 0);
do $$
declare t text;
begin
  foreach t in array array['qs36f."D.DHEAD"', 'qs36f."D.DHHD"'] loop
    execute 'alter table ' || t || ' add column if not exists pknrfv numeric(6) not null default 0,
      add column if not exists pfnrfv numeric(7) not null default 0, add column if not exists pfdtfv numeric(8) not null default 0,
      add column if not exists pkodfv char(1) not null default ''''';
  end loop;
  foreach t in array array['qs36f."D.DDET"', 'qs36f."D.DHDT"'] loop
    execute 'alter table ' || t || ' add column if not exists qvnrfv char(20) not null default '''',
      add column if not exists qlevfv numeric(9,2) not null default 0, add column if not exists qkodfv char(1) not null default ''''';
  end loop;
end $$;
-- Customers and vehicles as the queries and the extract read them: RESK, BREG (benrfb owner, bbnrfb user), the finance
-- system's e-mail rows (Z: zktofr/zseqfr/ztxtfr, and the S/36 key K00001 with the customer number at 2-7 and F00001),
-- its customer records (R: K00001 with the customer number at 8-13, F00002 with the company code at 789) and the
-- consent answers (RESKG).
create table if not exists qs36f."D.RESK" (rktofr numeric(6) not null default 0);
alter table qs36f."D.RESK" add column if not exists rnvnfr char(30) not null default '',
  add column if not exists radrfr char(30) not null default '', add column if not exists rad2fr char(30) not null default '',
  add column if not exists rpnrfr char(4) not null default '', add column if not exists rpadfr char(25) not null default '',
  add column if not exists rtlffr char(15) not null default '', add column if not exists rtl3fr char(15) not null default '',
  add column if not exists rrrsfr char(1) not null default '', add column if not exists rsonfr char(2) not null default '',
  add column if not exists rktpfr char(1) not null default '', add column if not exists rkodfr char(1) not null default '';
create table if not exists qs36f."D.BREG" (bregfb char(10) not null default '');
alter table qs36f."D.BREG" add column if not exists bchnfb char(20) not null default '',
  add column if not exists bmrkfb char(15) not null default '', add column if not exists bmkdfb char(15) not null default '',
  add column if not exists bmbtfb char(30) not null default '', add column if not exists bmarfb numeric(4) not null default 0,
  add column if not exists bfrgfb numeric(8) not null default 0, add column if not exists bsvbfb numeric(8) not null default 0,
  add column if not exists bkmsfb numeric(7) not null default 0, add column if not exists bbnrfb numeric(6) not null default 0,
  add column if not exists benrfb numeric(6) not null default 0, add column if not exists bkodfb char(1) not null default '',
  add column if not exists bbdtfb numeric(8) not null default 0, add column if not exists bgumfb char(20) not null default '',
  add column if not exists bbtpfb char(2) not null default '', add column if not exists bsakfb char(1) not null default '',
  add column if not exists bavufb numeric(8) not null default 0, add column if not exists bkvtfb char(3) not null default '',
  add column if not exists bksdfb numeric(8) not null default 0, add column if not exists bdssfb numeric(8) not null default 0,
  add column if not exists bklsfb char(1) not null default '';
create table if not exists qs36f."R01.Z" (zktofr numeric(6) not null default 0);
alter table qs36f."R01.Z" add column if not exists zseqfr numeric(3) not null default 0,
  add column if not exists ztxtfr char(68) not null default '', add column if not exists k00001 char(20) not null default '',
  add column if not exists f00001 char(100) not null default '';
create table if not exists qs36f."R01.R" (k00001 char(20) not null default '');
alter table qs36f."R01.R" add column if not exists f00002 char(800) not null default '';
create table if not exists qs36f."D.RESKG" (rktofrg numeric(6) not null default 0);
alter table qs36f."D.RESKG" add column if not exists rsnffrg char(1) not null default '',
  add column if not exists rsvffrg char(1) not null default '', add column if not exists rmtpfrg char(1) not null default '',
  add column if not exists rmfkfrg char(1) not null default '', add column if not exists rpkkfrg char(1) not null default '',
  add column if not exists rsrvfrg char(1) not null default '', add column if not exists rsfpfrg char(1) not null default '';
create table if not exists dagvdta.autmodreg (modid integer not null default 0, modmkod char(15) not null default '');
alter table dagvdta.autmodreg add column if not exists modtekst char(30) not null default '';

-- DB2 for i compares a character key cut from a record with a number as numbers (R.K00001 and Z.K00001 with RESK.rktofr).
create or replace function public.db2_char_eq_num(bpchar, numeric) returns boolean language sql immutable as
  $$ select case when trim($1) ~ '^\d+$' then trim($1)::numeric = $2 else false end $$;
do $$ begin
  if not exists (select from pg_operator where oprname = '=' and oprleft = 'bpchar'::regtype and oprright = 'numeric'::regtype) then
    create operator public.= (leftarg = bpchar, rightarg = numeric, function = public.db2_char_eq_num);
  end if;
end $$;

-- This stand-in's own keeping: a part's 34 dlp206R fields per store as last stored, part notes, stock movements (J adjusted,
-- M received, T counted), receipt lines waiting to be posted, EDOS orders, packing slips, order suggestions and credit notes.
-- henvisning (references from a part to its new number) and reservasjon (workshop reservations) as in 12_journal_parts.sql.
create table if not exists ixnera.delefelt (delenr text, lagernr numeric, felt text[] not null, primary key (delenr, lagernr));
create table if not exists ixnera.deleinfo (delenr text primary key, info text not null);
create table if not exists ixnera.lagerbevegelse (delenr text not null, lagernr numeric not null, dato date not null default current_date,
  type char(1) not null, antall numeric not null, aarsak text not null default '');
create table if not exists ixnera.lagerinngang (delenr text not null, lagernr numeric not null, antall numeric not null,
  nettopris numeric not null default 0, bestnr text not null default '', brukerid text not null default upper(current_user));
create table if not exists ixnera.edoslinje (forhandlerid text not null, bibliotek text not null, bestnr text not null,
  dato numeric(8) not null, linjenr int not null, delenr text not null, tekst text not null default '', antall numeric not null,
  levert numeric not null default 0, pris numeric not null default 0, sendt numeric(8) not null default 0,
  mottatt boolean not null default false);
create table if not exists ixnera.pakkseddel (pakkseddelnr text not null, sekvens int not null, bestnr text not null default '',
  sortvarenr text not null default '', bestvarenr text not null default '', levvarenr text not null default '',
  tekst text not null default '', bestant numeric not null default 0, levant numeric not null default 0,
  nettopris numeric not null default 0, veilpris numeric not null default 0, lagernr text not null default '',
  selgernr text not null default '', ordrenr text not null default '', dato numeric(8) not null default 0,
  arbfil text not null default '', kjort boolean not null default false, primary key (pakkseddelnr, sekvens));
create table if not exists ixnera.bestforslag (besttype text not null, varenr text not null, lagernr numeric not null,
  merke text not null default '', levnr text not null default '', antall numeric not null default 0,
  manuell text not null default '', primary key (besttype, varenr, lagernr));
create table if not exists ixnera.kreditnota (fakturanr numeric not null, ordrenr numeric not null, kode text not null);
create table if not exists ixnera.henvisning (fra text primary key, til text not null);
create table if not exists ixnera.reservasjon (delenr text not null, regnr text not null, dato date not null, antall numeric not null,
  ordrenr numeric(7) not null);

-- Helpers: a number as the programs give it back, today as yyyymmdd, the store a call names (blank: the user's store),
-- a part's stock free of reservations, a part's stored fields, and a receipt into stock.
create or replace function ixnera.sp_tall(n numeric) returns text language sql immutable as
  $$ select replace(trim_scale(coalesce(n, 0))::text, '.', ',') $$;
create or replace function ixnera.sp_idag() returns numeric language sql stable as $$ select to_char(current_date, 'YYYYMMDD')::numeric $$;
create or replace function ixnera.sp_lager(s text) returns numeric language sql stable as $$
  select coalesce(nullif(ixnera.dtp_nr(s), 0), (select ixnera.dtp_nr(b.lagernr) from ixnera.brukere b where b.brukerid = upper(current_user)), 1) $$;
create or replace function ixnera.sp_disp(nr text, lnr numeric) returns numeric language sql stable as $$
  select coalesce((select l.lbehfv from qs36f."D.LAGER" l where l.lvnrfv = nr and l.llnrfv = lnr and l.lkodfv <> 'U'), 0)
    - coalesce((select sum(r.antall) from ixnera.reservasjon r where r.delenr = nr), 0) $$;
create or replace function ixnera.sp_felt(nr text, lnr numeric) returns text[] language sql stable as $$
  select coalesce((select d.felt from ixnera.delefelt d where d.delenr = nr and d.lagernr = lnr), array_fill(''::text, array[34])) $$;
create or replace procedure ixnera.sp_inn(nr text, lnr numeric, antall numeric) language plpgsql as $$
begin
  if not exists (select from qs36f."D.LAGER" l where l.lvnrfv = nr and l.llnrfv = lnr) then
    insert into qs36f."D.LAGER" (lvnrfv, llnrfv) values (nr, lnr);
  end if;
  update qs36f."D.LAGER" set lbehfv = lbehfv + antall, lsbdfv = ixnera.sp_idag(), lkodfv = '' where lvnrfv = nr and llnrfv = lnr;
  insert into ixnera.lagerbevegelse (delenr, lagernr, type, antall) values (nr, lnr, 'M', antall);
end $$;

-- A program of n CHAR parameters whose values are the array a that expr gives back (replacing one of that name and count).
create function pg_temp.sp_program(navn text, n int, expr text) returns void language plpgsql as $$
begin
  execute format('drop procedure if exists ixnera.%I(%s)', navn, (select string_agg('text', ',') from generate_series(1, n)));
  execute format('create procedure ixnera.%I(%s) language plpgsql as $b$ declare a text[] := array[%s]; begin a := %s; select %s into %s; end $b$',
    navn, (select string_agg('inout p' || i || ' text', ',') from generate_series(1, n) i),
    (select string_agg('coalesce(p' || i || ', '''')', ',') from generate_series(1, n) i), expr,
    (select string_agg('a[' || i || ']', ',') from generate_series(1, n) i),
    (select string_agg('p' || i, ',') from generate_series(1, n) i));
end $$;

-- dlp206R: a part's record in one store (blank: the user's store), 34 fields by position: 1 number, 2 text, 4 brand, 6 guide
-- price, 7 sales price, 8 price-change date (yymmdd, set when the sales price changes), 15 group, 22/23 workshop sales
-- channels external/internal, 24 store, 25 location, 31 cost; the rest as last stored. "01"/"02" read, "21" update,
-- "22" create (blank or known number: "51"), "23" delete the store's row; "00", or "51" when the part is not in the store.
create or replace function ixnera.sp_del(a text[]) returns text[] language plpgsql as $$
declare nr text := trim(a[1]); k text := trim(a[35]); lnr numeric := ixnera.sp_lager(a[24]); f text[] := a[1:34]; r record;
begin
  if k = '22' then
    if nr = '' or exists (select from qs36f."D.VARE" v where v.vvnrff = nr) then return a[1:34] || '51'::text; end if;
    insert into qs36f."D.VARE" (vvnrff) values (nr);
    insert into qs36f."D.LAGER" (lvnrfv, llnrfv) values (nr, lnr);
    k := '21';
  end if;
  if not exists (select from qs36f."D.LAGER" l where l.lvnrfv = nr and l.llnrfv = lnr and l.lkodfv <> 'U') then
    return a[1:34] || '51'::text;
  end if;
  if k = '23' then
    update qs36f."D.LAGER" set lkodfv = 'U' where lvnrfv = nr and llnrfv = lnr;
    return a[1:34] || '00'::text;
  elsif k = '21' then
    f[8] := case when (select v.vsprff from qs36f."D.VARE" v where v.vvnrff = nr) = ixnera.dtp_nr(f[7]) and a[35] <> '22'
      then (ixnera.sp_felt(nr, lnr))[8] else to_char(current_date, 'YYMMDD') end;
    update qs36f."D.VARE" set vtxtff = left(trim(f[2]), 30), vmrkff = left(trim(f[4]), 3), vvspff = ixnera.dtp_nr(f[6]),
      vsprff = ixnera.dtp_nr(f[7]), vgrnff = left(trim(f[15]), 5), vvkaff = left(trim(f[22]), 2), vvkiff = left(trim(f[23]), 2),
      vkodff = '' where vvnrff = nr;
    update qs36f."D.LAGER" set llplfv = left(trim(f[25]), 10), lkstfv = ixnera.dtp_nr(f[31]) where lvnrfv = nr and llnrfv = lnr;
    insert into ixnera.delefelt values (nr, lnr, f) on conflict (delenr, lagernr) do update set felt = excluded.felt;
  end if;
  f := ixnera.sp_felt(nr, lnr);
  select v.*, l.* into r from qs36f."D.VARE" v join qs36f."D.LAGER" l on l.lvnrfv = v.vvnrff and l.llnrfv = lnr where v.vvnrff = nr;
  f[1] := nr; f[2] := trim(r.vtxtff); f[4] := trim(r.vmrkff); f[6] := ixnera.sp_tall(r.vvspff); f[7] := ixnera.sp_tall(r.vsprff);
  f[15] := trim(r.vgrnff); f[22] := trim(r.vvkaff); f[23] := trim(r.vvkiff); f[24] := lpad(lnr::text, 2, '0');
  f[25] := trim(r.llplfv); f[31] := ixnera.sp_tall(r.lkstfv);
  return f || '00'::text;
end $$;
select pg_temp.sp_program('dlp206r', 35, 'ixnera.sp_del(a)');

-- dlp269R: a part's note, "01" read, "21" store.
create or replace procedure ixnera.dlp269r(inout delenr text, inout info text, inout kode text) language plpgsql as $$
begin
  if kode = '21' then
    insert into ixnera.deleinfo values (trim(dlp269r.delenr), coalesce(dlp269r.info, ''))
      on conflict on constraint deleinfo_pkey do update set info = excluded.info;
  else
    info := coalesce((select i.info from ixnera.deleinfo i where i.delenr = trim(dlp269r.delenr)), '');
  end if;
  kode := '00';
end $$;

-- dlp024R: a part's sales on invoiced part orders, of one customer or all when blank, deleted lines too when p3 is "1":
-- part, invoice date, customer, name, quantity, order, invoice, subsystem (D), line code, and the date as a number.
create or replace function ixnera.dlp024r(varenr text, kundenr text, slettede text, kode text) returns table (del text, dato text,
  kunde text, navn text, antall text, ordre text, faktura text, delsystem text, utmeldt text, tidspunkt text) language sql as $$
  select d.qvnrfv, h.pfdtfv::text, h.pknrfv::text, coalesce(r.rnvnfr, ''), ixnera.sp_tall(d.qlevfv), h.ponrfv::text,
    h.pfnrfv::text, 'D', d.qkodfv, h.pfdtfv::text
  from qs36f."D.DHDT" d join qs36f."D.DHHD" h on h.ponrfv = d.qonrfv left join qs36f."D.RESK" r on r.rktofr = h.pknrfv
  where d.qvnrfv = trim(varenr) and (trim(kundenr) = '' or h.pknrfv = ixnera.dtp_nr(kundenr))
    and (d.qkodfv <> 'U' or trim(slettede) = '1')
  order by h.pfdtfv desc, h.ponrfv $$;

-- dlp264R "21": puts a part into a kit at the sequence sent (blank: the next); "00", or "51" when the part is unknown.
create or replace procedure ixnera.dlp264r(inout pakke text, inout sekvens text, inout delenr text, inout antall text,
  inout retur text) language plpgsql as $$
declare s numeric := ixnera.dtp_nr(sekvens);
begin
  if not exists (select from qs36f."D.VARE" v where v.vvnrff = trim(delenr)) then retur := '51'; return; end if;
  if s = 0 then
    s := coalesce((select max(m.mseqfv) from qs36f."D.VARM" m where m.mfvnfv = trim(pakke)), 0) + 1;
  end if;
  delete from qs36f."D.VARM" m where m.mfvnfv = trim(pakke) and m.mseqfv = s;
  insert into qs36f."D.VARM" (mfvnfv, mseqfv, mtvnfv, mantfv) values (trim(pakke), s, trim(delenr), ixnera.dtp_nr(antall));
  sekvens := s::text;
  retur := '00';
end $$;

-- dlp028R: a kit's parts with their stock rows.
create or replace function ixnera.dlp028r(delenr text) returns table (varenr text, lagerplass text, beholdning text, lager text,
  varetekst text, antall text, sekvens text) language sql as $$
  select m.mtvnfv, coalesce(l.llplfv, ''), ixnera.sp_tall(l.lbehfv), coalesce(l.llnrfv::text, ''), coalesce(v.vtxtff, ''),
    ixnera.sp_tall(m.mantfv), m.mseqfv::text
  from qs36f."D.VARM" m left join qs36f."D.VARE" v on v.vvnrff = m.mtvnfv
    left join qs36f."D.LAGER" l on l.lvnrfv = m.mtvnfv and l.lkodfv <> 'U'
  where m.mfvnfv = trim(delenr) and m.mkodfv <> 'U' order by m.mseqfv, l.llnrfv $$;

-- dlp020R: a part and the numbers it refers on to, in order, with their stock rows (part, location, stock, store, text).
create or replace function ixnera.dlp020r(varenr text) returns table (del text, lagerplass text, beholdning text, lager text,
  tekst text) language sql as $$
  with recursive k(nr, n) as (select trim(varenr), 0 union all
    select h.til, k.n + 1 from ixnera.henvisning h join k on h.fra = k.nr where k.n < 20)
  select k.nr, coalesce(l.llplfv, ''), ixnera.sp_tall(l.lbehfv), coalesce(l.llnrfv::text, ''), coalesce(v.vtxtff, '')
  from k left join qs36f."D.VARE" v on v.vvnrff = k.nr left join qs36f."D.LAGER" l on l.lvnrfv = k.nr and l.lkodfv <> 'U'
  order by k.n, l.llnrfv $$;

-- dlp222R "01": a part (text, the user's store, the quantity asked for as sent, free stock) with the number it refers to
-- (text, store, free stock) and the one that refers on from there (text); "00", or "51" when the part is unknown.
create or replace function ixnera.sp_henv(a text[]) returns text[] language plpgsql as $$
declare nr text := trim(a[1]); lnr numeric := ixnera.sp_lager(''); n1 text; n2 text; t text;
begin
  select trim(v.vtxtff) into t from qs36f."D.VARE" v where v.vvnrff = nr;
  if not found then a[12] := '51'; return a; end if;
  a[2] := t;
  n1 := coalesce((select h.til from ixnera.henvisning h where h.fra = nr), '');
  n2 := coalesce((select h.til from ixnera.henvisning h where h.fra = n1), '');
  a[3] := lpad(lnr::text, 2, '0'); a[5] := ixnera.sp_tall(ixnera.sp_disp(nr, lnr));
  a[6] := n1; a[7] := coalesce((select trim(v.vtxtff) from qs36f."D.VARE" v where v.vvnrff = n1), '');
  a[8] := case when n1 = '' then '' else a[3] end; a[9] := case when n1 = '' then '' else ixnera.sp_tall(ixnera.sp_disp(n1, lnr)) end;
  a[10] := n2; a[11] := coalesce((select trim(v.vtxtff) from qs36f."D.VARE" v where v.vvnrff = n2), '');
  a[12] := '00';
  return a;
end $$;
select pg_temp.sp_program('dlp222r', 12, 'ixnera.sp_henv(a)');


-- dtp0391r: customer back orders still outstanding (REST), by part and/or customer (blank: all): part, store, text,
-- customer, date, order type, quantity, order, department, expected date, confirmed by.
create or replace function ixnera.dtp0391r(delenr text, kundenr text) returns table (del text, lager text, tekst text,
  kunde text, dato text, besttype text, rest text, ordrenr text, avdeling text, forventet text, bekreftet text)
language sql as $$
  select e.evnrfv, e.elnrfv::text, e.etxtfv, e.eknrfv::text, to_char(e.edatfv, 'DD.MM.YYYY'), e.ebtpfv, ixnera.sp_tall(e.erstfv),
    e.enrfv::text, e.estpfv, to_char(e.eflvfv, 'DD.MM.YYYY'), e.eflbfv
  from qs36f."D.REST" e where e.erstfv > 0 and (trim(delenr) = '' or e.evnrfv = trim(delenr))
    and (trim(kundenr) = '' or e.eknrfv = ixnera.dtp_nr(kundenr)) order by e.edatfv, e.enrfv $$;

-- dlp258R: a back order (part, customer, order): "21" stores ordered, delivered and outstanding quantities and the store,
-- "23" deletes it, "01" reads the quantities and the store; "00", or "51" when it is not there.
create or replace procedure ixnera.dlp258r(inout varenr text, inout kundenr text, inout ordrenr text, inout antbest text,
  inout antlev text, inout antrest text, inout lagernr text, inout kode text) language plpgsql as $$
declare nr text := trim(varenr); k numeric := ixnera.dtp_nr(kundenr); o numeric := ixnera.dtp_nr(ordrenr);
begin
  if kode = '21' and not exists (select from qs36f."D.REST" e where e.evnrfv = nr and e.eknrfv = k and e.enrfv = o) then
    insert into qs36f."D.REST" (evnrfv, eknrfv, enrfv, edatfv, etxtfv)
    values (nr, k, o, current_date, coalesce((select v.vtxtff from qs36f."D.VARE" v where v.vvnrff = nr), ''));
  end if;
  if kode = '21' then
    update qs36f."D.REST" set ebesfv = ixnera.dtp_nr(antbest), elevfv = ixnera.dtp_nr(antlev), erstfv = ixnera.dtp_nr(antrest),
      elnrfv = ixnera.sp_lager(lagernr) where evnrfv = nr and eknrfv = k and enrfv = o;
  elsif kode = '23' then
    delete from qs36f."D.REST" where evnrfv = nr and eknrfv = k and enrfv = o;
  else
    select ixnera.sp_tall(e.ebesfv), ixnera.sp_tall(e.elevfv), ixnera.sp_tall(e.erstfv), lpad(e.elnrfv::text, 2, '0')
    into antbest, antlev, antrest, lagernr from qs36f."D.REST" e where e.evnrfv = nr and e.eknrfv = k and e.enrfv = o;
  end if;
  kode := case when found then '00' else '51' end;
end $$;

-- dtp321r "22": moves an order's back orders to another customer; "00", "51" when the order has none, "52" when the
-- customer is not in the customer register.
create or replace procedure ixnera.dtp321r(inout ordrenr text, inout kundenr text, inout kode text) language plpgsql as $$
begin
  if not exists (select from qs36f."D.REST" e where e.enrfv = ixnera.dtp_nr(ordrenr)) then kode := '51'; return; end if;
  if not exists (select from qs36f."D.RESK" r where r.rktofr = ixnera.dtp_nr(kundenr)) then kode := '52'; return; end if;
  update qs36f."D.REST" set eknrfv = ixnera.dtp_nr(kundenr) where enrfv = ixnera.dtp_nr(ordrenr);
  kode := '00';
end $$;

-- dlp403R: parts sold out (no stock) whose stock last moved on or after the date: part, text, location, turnover group,
-- sold in the last 12, 3 and 1 months, stock, on order, customer back orders, order point, order quantity, urgency point
-- (dlp206R fields 18, 33, 34, 32), and five order proposals with quantities (none kept here).
create or replace function ixnera.dlp403r(dato text, kode text) returns table (del text, tekst text, lokalisering text,
  omsgruppe text, salg12 text, salg3 text, salg1 text, beholdning text, ibest text, rest text, bestpunkt text, bestant text,
  minpunkt text, f1 text, a1 text, f2 text, a2 text, f3 text, a3 text, f4 text, a4 text, f5 text, a5 text) language sql as $$
  select l.lvnrfv, v.vtxtff, l.llplfv, f[18],
    ixnera.sp_tall(s.m12), ixnera.sp_tall(s.m3), ixnera.sp_tall(s.m1), ixnera.sp_tall(l.lbehfv),
    ixnera.sp_tall((select sum(o.orstfv) from qs36f."D.BESTR" o where o.ovnrfv = l.lvnrfv and o.okodfv <> 'U')),
    ixnera.sp_tall((select sum(e.erstfv) from qs36f."D.REST" e where e.evnrfv = l.lvnrfv)), f[33], f[34], f[32],
    '', '', '', '', '', '', '', '', '', ''
  from qs36f."D.LAGER" l join qs36f."D.VARE" v on v.vvnrff = l.lvnrfv,
    lateral (select ixnera.sp_felt(trim(l.lvnrfv), l.llnrfv) f) x,
    lateral (select sum(d.qlevfv) filter (where h.pfdtfv >= to_char(current_date - interval '12 months', 'YYYYMMDD')::numeric) m12,
      sum(d.qlevfv) filter (where h.pfdtfv >= to_char(current_date - interval '3 months', 'YYYYMMDD')::numeric) m3,
      sum(d.qlevfv) filter (where h.pfdtfv >= to_char(current_date - interval '1 month', 'YYYYMMDD')::numeric) m1
      from qs36f."D.DHDT" d join qs36f."D.DHHD" h on h.ponrfv = d.qonrfv where d.qvnrfv = l.lvnrfv and d.qkodfv <> 'U') s
  where l.lbehfv <= 0 and l.lkodfv <> 'U' and l.lsbdfv >= to_char(ixnera.dtp_dato(dato), 'YYYYMMDD')::numeric
  order by l.lvnrfv $$;

-- dlp251R: a part in a store (blank: the user's): "21" adjusts the stock by p3 for the reason in p4; "01" (and after "21")
-- gives text, location, stock, net, guide and sales price, last order date, last movement, last count, adjusted this year,
-- sold this month and this year, back orders and reservations; "00", or "51" when the part is not in the store.
create or replace function ixnera.sp_juster(a text[]) returns text[] language plpgsql as $$
declare nr text := trim(a[1]); lnr numeric := ixnera.sp_lager(a[2]); r record; aar numeric := to_char(current_date, 'YYYY')::numeric;
begin
  select v.*, l.* into r from qs36f."D.VARE" v join qs36f."D.LAGER" l on l.lvnrfv = v.vvnrff and l.llnrfv = lnr and l.lkodfv <> 'U'
  where v.vvnrff = nr;
  if not found then a[20] := '51'; return a; end if;
  if a[20] = '21' then
    update qs36f."D.LAGER" set lbehfv = lbehfv + ixnera.dtp_nr(a[3]), lsbdfv = ixnera.sp_idag() where lvnrfv = nr and llnrfv = lnr;
    insert into ixnera.lagerbevegelse (delenr, lagernr, type, antall, aarsak) values (nr, lnr, 'J', ixnera.dtp_nr(a[3]), a[4]);
    a[20] := '00';
    return a;
  end if;
  a[2] := lpad(lnr::text, 2, '0'); a[6] := trim(r.vtxtff); a[7] := trim(r.llplfv); a[8] := ixnera.sp_tall(r.lbehfv);
  a[9] := (ixnera.sp_felt(nr, lnr))[5]; a[10] := ixnera.sp_tall(r.vvspff); a[11] := ixnera.sp_tall(r.vsprff);
  a[12] := coalesce((select max(o.odatfv)::text from qs36f."D.BESTR" o where o.ovnrfv = nr and o.okodfv <> 'U'), '0');
  a[13] := r.lsbdfv::text; a[14] := r.lsodfv::text;
  a[15] := ixnera.sp_tall((select sum(b.antall) from ixnera.lagerbevegelse b where b.delenr = nr and b.lagernr = lnr
    and b.type = 'J' and extract(year from b.dato) = aar));
  a[16:17] := (select array[ixnera.sp_tall(sum(d.qlevfv) filter (where h.pfdtfv >= to_char(current_date, 'YYYYMM01')::numeric)),
    ixnera.sp_tall(sum(d.qlevfv) filter (where h.pfdtfv >= aar * 10000))]
  from qs36f."D.DHDT" d join qs36f."D.DHHD" h on h.ponrfv = d.qonrfv where d.qvnrfv = nr and d.qkodfv <> 'U');
  a[18] := ixnera.sp_tall((select sum(e.erstfv) from qs36f."D.REST" e where e.evnrfv = nr));
  a[19] := ixnera.sp_tall((select sum(s.antall) from ixnera.reservasjon s where s.delenr = nr));
  a[20] := '00';
  return a;
end $$;
select pg_temp.sp_program('dlp251r', 20, 'ixnera.sp_juster(a)');

-- EDOS (the supplier's order system). dlp026R: the dealer's EDOS data library in p1, and as rows its orders (number, date,
-- lines) in that library. dlp027R: an order's lines (line, part, text, ordered, delivered, unit price, sent date).
create or replace procedure ixnera.dlp026r(inout bibl text, inout forhid text, inout kode text) language plpgsql as $$
begin
  bibl := coalesce(nullif(trim(bibl), ''), (select e.bibliotek from ixnera.edoslinje e where e.forhandlerid = trim(forhid) limit 1), '');
  drop table if exists reply;
  create temp table reply as select e.bestnr, e.dato::text dato, count(*)::text linjer from ixnera.edoslinje e
    where e.forhandlerid = trim(forhid) and e.bibliotek = bibl group by e.bestnr, e.dato order by e.dato, e.bestnr;
  kode := '00';
end $$;
create or replace function ixnera.dlp027r(bibl text, bestnr text, kode text) returns table (linje text, del text, tekst text,
  bestilt text, levert text, pris text, sendt text) language sql as $$
  select e.linjenr::text, e.delenr, e.tekst, ixnera.sp_tall(e.antall), ixnera.sp_tall(e.levert), ixnera.sp_tall(e.pris), e.sendt::text
  from ixnera.edoslinje e where e.bibliotek = trim(bibl) and e.bestnr = trim(dlp027r.bestnr) order by e.linjenr $$;

-- dlp260R "06": an EDOS order of the dealer, not yet received, becomes receipt lines (its delivered quantities into the
-- user's store) waiting for dlp211R; "00", or "51". dlp261R "06": the same order matched to our purchase order, whose
-- outstanding quantities it books as delivered on receipt lines waiting for dlp212R; "00", or "51" when either is missing.
create or replace procedure ixnera.dlp260r(inout edosbestnr text, inout forhandlerid text, inout kode text) language plpgsql as $$
begin
  insert into ixnera.lagerinngang (delenr, lagernr, antall, nettopris, bestnr)
  select e.delenr, ixnera.sp_lager(''), e.levert, e.pris, e.bestnr from ixnera.edoslinje e
  where e.bestnr = trim(dlp260r.edosbestnr) and e.forhandlerid = trim(dlp260r.forhandlerid) and not e.mottatt and e.levert > 0;
  kode := case when found then '00' else '51' end;
  update ixnera.edoslinje e set mottatt = true where e.bestnr = trim(dlp260r.edosbestnr) and e.forhandlerid = trim(dlp260r.forhandlerid);
end $$;
create or replace procedure ixnera.dlp261r(inout edosbestnr text, inout flexibestnr text, inout forhandlerid text, inout kode text)
language plpgsql as $$
begin
  update ixnera.edoslinje e set mottatt = true where e.bestnr = trim(dlp261r.edosbestnr) and e.forhandlerid = trim(dlp261r.forhandlerid)
    and not e.mottatt and exists (select from qs36f."D.BESTR" o where o.obnrfv = ixnera.dtp_nr(flexibestnr) and o.okodfv <> 'U');
  kode := case when found then '00' else '51' end;
  insert into ixnera.lagerinngang (delenr, lagernr, antall, bestnr) select trim(o.ovnrfv), o.olnrfv, o.orstfv, o.obnrfv::text
  from qs36f."D.BESTR" o where o.obnrfv = ixnera.dtp_nr(flexibestnr) and o.okodfv <> 'U' and o.orstfv > 0 and kode = '00';
  update qs36f."D.BESTR" set olntfv = olntfv + orstfv, orstfv = 0
  where obnrfv = ixnera.dtp_nr(flexibestnr) and okodfv <> 'U' and kode = '00';
end $$;

-- dlp211R "06": posts the user's waiting receipt lines into stock; "00", or "51" when there are none.
create or replace procedure ixnera.dlp211r(inout kode text) language plpgsql as $$
declare r record; n int := 0;
begin
  for r in delete from ixnera.lagerinngang i where i.brukerid = upper(current_user) returning * loop
    call ixnera.sp_inn(r.delenr, r.lagernr, r.antall);
    n := n + 1;
  end loop;
  kode := case when n > 0 then '00' else '51' end;
end $$;

-- dlp212R "06": posts the receipt lines that dlp209R or dlp261R left waiting for a purchase order into stock; "00", or
-- "51" when there are none.
create or replace procedure ixnera.dlp212r(inout bestnr text, inout pakkseddelnr text, inout kode text) language plpgsql as $$
declare r record; n int := 0;
begin
  for r in delete from ixnera.lagerinngang i where i.bestnr = ixnera.dtp_nr(dlp212r.bestnr)::text returning * loop
    call ixnera.sp_inn(r.delenr, r.lagernr, r.antall);
    n := n + 1;
  end loop;
  kode := case when n > 0 then '00' else '51' end;
end $$;

-- Stock count. dlp252CL "06": lays out a new count list (LTEL) of the stock rows between two locations (blank: all) with
-- at least the minimum stock, 50 lines a page; "00", or "51" when no row matches. dlp022R: the lists (number, date, lines).
-- dlp023R: a list's lines (sort "2": by part number). dlp253R "21": records a line's count (new location, blank: as it
-- was, and stock) and sets the part's stock to it; "00" with the line's values (dates yyyymmdd), or "51".
-- dlp401R: the list's stock change and the stock of all its parts, valued at cost, as text lines.
create or replace procedure ixnera.dlp252cl(inout fra text, inout til text, inout minbeh text, inout skriv text,
  inout skriver text, inout formular text, inout kode text) language plpgsql as $$
declare nr numeric := coalesce((select max(t.ttnrfv) from qs36f."D.LTEL" t), 0) + 1;
begin
  insert into qs36f."D.LTEL" (ttnrfv, tsidfv, tlinfv, tvnrfv, tlnrfv, tlplfv, tbehfv, tnlpfv, tnbhfv, tdtofv)
  select nr, (n - 1) / 50 + 1, (n - 1) % 50 + 1, x.lvnrfv, x.llnrfv, x.llplfv, x.lbehfv, x.llplfv, x.lbehfv, ixnera.sp_idag()
  from (select l.*, row_number() over (order by upper(l.llplfv), l.lvnrfv) n from qs36f."D.LAGER" l
    where l.lkodfv <> 'U' and l.lbehfv >= ixnera.dtp_nr(minbeh)
      and (trim(fra) = '' or upper(l.llplfv) >= upper(trim(fra))) and (trim(til) = '' or upper(l.llplfv) <= upper(trim(til)))) x;
  kode := case when found then '00' else '51' end;
end $$;
create or replace function ixnera.dlp022r() returns table (listenr numeric, dato text, linjer int) language sql as $$
  select t.ttnrfv, min(t.tdtofv)::text, count(*)::int from qs36f."D.LTEL" t group by t.ttnrfv order by t.ttnrfv $$;
create or replace function ixnera.dlp023r(liste text, sortering text) returns table (listenr numeric, sidenr numeric,
  linjenr numeric, varenummer text, tekst text, oppr_lagerplass text, oppr_beholdning text, endr_lagerplass text,
  endr_beholdning text, lagernr text, lagt_ut_dato text, endret_dato text) language sql as $$
  select t.ttnrfv, t.tsidfv, t.tlinfv, trim(t.tvnrfv), coalesce(trim(v.vtxtff), ''), trim(t.tlplfv), ixnera.sp_tall(t.tbehfv),
    trim(t.tnlpfv), ixnera.sp_tall(t.tnbhfv), lpad(t.tlnrfv::text, 2, '0'), t.tdtofv::text, t.tdtefv::text
  from qs36f."D.LTEL" t left join qs36f."D.VARE" v on v.vvnrff = t.tvnrfv where t.ttnrfv = ixnera.dtp_nr(liste)
  order by case when trim(sortering) = '2' then t.tvnrfv end, t.tsidfv, t.tlinfv $$;
create or replace function ixnera.sp_telling(a text[]) returns text[] language plpgsql as $$
declare r record; nr text := trim(a[2]);
begin
  update qs36f."D.LTEL" set tnlpfv = coalesce(nullif(left(trim(a[6]), 10), ''), tlplfv), tnbhfv = ixnera.dtp_nr(a[7]),
    tdtefv = ixnera.sp_idag() where ttnrfv = ixnera.dtp_nr(a[1]) and tvnrfv = nr returning * into r;
  if not found then a[11] := '51'; return a; end if;
  update qs36f."D.LAGER" set llplfv = r.tnlpfv, lbehfv = r.tnbhfv, lsodfv = r.tdtefv, lsbdfv = r.tdtefv
  where lvnrfv = nr and llnrfv = r.tlnrfv;
  insert into ixnera.lagerbevegelse (delenr, lagernr, type, antall) values (nr, r.tlnrfv, 'T', r.tnbhfv - r.tbehfv);
  return array[a[1], nr, coalesce((select trim(v.vtxtff) from qs36f."D.VARE" v where v.vvnrff = nr), ''), trim(r.tlplfv),
    ixnera.sp_tall(r.tbehfv), trim(r.tnlpfv), ixnera.sp_tall(r.tnbhfv), lpad(r.tlnrfv::text, 2, '0'),
    r.tdtofv::text, r.tdtefv::text, '00'];
end $$;
select pg_temp.sp_program('dlp253r', 11, 'ixnera.sp_telling(a)');
create or replace function ixnera.dlp401r(liste text, listetype text, kode text) returns table (linje text) language sql as $$
  select x.t from ixnera.dlp022r() d, lateral (values (1, 'Telleliste ' || d.listenr || ' av ' || d.dato),
    (2, 'Sum beholdningsendring ' || (select ixnera.sp_tall(round(coalesce(sum((t.tnbhfv - t.tbehfv) * l.lkstfv), 0), 2))
      from qs36f."D.LTEL" t join qs36f."D.LAGER" l on l.lvnrfv = t.tvnrfv and l.llnrfv = t.tlnrfv where t.ttnrfv = d.listenr)),
    (3, 'Sum beholdning alle varer ' || (select ixnera.sp_tall(round(coalesce(sum(l.lbehfv * l.lkstfv), 0), 2))
      from qs36f."D.LTEL" t join qs36f."D.LAGER" l on l.lvnrfv = t.tvnrfv and l.llnrfv = t.tlnrfv where t.ttnrfv = d.listenr))) x(n, t)
  where d.listenr = ixnera.dtp_nr(liste) order by x.n $$;
-- The count list's printouts (dlp255CL pages, dlp254CL the stock changes): the code reads nothing back.
call ixnera.dtp_gjennom('dlp255cl', 6);
call ixnera.dtp_gjennom('dlp254cl', 4);

-- Supplier orders and packing slips. dlp239R: whether net prices may change at goods receipt (the parts master
-- register's flag, J/N). dlp209R: an order line (part, order): "21" with rest code "E" sets the ordered quantity to p4,
-- otherwise takes p4 as the line's total delivered, booking what it adds to the delivered before on a receipt line waiting
-- for dlp212R (nothing when unchanged), leaving p7 outstanding under rest code "R" and nothing else, with the expected week
-- from p10; "01" (and after "21") gives text, ordered, outstanding, delivered and week; "00", or "51" without the line.
-- dlp231R "24": deletes an order; "00", or "51". dlp013R: a supplier's orders (number, date, type, lines, store).
-- dlp006R: an order's lines (18 columns).
create or replace procedure ixnera.dlp239r(inout nettopriskode text, inout kode text) language plpgsql as $$
begin
  nettopriskode := coalesce((select m.innpris_lagerinngang from ixnera.masterreg_dele m limit 1), '');
  kode := '00';
end $$;
create or replace function ixnera.sp_bestlinje(a text[]) returns text[] language plpgsql as $$
declare nr text := trim(a[1]); b numeric := ixnera.dtp_nr(a[5]); r record;
begin
  if not exists (select from qs36f."D.BESTR" o where o.ovnrfv = nr and o.obnrfv = b and o.okodfv <> 'U') then
    a[11] := '51'; return a;
  end if;
  if a[11] = '21' and trim(a[6]) = 'E' then
    update qs36f."D.BESTR" set oantfv = ixnera.dtp_nr(a[4]), orstfv = greatest(ixnera.dtp_nr(a[4]) - olntfv, 0)
    where ovnrfv = nr and obnrfv = b and okodfv <> 'U';
  elsif a[11] = '21' then
    insert into ixnera.lagerinngang (delenr, lagernr, antall, bestnr) select nr, o.olnrfv, ixnera.dtp_nr(a[4]) - o.olntfv, b::text
    from qs36f."D.BESTR" o where o.ovnrfv = nr and o.obnrfv = b and o.okodfv <> 'U' and ixnera.dtp_nr(a[4]) <> o.olntfv;
    update qs36f."D.BESTR" set olntfv = ixnera.dtp_nr(a[4]),
      orstfv = case when trim(a[6]) = 'R' then ixnera.dtp_nr(a[7]) else 0 end,
      olukfv = coalesce(nullif(ixnera.dtp_nr(a[10]), 0), olukfv) where ovnrfv = nr and obnrfv = b and okodfv <> 'U';
  end if;
  select o.*, coalesce(v.vtxtff, '') vtxtff into r from qs36f."D.BESTR" o left join qs36f."D.VARE" v on v.vvnrff = o.ovnrfv
  where o.ovnrfv = nr and o.obnrfv = b and o.okodfv <> 'U';
  return array[nr, trim(r.vtxtff), ixnera.sp_tall(r.oantfv), a[4], b::text, a[6], ixnera.sp_tall(r.orstfv), a[8],
    ixnera.sp_tall(r.olntfv), r.olukfv::text, '00'];
end $$;
select pg_temp.sp_program('dlp209r', 11, 'ixnera.sp_bestlinje(a)');
create or replace procedure ixnera.dlp231r(inout bestnr text, inout kode text) language plpgsql as $$
begin
  update qs36f."D.BESTR" set okodfv = 'U' where obnrfv = ixnera.dtp_nr(bestnr) and okodfv <> 'U';
  kode := case when found then '00' else '51' end;
end $$;
create or replace function ixnera.dlp013r(levnr text) returns table (bestnr text, dato text, besttype text, linjer text,
  lager text) language sql as $$
  select o.obnrfv::text, o.odatfv::text, o.obtpfv, count(*)::text, lpad(o.olnrfv::text, 2, '0') from qs36f."D.BESTR" o
  where o.olevfv = ixnera.dtp_nr(levnr) and o.okodfv <> 'U' group by o.obnrfv, o.odatfv, o.obtpfv, o.olnrfv order by o.obnrfv $$;
create or replace function ixnera.dlp006r(bestnr text) returns table (del text, tekst text, bestilt text, levert text, rest text,
  dato text, uke text, levnr text, lager text, besttype text, bestilling text, kode text, netto text, veil text, salgspris text,
  lagerplass text, beholdning text, restkunder text) language sql as $$
  select o.ovnrfv, coalesce(v.vtxtff, ''), ixnera.sp_tall(o.oantfv), ixnera.sp_tall(o.olntfv), ixnera.sp_tall(o.orstfv),
    o.odatfv::text, o.olukfv::text, o.olevfv::text, lpad(o.olnrfv::text, 2, '0'), o.obtpfv, o.obnrfv::text, o.okodfv,
    (ixnera.sp_felt(trim(o.ovnrfv), o.olnrfv))[5], ixnera.sp_tall(v.vvspff), ixnera.sp_tall(v.vsprff), coalesce(l.llplfv, ''),
    ixnera.sp_tall(l.lbehfv), ixnera.sp_tall((select sum(e.erstfv) from qs36f."D.REST" e where e.evnrfv = o.ovnrfv))
  from qs36f."D.BESTR" o left join qs36f."D.VARE" v on v.vvnrff = o.ovnrfv
    left join qs36f."D.LAGER" l on l.lvnrfv = o.ovnrfv and l.llnrfv = o.olnrfv
  where o.obnrfv = ixnera.dtp_nr(bestnr) and o.okodfv <> 'U' order by o.ovnrfv $$;

-- Packing slips (ixnera.pakkseddel, a line per sequence). dlp213R "22": the slip's work file (PS + number) for running it;
-- "00", or "51" when the slip is unknown or already run. dlp245R "06": prints a work file's slip; "00", or "51".
-- dlp210R: a slip line (slip, sequence): "21" stores the delivered part and quantity, net and guide price, store and
-- salesperson, "01" reads the line; "00", or "51". dlp215R "06": runs a work file's slip: the delivered quantities go into
-- stock and off the orders' outstanding; "00", or "51". dlp007R: the slips not run (number, date, lines). dlp008R: a
-- slip's lines (13 columns).
create or replace procedure ixnera.dlp213r(inout pakkseddelnr text, inout arbfil text, inout kode text) language plpgsql as $$
begin
  update ixnera.pakkseddel p set arbfil = 'PS' || lpad(trim(dlp213r.pakkseddelnr), 8, '0')
  where p.pakkseddelnr = trim(dlp213r.pakkseddelnr) and not p.kjort;
  if found then
    arbfil := 'PS' || lpad(trim(pakkseddelnr), 8, '0');
    kode := '00';
  else
    kode := '51';
  end if;
end $$;
create or replace procedure ixnera.dlp245r(inout arbfil text, inout kode text) language plpgsql as $$
begin
  kode := case when exists (select from ixnera.pakkseddel p where p.arbfil = trim(dlp245r.arbfil) and trim(dlp245r.arbfil) <> '')
    then '00' else '51' end;
end $$;
create or replace function ixnera.sp_pslinje(a text[]) returns text[] language plpgsql as $$
declare r ixnera.pakkseddel;
begin
  if a[14] = '21' then
    update ixnera.pakkseddel p set levvarenr = trim(a[6]), levant = ixnera.dtp_nr(a[9]), nettopris = ixnera.dtp_nr(a[10]),
      veilpris = ixnera.dtp_nr(a[11]), lagernr = trim(a[12]), selgernr = trim(a[13])
    where p.pakkseddelnr = trim(a[1]) and p.sekvens = ixnera.dtp_nr(a[5]);
  end if;
  select * into r from ixnera.pakkseddel p where p.pakkseddelnr = trim(a[1]) and p.sekvens = ixnera.dtp_nr(a[5]);
  if not found then a[14] := '51'; return a; end if;
  return array[r.pakkseddelnr, r.bestnr, r.sortvarenr, r.bestvarenr, r.sekvens::text, r.levvarenr, r.tekst,
    ixnera.sp_tall(r.bestant), ixnera.sp_tall(r.levant), ixnera.sp_tall(r.nettopris), ixnera.sp_tall(r.veilpris), r.lagernr,
    r.selgernr, '00'];
end $$;
select pg_temp.sp_program('dlp210r', 14, 'ixnera.sp_pslinje(a)');
create or replace procedure ixnera.dlp215r(inout arbfil text, inout retur text) language plpgsql as $$
declare r record; n int := 0;
begin
  for r in update ixnera.pakkseddel p set kjort = true where p.arbfil = trim(dlp215r.arbfil) and trim(dlp215r.arbfil) <> ''
      and not p.kjort returning * loop
    call ixnera.sp_inn(r.levvarenr, ixnera.sp_lager(r.lagernr), r.levant);
    update qs36f."D.BESTR" set olntfv = olntfv + r.levant, orstfv = greatest(orstfv - r.levant, 0)
    where obnrfv = ixnera.dtp_nr(r.bestnr) and ovnrfv = r.bestvarenr and okodfv <> 'U';
    n := n + 1;
  end loop;
  retur := case when n > 0 then '00' else '51' end;
end $$;
create or replace function ixnera.dlp007r() returns table (pakkseddelnr text, dato text, linjer text) language sql as $$
  select p.pakkseddelnr, min(p.dato)::text, count(*)::text from ixnera.pakkseddel p where not p.kjort
  group by p.pakkseddelnr order by p.pakkseddelnr $$;
create or replace function ixnera.dlp008r(pnr text) returns table (bestvarenr text, levvarenr text, tekst text, bestant text,
  levant text, bestnr text, netto text, veil text, pakkseddel text, ordrenr text, sortvarenr text, sekvens text, bestvnr text)
language sql as $$
  select p.bestvarenr, p.levvarenr, p.tekst, ixnera.sp_tall(p.bestant), ixnera.sp_tall(p.levant), p.bestnr,
    ixnera.sp_tall(p.nettopris), ixnera.sp_tall(p.veilpris), p.pakkseddelnr, p.ordrenr, p.sortvarenr, p.sekvens::text, p.bestvarenr
  from ixnera.pakkseddel p where p.pakkseddelnr = trim(pnr) order by p.sekvens $$;

-- dlp208R: a manual receipt line: "21" puts the quantity of the part into the store (blank: the user's) on the user's
-- waiting lines for dlp211R; "01" (and after "21") gives text, location, net, guide and sales price and stock; "00", or
-- "51" when the part is unknown.
create or replace function ixnera.sp_manuell(a text[]) returns text[] language plpgsql as $$
declare nr text := trim(a[1]); lnr numeric := ixnera.sp_lager(a[16]); r record;
begin
  select v.vtxtff, v.vvspff, v.vsprff, l.llplfv, l.lbehfv into r from qs36f."D.VARE" v
    left join qs36f."D.LAGER" l on l.lvnrfv = v.vvnrff and l.llnrfv = lnr where v.vvnrff = nr;
  if not found then a[18] := '51'; return a; end if;
  if a[18] = '21' then
    insert into ixnera.lagerinngang (delenr, lagernr, antall, nettopris, bestnr)
    values (nr, lnr, ixnera.dtp_nr(a[3]), ixnera.dtp_nr(a[12]), trim(a[5]));
  end if;
  a[2] := trim(r.vtxtff); a[11] := coalesce(trim(r.llplfv), '');
  a[12] := coalesce(nullif(trim(a[12]), ''), (ixnera.sp_felt(nr, lnr))[5]);
  a[13] := ixnera.sp_tall(r.vvspff); a[14] := ixnera.sp_tall(r.vsprff); a[15] := ixnera.sp_tall(r.lbehfv);
  a[16] := lpad(lnr::text, 2, '0'); a[18] := '00';
  return a;
end $$;
select pg_temp.sp_program('dlp208r', 18, 'ixnera.sp_manuell(a)');

-- Order suggestions (ixnera.bestforslag, per order type, part and store). dlp018R: the batches (brand, order type, lines).
-- dlp228R: a batch (brand, order type): "01" "00" when it has lines, else "51"; "06" makes them a purchase order (BESTR)
-- and clears them. dlp249R "21": moves a part's suggestion to another order type; "00", or "51". dlp229R (sort order):
-- the code reads nothing back. dlp015R: the suggestions by order type, brand, supplier and store (blank: all), 15 columns.
-- dlp225R: "06" suggests, for each stock row below its order point (dlp206R field 33) counting what is on order, the
-- order quantity (field 34, else up to the point) of the part's supplier (field 26; only suppliers sent in p1-p10 when
-- any is) under its order code (field 28, blank "N"), and notes the run as routine DLP503 for dap002r; "00".
-- dlp223R: a suggestion line (order type, part, quantity, store): "22" adds (part unknown or line there: "51"), "21"
-- changes the quantity, "23" deletes; "00", or "51". dlp224R: a suggestion's assessment as text: "05" the order
-- parameters, otherwise the assessment screen (part at 45, store 61, text 129, order code 272, cost 305, supplier 354,
-- brand 387, product group 469).
create or replace function ixnera.dlp018r() returns table (merke text, besttype text, linjer text) language sql as $$
  select f.merke, f.besttype, count(*)::text from ixnera.bestforslag f group by f.merke, f.besttype order by f.merke, f.besttype $$;
create or replace procedure ixnera.dlp228r(inout maate text, inout merke text, inout besttype text, inout utskrift text,
  inout formular text, inout skriver text, inout kode text) language plpgsql as $$
declare b numeric := coalesce((select max(o.obnrfv) from qs36f."D.BESTR" o), 0) + 1;
begin
  if not exists (select from ixnera.bestforslag f where f.merke = trim(dlp228r.merke) and f.besttype = trim(dlp228r.besttype)) then
    kode := '51'; return;
  end if;
  if kode = '06' then
    insert into qs36f."D.BESTR" (ovnrfv, obnrfv, obtpfv, odatfv, oantfv, orstfv, olevfv, olnrfv)
    select f.varenr, b, f.besttype, ixnera.sp_idag(), f.antall, f.antall, ixnera.dtp_nr(f.levnr), f.lagernr
    from ixnera.bestforslag f where f.merke = trim(dlp228r.merke) and f.besttype = trim(dlp228r.besttype);
    delete from ixnera.bestforslag f where f.merke = trim(dlp228r.merke) and f.besttype = trim(dlp228r.besttype);
  end if;
  kode := '00';
end $$;
create or replace procedure ixnera.dlp249r(inout btype text, inout delenr text, inout ny_btype text, inout lagernr text,
  inout kode text) language plpgsql as $$
begin
  update ixnera.bestforslag f set besttype = trim(ny_btype) where f.besttype = trim(btype) and f.varenr = trim(delenr)
    and f.lagernr = ixnera.sp_lager(dlp249r.lagernr);
  kode := case when found then '00' else '51' end;
end $$;
call ixnera.dtp_gjennom('dlp229r', 2);
create or replace function ixnera.dlp015r(bk text, merke text, levnr text, lagernr text) returns table (merkekode text,
  varenr text, tekst text, bestkode text, omsgruppe text, restnotert text, reservert text, beholdning text, antall text,
  besttype text, lev text, lager text, salg12 text, ibest text, manuell text) language sql as $$
  select f.merke, f.varenr, coalesce(v.vtxtff, ''), x.f[28], x.f[18],
    ixnera.sp_tall((select sum(e.erstfv) from qs36f."D.REST" e where e.evnrfv = f.varenr)),
    ixnera.sp_tall((select sum(r.antall) from ixnera.reservasjon r where r.delenr = f.varenr)), ixnera.sp_tall(l.lbehfv),
    ixnera.sp_tall(f.antall), f.besttype, f.levnr, lpad(f.lagernr::text, 2, '0'),
    ixnera.sp_tall((select sum(d.qlevfv) from qs36f."D.DHDT" d join qs36f."D.DHHD" h on h.ponrfv = d.qonrfv
      where d.qvnrfv = f.varenr and d.qkodfv <> 'U' and h.pfdtfv >= to_char(current_date - interval '12 months', 'YYYYMMDD')::numeric)),
    ixnera.sp_tall((select sum(o.orstfv) from qs36f."D.BESTR" o where o.ovnrfv = f.varenr and o.okodfv <> 'U')), f.manuell
  from ixnera.bestforslag f left join qs36f."D.VARE" v on v.vvnrff = f.varenr
    left join qs36f."D.LAGER" l on l.lvnrfv = f.varenr and l.llnrfv = f.lagernr, lateral (select ixnera.sp_felt(f.varenr, f.lagernr) f) x
  where (trim(bk) = '' or f.besttype = trim(bk)) and (trim(dlp015r.merke) = '' or f.merke = trim(dlp015r.merke))
    and (trim(dlp015r.levnr) = '' or f.levnr = trim(dlp015r.levnr))
    and (trim(dlp015r.lagernr) = '' or f.lagernr = ixnera.dtp_nr(dlp015r.lagernr))
  order by f.merke, f.varenr $$;
create or replace function ixnera.sp_forslag(a text[]) returns text[] language plpgsql as $$
declare lev text[] := array_remove(array(select trim(x) from unnest(a[1:10]) x), '');
begin
  if a[13] = '06' then
    insert into ixnera.bestforslag (besttype, varenr, lagernr, merke, levnr, antall)
    select coalesce(nullif(x.f[28], ''), 'N'), trim(l.lvnrfv), l.llnrfv, trim(v.vmrkff), x.f[26],
      greatest(coalesce(nullif(ixnera.dtp_nr(x.f[34]), 0), ixnera.dtp_nr(x.f[33]) - l.lbehfv - x.ibest), 1)
    from qs36f."D.LAGER" l join qs36f."D.VARE" v on v.vvnrff = l.lvnrfv,
      lateral (select ixnera.sp_felt(trim(l.lvnrfv), l.llnrfv) f, coalesce((select sum(o.orstfv) from qs36f."D.BESTR" o
        where o.ovnrfv = l.lvnrfv and o.olnrfv = l.llnrfv and o.okodfv <> 'U'), 0) ibest) x
    where l.lkodfv <> 'U' and ixnera.dtp_nr(x.f[33]) > 0 and l.lbehfv + x.ibest < ixnera.dtp_nr(x.f[33])
      and (cardinality(lev) = 0 or x.f[26] = any(lev))
    on conflict (besttype, varenr, lagernr) do update set antall = excluded.antall, levnr = excluded.levnr;
    delete from ixnera.rutinestatus r where r.rutine = 'DLP503';
    insert into ixnera.rutinestatus (rutine, bibliotek, prefiks, tekst, datostartet, klokkenstartet, datoferdig, klokkenferdig,
      brukerid, status)
    select 'DLP503', s.lib_qs36f, s.prefix_qs36f, 'Bestillingsforslag', current_date, localtime(0), current_date, localtime(0),
      upper(current_user), 'Fullført' from ixnera.sysrec s;
  end if;
  a[13] := '00';
  return a;
end $$;
select pg_temp.sp_program('dlp225r', 13, 'ixnera.sp_forslag(a)');
create or replace procedure ixnera.dlp223r(inout besttype text, inout varenr text, inout bestant text, inout lagernr text,
  inout kode text) language plpgsql as $$
declare nr text := trim(varenr); lnr numeric := ixnera.sp_lager(lagernr); t text := trim(besttype);
begin
  if kode = '22' then
    insert into ixnera.bestforslag (besttype, varenr, lagernr, merke, levnr, antall, manuell)
    select t, nr, lnr, trim(v.vmrkff), (ixnera.sp_felt(nr, lnr))[26], ixnera.dtp_nr(bestant), 'M' from qs36f."D.VARE" v
    where v.vvnrff = nr on conflict do nothing;
  elsif kode = '21' then
    update ixnera.bestforslag f set antall = ixnera.dtp_nr(bestant), manuell = 'M' where f.besttype = t and f.varenr = nr and f.lagernr = lnr;
  else
    delete from ixnera.bestforslag f where f.besttype = t and f.varenr = nr and f.lagernr = lnr;
  end if;
  kode := case when found then '00' else '51' end;
end $$;
create or replace function ixnera.dlp224r(varenr text, lagernr text, kode text) returns table (linje text) language sql as $$
  select unnest(case when trim(kode) = '05' then
      array['Bestillingspunkt: ' || x.f[33], 'Bestillingsantall: ' || x.f[34], 'Hastepunkt: ' || x.f[32]]
    else array[rpad('Bestillingsvurdering', 36) || rpad('Delenr:', 9) || rpad(trim(varenr), 15) || ' '
      || rpad(lpad(x.lnr::text, 2, '0'), 2) || rpad(' Tekst:', 66) || rpad(coalesce(v.vtxtff, ''), 34)
      || rpad(' Bestillingskode:', 109) || rpad(x.f[28], 1) || rpad(' Kostpris:', 32) || rpad(ixnera.sp_tall(l.lkstfv), 4)
      || rpad(' Leverandør:', 45) || rpad(x.f[26], 7) || rpad(' Merke:', 26) || rpad(coalesce(v.vmrkff, ''), 4)
      || rpad(' Produktgruppe:', 78) || rpad(x.f[11], 20)] end)
  from (select ixnera.sp_lager(lagernr) lnr) y, lateral (select y.lnr, ixnera.sp_felt(trim(varenr), y.lnr) f) x
    left join qs36f."D.VARE" v on v.vvnrff = trim(varenr) left join qs36f."D.LAGER" l on l.lvnrfv = trim(varenr) and l.llnrfv = x.lnr $$;

-- Part invoices. dlp259R: the credit notes' orders of an invoice (invoice, order). dlp246R "06": a credit note (E printed,
-- C not) of an invoiced part order, as a new order number; "00", or "51" when no part order has that invoice number.
-- dlp247R "06": an invoice copy; "00", or "51".
create or replace function ixnera.dlp259r(fakturanr text, kode text) returns table (faktura text, ordrenr text) language sql as $$
  select k.fakturanr::text, k.ordrenr::text from ixnera.kreditnota k where k.fakturanr = ixnera.dtp_nr(dlp259r.fakturanr)
  order by k.ordrenr $$;
create or replace procedure ixnera.dlp246r(inout fakturanr text, inout kreditnotakode text, inout returkode text) language plpgsql as $$
declare f numeric := ixnera.dtp_nr(fakturanr);
begin
  if f = 0 or not exists (select from qs36f."D.DHHD" h where h.pfnrfv = f) then returkode := '51'; return; end if;
  insert into ixnera.kreditnota select f, greatest((select max(h.ponrfv) from qs36f."D.DHHD" h),
    (select max(k.ordrenr) from ixnera.kreditnota k)) + 1, trim(kreditnotakode);
  returkode := '00';
end $$;
create or replace procedure ixnera.dlp247r(inout fakturanr text, inout returkode text) language plpgsql as $$
begin
  returkode := case when ixnera.dtp_nr(fakturanr) > 0 and exists (select from qs36f."D.DHHD" h
    where h.pfnrfv = ixnera.dtp_nr(fakturanr)) then '00' else '51' end;
end $$;
\o
