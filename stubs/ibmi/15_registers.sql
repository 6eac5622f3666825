-- Stand-in for the IBM i's code registers, employees, operation codes, company data and car-admin settings: tables and programs.
set client_min_messages = warning;

-- DB2 for i turns a number into text where LIKE takes one, and compares a number with text as numbers.
create or replace function public.db2_num_like(numeric, text) returns boolean language sql immutable as 'select $1::text like $2';
create or replace function public.db2_num_eq(numeric, text) returns boolean language sql immutable as 'select $1 = trim($2)::numeric';
do $$ begin
  if not exists (select from pg_operator where oprname = '~~' and oprleft = 'numeric'::regtype and oprright = 'text'::regtype) then
    create operator public.~~ (leftarg = numeric, rightarg = text, function = public.db2_num_like);
  end if;
  if not exists (select from pg_operator where oprname = '=' and oprleft = 'numeric'::regtype and oprright = 'text'::regtype) then
    create operator public.= (leftarg = numeric, rightarg = text, function = public.db2_num_eq);
  end if;
end $$;

-- The code register (types: 99 sales access and password, DA licence data, D warehouses, K payment terms,
-- H E F C O sales-data lists, M B colours, A car models, AA staff and salespeople, HV, J brands, P leasing codes).
create table if not exists qs36f."D.BKOD" (xtypfb char(2) not null default '');
alter table qs36f."D.BKOD" add column if not exists xkeyfb char(15) not null default '',
  add column if not exists xtxtfb char(30) not null default '', add column if not exists xkodfb char(1) not null default '';

-- Operation codes, read by position: the columns in the order of Operasjonskode.Lagre's insert.
create table if not exists qs36f."D.GOPR" (okodfg char(1) not null default '', omrkfg char(15) not null default '',
  oopkfg char(10) not null default '', omkdfg char(15) not null default '', okfkfg numeric(5,2) not null default 0,
  osknfg char(2) not null default '', otidfg char(7) not null default '', otxtfg char(40) not null default '',
  ovkdfg numeric(1) not null default 0, omtkfg numeric(1) not null default 0, ockdfg char(1) not null default '',
  oid1fg char(1) not null default '', osorfg char(2) not null default '', ortdfg numeric(3) not null default 0,
  ofprfg char(11) not null default '', otprfg char(11) not null default '', ottkfg char(15) not null default '',
  oid2fg char(1) not null default '', osnwfg numeric(5) not null default 0, okatfg char(10) not null default '');
create table if not exists ixnera.mvakode (kode char(1) primary key, tekst char(30) not null default '');

-- Time-registration staff (DTIA001) and departments (DTIX001 type 02); the employee sort order is this
-- stand-in's own keeping.
create table if not exists tidrdta.dtia001 (aansft numeric(5) not null default 0);
alter table tidrdta.dtia001 add column if not exists anvnft char(30) not null default '',
  add column if not exists aavdft numeric(3) not null default 0, add column if not exists akodft char(1) not null default '';
create table if not exists tidrdta.dtix001 (xtypft char(2) not null default '');
alter table tidrdta.dtix001 add column if not exists xkeyft char(10) not null default '',
  add column if not exists xtxtft char(30) not null default '';
create table if not exists ixnera.ansattsort (aansft numeric(5) primary key, sortering numeric(5) not null default 0);

-- Pick lists behind the programs, the hourly rates (U = dtp044r, I = dtp069r) and the suppliers.
create table if not exists ixnera.jobbtype (kode char(2) primary key, tekst char(30) not null default '');
create table if not exists ixnera.salgskanal (kode char(2) primary key, tekst char(30) not null default '',
  mva char(1) not null default '', fakttype char(2) not null default '');
create table if not exists ixnera.fakturalayout (kode char(2) primary key, tekst char(30) not null default '',
  salgskanal char(2) not null default '', momskode char(1) not null default '');
create table if not exists ixnera.servicekode (kode char(3) not null default '', tekst char(40) not null default '');
create table if not exists ixnera.servicetabell (kode char(3) not null default '', navn char(30) not null default '');
create table if not exists ixnera.leverandor (nr numeric(5) primary key, navn char(30) not null default '');
create table if not exists ixnera.timepris (liste char(1) primary key, p numeric(9,2) not null default 0,
  v numeric(9,2) not null default 0, l numeric(9,2) not null default 0, a numeric(9,2) not null default 0,
  t numeric(9,2) not null default 0, r numeric(9,2) not null default 0);

-- Company data: the letterhead per data prefix, the master registers, the company's e-mail, web site and
-- address lines (dtp297R), the stock interest rate, the customers' VAT codes and the report column settings (dbp2171r).
create table if not exists ixnera.firmaopplysning (prefiks char(1) primary key, firmanavn char(30) not null default '',
  firmaadresse1 char(30) not null default '', firmaadresse2 char(30) not null default '',
  firmapostadresse char(30) not null default '', firmatelefon char(15) not null default '',
  firmafax char(15) not null default '', firmabankgiro char(15) not null default '',
  aksjekapitaltekst char(20) not null default '', aksjekapitalbelop char(15) not null default '',
  heravinnbetalttekst char(20) not null default '', heravinnbetaltbelop char(15) not null default '',
  selskapsformledetekst char(20) not null default '', selskapsformtekst char(30) not null default '',
  foretaksnummerledetekst char(20) not null default '', foretaksnummer char(15) not null default '',
  hovedkontorledetekst char(20) not null default '', hovedkontornavn char(30) not null default '',
  hovedkontoradresse1 char(30) not null default '', hovedkontoradresse2 char(30) not null default '',
  hovedkontorpostadresse char(30) not null default '', underavvikling char(1) not null default '');
create table if not exists ixnera.masterreg_dele (firmakode char(2) not null default '', okonomisystemkode char(2) not null default '',
  selektering_salgskanal char(1) not null default '', salgskanalkode char(2) not null default '',
  lagerjusteringskode char(2) not null default '', pakkseddel_sletting char(1) not null default '',
  familiegrupper char(1) not null default '', innpris_lagerinngang char(1) not null default '',
  prefix_miljoavgift char(3) not null default '', kundepostering_kontant char(1) not null default '',
  pakkseddel_lagerinngang char(1) not null default '', ekstra_delerabatt char(1) not null default '');
create table if not exists ixnera.masterreg_bil (firmakode char(2) not null default '', okonomisystemkode char(2) not null default '',
  antkopier_faktura char(2) not null default '', antkopier_innbytte char(2) not null default '', kidkode char(2) not null default '');
create table if not exists ixnera.masterreg_verksted (firmakode char(2) not null default '',
  okonomisystemkode char(2) not null default '', selektering_salgskanal char(1) not null default '',
  standard_layoutkode char(2) not null default '', tidbehandlingskode_op char(1) not null default '',
  salgskanalkode char(2) not null default '', tidregistrering char(1) not null default '',
  operasjonsbehandlingskode char(1) not null default '', fastprissystemkode char(1) not null default '',
  tidlinjer_ma_tastes char(1) not null default '', utskrift_sletting char(1) not null default '',
  antall_belopslinjer char(1) not null default '', ekstra_delerabatt char(1) not null default '',
  ikke_regnr_faktura char(1) not null default '', kid_kreditfaktura char(1) not null default '');
create table if not exists ixnera.firmaadresse (epost text not null, hjemmeside text not null, adr1 text not null,
  adr2 text not null);
create table if not exists ixnera.lagerrente (sats char(6) not null default '');
create table if not exists ixnera.kundemva (kundenr numeric(6) primary key, vatkode char(20) not null default '');
create table if not exists ixnera.rapportkolonne (rapportkode char(6) not null, kolonne char(2) not null,
  prosentsats char(5) not null default '', histkode char(40) not null default '', belopbeh char(20) not null default '',
  primary key (rapportkode, kolonne));

-- Car-admin: re-registration fee groups and brackets, car models, customers (for the internal-customer join).
create table if not exists dagvdta.omreggrp (aarfra numeric(4) not null default 0);
alter table dagvdta.omreggrp add column if not exists aartil numeric(4) not null default 0,
  add column if not exists grp char(1) not null default '';
create table if not exists dagvdta.omregsats (omregtype char(1) not null default '');
alter table dagvdta.omregsats add column if not exists betfra numeric(5) not null default 0,
  add column if not exists bettil numeric(5) not null default 0, add column if not exists avg numeric(7) not null default 0,
  add column if not exists avg2 numeric(7) not null default 0, add column if not exists avg3 numeric(7) not null default 0,
  add column if not exists avg4 numeric(7) not null default 0, add column if not exists avg5 numeric(7) not null default 0;
create table if not exists dagvdta.autmodreg (modid integer not null default 0, modmkod char(15) not null default '');
alter table dagvdta.autmodreg add column if not exists modnybil char(1) not null default '',
  add column if not exists modbtp char(2) not null default '', add column if not exists modkode char(5) not null default '',
  add column if not exists modtekst char(30) not null default '', add column if not exists modmrk numeric(5) not null default 0;
create table if not exists qs36f."D.RESK" (rktofr numeric(6) not null default 0);
alter table qs36f."D.RESK" add column if not exists rnvnfr char(30) not null default '';

-- A number sent as text (blank = 0).
create or replace function ixnera.reg_nr(s text) returns numeric language sql immutable as
  $$select coalesce(nullif(trim(coalesce(s, '')), ''), '0')::numeric$$;

-- Pick lists: code and text, in code order.
create or replace function ixnera.dtp014r() returns table (kode char(10), tekst char(30)) language sql as
  $$select xkeyft, xtxtft from tidrdta.dtix001 where xtypft = '02' order by xkeyft$$;
create or replace function ixnera.dtp013r() returns table (kode char(2), tekst char(30)) language sql as
  $$select kode, tekst from ixnera.jobbtype order by kode$$;
create or replace function ixnera.dtp012r() returns table (kode char(2), tekst char(30), mva char(1), fakttype char(2))
  language sql as $$select kode, tekst, mva, fakttype from ixnera.salgskanal order by kode$$;
create or replace function ixnera.dtp011r() returns table (kode char(2), tekst char(30)) language sql as
  $$select kode, tekst from ixnera.fakturalayout order by kode$$;
create or replace function ixnera.dtp010r() returns table (kode char(15), tekst char(30)) language sql as
  $$select xkeyfb, xtxtfb from qs36f."D.BKOD" where xtypfb = 'O' order by xkeyfb$$;
create or replace function ixnera.dtp009r() returns table (nr char(15), navn char(30)) language sql as
  $$select xkeyfb, xtxtfb from qs36f."D.BKOD" where xtypfb = 'AA' order by xkeyfb$$;
create or replace function ixnera.dbp015r() returns table (kode char(15), tekst char(30)) language sql as
  $$select xkeyfb, xtxtfb from qs36f."D.BKOD" where xtypfb = 'P' order by xkeyfb$$;
create or replace function ixnera.dlp017r() returns table (nr numeric, navn char(30)) language sql as
  $$select nr, navn from ixnera.leverandor order by nr$$;
create or replace function ixnera.dlp011r() returns table (merke char(15)) language sql as
  $$select xkeyfb from qs36f."D.BKOD" where xtypfb = 'J' order by xkeyfb$$;

-- dtp275r: the invoice layout's sales channel and VAT code; the reply code (00, 51 no such layout) in p4.
create or replace procedure ixnera.dtp275r(inout layout text, inout salgskanal text, inout momskode text, inout retur text)
language plpgsql as $$
begin
  select f.salgskanal, f.momskode into salgskanal, momskode from ixnera.fakturalayout f where f.kode = trim(layout);
  retur := case when found then '00' else '51' end;
end $$;

-- dtp044r (sales) and dtp069r (internal): the hourly rates P, V, L, A, T, R.
create or replace function ixnera.dtp044r() returns table (p numeric, v numeric, l numeric, a numeric, t numeric, r numeric)
  language sql as $$select p, v, l, a, t, r from ixnera.timepris where liste = 'U'$$;
create or replace function ixnera.dtp069r() returns table (p numeric, v numeric, l numeric, a numeric, t numeric, r numeric)
  language sql as $$select p, v, l, a, t, r from ixnera.timepris where liste = 'I'$$;

-- Employees: dtp0011r lists id, name, department, code and sort key in sort order.
create or replace function ixnera.dtp0011r() returns table (id text, navn text, avdeling text, kode text, sortering text)
language sql as $$
  select trim(a.aansft::text), a.anvnft::text, a.aavdft::text, a.akodft::text, coalesce(s.sortering::text, '')
  from tidrdta.dtia001 a left join ixnera.ansattsort s on s.aansft = ixnera.reg_nr(a.aansft::text)
  order by s.sortering nulls last, ixnera.reg_nr(a.aansft::text) $$;

-- dtp240r: 22 adds (52 when the number exists), 21 updates, 23 deletes (51 when it does not); 00 when done.
create or replace procedure ixnera.dtp240r(inout ansattnr text, inout navn text, inout avdeling text, inout status text,
  inout kode text) language plpgsql as $$
declare nr numeric := ixnera.reg_nr(ansattnr); finnes boolean;
begin
  finnes := exists (select from tidrdta.dtia001 where ixnera.reg_nr(aansft::text) = nr);
  if kode = '22' and finnes then kode := '52'; return; end if;
  if kode in ('21', '23') and not finnes then kode := '51'; return; end if;
  if kode = '22' then
    insert into tidrdta.dtia001 (aansft, anvnft, aavdft, akodft)
    values (nr, coalesce(navn, ''), ixnera.reg_nr(avdeling), coalesce(status, ''));
  elsif kode = '21' then
    update tidrdta.dtia001 set anvnft = coalesce(navn, ''), aavdft = ixnera.reg_nr(avdeling), akodft = coalesce(status, '')
    where ixnera.reg_nr(aansft::text) = nr;
  elsif kode = '23' then
    delete from tidrdta.dtia001 where ixnera.reg_nr(aansft::text) = nr;
    delete from ixnera.ansattsort where aansft = nr;
  else kode := '99'; return;
  end if;
  kode := '00';
end $$;

-- dtp242r: sets an employee's sort key (51 when there is no such employee).
create or replace procedure ixnera.dtp242r(inout ansattnr text, inout sort text, inout kode text) language plpgsql as $$
begin
  if not exists (select from tidrdta.dtia001 where ixnera.reg_nr(aansft::text) = ixnera.reg_nr(ansattnr)) then kode := '51'; return; end if;
  insert into ixnera.ansattsort values (ixnera.reg_nr(ansattnr), ixnera.reg_nr(sort))
  on conflict (aansft) do update set sortering = excluded.sortering;
  kode := '00';
end $$;

-- dtp2421r: numbers every employee's sort key 10, 20, 30 ... in the present order.
create or replace procedure ixnera.dtp2421r() language sql as $$
  insert into ixnera.ansattsort (aansft, sortering)
  select n, 10 * row_number() over (order by s.sortering nulls last, n)
  from (select ixnera.reg_nr(aansft::text) n from tidrdta.dtia001) a left join ixnera.ansattsort s on s.aansft = a.n
  on conflict (aansft) do update set sortering = excluded.sortering $$;

-- dtp043r: the operation codes of a brand and model (brand, code, model, text, VAT code, VAT text).
create or replace function ixnera.dtp043r(merkekode text, modellkode text)
returns table (merke char(15), kode char(10), modell char(15), tekst char(40), mvakode char(1), mvatekst char(30))
language sql as $$
  select g.omrkfg, g.oopkfg, g.omkdfg, g.otxtfg, g.oid1fg, coalesce(m.tekst, '')
  from qs36f."D.GOPR" g left join ixnera.mvakode m on m.kode = g.oid1fg
  where g.okodfg <> 'U' and g.omrkfg = coalesce(merkekode, '') and g.omkdfg = coalesce(modellkode, '')
  order by g.osnwfg, g.oopkfg $$;

-- DAP2021r: the letterhead of a data prefix; DAP202r: of the system's own prefix. Reply 00, or 51 with no row.
create or replace procedure ixnera.dap2021r(inout p1 text, inout p2 text, inout p3 text, inout p4 text, inout p5 text,
  inout p6 text, inout p7 text, inout p8 text, inout p9 text, inout p10 text, inout p11 text, inout p12 text,
  inout p13 text, inout p14 text, inout p15 text, inout p16 text, inout p17 text, inout p18 text, inout p19 text,
  inout p20 text, inout p21 text, inout kode text, inout prefiks text) language plpgsql as $$
begin
  select f.firmanavn, f.firmaadresse1, f.firmaadresse2, f.firmapostadresse, f.firmatelefon, f.firmafax, f.firmabankgiro,
    f.aksjekapitaltekst, f.aksjekapitalbelop, f.heravinnbetalttekst, f.heravinnbetaltbelop, f.selskapsformledetekst,
    f.selskapsformtekst, f.foretaksnummerledetekst, f.foretaksnummer, f.hovedkontorledetekst, f.hovedkontornavn,
    f.hovedkontoradresse1, f.hovedkontoradresse2, f.hovedkontorpostadresse, f.underavvikling
  into p1, p2, p3, p4, p5, p6, p7, p8, p9, p10, p11, p12, p13, p14, p15, p16, p17, p18, p19, p20, p21
  from ixnera.firmaopplysning f where f.prefiks = trim(dap2021r.prefiks);
  kode := case when found then '00' else '51' end;
end $$;
create or replace procedure ixnera.dap202r(inout p1 text, inout p2 text, inout p3 text, inout p4 text, inout p5 text,
  inout p6 text, inout p7 text, inout p8 text, inout p9 text, inout p10 text, inout p11 text, inout p12 text,
  inout p13 text, inout p14 text, inout p15 text, inout p16 text, inout p17 text, inout p18 text, inout p19 text,
  inout p20 text, inout p21 text, inout kode text) language plpgsql as $$
declare pfx text := (select prefix_qs36f from ixnera.sysrec);
begin
  call ixnera.dap2021r(p1, p2, p3, p4, p5, p6, p7, p8, p9, p10, p11, p12, p13, p14, p15, p16, p17, p18, p19, p20, p21, kode, pfx);
end $$;

-- dtp329r: a customer's VAT code (51 when it has none).
create or replace procedure ixnera.dtp329r(inout kundenr text, inout vatkode text, inout kode text) language plpgsql as $$
begin
  select k.vatkode into vatkode from ixnera.kundemva k where k.kundenr = ixnera.reg_nr(dtp329r.kundenr);
  kode := case when found then '00' else '51' end;
end $$;

-- dap204r: the parts-stock master register, with the signed-on user's screen and store.
create or replace procedure ixnera.dap204r(inout skjermid text, inout lagernr text, inout p3 text, inout p4 text,
  inout p5 text, inout p6 text, inout p7 text, inout p8 text, inout p9 text, inout p10 text, inout p11 text,
  inout p12 text, inout p13 text, inout p14 text, inout kode text) language plpgsql as $$
begin
  select b.wsid, b.lagernr into skjermid, lagernr from ixnera.brukere b where b.brukerid = upper(current_user);
  select m.firmakode, m.okonomisystemkode, m.selektering_salgskanal, m.salgskanalkode, m.lagerjusteringskode,
    m.pakkseddel_sletting, m.familiegrupper, m.innpris_lagerinngang, m.prefix_miljoavgift, m.kundepostering_kontant,
    m.pakkseddel_lagerinngang, m.ekstra_delerabatt
  into p3, p4, p5, p6, p7, p8, p9, p10, p11, p12, p13, p14 from ixnera.masterreg_dele m;
  kode := case when found then '00' else '51' end;
end $$;

-- dap205r: the workshop master register, with the signed-on user's screen and store.
create or replace procedure ixnera.dap205r(inout skjermid text, inout lagernr text, inout p3 text, inout p4 text,
  inout p5 text, inout p6 text, inout p7 text, inout p8 text, inout p9 text, inout p10 text, inout p11 text,
  inout p12 text, inout p13 text, inout p14 text, inout p15 text, inout p16 text, inout p17 text, inout kode text)
  language plpgsql as $$
begin
  select b.wsid, b.lagernr into skjermid, lagernr from ixnera.brukere b where b.brukerid = upper(current_user);
  select m.firmakode, m.okonomisystemkode, m.selektering_salgskanal, m.standard_layoutkode, m.tidbehandlingskode_op,
    m.salgskanalkode, m.tidregistrering, m.operasjonsbehandlingskode, m.fastprissystemkode, m.tidlinjer_ma_tastes,
    m.utskrift_sletting, m.antall_belopslinjer, m.ekstra_delerabatt, m.ikke_regnr_faktura, m.kid_kreditfaktura
  into p3, p4, p5, p6, p7, p8, p9, p10, p11, p12, p13, p14, p15, p16, p17 from ixnera.masterreg_verksted m;
  kode := case when found then '00' else '51' end;
end $$;

-- dtp297R(epost, hjemmeside, adr1, adr2, kode): the company's e-mail, web site and address lines; 21 stores those
-- sent, 01 reads them. 00, or 51 when none are stored.
create or replace procedure ixnera.dtp297r(inout epost text, inout hjemmeside text, inout adr1 text, inout adr2 text,
  inout kode text) language plpgsql as $$
begin
  if kode = '21' then
    delete from ixnera.firmaadresse;
    insert into ixnera.firmaadresse values (coalesce(epost, ''), coalesce(hjemmeside, ''), coalesce(adr1, ''), coalesce(adr2, ''));
  end if;
  select f.epost, f.hjemmeside, f.adr1, f.adr2 into epost, hjemmeside, adr1, adr2 from ixnera.firmaadresse f;
  kode := case when found then '00' else '51' end;
end $$;

-- dap203r: the car-admin master register; dap2031r: its KID code.
create or replace procedure ixnera.dap203r(inout skjermid text, inout lagernr text, inout firmakode text,
  inout okonomikode text, inout kopierfaktura text, inout kopierinnbytte text, inout kode text) language plpgsql as $$
begin
  select b.wsid, b.lagernr into skjermid, lagernr from ixnera.brukere b where b.brukerid = upper(current_user);
  select m.firmakode, m.okonomisystemkode, m.antkopier_faktura, m.antkopier_innbytte
  into firmakode, okonomikode, kopierfaktura, kopierinnbytte from ixnera.masterreg_bil m;
  kode := case when found then '00' else '51' end;
end $$;
create or replace procedure ixnera.dap2031r(inout kidkode text, inout kode text) language plpgsql as $$
begin
  select m.kidkode into kidkode from ixnera.masterreg_bil m;
  kode := case when found then '00' else '51' end;
end $$;

-- dbp215R: the stock interest rate; 21 stores the rate sent, 01 reads it (blank when none is stored).
create or replace procedure ixnera.dbp215r(inout sats text, inout kode text) language plpgsql as $$
begin
  if kode = '21' then
    delete from ixnera.lagerrente;
    insert into ixnera.lagerrente values (coalesce(sats, ''));
  end if;
  sats := coalesce((select l.sats from ixnera.lagerrente l), '');
  kode := '00';
end $$;

-- dbp2171r: a report column's settings; 21 stores them, 01 reads them (blank when none are stored).
create or replace procedure ixnera.dbp2171r(inout rapportkode text, inout kolonne text, inout prosentsats text,
  inout histkode text, inout belopbeh text, inout kode text) language plpgsql as $$
begin
  if kode = '21' then
    insert into ixnera.rapportkolonne values (trim(rapportkode), trim(kolonne), coalesce(prosentsats, ''),
      coalesce(histkode, ''), coalesce(belopbeh, ''))
    on conflict on constraint rapportkolonne_pkey do update
      set prosentsats = excluded.prosentsats, histkode = excluded.histkode, belopbeh = excluded.belopbeh;
  end if;
  select rpad(r.prosentsats, 5), rpad(r.histkode, 40), rpad(r.belopbeh, 20) into prosentsats, histkode, belopbeh
  from ixnera.rapportkolonne r where r.rapportkode = trim(dbp2171r.rapportkode) and r.kolonne = trim(dbp2171r.kolonne);
  if not found then
    prosentsats := repeat(' ', 5); histkode := repeat(' ', 40); belopbeh := repeat(' ', 20);
  end if;
  kode := '00';
end $$;

-- dbp221r: refreshes the car-stock register (06 all, 21 one car); the code shows nothing it hands back.
create or replace procedure ixnera.dbp221r(inout regnr text, inout kode text) language plpgsql as $$
begin
end $$;
