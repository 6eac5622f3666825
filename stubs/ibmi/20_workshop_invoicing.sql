-- Stand-in for the IBM i programs and tables of workshop invoicing, workshop lists and printouts.
-- Builds on the workshop orders of 09_workshop_orders.sql (GHEAD/GHHD and GDET/GHDT as ixnera.ordre and ordrelinje,
-- wo_* helpers, dtp292r's sums).
-- ixnera.betaler_overstyrt, fakturalogg, mvaflytting and rapportvalg are this stand-in's own keeping.
set client_min_messages = warning;
\o /dev/null

-- The vehicle programs that GenererFaktura calls (dtp207cl, dtp298r, dtp238r) are in 14_vehicles.sql.

-- Amounts as the invoice programs print them: "1.234,50"; a yyyymmdd number from a date in any form wo_dato takes.
create or replace function ixnera.iv_belop(n numeric) returns text language sql immutable as $$
  select translate(to_char(coalesce(n, 0), 'FM999,999,990.00'), ',.', '.,') $$;
create or replace function ixnera.iv_ymd(s text) returns numeric language sql immutable as $$
  select coalesce(to_char(ixnera.wo_dato(s), 'YYYYMMDD')::numeric, 0) $$;
-- A KID: the digits with a MOD10 (Luhn) check digit.

-- Host tables: the journal's creation date, the offers' journal, the workshop price list, parts, sales channels and the
-- invoiced (DHHD/DHDT) and open (DHEAD/DDET) heads and lines of parts orders (the workshop's are in 09_workshop_orders.sql).
create table if not exists dagvdta.dsit001 (tdnrfs numeric(7) not null default 0);
alter table dagvdta.dsit001 add column if not exists tknrfs numeric(6) not null default 0,
  add column if not exists tregfs char(10) not null default '', add column if not exists tsn1fs char(3) not null default '',
  add column if not exists tsd1fs date not null default '0001-01-01', add column if not exists tsd3fs date not null default '0001-01-01',
  add column if not exists tsk3fs time not null default '00:00', add column if not exists ton2fs numeric(7) not null default 0;
create table if not exists dagvdta.dsit002 (tdnrfs numeric(7) not null default 0);
alter table dagvdta.dsit002 add column if not exists tknrfs numeric(6) not null default 0,
  add column if not exists tregfs char(10) not null default '', add column if not exists tsn1fs char(3) not null default '',
  add column if not exists tsd1fs date not null default '0001-01-01', add column if not exists ton2fs numeric(7) not null default 0;
create table if not exists lvsqldta.prlverk (prlvtekst char(40) not null default '');
alter table lvsqldta.prlverk add column if not exists prlvant numeric(5, 2) not null default 0,
  add column if not exists prlvpris numeric(9, 2) not null default 0;
create table if not exists qs36f."D.VARE" (vvnrff char(20) not null default '');
alter table qs36f."D.VARE" add column if not exists vmrkff char(3) not null default '',
  add column if not exists vgrnff char(5) not null default '';
create table if not exists qs36f."D.SKAN" (ksknfg char(2) not null default '');
alter table qs36f."D.SKAN" add column if not exists ktxtfg char(30) not null default '',
  add column if not exists kasdfg numeric(3) not null default 0;
create function pg_temp.iv_cols(t text, typ text, cols text) returns void language plpgsql as $$
declare c text;
begin
  foreach c in array string_to_array(cols, ' ') loop
    execute format('alter table %s add column if not exists %I %s not null default %s', t, c, typ,
      case when typ like 'char%' then '''''' else '0' end);
  end loop;
end $$;
create table if not exists qs36f."D.DHHD" (ponrfv numeric(7) not null default 0);
create table if not exists qs36f."D.DHEAD" (ponrfv numeric(7) not null default 0);
create table if not exists qs36f."D.DHDT" (qonrfv numeric(7) not null default 0);
create table if not exists qs36f."D.DDET" (qonrfv numeric(7) not null default 0);
select pg_temp.iv_cols(t, 'char(1)', 'pkodfv'), pg_temp.iv_cols(t, 'numeric(8)', 'pfdtfv podtfv'),
  pg_temp.iv_cols(t, 'numeric(7)', 'pfnrfv'), pg_temp.iv_cols(t, 'char(10)', 'pregfv')
from unnest(array['qs36f."D.DHHD"', 'qs36f."D.DHEAD"']) t;
select pg_temp.iv_cols(t, 'numeric(9,2)', 'qlevfv qrstfv'), pg_temp.iv_cols(t, 'char(20)', 'qvnrfv'),
  pg_temp.iv_cols(t, 'numeric(11,2)', 'qsprfv qlsmfv qntifv'), pg_temp.iv_cols(t, 'numeric(5,2)', 'qrabfv'),
  pg_temp.iv_cols(t, 'char(2)', 'qsknfv'), pg_temp.iv_cols(t, 'char(30)', 'qtxtfv'),
  pg_temp.iv_cols(t, 'char(1)', 'qrecfv qkodfv'), pg_temp.iv_cols(t, 'numeric(8)', 'qtrdfv')
from unnest(array['qs36f."D.DHDT"', 'qs36f."D.DDET"']) t;

-- This stand-in's own keeping: an order's overriding payer (per kode), the invoice log (dap208r slots 4-21 by
-- system, store and invoice number), VAT moved from one order to another, and each user's last report choices.
create table if not exists ixnera.betaler_overstyrt (ordrenr numeric(7), kode text, navn text not null default '',
  adr1 text not null default '', adr2 text not null default '', postnr text not null default '',
  poststed text not null default '', land text not null default '', primary key (ordrenr, kode));
create table if not exists ixnera.fakturalogg (systemkode text, lagernr text, fakturanr text, f text[] not null,
  primary key (systemkode, lagernr, fakturanr));
create table if not exists ixnera.mvaflytting (fraordre numeric(7) primary key, tilordre numeric(7) not null,
  momsbelop numeric(11, 2) not null default 0);
create table if not exists ixnera.rapportvalg (program text, brukerid text, verdier text[] not null,
  primary key (program, brukerid));

-- dap208r: the invoice log. "30" saves the entry (the customer's name from RESK and the invoice date of the workshop
-- order with that invoice number where not sent; created now); "01" reads it back ("51" none). Other codes hand back.
create or replace procedure ixnera.dap208r(inout systemkode text, inout lagernr text, inout fakturanr text,
  inout kundenr text, inout kundenavn text, inout fakturadato text, inout opprettetdato text, inout opprettetklokken text,
  inout kopi_dato text, inout kopi_klokken text, inout lagret_bane text, inout filnavn text, inout epostadresse text,
  inout s01 text, inout s02 text, inout s03 text, inout s04 text, inout s05 text, inout s06 text, inout anmerkning text,
  inout automatisk_anmerkning text, inout returkode text) language plpgsql as $$
#variable_conflict use_variable
declare k text[] := array[trim(coalesce(systemkode, '')), trim(coalesce(lagernr, '')), trim(coalesce(fakturanr, ''))];
  v text[];
begin
  if returkode = '30' then
    if trim(coalesce(kundenavn, '')) = '' then
      kundenavn := coalesce((select trim(r.rnvnfr) from qs36f."D.RESK" r where r.rktofr = ixnera.wo_nr(kundenr)), '');
    end if;
    if trim(coalesce(fakturadato, '')) = '' then
      fakturadato := coalesce((select ixnera.wo_dag(x.fakturadato) from ixnera.ordre x
                               where x.fakturanr = ixnera.wo_nr(k[3]) and x.fakturanr <> 0 limit 1), '');
    end if;
    opprettetdato := to_char(localtimestamp, 'DD/MM/YYYY'); opprettetklokken := to_char(localtimestamp, 'HH24:MI:SS');
    insert into ixnera.fakturalogg values (k[1], k[2], k[3], array(select coalesce(e, '') from unnest(array[kundenr,
      kundenavn, fakturadato, opprettetdato, opprettetklokken, kopi_dato, kopi_klokken, lagret_bane, filnavn, epostadresse,
      s01, s02, s03, s04, s05, s06, anmerkning, automatisk_anmerkning]) with ordinality u(e, i) order by i))
    on conflict on constraint fakturalogg_pkey do update set f = excluded.f;
    returkode := '00';
  elsif returkode = '01' then
    select l.f into v from ixnera.fakturalogg l where (l.systemkode, l.lagernr, l.fakturanr) = (k[1], k[2], k[3]);
    if v is null then returkode := '51'; return; end if;
    select v[1], v[2], v[3], v[4], v[5], v[6], v[7], v[8], v[9], v[10], v[11], v[12], v[13], v[14], v[15], v[16], v[17], v[18]
    into kundenr, kundenavn, fakturadato, opprettetdato, opprettetklokken, kopi_dato, kopi_klokken, lagret_bane, filnavn,
      epostadresse, s01, s02, s03, s04, s05, s06, anmerkning, automatisk_anmerkning;
    returkode := '00';
  end if;
end $$;

-- dtp316r: the sales channel and VAT check of an order's priced lines (not text lines): "51" no order, "52" invoiced;
-- "53" a line without a sales channel of the register (ixnera.salgskanal) or without a VAT code, "81" a line whose VAT
-- code is not its channel's; both give the first such line's sequence number, the code and the line's text. "54" an
-- internal order with VAT that has not been moved (ixnera.mvaflytting); else "00".
create or replace procedure ixnera.dtp316r(inout ordrenr text, inout linjenr text, inout feilkode text,
  inout linjetekst text, inout returkode text) language plpgsql as $$
#variable_conflict use_variable
declare h ixnera.ordre; f record;
begin
  select * into h from ixnera.ordre x where x.ordrenr = ixnera.wo_nr(ordrenr);
  if not found then returkode := '51'; return; end if;
  if h.status = 'F' then returkode := '52'; return; end if;
  select l.sekvensnr, l.tekst, case when k.kode is null or l.mvakode = '' then '53' else '81' end kode into f
  from ixnera.ordrelinje l left join ixnera.salgskanal k on k.kode = l.salgskanal
  where l.ordrenr = h.ordrenr and l.tilbud = '' and l.slettet = '' and l.linjetype not like 'T%'
    and (k.kode is null or l.mvakode = '' or l.mvakode <> trim(k.mva))
  order by l.sekvensnr, l.datalinjenr limit 1;
  if found then
    linjenr := f.sekvensnr::text; feilkode := f.kode; linjetekst := f.tekst; returkode := f.kode; return;
  end if;
  returkode := case when h.intern = 'I' and not exists (select from ixnera.mvaflytting m where m.fraordre = h.ordrenr)
    and exists (select from ixnera.ordrelinje l where l.ordrenr = h.ordrenr and l.tilbud = '' and l.slettet = ''
                and l.mvakode not in ('', '0')) then '54' else '00' end;
end $$;

-- dtp311r: an order's overriding payer (per kode): "21" stores it, any other code reads it ('' when none); "00", or
-- "51" when there is no order. The 7-parameter layout has the postal code and place as one postal address.
create or replace procedure ixnera.dtp311r(inout ordrenr text, inout kode text, inout navn text, inout adr1 text,
  inout adr2 text, inout postnr text, inout poststed text, inout land text, inout retur text) language plpgsql as $$
#variable_conflict use_variable
declare o numeric := ixnera.wo_nr(ordrenr); b ixnera.betaler_overstyrt;
begin
  if not ixnera.wo_finnes(o, '') then retur := '51'; return; end if;
  if retur = '21' then
    insert into ixnera.betaler_overstyrt values (o, trim(coalesce(kode, '')), coalesce(navn, ''), coalesce(adr1, ''),
      coalesce(adr2, ''), coalesce(postnr, ''), coalesce(poststed, ''), coalesce(land, ''))
    on conflict on constraint betaler_overstyrt_pkey do update set navn = excluded.navn, adr1 = excluded.adr1,
      adr2 = excluded.adr2, postnr = excluded.postnr, poststed = excluded.poststed, land = excluded.land;
  else
    select * into b from ixnera.betaler_overstyrt x where x.ordrenr = o and x.kode = trim(coalesce(kode, ''));
    navn := coalesce(b.navn, ''); adr1 := coalesce(b.adr1, ''); adr2 := coalesce(b.adr2, '');
    postnr := coalesce(b.postnr, ''); poststed := coalesce(b.poststed, ''); land := coalesce(b.land, '');
  end if;
  retur := '00';
end $$;
create or replace procedure ixnera.dtp311r(inout ordrenr text, inout kode text, inout navn text, inout adr1 text,
  inout adr2 text, inout postadr text, inout retur text) language plpgsql as $$
declare m text[] := regexp_match(trim(coalesce(postadr, '')), '^(\d{4})?\s*(.*)$'); pnr text := coalesce(m[1], '');
  sted text := m[2]; land text := '';
begin
  call ixnera.dtp311r(ordrenr, kode, navn, adr1, adr2, pnr, sted, land, retur);
  postadr := trim(pnr || ' ' || sted);
end $$;

-- dtp280r: the invoice run that dtp225cl "08" starts, done at once: an open order with lines is invoiced (status F,
-- the order and its lines move to GHHD/GHDT; the next invoice number, invoice date today unless set, due date the
-- invoice date unless set), then "85";
-- an invoiced order "85"; "52" no order; "99" an open order without lines.
create or replace procedure ixnera.dtp280r(inout ordrenr text, inout retur text) language plpgsql as $$
#variable_conflict use_variable
declare h ixnera.ordre;
begin
  select * into h from ixnera.ordre x where x.ordrenr = ixnera.wo_nr(ordrenr);
  if not found then retur := '52'; return; end if;
  if h.status <> 'F' then
    if not exists (select from ixnera.ordrelinje l where l.ordrenr = h.ordrenr and l.tilbud = '' and l.slettet = '') then
      retur := '99'; return;
    end if;
    update ixnera.ordre x set status = 'F', fakturanr = (select coalesce(max(y.fakturanr), 0) + 1 from ixnera.ordre y),
      fakturadato = coalesce(nullif(x.fakturadato, 0), ixnera.wo_ymd(current_date)),
      forfallsdato = coalesce(x.forfallsdato, ixnera.wo_dato(x.fakturadato::text), current_date)
    where x.ordrenr = h.ordrenr;
    update ixnera.ordrelinje x set status = 'F' where x.ordrenr = h.ordrenr and x.tilbud = '';
  end if;
  retur := '85';
end $$;

-- dtp281r: an invoiced order's invoice ("06"), or an order's test invoice ("07"): the company's letterhead
-- (ixnera.firmaopplysning of the system's prefix, else the system record), the payer (the overriding payer kode 4,
-- else the payer customer), dates dd/mm/yyyy, the print time hhmm, a KID of the invoice number, the invoice this one
-- credits, the sums of dtp292r and the VAT moved to ("H") or from ("F") this order, amounts as 1.234,50; "00", "51"
-- no order, "52" not invoiced ("06"). Rows (temporary table reply): line type (BLB/BOB/BVB work, BDD parts, TXT text,
-- TFF footer), the print line, then ANTALL, RABATT, TEXT48, LINJESUM, VARENR, PRIS, LAYOUTKODE, DATALINJE.
create or replace procedure ixnera.dtp281r(inout ordrenr text, inout aksjekapitalledetekst text,
  inout aksjekapitalbelop text, inout heravinnbetalttekst text, inout heravinnbetaltbelop text,
  inout selskapsformledetekst text, inout selskapsformtekst text, inout foretaksnummerledetekst text,
  inout foretaksnummer text, inout betalersnavn text, inout tekstfakturanr text, inout fakturanr text,
  inout betalersadresse text, inout betalersadresse2 text, inout fakturadato text, inout utskriftsklokkeslett text,
  inout betalerspostadresse text, inout regnr text, inout betalerskundenr text, inout forfallsdato text,
  inout fakturatypetekst text, inout kid text, inout ledeteksthovedkontor text, inout hovedkontornavn text,
  inout hovedkontoradresse1 text, inout hovedkontoradresse2 text, inout hovedkontorpostadresse text,
  inout originalfaktura text, inout sumore text, inout sumnetto text, inout sumgrunnlag text, inout summva text,
  inout sumtotal text, inout ordrenrmva text, inout overfortmvabelop text, inout kodeoverfortmva text,
  inout sumarbeid text, inout sumdeler text, inout firmanavn text, inout firmaadresse1 text, inout firmaadresse2 text,
  inout firmapostadresse text, inout firmatelefon text, inout firmabankgiro text, inout selgernavn text,
  inout cmdretur text) language plpgsql as $$
#variable_conflict use_variable
declare h ixnera.ordre; f ixnera.firmaopplysning; s ixnera.sysrec; b record; m ixnera.mvaflytting;
  n1 text; n2 text; n3 text; n4 text; n5 text; n6 text; n7 text; n8 text; n9 text; n10 text; n11 text; t text := ''; r text;
begin
  drop table if exists reply;
  select * into h from ixnera.ordre x where x.ordrenr = ixnera.wo_nr(ordrenr);
  if not found then cmdretur := '51'; return; end if;
  if cmdretur = '06' and h.status <> 'F' then cmdretur := '52'; return; end if;
  select * into s from ixnera.sysrec limit 1;
  select * into f from ixnera.firmaopplysning x where x.prefiks = s.prefix_qs36f;
  aksjekapitalledetekst := coalesce(f.aksjekapitaltekst, ''); aksjekapitalbelop := coalesce(f.aksjekapitalbelop, '');
  heravinnbetalttekst := coalesce(f.heravinnbetalttekst, ''); heravinnbetaltbelop := coalesce(f.heravinnbetaltbelop, '');
  selskapsformledetekst := coalesce(f.selskapsformledetekst, ''); selskapsformtekst := coalesce(f.selskapsformtekst, '');
  foretaksnummerledetekst := coalesce(f.foretaksnummerledetekst, ''); foretaksnummer := coalesce(f.foretaksnummer, '');
  ledeteksthovedkontor := coalesce(f.hovedkontorledetekst, ''); hovedkontornavn := coalesce(f.hovedkontornavn, '');
  hovedkontoradresse1 := coalesce(f.hovedkontoradresse1, ''); hovedkontoradresse2 := coalesce(f.hovedkontoradresse2, '');
  hovedkontorpostadresse := coalesce(f.hovedkontorpostadresse, '');
  firmanavn := coalesce(f.firmanavn, s.firmanavn); firmaadresse1 := coalesce(f.firmaadresse1, s.firmaadresse);
  firmaadresse2 := coalesce(f.firmaadresse2, ''); firmapostadresse := coalesce(f.firmapostadresse, s.postadresse);
  firmatelefon := coalesce(f.firmatelefon, ''); firmabankgiro := coalesce(f.firmabankgiro, '');
  select o.navn, o.adr1, o.adr2, trim(o.postnr || ' ' || o.poststed) post into b
  from ixnera.betaler_overstyrt o where o.ordrenr = h.ordrenr and o.kode = '4';
  if not found then
    select r.rnvnfr::text navn, r.radrfr::text adr1, r.rad2fr::text adr2, trim(r.rpnrfr || ' ' || r.rpadfr) post into b
    from qs36f."D.RESK" r where r.rktofr = h.betaler;
  end if;
  betalersnavn := coalesce(b.navn, ''); betalersadresse := coalesce(b.adr1, ''); betalersadresse2 := coalesce(b.adr2, '');
  betalerspostadresse := coalesce(b.post, ''); betalerskundenr := h.betaler::text; regnr := h.regnr;
  tekstfakturanr := 'Fakturanr'; fakturanr := coalesce(nullif(h.fakturanr, 0)::text, '');
  kid := case when h.fakturanr = 0 then '' else ixnera.mod10(lpad(h.fakturanr::text, 7, '0')) end;
  fakturadato := ixnera.wo_dag(h.fakturadato); forfallsdato := ixnera.wo_dag(h.forfallsdato);
  utskriftsklokkeslett := to_char(localtime, 'HH24MI');
  fakturatypetekst := coalesce((select trim(l.tekst) from ixnera.fakturalayout l where l.kode = h.fakturatype), '');
  originalfaktura := coalesce((select nullif(x.fakturanr, 0)::text from ixnera.ordre x where x.kreditnota = h.ordrenr
                               and x.ordrenr <> h.ordrenr limit 1), '');
  selgernavn := coalesce((select trim(u.navn) from ixnera.brukere u where u.selgernr = h.selgernr and h.selgernr <> ''
                          limit 1), '');
  call ixnera.dtp292r(ordrenr, n1, n2, n3, n4, n5, n6, n7, n8, n9, n10, n11, t, r);
  sumnetto := ixnera.iv_belop(ixnera.wo_nr(n1)); summva := ixnera.iv_belop(ixnera.wo_nr(n2));
  sumtotal := ixnera.iv_belop(ixnera.wo_nr(n3)); sumgrunnlag := ixnera.iv_belop(ixnera.wo_nr(n4));
  sumore := ixnera.iv_belop(ixnera.wo_nr(n5)); sumarbeid := ixnera.iv_belop(ixnera.wo_nr(n7));
  sumdeler := ixnera.iv_belop(ixnera.wo_nr(n8));
  select * into m from ixnera.mvaflytting x where h.ordrenr in (x.fraordre, x.tilordre) limit 1;
  kodeoverfortmva := case when m.fraordre = h.ordrenr then 'F' when m.tilordre = h.ordrenr then 'H' else '' end;
  ordrenrmva := coalesce(case kodeoverfortmva when 'F' then m.tilordre else m.fraordre end::text, '');
  overfortmvabelop := case when m.fraordre is null then '' else ixnera.iv_belop(m.momsbelop) end;
  create temp table reply as
  select type, case when type in ('TXT', 'TFF') then concat_ws(' ', nullif(varenr, ''), rtrim(datalinje))
    else rtrim(format('%-15s %-48s %9s %9s %6s %12s', varenr, text48, antall, pris, rabatt, linjesum)) end linje,
    antall, rabatt, text48, linjesum, varenr, pris, ''::text layoutkode, datalinje
  from (select case when l.linjetype like 'T%' then 'TXT' when l.delenr <> '' then 'BDD'
                    when l.linjetype in ('BOB', 'BVB') then l.linjetype else 'BLB' end type,
          case when l.linjetype like 'T%' then '' else ixnera.iv_belop(l.antall) end antall,
          case when l.linjetype like 'T%' then '' else ixnera.iv_belop(l.rabatt) end rabatt,
          left(l.tekst, 48) text48, case when l.linjetype like 'T%' then '' else ixnera.iv_belop(ixnera.wo_belop(l)) end linjesum,
          l.delenr varenr, case when l.linjetype like 'T%' then '' else ixnera.iv_belop(l.pris) end pris, l.tekst datalinje,
          l.sekvensnr, l.datalinjenr
        from ixnera.ordrelinje l where l.ordrenr = h.ordrenr and l.tilbud = '' and l.slettet = ''
        union all
        select 'TFF', '', '', '', '', '', '', concat_ws('  ', trim(firmanavn), trim(firmaadresse1), trim(firmapostadresse),
          nullif(trim(firmatelefon), ''), nullif(trim(firmabankgiro), '')), 2147483647, 0) x
  order by x.sekvensnr, x.datalinjenr;
  cmdretur := '00';
end $$;

-- dtp312r (EHF processing of an order): nothing in the callers shows what it does beyond the call; handed back.
create or replace procedure ixnera.dtp312r(inout ordrenr text, inout kode text) language plpgsql as $$begin end$$;

-- The printouts' choices and lines. "01" gives the user's last choices for the program (blank when none); "06" keeps
-- the choices sent and answers (reply) with the invoiced lines of the workshop (system V: GHHD/GHDT) and/or parts
-- orders (D: DHHD/DHDT; blank: both) with an invoice date between the two dates, one line each (invoice, part, text,
-- delivered, line sum), then a sum line. Other codes hand back.
create or replace function ixnera.iv_valg(program text, v text[], kode text) returns text[] language plpgsql as $$
begin
  if kode = '01' then
    return coalesce((select r.verdier from ixnera.rapportvalg r where r.program = iv_valg.program
                     and r.brukerid = upper(current_user)), array_fill(''::text, array[cardinality(v)]));
  elsif kode = '06' then
    insert into ixnera.rapportvalg values (program, upper(current_user), array(select coalesce(e, '') from unnest(v) e))
    on conflict on constraint rapportvalg_pkey do update set verdier = excluded.verdier;
  end if;
  return v;
end $$;
create or replace procedure ixnera.iv_utskrift(system text, fra text, til text) language plpgsql as $$
declare sy text := upper(trim(coalesce(system, ''))); f numeric := ixnera.iv_ymd(fra); t numeric := ixnera.iv_ymd(til);
begin
  drop table if exists reply;
  create temp table reply as
  with l as (select h.pfnrfg nr, d.qvnrfg varenr, d.qtx2fg tekst, d.qlevfg lev, d.qlsmfg belop, 1 s
             from qs36f."D.GHHD" h join qs36f."D.GHDT" d on d.qon2fg = h.pon2fg
             where sy in ('', 'V') and h.pkodfg = '' and d.qrecfg = 'D' and d.qkodfg = '' and h.pfdtfg between f and t
             union all
             select h.pfnrfv, d.qvnrfv, d.qtxtfv, d.qlevfv, d.qlsmfv, 2
             from qs36f."D.DHHD" h join qs36f."D.DHDT" d on d.qonrfv = h.ponrfv
             where sy in ('', 'D') and h.pkodfv = '' and d.qrecfv = '' and d.qkodfv = '' and h.pfdtfv between f and t)
  select linje from (select format('%-7s %-20s %-30s %9s %12s', nr, trim(varenr), trim(tekst), ixnera.iv_belop(lev),
                                   ixnera.iv_belop(belop)) linje, s, nr, varenr from l
                     union all
                     select format('%-69s %12s', 'SUM', ixnera.iv_belop(coalesce((select sum(l.belop) from l), 0))), 3, 0, ''
                    ) x order by s, nr, varenr;
end $$;
-- dtp405rny (33: 4-5 the dates, 7 the system) and dtp405r (29): the parts-sales printout.
create or replace procedure ixnera.dtp405rny(inout p1 text, inout p2 text, inout p3 text, inout p4 text, inout p5 text,
  inout p6 text, inout p7 text, inout p8 text, inout p9 text, inout p10 text, inout p11 text, inout p12 text, inout p13 text,
  inout p14 text, inout p15 text, inout p16 text, inout p17 text, inout p18 text, inout p19 text, inout p20 text,
  inout p21 text, inout p22 text, inout p23 text, inout p24 text, inout p25 text, inout p26 text, inout p27 text,
  inout p28 text, inout p29 text, inout p30 text, inout p31 text, inout p32 text, inout kode text) language plpgsql as $$
declare v text[] := ixnera.iv_valg('dtp405rny', array[p1, p2, p3, p4, p5, p6, p7, p8, p9, p10, p11, p12, p13, p14, p15,
  p16, p17, p18, p19, p20, p21, p22, p23, p24, p25, p26, p27, p28, p29, p30, p31, p32], kode);
begin
  select v[1], v[2], v[3], v[4], v[5], v[6], v[7], v[8], v[9], v[10], v[11], v[12], v[13], v[14], v[15], v[16], v[17],
    v[18], v[19], v[20], v[21], v[22], v[23], v[24], v[25], v[26], v[27], v[28], v[29], v[30], v[31], v[32]
  into p1, p2, p3, p4, p5, p6, p7, p8, p9, p10, p11, p12, p13, p14, p15, p16, p17, p18, p19, p20, p21, p22, p23, p24,
    p25, p26, p27, p28, p29, p30, p31, p32;
  if kode = '06' then call ixnera.iv_utskrift(p7, p4, p5); end if;
end $$;
create or replace procedure ixnera.dtp405r(inout p1 text, inout p2 text, inout p3 text, inout p4 text, inout p5 text,
  inout p6 text, inout p7 text, inout p8 text, inout p9 text, inout p10 text, inout p11 text, inout p12 text, inout p13 text,
  inout p14 text, inout p15 text, inout p16 text, inout p17 text, inout p18 text, inout p19 text, inout p20 text,
  inout p21 text, inout p22 text, inout p23 text, inout p24 text, inout p25 text, inout p26 text, inout p27 text,
  inout p28 text, inout kode text) language plpgsql as $$
declare v text[] := ixnera.iv_valg('dtp405r', array[p1, p2, p3, p4, p5, p6, p7, p8, p9, p10, p11, p12, p13, p14, p15,
  p16, p17, p18, p19, p20, p21, p22, p23, p24, p25, p26, p27, p28], kode);
begin
  select v[1], v[2], v[3], v[4], v[5], v[6], v[7], v[8], v[9], v[10], v[11], v[12], v[13], v[14], v[15], v[16], v[17],
    v[18], v[19], v[20], v[21], v[22], v[23], v[24], v[25], v[26], v[27], v[28]
  into p1, p2, p3, p4, p5, p6, p7, p8, p9, p10, p11, p12, p13, p14, p15, p16, p17, p18, p19, p20, p21, p22, p23, p24,
    p25, p26, p27, p28;
  if kode = '06' then call ixnera.iv_utskrift(p7, p4, p5); end if;
end $$;
-- dlp404R (parts, D) and dtp419R (workshop, V): the cash-sales printout of a date range.
create or replace procedure ixnera.dlp404r(inout fra_dato text, inout til_dato text, inout kode text) language plpgsql as $$
declare v text[] := ixnera.iv_valg('dlp404r', array[fra_dato, til_dato], kode);
begin
  fra_dato := v[1]; til_dato := v[2];
  if kode = '06' then call ixnera.iv_utskrift('D', fra_dato, til_dato); end if;
end $$;
create or replace procedure ixnera.dtp419r(inout fra_dato text, inout til_dato text, inout kode text) language plpgsql as $$
declare v text[] := ixnera.iv_valg('dtp419r', array[fra_dato, til_dato], kode);
begin
  fra_dato := v[1]; til_dato := v[2];
  if kode = '06' then call ixnera.iv_utskrift('V', fra_dato, til_dato); end if;
end $$;
-- dtp406r (9: 3-4 the dates): the sales printout of both departments.
create or replace procedure ixnera.dtp406r(inout fralager text, inout tillager text, inout fradato text, inout tildato text,
  inout fakturert_registrert_kode text, inout listetype text, inout sorter_fakturatype text, inout sorter_layoutkode text,
  inout returkode text) language plpgsql as $$
declare v text[] := ixnera.iv_valg('dtp406r', array[fralager, tillager, fradato, tildato, fakturert_registrert_kode,
  listetype, sorter_fakturatype, sorter_layoutkode], returkode);
begin
  select v[1], v[2], v[3], v[4], v[5], v[6], v[7], v[8] into fralager, tillager, fradato, tildato,
    fakturert_registrert_kode, listetype, sorter_fakturatype, sorter_layoutkode;
  if returkode = '06' then call ixnera.iv_utskrift('', fradato, tildato); end if;
end $$;
