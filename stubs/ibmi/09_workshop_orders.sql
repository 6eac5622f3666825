-- Stand-in for the IBM i programs of workshop orders: order lists and status, order lines (part, price, text, time lines), header operations and offers.
-- Host tables the code names are declared additively (DSIT001, RESK, BREG); the orders and their lines are kept in the
-- host's order files GHEAD, GHHD, GDET and GHDT (below). ixnera.tidlinje, tilbud, ordrelas, linjesperre, miljoavgift
-- and deloperasjon are this stand-in's own keeping for what the programs store.
-- Values come as text: numbers with a decimal comma or point (blank = 0), dates as dd/mm/yyyy, d.m.yyyy, yyyy-mm-dd or
-- yyyymmdd; amounts go back with two decimals and a comma, dates as dd/mm/yyyy.

create or replace function ixnera.wo_ok(s text) returns boolean language sql immutable as $$
  select trim(coalesce(s, '')) ~ '^(-?\d+([.,]\d*)?)?$' $$;
create or replace function ixnera.wo_nr(s text) returns numeric language sql immutable as $$
  select case when trim(coalesce(s, '')) ~ '^-?\d+([.,]\d*)?$' then replace(trim(s), ',', '.')::numeric else 0 end $$;
create or replace function ixnera.wo_tall(n numeric) returns text language sql immutable as $$
  select replace(to_char(coalesce(n, 0), 'FM999999990.00'), '.', ',') $$;
create or replace function ixnera.wo_dato(s text) returns date language plpgsql immutable as $$
declare t text := trim(coalesce(s, ''));
begin
  if t ~ '^\d{4}-\d\d-\d\d' then return left(t, 10)::date; end if;
  if t ~ '^\d{8}$' then return to_date(t, 'YYYYMMDD'); end if;
  if t ~ '^\d{1,2}[./]\d{1,2}[./]\d{4}$' then return to_date(translate(t, '.', '/'), 'DD/MM/YYYY'); end if;
  return null;
exception when others then return null;
end $$;
create or replace function ixnera.wo_dag(d date) returns text language sql immutable as $$
  select coalesce(to_char(d, 'DD/MM/YYYY'), '') $$;
-- The host's dates: a yyyymmdd number (0 none) as dd/mm/yyyy, and a date as that number.
create or replace function ixnera.wo_dag(n numeric) returns text language sql immutable as $$
  select ixnera.wo_dag(to_date(nullif(n, 0)::text, 'YYYYMMDD')) $$;
create or replace function ixnera.wo_ymd(d date) returns numeric language sql immutable as $$
  select to_char(d, 'YYYYMMDD')::numeric $$;

-- Host tables.
create table if not exists dagvdta.dsit001 (tdnrfs numeric(7) not null default 0);
alter table dagvdta.dsit001 add column if not exists ton2fs numeric(7) not null default 0;
create table if not exists qs36f."D.RESK" (rktofr numeric(6) not null default 0);
alter table qs36f."D.RESK" add column if not exists rnvnfr char(30) not null default '';
create table if not exists qs36f."D.BREG" (bregfb char(10) not null default '');
alter table qs36f."D.BREG" add column if not exists bmrkfb char(15) not null default '',
  add column if not exists bmkdfb char(15) not null default '', add column if not exists bchnfb char(20) not null default '';

-- The host's workshop order files are the one store of the orders: the heads of open orders in GHEAD and of invoiced
-- ones in GHHD, their lines in GDET and GHDT. They are partitions of one head table and one line table, so that an
-- order invoiced (status F) moves with its lines from GHEAD/GDET to GHHD/GHDT. Host columns: order (pon2fg/qon2fg),
-- deleted U (pkodfg/qkodfg), order and invoice date yyyymmdd, invoice number, regnr, payer, invoice type, layout,
-- seller, user code, km, payment type (pek1fg); a line's amount, delivered, back-ordered, part, price, discount,
-- net price, sales channel, text, line type, record D (a part line), line date and line sum (delivered x price less
-- discount). The other columns are the order programs' own keeping. ixnera.ordre and ixnera.ordrelinje are the
-- programs' names for the columns; an order's status is A open or F invoiced. Order numbers end in a two-digit
-- sub-order part. The lines of an offer (tilbud A, ordrenr = the offer's number) are kept in ixnera.tilbudslinje.
create table ixnera.ordrehode (pon2fg numeric(7) not null default 0, pkodfg char(1) not null default '',
  podtfg numeric(8) not null default to_char(current_date, 'YYYYMMDD')::numeric, pfdtfg numeric(8) not null default 0,
  pfnrfg numeric(7) not null default 0, pregfg char(10) not null default '', pcnrfg numeric(6) not null default 0,
  pitpfg char(2) not null default '', pftpfg char(2) not null default '', psnrfg char(3) not null default '',
  pbkdfg char(10) not null default '', pkmsfg numeric(7) not null default 0, pek1fg char(1) not null default '',
  status text not null default 'A', kundenr numeric(6) not null default 0, regnrbeskrivelse text not null default '',
  leiebilregnr text not null default '', delestatus text not null default '',
  delestatus_b text not null default '', tidstatus text not null default '', tidstatus_tidr text not null default '',
  rekvisisjonsstatus text not null default '', anmstatus text not null default '', anmbruker text not null default '',
  ankstatus text not null default '', eiendom text not null default '', intern text not null default '',
  beskrivelse text not null default '', inndato date not null default current_date,
  innkl time not null default '00:00', utdato date, utkl time, booket timestamp not null default '0001-01-01',
  forfallsdato date, forfallstid text not null default '', kreditnota numeric(7) not null default 0,
  nyordre numeric(7) not null default 0, salgskanal text not null default '', lagernr text not null default '',
  smsbelop text not null default '', sms text not null default '', makspris text not null default '',
  egenandel text not null default '', mvakode text not null default '', jobbtype text not null default '',
  avdeling text not null default '') partition by list (status);
create table qs36f."D.GHEAD" partition of ixnera.ordrehode for values in ('A');
create table qs36f."D.GHHD" partition of ixnera.ordrehode (status default 'F') for values in ('F');
create view ixnera.ordre as select pon2fg ordrenr, kundenr, pcnrfg betaler, pregfg regnr, regnrbeskrivelse, leiebilregnr,
  status, delestatus, delestatus_b, tidstatus, tidstatus_tidr, rekvisisjonsstatus, anmstatus, anmbruker, ankstatus,
  eiendom, intern, beskrivelse, inndato, innkl, utdato, utkl, podtfg ordredato, booket, pitpfg fakturatype,
  pfdtfg fakturadato, forfallsdato, forfallstid, pfnrfg fakturanr, kreditnota, nyordre, pkmsfg km, salgskanal,
  psnrfg selgernr, lagernr, smsbelop, sms, makspris, egenandel, pftpfg layout, mvakode, jobbtype, avdeling,
  pbkdfg brukerkode from ixnera.ordrehode;
-- A deleted line stays, marked (slettet U).
create table ixnera.ordredetalj (qon2fg numeric(7) not null default 0, qkodfg char(1) not null default '',
  qantfg numeric(9, 2) not null default 0, qlevfg numeric(9, 2) not null default 0, qrstfg numeric(9, 2) not null default 0,
  qvnrfg char(15) not null default '', qbelfg numeric(11, 2) not null default 0, qrabfg numeric(5, 2) not null default 0,
  qntifg numeric(11, 2) not null default 0, qsknfg char(2) not null default '', qtx2fg varchar(67) not null default '',
  qtxtfg char(30) not null default '', qltpfg char(3) not null default '', qrecfg char(1) not null default '',
  qdprfg char(1) not null default '', qtdtfg numeric(8) not null default to_char(current_date, 'YYYYMMDD')::numeric,
  qtotfg numeric(11, 2) not null default 0,
  qlsmfg numeric(11, 2) not null generated always as (round(qlevfg * qbelfg * (1 - qrabfg / 100), 2)) stored,
  status text not null default 'A', tilbud text not null default '', datalinjenr int not null default 0,
  sekvensnr int not null default 0, kunpaafaktura text not null default '', erstatttxt text not null default '',
  skaffekode text not null default '', deleprioritet text not null default '', bestillingskode text not null default '',
  restkode text not null default '', mvakode text not null default '', enhet text not null default '',
  lagernr text not null default '', opkode text not null default '', opnr text not null default '',
  programinfo text not null default '', programdata text not null default '', varegruppe text not null default '')
  partition by list ((tilbud || status));
create table qs36f."D.GDET" partition of ixnera.ordredetalj for values in ('A');
create table qs36f."D.GHDT" partition of ixnera.ordredetalj (status default 'F') for values in ('F');
create table ixnera.tilbudslinje partition of ixnera.ordredetalj for values in ('AA');
create view ixnera.ordrelinje as select qon2fg ordrenr, tilbud, datalinjenr, sekvensnr, qltpfg linjetype, kunpaafaktura,
  qtx2fg tekst, erstatttxt, skaffekode, qvnrfg delenr, deleprioritet, qantfg antall, qlevfg antalllevert,
  qrstfg antallrestnotert, bestillingskode, restkode, qrabfg rabatt, qbelfg pris, qsknfg salgskanal, mvakode, enhet, lagernr,
  opkode, opnr, programinfo, programdata, qkodfg slettet, qntifg nettopris, varegruppe, status, qrecfg
  from ixnera.ordredetalj;
-- Mechanic time on a data line of an order.
create table ixnera.tidlinje (ordrenr numeric(7), datalinjenr int, sekvensnr int, linjetype text not null default '',
  mekanikernr text not null default '', mekanikertekst text not null default '', timer_effektiv numeric(7, 2) not null default 0,
  timer_fakturert numeric(7, 2) not null default 0, timepris numeric(11, 2) not null default 0, dato date not null,
  primary key (ordrenr, datalinjenr, sekvensnr));
create table ixnera.tilbud (tilbudsnr numeric(7) primary key, dagboknr numeric(7) not null default 0,
  kundenr numeric(6) not null default 0, regnr text not null default '', opprettet timestamp not null default localtimestamp(0),
  status text not null default '', ordrenr numeric(7) not null default 0);
create table ixnera.ordrelas (ordrenr numeric(7) primary key, brukerid text not null, skjermid text not null default '');
-- Price-line operations (behkode 22/21/23) a user may not do.
create table ixnera.linjesperre (brukerid text, behkode text, primary key (brukerid, behkode));
-- Parts that carry an environmental fee, and the part number of the fee.
create table ixnera.miljoavgift (delenr text primary key, avgiftdelenr text not null);
create table ixnera.deloperasjon (opkode text, delkode text, modellkode text not null default '', tekst text not null default '',
  primary key (opkode, delkode, modellkode));
-- PKK dates of a chassis number and the orders on which the PKK was done (as the vehicles' stand-in keeps them).
create table if not exists ixnera.pkkdato (chassisnr char(20) primary key, sist date, neste date);
create table if not exists ixnera.pkkordre (regnr char(10) not null, ordrenr char(10) not null, primary key (regnr, ordrenr));

-- Whether the order (or with tilbud 'A' the offer) exists.
create or replace function ixnera.wo_finnes(o numeric, t text) returns boolean language sql stable as $$
  select case when t = 'A' then exists (select from ixnera.tilbud x where x.tilbudsnr = o)
    else exists (select from ixnera.ordre x where x.ordrenr = o) end $$;
-- Whether the order (not an offer) is invoiced: its lines are then kept with it in GHDT, and none is added or changed.
create or replace function ixnera.wo_fakturert(o numeric, t text) returns boolean language sql stable as $$
  select t = '' and exists (select from ixnera.ordre x where x.ordrenr = o and x.status = 'F') $$;
-- A new line's data line number, and its sequence number: s moves the lines from s on down one, 0 puts it last.
create or replace function ixnera.wo_ny_linje(o numeric, t text, s int, out dl int, out sq int) language plpgsql as $$
begin
  select coalesce(max(x.datalinjenr), 0) + 1 into dl from ixnera.ordrelinje x where x.ordrenr = o and x.tilbud = t;
  if s > 0 then
    update ixnera.ordrelinje x set sekvensnr = x.sekvensnr + 1
    where x.ordrenr = o and x.tilbud = t and x.slettet = '' and x.sekvensnr >= s
      and exists (select from ixnera.ordrelinje y where y.ordrenr = o and y.tilbud = t and y.slettet = '' and y.sekvensnr = s);
    sq := s;
  else
    select coalesce(max(x.sekvensnr), 0) + 1 into sq from ixnera.ordrelinje x where x.ordrenr = o and x.tilbud = t and x.slettet = '';
  end if;
end $$;
create or replace function ixnera.wo_belop(l ixnera.ordrelinje) returns numeric language sql immutable as $$
  select round(l.antall * l.pris * (1 - l.rabatt / 100), 2) $$;
-- The next order number (sub-order 00).
create or replace function ixnera.wo_nytt_ordrenr() returns numeric language sql stable as $$
  select (floor(coalesce(max(x.ordrenr), 0) / 100) + 1) * 100 from ixnera.ordre x $$;

-- dtp025R: an order's lines in sequence (text, type, sequence, data line, info, extra, opnr, sales channel). The info
-- of a part line is its status: 20 skaffekode A, 30 B, plus 1 when parts are back-ordered (blank for none).
create or replace function ixnera.dtp025r(ordrenr text, tilbud text) returns table (txt text, type text, seq text,
  datalinenr text, lineinfo text, extra text, opnr text, salgskanal text) language sql stable as $$
  select l.tekst, l.linjetype, l.sekvensnr::text, l.datalinjenr::text,
    coalesce(lpad(nullif((case l.skaffekode when 'A' then 20 when 'B' then 30 else 0 end
      + (l.antallrestnotert > 0)::int) * (l.delenr <> '')::int, 0)::text, 2, '0'), ''),
    case when l.linjetype like 'T%' then '' else ixnera.wo_tall(l.antall) || ' x ' || ixnera.wo_tall(l.pris) end,
    l.opnr, l.salgskanal
  from ixnera.ordrelinje l
  where l.ordrenr = ixnera.wo_nr($1) and l.tilbud = upper(trim(coalesce($2, ''))) and l.slettet = ''
  order by l.sekvensnr, l.datalinjenr $$;

-- dtp217CL: one line by its data line number ("01"), or ("21") the line saved with the values sent; "51" when there is none.
create or replace procedure ixnera.dtp217cl(inout ordrenr text, inout datalinjenr text, inout sekvensnr text,
  inout linjetype text, inout kunpaafaktura text, inout text67 text, inout erstatttxt text, inout skaffekode text,
  inout delenr text, inout deleprioritet text, inout antall text, inout rabatt text, inout pris text, inout text25 text,
  inout salgskanal text, inout mvakode text, inout enhet text, inout lagernr text, inout text40 text, inout opkode text,
  inout opnr text, inout tilbud text, inout behkode text, inout retkode text) language plpgsql as $$
#variable_conflict use_variable
declare l ixnera.ordrelinje;
begin
  select * into l from ixnera.ordrelinje x where x.ordrenr = ixnera.wo_nr(ordrenr)
    and x.tilbud = upper(trim(coalesce(tilbud, ''))) and x.datalinjenr = ixnera.wo_nr(datalinjenr) and x.slettet = '';
  if not found then retkode := '51'; return; end if;
  if trim(coalesce(behkode, '')) = '21' then
    update ixnera.ordrelinje x set linjetype = coalesce(nullif(trim(linjetype), ''), x.linjetype),
      kunpaafaktura = trim(coalesce(kunpaafaktura, '')), tekst = coalesce(nullif(rtrim(text67), ''), x.tekst),
      erstatttxt = trim(coalesce(erstatttxt, '')), skaffekode = trim(coalesce(skaffekode, '')), delenr = trim(coalesce(delenr, '')),
      deleprioritet = trim(coalesce(deleprioritet, '')), antall = ixnera.wo_nr(antall), rabatt = ixnera.wo_nr(rabatt),
      pris = ixnera.wo_nr(pris), salgskanal = trim(coalesce(salgskanal, '')), mvakode = trim(coalesce(mvakode, '')),
      enhet = trim(coalesce(enhet, '')), lagernr = trim(coalesce(lagernr, '')), opkode = trim(coalesce(opkode, '')),
      opnr = trim(coalesce(opnr, ''))
    where x.ordrenr = l.ordrenr and x.tilbud = l.tilbud and x.datalinjenr = l.datalinjenr returning * into l;
  end if;
  sekvensnr := l.sekvensnr; linjetype := l.linjetype; kunpaafaktura := l.kunpaafaktura; text67 := l.tekst;
  erstatttxt := l.erstatttxt; skaffekode := l.skaffekode; delenr := l.delenr; deleprioritet := l.deleprioritet;
  antall := ixnera.wo_tall(l.antall); rabatt := ixnera.wo_tall(l.rabatt); pris := ixnera.wo_tall(l.pris);
  text25 := left(l.tekst, 25); salgskanal := l.salgskanal; mvakode := l.mvakode; enhet := l.enhet; lagernr := l.lagernr;
  text40 := left(l.tekst, 40); opkode := l.opkode; opnr := l.opnr; retkode := '00';
end $$;

-- dtp219CL: part lines, behkode 22 add, 21 edit, 23 delete. Codes: 51 no order/line, 53 an invoiced order, 56 line
-- deleted before, 54 no line type, 63 no part number, 64 amount, 66 price; 84 when the part carries an environmental
-- fee, whose part number comes back in programdata.
create or replace procedure ixnera.dtp219cl(inout ordrenr text, inout datalinjenr text, inout sekvensnr text,
  inout linjetype text, inout kunpaafaktura text, inout skaffekode text, inout delenummer text, inout antall text,
  inout antalllevert text, inout antallrestnotert text, inout bestillingskode text, inout restkode text, inout rabatt text,
  inout pris text, inout deletekst text, inout salgskanal text, inout momskode text, inout enhetsbetegnelse text,
  inout lagernr text, inout programinfo text, inout programdata text, inout tilbud text, inout behkode text,
  inout retkode text) language plpgsql as $$
#variable_conflict use_variable
declare o numeric := ixnera.wo_nr(ordrenr); t text := upper(trim(coalesce(tilbud, ''))); l ixnera.ordrelinje;
  n record; b text := trim(coalesce(behkode, '')); m text;
begin
  if not ixnera.wo_finnes(o, t) then retkode := '51'; return; end if;
  if ixnera.wo_fakturert(o, t) then retkode := '53'; return; end if;
  if not ixnera.wo_ok(antall) or not ixnera.wo_ok(antalllevert) or not ixnera.wo_ok(antallrestnotert) then retkode := '64'; return; end if;
  if not ixnera.wo_ok(pris) or not ixnera.wo_ok(rabatt) then retkode := '66'; return; end if;
  if b = '22' then
    if trim(coalesce(linjetype, '')) = '' then retkode := '54'; return; end if;
    if trim(coalesce(delenummer, '')) = '' then retkode := '63'; return; end if;
    n := ixnera.wo_ny_linje(o, t, ixnera.wo_nr(sekvensnr)::int);
    insert into ixnera.ordrelinje (ordrenr, tilbud, datalinjenr, sekvensnr, linjetype, kunpaafaktura, skaffekode, delenr,
      antall, antalllevert, antallrestnotert, bestillingskode, restkode, rabatt, pris, tekst, salgskanal, mvakode, enhet,
      lagernr, programinfo, qrecfg)
    values (o, t, n.dl, n.sq, trim(linjetype), trim(coalesce(kunpaafaktura, '')), trim(coalesce(skaffekode, '')),
      trim(delenummer), coalesce(nullif(ixnera.wo_nr(antall), 0), 1), ixnera.wo_nr(antalllevert), ixnera.wo_nr(antallrestnotert),
      trim(coalesce(bestillingskode, '')), trim(coalesce(restkode, '')), ixnera.wo_nr(rabatt), ixnera.wo_nr(pris),
      left(trim(coalesce(deletekst, '')), 48), trim(coalesce(salgskanal, '')), trim(coalesce(momskode, '')),
      trim(coalesce(enhetsbetegnelse, '')), trim(coalesce(lagernr, '')), trim(coalesce(programinfo, '')), 'D')
    returning * into l;
    m := (select a.avgiftdelenr from ixnera.miljoavgift a where a.delenr = l.delenr);
  elsif b in ('21', '23') then
    select * into l from ixnera.ordrelinje x where x.ordrenr = o and x.tilbud = t and x.datalinjenr = ixnera.wo_nr(datalinjenr);
    if not found then retkode := '51'; return; end if;
    if l.slettet <> '' then retkode := '56'; return; end if;
    if b = '23' then
      update ixnera.ordrelinje x set slettet = 'U' where x.ordrenr = o and x.tilbud = t and x.datalinjenr = l.datalinjenr;
      retkode := '00'; return;
    end if;
    update ixnera.ordrelinje x set linjetype = coalesce(nullif(trim(linjetype), ''), x.linjetype),
      kunpaafaktura = coalesce(trim(kunpaafaktura), x.kunpaafaktura), skaffekode = coalesce(trim(skaffekode), x.skaffekode),
      delenr = coalesce(nullif(trim(delenummer), ''), x.delenr),
      antall = case when trim(coalesce(antall, '')) = '' then x.antall else ixnera.wo_nr(antall) end,
      antalllevert = case when trim(coalesce(antalllevert, '')) = '' then x.antalllevert else ixnera.wo_nr(antalllevert) end,
      antallrestnotert = case when trim(coalesce(antallrestnotert, '')) = '' then x.antallrestnotert else ixnera.wo_nr(antallrestnotert) end,
      bestillingskode = coalesce(trim(bestillingskode), x.bestillingskode), restkode = coalesce(trim(restkode), x.restkode),
      rabatt = case when trim(coalesce(rabatt, '')) = '' then x.rabatt else ixnera.wo_nr(rabatt) end,
      pris = case when trim(coalesce(pris, '')) = '' then x.pris else ixnera.wo_nr(pris) end,
      tekst = coalesce(nullif(left(trim(deletekst), 48), ''), x.tekst), salgskanal = coalesce(trim(salgskanal), x.salgskanal),
      mvakode = coalesce(trim(momskode), x.mvakode), enhet = coalesce(trim(enhetsbetegnelse), x.enhet),
      lagernr = coalesce(trim(lagernr), x.lagernr)
    where x.ordrenr = o and x.tilbud = t and x.datalinjenr = l.datalinjenr returning * into l;
  else
    retkode := '99'; return;
  end if;
  datalinjenr := l.datalinjenr; sekvensnr := l.sekvensnr; linjetype := l.linjetype; kunpaafaktura := l.kunpaafaktura;
  skaffekode := l.skaffekode; delenummer := l.delenr; antall := ixnera.wo_tall(l.antall);
  antalllevert := ixnera.wo_tall(l.antalllevert); antallrestnotert := ixnera.wo_tall(l.antallrestnotert);
  bestillingskode := l.bestillingskode; restkode := l.restkode; rabatt := ixnera.wo_tall(l.rabatt);
  pris := ixnera.wo_tall(l.pris); deletekst := l.tekst; salgskanal := l.salgskanal; momskode := l.mvakode;
  enhetsbetegnelse := l.enhet; lagernr := l.lagernr; programinfo := l.programinfo; programdata := coalesce(m, l.programdata);
  retkode := case when m is null then '00' else '84' end;
end $$;

-- dtp220CL: price lines, behkode 22 add, 21 edit, 23 delete. A user barred from the operation (linjesperre) gets
-- behkode 31/32/33 and returkode 53. Other codes as dtp219CL (53 an invoiced order, 66 price or amount).
create or replace procedure ixnera.dtp220cl(inout ordrenr text, inout datalinjenr text, inout sekvensnr text,
  inout linjetype text, inout kunpaafaktura text, inout antall text, inout rabatt text, inout pris text,
  inout salgskanal text, inout momskode text, inout tekst text, inout opkode text, inout opnr text, inout tilbud text,
  inout behkode text, inout returkode text) language plpgsql as $$
#variable_conflict use_variable
declare o numeric := ixnera.wo_nr(ordrenr); t text := upper(trim(coalesce(tilbud, ''))); l ixnera.ordrelinje;
  n record; b text := trim(coalesce(behkode, ''));
begin
  if not ixnera.wo_finnes(o, t) then returkode := '51'; return; end if;
  if ixnera.wo_fakturert(o, t) then returkode := '53'; return; end if;
  if exists (select from ixnera.linjesperre s where s.brukerid = upper(current_user) and s.behkode = b) then
    behkode := case b when '22' then '31' when '21' then '32' else '33' end; returkode := '53'; return;
  end if;
  if not ixnera.wo_ok(antall) or not ixnera.wo_ok(rabatt) or not ixnera.wo_ok(pris) then returkode := '66'; return; end if;
  if b = '22' then
    if trim(coalesce(linjetype, '')) = '' then returkode := '54'; return; end if;
    n := ixnera.wo_ny_linje(o, t, ixnera.wo_nr(sekvensnr)::int);
    insert into ixnera.ordrelinje (ordrenr, tilbud, datalinjenr, sekvensnr, linjetype, kunpaafaktura, antall, rabatt, pris,
      salgskanal, mvakode, tekst, opkode, opnr)
    values (o, t, n.dl, n.sq, trim(linjetype), trim(coalesce(kunpaafaktura, '')), coalesce(nullif(ixnera.wo_nr(antall), 0), 1),
      ixnera.wo_nr(rabatt), ixnera.wo_nr(pris), trim(coalesce(salgskanal, '')), trim(coalesce(momskode, '')),
      left(trim(coalesce(tekst, '')), 40), trim(coalesce(opkode, '')), trim(coalesce(opnr, '')))
    returning * into l;
  elsif b in ('21', '23') then
    select * into l from ixnera.ordrelinje x where x.ordrenr = o and x.tilbud = t and x.datalinjenr = ixnera.wo_nr(datalinjenr);
    if not found then returkode := '51'; return; end if;
    if l.slettet <> '' then returkode := '56'; return; end if;
    if b = '23' then
      update ixnera.ordrelinje x set slettet = 'U' where x.ordrenr = o and x.tilbud = t and x.datalinjenr = l.datalinjenr;
      returkode := '00'; return;
    end if;
    update ixnera.ordrelinje x set linjetype = coalesce(nullif(trim(linjetype), ''), x.linjetype),
      kunpaafaktura = coalesce(trim(kunpaafaktura), x.kunpaafaktura),
      antall = case when trim(coalesce(antall, '')) = '' then x.antall else ixnera.wo_nr(antall) end,
      rabatt = case when trim(coalesce(rabatt, '')) = '' then x.rabatt else ixnera.wo_nr(rabatt) end,
      pris = case when trim(coalesce(pris, '')) = '' then x.pris else ixnera.wo_nr(pris) end,
      salgskanal = coalesce(trim(salgskanal), x.salgskanal), mvakode = coalesce(trim(momskode), x.mvakode),
      tekst = coalesce(nullif(left(trim(tekst), 40), ''), x.tekst), opkode = coalesce(trim(opkode), x.opkode),
      opnr = coalesce(trim(opnr), x.opnr)
    where x.ordrenr = o and x.tilbud = t and x.datalinjenr = l.datalinjenr returning * into l;
  else
    returkode := '99'; return;
  end if;
  datalinjenr := l.datalinjenr; sekvensnr := l.sekvensnr; linjetype := l.linjetype; kunpaafaktura := l.kunpaafaktura;
  antall := ixnera.wo_tall(l.antall); rabatt := ixnera.wo_tall(l.rabatt); pris := ixnera.wo_tall(l.pris);
  salgskanal := l.salgskanal; momskode := l.mvakode; tekst := l.tekst; opkode := l.opkode; opnr := l.opnr; returkode := '00';
end $$;

-- dtp218CL: text lines, behkode 22 add, 21 edit, 23 delete (codes as dtp219CL: 53 an invoiced order; 54 no line type).
create or replace procedure ixnera.dtp218cl(inout ordrenr text, inout datalinjenr text, inout sekvensnr text,
  inout linjetype text, inout kunpaafaktura text, inout tekst text, inout erstatttxt text, inout tilbud text,
  inout opnr text, inout behkode text, inout returkode text) language plpgsql as $$
#variable_conflict use_variable
declare o numeric := ixnera.wo_nr(ordrenr); t text := upper(trim(coalesce(tilbud, ''))); l ixnera.ordrelinje;
  n record; b text := trim(coalesce(behkode, ''));
begin
  if not ixnera.wo_finnes(o, t) then returkode := '51'; return; end if;
  if ixnera.wo_fakturert(o, t) then returkode := '53'; return; end if;
  if b = '22' then
    if trim(coalesce(linjetype, '')) = '' then returkode := '54'; return; end if;
    n := ixnera.wo_ny_linje(o, t, ixnera.wo_nr(sekvensnr)::int);
    insert into ixnera.ordrelinje (ordrenr, tilbud, datalinjenr, sekvensnr, linjetype, kunpaafaktura, tekst, erstatttxt, opnr)
    values (o, t, n.dl, n.sq, trim(linjetype), trim(coalesce(kunpaafaktura, '')), left(rtrim(coalesce(tekst, '')), 67),
      trim(coalesce(erstatttxt, '')), trim(coalesce(opnr, '')))
    returning * into l;
  elsif b in ('21', '23') then
    select * into l from ixnera.ordrelinje x where x.ordrenr = o and x.tilbud = t and x.datalinjenr = ixnera.wo_nr(datalinjenr);
    if not found then returkode := '51'; return; end if;
    if l.slettet <> '' then returkode := '56'; return; end if;
    if b = '23' then
      update ixnera.ordrelinje x set slettet = 'U' where x.ordrenr = o and x.tilbud = t and x.datalinjenr = l.datalinjenr;
      returkode := '00'; return;
    end if;
    update ixnera.ordrelinje x set linjetype = coalesce(nullif(trim(linjetype), ''), x.linjetype),
      kunpaafaktura = coalesce(trim(kunpaafaktura), x.kunpaafaktura), tekst = coalesce(left(rtrim(tekst), 67), x.tekst),
      erstatttxt = coalesce(trim(erstatttxt), x.erstatttxt), opnr = coalesce(trim(opnr), x.opnr)
    where x.ordrenr = o and x.tilbud = t and x.datalinjenr = l.datalinjenr returning * into l;
  else
    returkode := '99'; return;
  end if;
  datalinjenr := l.datalinjenr; sekvensnr := l.sekvensnr; linjetype := l.linjetype; kunpaafaktura := l.kunpaafaktura;
  tekst := l.tekst; erstatttxt := l.erstatttxt; opnr := l.opnr; returkode := '00';
end $$;

-- dtp222cl: moves the lines fralinje..tillinje (sequence numbers) of one order to after line etterline (0 = first),
-- then numbers the lines 1, 2, ... in their new order. "51" when no line is in the range.
create or replace procedure ixnera.dtp222cl(inout ordrenr text, inout fralinje text, inout tillinje text,
  inout etterline text, inout tilbud text, inout retur text) language plpgsql as $$
#variable_conflict use_variable
declare o numeric := ixnera.wo_nr(ordrenr); t text := upper(trim(coalesce(tilbud, '')));
  f numeric := ixnera.wo_nr(fralinje); e numeric := ixnera.wo_nr(etterline);
  ti numeric := greatest(ixnera.wo_nr(fralinje), ixnera.wo_nr(tillinje));
begin
  if not exists (select from ixnera.ordrelinje x where x.ordrenr = o and x.tilbud = t and x.slettet = ''
                 and x.sekvensnr between f and ti) then retur := '51'; return; end if;
  update ixnera.ordrelinje x set sekvensnr = y.ny from (
    select z.datalinjenr, row_number() over (order by case when z.sekvensnr between f and ti then e + 0.5 else z.sekvensnr end,
      z.sekvensnr) ny
    from ixnera.ordrelinje z where z.ordrenr = o and z.tilbud = t and z.slettet = '') y
  where x.ordrenr = o and x.tilbud = t and x.datalinjenr = y.datalinjenr;
  retur := '00';
end $$;

-- dtp278R: moves (flyttkode F: the source line is deleted) or copies (K) the line at sequence fralinje of one order
-- to sequence tillinje of another (0 = last), with the sales channel and VAT code given (9 parameters) and the line
-- type given, where not blank, as an open order's line. "51" when the line or the target order is not there; "53"
-- when the target order, or in a move the source order, is invoiced.
create or replace procedure ixnera.dtp278r(inout fraordre text, inout fralinje text, inout tilordre text,
  inout tillinje text, inout tilsalgskanal text, inout tilmvakode text, inout linjetype text, inout flyttkode text,
  inout retur text) language plpgsql as $$
#variable_conflict use_variable
declare l ixnera.ordrelinje; o numeric := ixnera.wo_nr(tilordre); n record;
begin
  select * into l from ixnera.ordrelinje x where x.ordrenr = ixnera.wo_nr(fraordre) and x.tilbud = ''
    and x.sekvensnr = ixnera.wo_nr(fralinje) and x.slettet = '' order by x.datalinjenr limit 1;
  if not found or not ixnera.wo_finnes(o, '') then retur := '51'; return; end if;
  if ixnera.wo_fakturert(o, '') or upper(trim(coalesce(flyttkode, ''))) = 'F' and ixnera.wo_fakturert(l.ordrenr, '') then
    retur := '53'; return;
  end if;
  if upper(trim(coalesce(flyttkode, ''))) = 'F' then
    update ixnera.ordrelinje x set slettet = 'U' where x.ordrenr = l.ordrenr and x.tilbud = '' and x.datalinjenr = l.datalinjenr;
  end if;
  n := ixnera.wo_ny_linje(o, '', ixnera.wo_nr(tillinje)::int);
  l.ordrenr := o; l.datalinjenr := n.dl; l.sekvensnr := n.sq; l.status := 'A';
  l.salgskanal := coalesce(nullif(trim(tilsalgskanal), ''), l.salgskanal);
  l.mvakode := coalesce(nullif(trim(tilmvakode), ''), l.mvakode);
  l.linjetype := coalesce(nullif(trim(linjetype), ''), l.linjetype);
  insert into ixnera.ordrelinje select l.*;
  retur := '00';
end $$;
create or replace procedure ixnera.dtp278r(inout fraordre text, inout fralinje text, inout tilordre text,
  inout tillinje text, inout linjetype text, inout flyttkode text, inout retur text) language plpgsql as $$
declare s text := ''; m text := '';
begin
  call ixnera.dtp278r(fraordre, fralinje, tilordre, tillinje, s, m, linjetype, flyttkode, retur);
end $$;

-- dtp228cl (supplement lines): nothing in the callers shows what it adds; it hands its parameters back.
create or replace procedure ixnera.dtp228cl(inout ordrenr text, inout lagernr text, inout tilbud text,
  inout returkode text) language plpgsql as $$ begin end $$;

-- dtp284r: sets the sales channel and VAT code of one data line ("51" no line, "56" deleted).
create or replace procedure ixnera.dtp284r(inout ordrenr text, inout datalinjenr text, inout salgskanal text,
  inout mva text, inout tilbudskode text, inout retur text) language plpgsql as $$
#variable_conflict use_variable
declare l ixnera.ordrelinje;
begin
  select * into l from ixnera.ordrelinje x where x.ordrenr = ixnera.wo_nr(ordrenr)
    and x.tilbud = upper(trim(coalesce(tilbudskode, ''))) and x.datalinjenr = ixnera.wo_nr(datalinjenr);
  if not found then retur := '51'; return; end if;
  if l.slettet <> '' then retur := '56'; return; end if;
  update ixnera.ordrelinje x set salgskanal = trim(coalesce(salgskanal, '')), mvakode = trim(coalesce(mva, ''))
  where x.ordrenr = l.ordrenr and x.tilbud = l.tilbud and x.datalinjenr = l.datalinjenr;
  retur := '00';
end $$;

-- dtp054r: the sub-operations of an operation code (for the model given, or for all models).
create or replace function ixnera.dtp054r(operasjonskode text, modellkode text)
returns table (kode text, modell text, tekst text) language sql stable as $$
  select d.delkode, d.modellkode, d.tekst from ixnera.deloperasjon d
  where d.opkode = trim($1) and (d.modellkode = '' or trim(coalesce($2, '')) in ('', d.modellkode))
  order by d.delkode $$;

-- dtp232CL ("01"): a data line's first time line (or the one at sekvensnr) with the data line's sums, or with a blank
-- data line the order's sums. dtp233CL: time lines, behkode 22 add, 21 edit, 23 delete; codes 51 not found,
-- 54 line type (blank, 7 or 8), 61 no mechanic, 62 date.
create or replace procedure ixnera.dtp232cl(inout ordrenr text, inout datalinjenr text, inout sekvensnr text,
  inout linjetype text, inout sum_effektiv_tid text, inout sum_fakturert_tid text, inout mekanikernr text,
  inout mekanikertekst text, inout timer_effektiv_tid text, inout timer_fakturert_tid text, inout timepris text,
  inout dato text, inout behandlingskode text, inout returkode text) language plpgsql as $$
#variable_conflict use_variable
declare o numeric := ixnera.wo_nr(ordrenr); d int := ixnera.wo_nr(datalinjenr); l ixnera.tidlinje;
begin
  select ixnera.wo_tall(sum(x.timer_effektiv)), ixnera.wo_tall(sum(x.timer_fakturert)) into sum_effektiv_tid, sum_fakturert_tid
  from ixnera.tidlinje x where x.ordrenr = o and (d = 0 or x.datalinjenr = d);
  returkode := '00';
  if d = 0 then return; end if;
  select * into l from ixnera.tidlinje x where x.ordrenr = o and x.datalinjenr = d
    and (ixnera.wo_nr(sekvensnr) = 0 or x.sekvensnr = ixnera.wo_nr(sekvensnr)) order by x.sekvensnr limit 1;
  if not found then returkode := '51'; return; end if;
  sekvensnr := l.sekvensnr; linjetype := l.linjetype; mekanikernr := l.mekanikernr; mekanikertekst := l.mekanikertekst;
  timer_effektiv_tid := ixnera.wo_tall(l.timer_effektiv); timer_fakturert_tid := ixnera.wo_tall(l.timer_fakturert);
  timepris := ixnera.wo_tall(l.timepris); dato := ixnera.wo_dag(l.dato);
end $$;
create or replace procedure ixnera.dtp233cl(inout ordrenr text, inout datalinjenr text, inout sekvensnr text,
  inout linjetype text, inout sum_effektiv_tid text, inout sum_fakturert_tid text, inout mekanikernr text,
  inout mekanikertekst text, inout timer_effektiv_tid text, inout timer_fakturert_tid text, inout timepris text,
  inout dato text, inout behandlingskode text, inout returkode text) language plpgsql as $$
#variable_conflict use_variable
declare o numeric := ixnera.wo_nr(ordrenr); d int := ixnera.wo_nr(datalinjenr); s int := ixnera.wo_nr(sekvensnr);
  b text := trim(coalesce(behandlingskode, '')); k text := '01';
begin
  if b = '22' then
    if not exists (select from ixnera.ordrelinje x where x.ordrenr = o and x.tilbud = '' and x.datalinjenr = d and x.slettet = '')
      then returkode := '51'; return; end if;
    select coalesce(max(x.sekvensnr), 0) + 1 into s from ixnera.tidlinje x where x.ordrenr = o and x.datalinjenr = d;
  elsif b in ('21', '23') then
    if not exists (select from ixnera.tidlinje x where x.ordrenr = o and x.datalinjenr = d and x.sekvensnr = s)
      then returkode := '51'; return; end if;
    if b = '23' then
      delete from ixnera.tidlinje x where x.ordrenr = o and x.datalinjenr = d and x.sekvensnr = s;
      returkode := '00'; return;
    end if;
  else
    returkode := '99'; return;
  end if;
  if trim(coalesce(linjetype, '')) not in ('', '7', '8') then returkode := '54'; return; end if;
  if trim(coalesce(mekanikernr, '')) = '' then returkode := '61'; return; end if;
  if ixnera.wo_dato(dato) is null then returkode := '62'; return; end if;
  insert into ixnera.tidlinje values (o, d, s, trim(coalesce(linjetype, '')), trim(mekanikernr),
    trim(coalesce(mekanikertekst, '')), ixnera.wo_nr(timer_effektiv_tid), ixnera.wo_nr(timer_fakturert_tid),
    ixnera.wo_nr(timepris), ixnera.wo_dato(dato))
  on conflict on constraint tidlinje_pkey do update set linjetype = excluded.linjetype,
    mekanikernr = excluded.mekanikernr, mekanikertekst = excluded.mekanikertekst, timer_effektiv = excluded.timer_effektiv,
    timer_fakturert = excluded.timer_fakturert, timepris = excluded.timepris, dato = excluded.dato;
  sekvensnr := s;
  call ixnera.dtp232cl(ordrenr, datalinjenr, sekvensnr, linjetype, sum_effektiv_tid, sum_fakturert_tid, mekanikernr,
    mekanikertekst, timer_effektiv_tid, timer_fakturert_tid, timepris, dato, k, returkode);
end $$;

-- dtp292R: an order's sums from its lines (VAT 25 % on lines whose VAT code is not 0; the total rounded to whole
-- kroner); the B figures are those of the part lines with skaffekode B. "51" when there is no order.
create or replace procedure ixnera.dtp292r(inout ordrenr text, inout nettobelop text, inout mvabelop text,
  inout totalbelop text, inout mvagrunnlag text, inout oresavrunding text, inout faktiskmvagrunnlag text,
  inout sumarbeid text, inout sumdeler text, inout nettobelop_b_deler text, inout mvagrunnlag_b_deler text,
  inout totalbelop_b_deler text, inout tilbud text, inout retur text) language plpgsql as $$
#variable_conflict use_variable
declare o numeric := ixnera.wo_nr(ordrenr); t text := upper(trim(coalesce(tilbud, ''))); s record;
begin
  if not ixnera.wo_finnes(o, t) then retur := '51'; return; end if;
  select coalesce(sum(ixnera.wo_belop(l)), 0) netto,
    coalesce(sum(ixnera.wo_belop(l)) filter (where l.mvakode <> '0'), 0) grunnlag,
    coalesce(sum(ixnera.wo_belop(l)) filter (where l.delenr = ''), 0) arbeid,
    coalesce(sum(ixnera.wo_belop(l)) filter (where l.delenr <> ''), 0) deler,
    coalesce(sum(ixnera.wo_belop(l)) filter (where l.delenr <> '' and l.skaffekode = 'B'), 0) bnetto,
    coalesce(sum(ixnera.wo_belop(l)) filter (where l.delenr <> '' and l.skaffekode = 'B' and l.mvakode <> '0'), 0) bgrunnlag
  into s from ixnera.ordrelinje l where l.ordrenr = o and l.tilbud = t and l.slettet = '';
  nettobelop := ixnera.wo_tall(s.netto); mvagrunnlag := ixnera.wo_tall(s.grunnlag);
  faktiskmvagrunnlag := mvagrunnlag; mvabelop := ixnera.wo_tall(round(s.grunnlag * 0.25, 2));
  totalbelop := ixnera.wo_tall(round(s.netto + s.grunnlag * 0.25));
  oresavrunding := ixnera.wo_tall(round(s.netto + s.grunnlag * 0.25) - (s.netto + round(s.grunnlag * 0.25, 2)));
  sumarbeid := ixnera.wo_tall(s.arbeid); sumdeler := ixnera.wo_tall(s.deler);
  nettobelop_b_deler := ixnera.wo_tall(s.bnetto); mvagrunnlag_b_deler := ixnera.wo_tall(s.bgrunnlag);
  totalbelop_b_deler := ixnera.wo_tall(round(s.bnetto + s.bgrunnlag * 0.25, 2)); retur := '00';
end $$;

-- Order lists: the open orders (or the invoiced ones) of a customer and/or regnr (blank = any). Column 16 is the
-- rental car's regnr, or for invoiced orders the invoice number.
create type ixnera.wo_ordrerad as (ordrenr text, regnr text, inndato text, innkl text, status text, kundenr text,
  delestatus text, anmstatus text, anmbruker text, ankstatus text, ordredato text, merke text, modkode text, modbet text,
  aarsmod text, navn text, kol16 text, ordresum text, betaler text, fakturatype text, selgernr text, selgernavn text,
  salgskanal text, bookingdato date, bookingtid time, epost text);
create or replace function ixnera.wo_ordrer(kundenr text, regnr text, fakturert boolean) returns setof ixnera.wo_ordrerad
language sql stable as $$
  select o.ordrenr::text, o.regnr, ixnera.wo_dag(o.inndato), to_char(o.innkl, 'HH24MI'), o.status, o.kundenr::text,
    o.delestatus, o.anmstatus, o.anmbruker, o.ankstatus, ixnera.wo_dag(o.ordredato), coalesce(b.bmrkfb, ''),
    coalesce(b.bmkdfb, ''), '', '', coalesce(r.rnvnfr, ''), case when $3 then o.fakturanr::text else o.leiebilregnr end,
    (select ixnera.wo_tall(sum(ixnera.wo_belop(l))) from ixnera.ordrelinje l where l.ordrenr = o.ordrenr and l.tilbud = ''
       and l.slettet = ''),
    o.betaler::text, o.fakturatype, o.selgernr, coalesce(u.navn, ''), o.salgskanal, o.booket::date, o.booket::time, ''
  from ixnera.ordre o left join qs36f."D.RESK" r on r.rktofr = o.kundenr
    left join qs36f."D.BREG" b on trim(b.bregfb) = o.regnr left join ixnera.brukere u on u.selgernr = o.selgernr and o.selgernr <> ''
  where (o.status = 'F') = $3 and ixnera.wo_nr($1) in (0, o.kundenr) and trim(coalesce($2, '')) in ('', o.regnr) $$;
-- dtp063r: by order number; dtp0631r: by regnr; dtp064r: the invoiced orders.
create or replace function ixnera.dtp063r(kundenr text, regnr text) returns setof ixnera.wo_ordrerad language sql stable as $$
  select * from ixnera.wo_ordrer($1, $2, false) a order by a.ordrenr::numeric $$;
create or replace function ixnera.dtp0631r(kundenr text, regnr text) returns setof ixnera.wo_ordrerad language sql stable as $$
  select * from ixnera.wo_ordrer($1, $2, false) a order by a.regnr, a.ordrenr::numeric $$;
create or replace function ixnera.dtp064r(kundenr text, regnr text) returns setof ixnera.wo_ordrerad language sql stable as $$
  select * from ixnera.wo_ordrer($1, $2, true) a order by a.ordrenr::numeric $$;

-- dtp049r: open orders of a customer (user or payer; blank = all): order, customer, name, regnr, description,
-- ownership (S = vehicle sold), order date, remark status, its user, arrival status, I = internal.
create or replace function ixnera.dtp049r(kundeid text) returns table (ordrenr text, kundenr text, navn text, regnr text,
  beskrivelse text, eiendom text, ordredato text, anmstatus text, anmbruker text, ankstatus text, intern text)
language sql stable as $$
  select o.ordrenr::text, o.kundenr::text, coalesce(r.rnvnfr, ''), o.regnr, o.beskrivelse, o.eiendom,
    ixnera.wo_dag(o.ordredato), o.anmstatus, o.anmbruker, o.ankstatus, o.intern
  from ixnera.ordre o left join qs36f."D.RESK" r on r.rktofr = o.kundenr
  where o.status = 'A' and (ixnera.wo_nr($1) = 0 or ixnera.wo_nr($1) in (o.kundenr, o.betaler)) order by o.ordrenr $$;
-- dtp035r: open orders of a regnr: order, customer, name, regnr, ownership (S = sold), description.
create or replace function ixnera.dtp035r(regnr text) returns table (ordrenr text, kundenr text, navn text, regnr text,
  eiendom text, beskrivelse text) language sql stable as $$
  select o.ordrenr::text, o.kundenr::text, coalesce(r.rnvnfr, ''), o.regnr, o.eiendom, o.beskrivelse
  from ixnera.ordre o left join qs36f."D.RESK" r on r.rktofr = o.kundenr
  where o.status = 'A' and o.regnr = trim($1) order by o.ordrenr $$;
-- dtp067r: open orders whose parts status is one of a comma list (blank = any set status), at one stock location
-- (the second parameter; blank = all).
create type ixnera.wo_delerad as (ordrenr text, regnr text, inndato text, innkl text, status text, kundenr text,
  delestatus text, anmstatus text, anmbruker text, ankstatus text, fakturatype text, navn text, dato text, utdato text, utkl text);
create or replace function ixnera.dtp067r(statuskode text, lagernr text) returns setof ixnera.wo_delerad
language sql stable as $$
  select o.ordrenr::text, o.regnr, ixnera.wo_dag(o.inndato), to_char(o.innkl, 'HH24MI'), o.status, o.kundenr::text,
    o.delestatus, o.anmstatus, o.anmbruker, o.ankstatus, o.fakturatype, coalesce(r.rnvnfr, ''), ixnera.wo_dag(o.ordredato),
    ixnera.wo_dag(o.utdato), coalesce(to_char(o.utkl, 'HH24MI'), '')
  from ixnera.ordre o left join qs36f."D.RESK" r on r.rktofr = o.kundenr
  where o.status = 'A' and o.delestatus <> '' and trim(coalesce($2, '')) in ('', o.lagernr)
    and (trim(coalesce($1, '')) = '' or ixnera.wo_nr(o.delestatus) in
         (select ixnera.wo_nr(k) from unnest(string_to_array($1, ',')) k))
  order by o.ordrenr $$;
create or replace function ixnera.dtp067r(statuskode text) returns setof ixnera.wo_delerad language sql stable as $$
  select * from ixnera.dtp067r($1, '') $$;

-- dtp223cl: an order's status and header. The returcode sent chooses: "01" read, "02" save the header values sent
-- (blank = unchanged; "32" when the order is invoiced, "61" for a bad date), "09" reopen an invoiced order ("53" when
-- it is not invoiced). "51" when there is no order. The values go back as the order then holds them.
create or replace procedure ixnera.dtp223cl(inout ordrenr text, inout ordrestatus text, inout delestatusa text,
  inout delestatusb text, inout tidstatustid text, inout tidstatustidr text, inout rekvisisjonsstatus text,
  inout belop text, inout ordredato text, inout fakturatype text, inout fakturadato text, inout forfallsdato text,
  inout forfallstid text, inout regnr text, inout regnrbeskrivelse text, inout betalerskundenr text, inout kundenavn text,
  inout smsbelop text, inout sms text, inout returcode text) language plpgsql as $$
#variable_conflict use_variable
declare o numeric := ixnera.wo_nr(ordrenr); h ixnera.ordre; k text := trim(coalesce(returcode, ''));
  f text := ''; v text;
begin
  select * into h from ixnera.ordre x where x.ordrenr = o;
  if not found then returcode := '51'; return; end if;
  if k = '02' then
    if h.status = 'F' then returcode := '32'; return; end if;
    foreach v in array array[ordredato, fakturadato, forfallsdato] loop
      if trim(coalesce(v, '')) <> '' and ixnera.wo_dato(v) is null then returcode := '61'; return; end if;
    end loop;
    update ixnera.ordre x set ordredato = coalesce(ixnera.wo_ymd(ixnera.wo_dato(ordredato)), x.ordredato),
      fakturatype = coalesce(nullif(trim(fakturatype), ''), x.fakturatype),
      fakturadato = coalesce(ixnera.wo_ymd(ixnera.wo_dato(fakturadato)), x.fakturadato),
      forfallsdato = coalesce(ixnera.wo_dato(forfallsdato), x.forfallsdato),
      forfallstid = coalesce(nullif(trim(forfallstid), ''), x.forfallstid), regnr = coalesce(nullif(trim(regnr), ''), x.regnr),
      regnrbeskrivelse = coalesce(nullif(trim(regnrbeskrivelse), ''), x.regnrbeskrivelse),
      betaler = case when ixnera.wo_nr(betalerskundenr) = 0 then x.betaler else ixnera.wo_nr(betalerskundenr) end,
      smsbelop = coalesce(nullif(trim(smsbelop), ''), x.smsbelop), sms = coalesce(nullif(trim(sms), ''), x.sms)
    where x.ordrenr = o returning * into h;
  elsif k = '09' then
    if h.status <> 'F' then returcode := '53'; return; end if;
    update ixnera.ordre x set status = 'A', fakturanr = 0, fakturadato = 0 where x.ordrenr = o returning * into h;
    update ixnera.ordrelinje x set status = 'A' where x.ordrenr = o and x.tilbud = '';
  end if;
  ordrestatus := h.status; delestatusa := h.delestatus; delestatusb := h.delestatus_b; tidstatustid := h.tidstatus;
  tidstatustidr := h.tidstatus_tidr; rekvisisjonsstatus := h.rekvisisjonsstatus;
  belop := (select ixnera.wo_tall(sum(ixnera.wo_belop(l))) from ixnera.ordrelinje l where l.ordrenr = o and l.tilbud = ''
            and l.slettet = '');
  ordredato := ixnera.wo_dag(h.ordredato); fakturatype := h.fakturatype; fakturadato := ixnera.wo_dag(h.fakturadato);
  forfallsdato := ixnera.wo_dag(h.forfallsdato); forfallstid := h.forfallstid; regnr := h.regnr;
  regnrbeskrivelse := h.regnrbeskrivelse; betalerskundenr := h.betaler;
  kundenavn := coalesce((select r.rnvnfr from qs36f."D.RESK" r where r.rktofr = h.kundenr), '');
  smsbelop := h.smsbelop; sms := h.sms; returcode := '00';
end $$;

-- dtp229cl ("01"): the PKK dates of a regnr (its chassis number's in ixnera.pkkdato) into siste/neste; behkode "52" when
-- the PKK is marked done on this order (ixnera.pkkordre), "00" when the next PKK is less than two months away or past.
create or replace procedure ixnera.dtp229cl(inout regnr text, inout ordrenr text, inout siste text, inout neste text,
  inout kontrollutfort text, inout behkode text) language plpgsql as $$
#variable_conflict use_variable
declare p record;
begin
  select k.sist, k.neste into p from qs36f."D.BREG" b join ixnera.pkkdato k on k.chassisnr = b.bchnfb
  where b.bregfb = trim(regnr) and b.bchnfb <> '';
  siste := rpad(ixnera.wo_dag(p.sist), 10); neste := rpad(ixnera.wo_dag(p.neste), 10);
  if exists (select from ixnera.pkkordre o where o.regnr = trim(regnr) and o.ordrenr = trim(ordrenr)) then
    behkode := '52';
  elsif p.neste <= current_date + interval '2 months' then
    behkode := '00';
  end if;
end $$;

-- dtp074r: the order's text lines.
create or replace function ixnera.dtp074r(ordrenr text, ant_lin text) returns table (tekstlinje text) language sql stable as $$
  select l.tekst from ixnera.ordrelinje l where l.ordrenr = ixnera.wo_nr($1) and l.tilbud = '' and l.slettet = ''
    and l.linjetype like 'TX%' order by l.sekvensnr $$;
-- dtp045R: the order's parts: part number, text, amount, delivered.
create or replace function ixnera.dtp045r(ordrenr text) returns table (delenr text, tekst text, antall text, levert text)
language sql stable as $$
  select l.delenr, l.tekst, ixnera.wo_tall(l.antall), ixnera.wo_tall(l.antalllevert) from ixnera.ordrelinje l
  where l.ordrenr = ixnera.wo_nr($1) and l.tilbud = '' and l.slettet = '' and l.delenr <> '' order by l.sekvensnr $$;
-- dtp245R: "01" reads the order's parts status, any other code sets it. "51" when there is no order.
create or replace procedure ixnera.dtp245r(inout ordrenr text, inout kode text) language plpgsql as $$
#variable_conflict use_variable
begin
  if trim(coalesce(kode, '')) = '01' then
    kode := coalesce((select x.delestatus from ixnera.ordre x where x.ordrenr = ixnera.wo_nr(ordrenr)), '51');
  else
    update ixnera.ordre x set delestatus = trim(coalesce(kode, '')) where x.ordrenr = ixnera.wo_nr(ordrenr);
  end if;
end $$;
-- dtp234r: the journal of an order number (DSIT001): "00" with it in p2, or "51".
create or replace procedure ixnera.dtp234r(inout ordrenr text, inout dagboknr text, inout retur text) language plpgsql as $$
#variable_conflict use_variable
begin
  select s.tdnrfs::text into dagboknr from dagvdta.dsit001 s
  where s.ton2fs = ixnera.wo_nr(ordrenr) and s.ton2fs <> 0 limit 1;
  retur := case when found then '00' else '51' end;
end $$;
-- dtp256cl: an order's mileage, kode "01" read, "21" write ("61" not a number); "51" no order.
create or replace procedure ixnera.dtp256cl(inout ordrenr text, inout km text, inout kode text) language plpgsql as $$
#variable_conflict use_variable
declare o numeric := ixnera.wo_nr(ordrenr);
begin
  if not ixnera.wo_finnes(o, '') then kode := '51'; return; end if;
  if trim(coalesce(kode, '')) = '21' then
    if trim(coalesce(km, '')) !~ '^\d+$' then kode := '61'; return; end if;
    update ixnera.ordre x set km = trim(km)::numeric where x.ordrenr = o;
  end if;
  km := (select x.km from ixnera.ordre x where x.ordrenr = o); kode := '00';
end $$;
-- dtp317r: an order's date as dd/mm/yyyy, returkode "01" read, "21" write ("61" bad date); "51" no order.
create or replace procedure ixnera.dtp317r(inout ordrenr text, inout ordredato text, inout returkode text) language plpgsql as $$
#variable_conflict use_variable
declare o numeric := ixnera.wo_nr(ordrenr);
begin
  if not ixnera.wo_finnes(o, '') then returkode := '51'; return; end if;
  if trim(coalesce(returkode, '')) = '21' then
    if ixnera.wo_dato(ordredato) is null then returkode := '61'; return; end if;
    update ixnera.ordre x set ordredato = ixnera.wo_ymd(ixnera.wo_dato(ordredato)) where x.ordrenr = o;
  end if;
  ordredato := (select ixnera.wo_dag(x.ordredato) from ixnera.ordre x where x.ordrenr = o); returkode := '00';
end $$;
-- dtp225cl "01": an order's invoice details ("51" no order); the form, copies and printer values go back as sent.
-- "06" prints the order's invoice (and logs the copy form and printer for later copies, 12_journal_parts.sql), "07"
-- prints it as a test: "00", or "51" when the order is not in GHEAD. "08" keeps the invoice date, due date, due time
-- and invoice type sent on the open order (for dtp280r's invoice). Other codes hand the parameters back.
create or replace procedure ixnera.dtp225cl(inout ordrenr text, inout ordredato text, inout belop text,
  inout ordrestatus text, inout fakturatype text, inout formular_faktura text, inout kopier text, inout formular_kopi text,
  inout skriverid text, inout fakturadato text, inout forfallsdato text, inout forfallstid text, inout regnr text,
  inout regnrbeskrivelse text, inout betalerskundenr text, inout betalersnavn text, inout returkode text) language plpgsql as $$
#variable_conflict use_variable
declare h ixnera.ordre;
begin
  if trim(coalesce(returkode, '')) in ('06', '07') then
    if not exists (select from qs36f."D.GHEAD" g where g.pon2fg = ixnera.dtp_nr(ordrenr) and g.pkodfg = '') then
      returkode := '51';
      return;
    end if;
    if trim(returkode) = '06' then
      insert into ixnera.fakturautskrift (ordrenr, formular, skriver, skuff)
      values (ixnera.dtp_nr(ordrenr), coalesce(trim(formular_kopi), ''), coalesce(trim(skriverid), ''), '');
    end if;
    returkode := '00';
    return;
  end if;
  if trim(coalesce(returkode, '')) = '08' then
    update ixnera.ordre x set fakturadato = coalesce(ixnera.wo_ymd(ixnera.wo_dato(fakturadato)), x.fakturadato),
      forfallsdato = coalesce(ixnera.wo_dato(forfallsdato), x.forfallsdato), forfallstid = trim(coalesce(forfallstid, '')),
      fakturatype = trim(coalesce(fakturatype, '')) where x.ordrenr = ixnera.wo_nr(ordrenr) and x.status = 'A';
  end if;
  if trim(coalesce(returkode, '')) <> '01' then return; end if;
  select * into h from ixnera.ordre x where x.ordrenr = ixnera.wo_nr(ordrenr);
  if not found then returkode := '51'; return; end if;
  ordredato := ixnera.wo_dag(h.ordredato); ordrestatus := h.status; fakturatype := h.fakturatype;
  belop := (select ixnera.wo_tall(sum(ixnera.wo_belop(l))) from ixnera.ordrelinje l where l.ordrenr = h.ordrenr
            and l.tilbud = '' and l.slettet = '');
  fakturadato := ixnera.wo_dag(h.fakturadato); forfallsdato := ixnera.wo_dag(h.forfallsdato); forfallstid := h.forfallstid;
  regnr := h.regnr; regnrbeskrivelse := h.regnrbeskrivelse; betalerskundenr := h.betaler;
  betalersnavn := coalesce((select r.rnvnfr from qs36f."D.RESK" r where r.rktofr = h.betaler), ''); returkode := '00';
end $$;
-- dtp251cl: sets an order's invoice type ("51" no order, "32" invoiced).
create or replace procedure ixnera.dtp251cl(inout ordrenr text, inout invoicetype text, inout returkode text) language plpgsql as $$
#variable_conflict use_variable
declare h ixnera.ordre;
begin
  select * into h from ixnera.ordre x where x.ordrenr = ixnera.wo_nr(ordrenr);
  if not found then returkode := '51'; return; end if;
  if h.status = 'F' then returkode := '32'; return; end if;
  update ixnera.ordre x set fakturatype = trim(coalesce(invoicetype, '')) where x.ordrenr = h.ordrenr;
  returkode := '00';
end $$;
-- dtp231cl: deletes an order (or with tilbudskode A an offer) with its lines: "00", or "01" when it had part lines
-- (a return list to print); "51" not there, "53" invoiced.
create or replace procedure ixnera.dtp231cl(inout ordrenr text, inout behkode text, inout tilbudskode text,
  inout returkode text) language plpgsql as $$
#variable_conflict use_variable
declare o numeric := ixnera.wo_nr(ordrenr); t text := upper(trim(coalesce(tilbudskode, '')));
begin
  if not ixnera.wo_finnes(o, t) then returkode := '51'; return; end if;
  if t = '' and (select x.status from ixnera.ordre x where x.ordrenr = o) = 'F' then returkode := '53'; return; end if;
  returkode := case when exists (select from ixnera.ordrelinje l where l.ordrenr = o and l.tilbud = t and l.slettet = ''
    and l.delenr <> '') then '01' else '00' end;
  delete from ixnera.ordrelinje l where l.ordrenr = o and l.tilbud = t;
  if t = 'A' then delete from ixnera.tilbud x where x.tilbudsnr = o;
  else delete from ixnera.tidlinje x where x.ordrenr = o; delete from ixnera.ordre x where x.ordrenr = o; end if;
end $$;
-- dtp271r: credits an invoiced order: a new invoiced order with the lines' amounts negated, and with kode D also a
-- new open order with the lines, both noted on the order. behkode comes back "00", "51" no order, "53" not invoiced.
create or replace procedure ixnera.dtp271r(inout ordrenr text, inout kode text, inout behkode text) language plpgsql as $$
#variable_conflict use_variable
declare h ixnera.ordre; k numeric; n numeric := 0; f numeric;
begin
  select * into h from ixnera.ordre x where x.ordrenr = ixnera.wo_nr(ordrenr);
  if not found then behkode := '51'; return; end if;
  if h.status <> 'F' then behkode := '53'; return; end if;
  k := ixnera.wo_nytt_ordrenr();
  select coalesce(max(x.fakturanr), 0) + 1 into f from ixnera.ordre x;
  insert into ixnera.ordre (ordrenr, kundenr, betaler, regnr, status, fakturatype, fakturadato, fakturanr)
  values (k, h.kundenr, h.betaler, h.regnr, 'F', h.fakturatype, ixnera.wo_ymd(current_date), f);
  insert into ixnera.ordrelinje select (jsonb_populate_record(l, jsonb_build_object('ordrenr', k, 'antall', -l.antall,
    'antalllevert', -l.antalllevert))).* from ixnera.ordrelinje l where l.ordrenr = h.ordrenr and l.tilbud = '';
  if upper(trim(coalesce(kode, ''))) = 'D' then
    n := k + 100;
    insert into ixnera.ordre (ordrenr, kundenr, betaler, regnr, regnrbeskrivelse, fakturatype)
    values (n, h.kundenr, h.betaler, h.regnr, h.regnrbeskrivelse, h.fakturatype);
    insert into ixnera.ordrelinje select (jsonb_populate_record(l, jsonb_build_object('ordrenr', n, 'antalllevert', 0,
      'antallrestnotert', 0, 'status', 'A'))).* from ixnera.ordrelinje l where l.ordrenr = h.ordrenr and l.tilbud = '';
  end if;
  update ixnera.ordre x set kreditnota = k, nyordre = n where x.ordrenr = h.ordrenr;
  behkode := '00';
end $$;
-- dtp296R: the credit note's order number and the new order's of a credited order ("51" no order).
create or replace procedure ixnera.dtp296r(inout ordrenr text, inout kreditnotaordrenr text, inout nyordrenr text,
  inout returkode text) language plpgsql as $$
#variable_conflict use_variable
declare h ixnera.ordre;
begin
  select * into h from ixnera.ordre x where x.ordrenr = ixnera.wo_nr(ordrenr);
  if not found then returkode := '51'; return; end if;
  kreditnotaordrenr := coalesce(nullif(h.kreditnota, 0)::text, ''); nyordrenr := coalesce(nullif(h.nyordre, 0)::text, '');
  returkode := '00';
end $$;
-- dtp287r: the order of an invoice number ("51" none).
create or replace procedure ixnera.dtp287r(inout fakturanr text, inout ordrenr text, inout returkode text) language plpgsql as $$
#variable_conflict use_variable
begin
  select x.ordrenr::text into ordrenr from ixnera.ordre x where x.fakturanr = ixnera.wo_nr(fakturanr) and x.fakturanr <> 0;
  returkode := case when found then '00' else '51' end;
end $$;
-- dtp282r: the close-out check: VAT status "65" when the lines carry more than one VAT code, rest status "71" when
-- parts are back-ordered on the order, else "00"; returkode "51" when there is no order.
create or replace procedure ixnera.dtp282r(inout ordrenr text, inout returkodemva text, inout returkoderest text,
  inout returkode text) language plpgsql as $$
#variable_conflict use_variable
declare o numeric := ixnera.wo_nr(ordrenr);
begin
  if not ixnera.wo_finnes(o, '') then returkode := '51'; return; end if;
  select case when count(distinct l.mvakode) > 1 then '65' else '00' end,
    case when bool_or(l.antallrestnotert > 0) then '71' else '00' end into returkodemva, returkoderest
  from ixnera.ordrelinje l where l.ordrenr = o and l.tilbud = '' and l.slettet = '';
  returkode := '00';
end $$;
-- dtp276r: the order's regnr, user (customer) and payer ("51" no order).
create or replace procedure ixnera.dtp276r(inout ordrenr text, inout regnr text, inout bruker text, inout betaler text,
  inout retur text) language plpgsql as $$
#variable_conflict use_variable
declare h ixnera.ordre;
begin
  select * into h from ixnera.ordre x where x.ordrenr = ixnera.wo_nr(ordrenr);
  if not found then retur := '51'; return; end if;
  regnr := h.regnr; bruker := h.kundenr; betaler := h.betaler; retur := '00';
end $$;
-- dtp260cl: order locks, returkode "01" check, "22" set (held by another: "53" with holder), "21" take over,
-- "23" release own lock. The holder (user, workstation) comes back; "00" not locked by another, "51" no order,
-- "52" invoiced.
create or replace procedure ixnera.dtp260cl(inout ordernr text, inout brukerid text, inout skjermid text,
  inout returkode text) language plpgsql as $$
#variable_conflict use_variable
declare o numeric := ixnera.wo_nr(ordernr); k text := trim(coalesce(returkode, '')); l ixnera.ordrelas;
  meg text := upper(current_user); s text := coalesce((select b.wsid from ixnera.brukere b where b.brukerid = upper(current_user)), '');
begin
  if not ixnera.wo_finnes(o, '') then returkode := '51'; return; end if;
  if (select x.status from ixnera.ordre x where x.ordrenr = o) = 'F' then returkode := '52'; return; end if;
  select * into l from ixnera.ordrelas x where x.ordrenr = o;
  if k = '21' or (k = '22' and (l is null or l.brukerid = meg)) then
    insert into ixnera.ordrelas values (o, meg, s) on conflict (ordrenr) do update set brukerid = meg, skjermid = s
    returning * into l;
  elsif k = '23' and l.brukerid = meg then
    delete from ixnera.ordrelas x where x.ordrenr = o; l := null;
  end if;
  brukerid := coalesce(l.brukerid, ''); skjermid := coalesce(l.skjermid, '');
  returkode := case when l.brukerid is null or (l.brukerid = meg and k <> '23') then '00' else '53' end;
end $$;
-- dtp046r: offers of a customer and/or regnr (blank = any): journal, customer, regnr, date, time, offer, status.
create or replace function ixnera.dtp046r(kundenr text, regnr text) returns table (dagboknr text, kundenr text,
  regnr text, dato text, tid text, tilbudsnr text, status text) language sql stable as $$
  select t.dagboknr::text, t.kundenr::text, t.regnr, ixnera.wo_dag(t.opprettet::date), to_char(t.opprettet, 'HH24:MI'),
    t.tilbudsnr::text, t.status
  from ixnera.tilbud t where ixnera.wo_nr($1) in (0, t.kundenr) and trim(coalesce($2, '')) in ('', t.regnr)
  order by t.tilbudsnr $$;
-- dtp059r: an offer's lines for print (line type and text), with "N" without the B parts.
create or replace function ixnera.dtp059r(tilbudsnr text, utskriftskode text) returns table (linje text) language sql stable as $$
  select l.linjetype || ' ' || l.tekst from ixnera.ordrelinje l
  where l.ordrenr = ixnera.wo_nr($1) and l.tilbud = 'A' and l.slettet = ''
    and not (upper(trim(coalesce($2, ''))) = 'N' and l.delenr <> '' and l.skaffekode = 'B')
  order by l.sekvensnr $$;
-- dtp244CL: makes an order of an offer: the offer's customer, regnr and lines; the offer's journal gets the order
-- number (DSIT001, and the journal stand-in's ixnera.dagbok). "51" no offer, "52" already made into an order.
create or replace procedure ixnera.dtp244cl(inout tilbudsnr text, inout ordrenr text, inout retur text) language plpgsql as $$
#variable_conflict use_variable
declare t ixnera.tilbud; o numeric;
begin
  select * into t from ixnera.tilbud x where x.tilbudsnr = ixnera.wo_nr(tilbudsnr);
  if not found then retur := '51'; return; end if;
  if t.ordrenr <> 0 then ordrenr := t.ordrenr; retur := '52'; return; end if;
  o := ixnera.wo_nytt_ordrenr();
  insert into ixnera.ordre (ordrenr, kundenr, betaler, regnr) values (o, t.kundenr, t.kundenr, t.regnr);
  insert into ixnera.ordrelinje select (jsonb_populate_record(l, jsonb_build_object('ordrenr', o, 'tilbud', ''))).*
  from ixnera.ordrelinje l where l.ordrenr = t.tilbudsnr and l.tilbud = 'A';
  update ixnera.tilbud x set status = 'O', ordrenr = o where x.tilbudsnr = t.tilbudsnr;
  if t.dagboknr <> 0 then
    update dagvdta.dsit001 s set ton2fs = o where s.tdnrfs = t.dagboknr;
    if not found then insert into dagvdta.dsit001 (tdnrfs, ton2fs) values (t.dagboknr, o); end if;
    update ixnera.dagbok d set f[13] = o::text where d.nr = t.dagboknr;
  end if;
  ordrenr := o; retur := '00';
end $$;
