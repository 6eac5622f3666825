-- Stand-in for the IBM i side of workshop campaigns, invoice printing, the unsettled-orders report and parts.
-- Host tables the code names are declared additively; ixnera.kampanje, fakturautskrift, rapportvalg, henvisning,
-- leverandorlager and reservasjon are this stand-in's own keeping for what the programs store.
-- Dates in host files are yyyymmdd numbers; values come as text (ixnera.dtp_dato and dtp_nr of 11_journal.sql read them).
create or replace function ixnera.dtp_ymd(s text) returns numeric language sql immutable as $$
  select coalesce(to_char(ixnera.dtp_dato(s), 'YYYYMMDD')::numeric, 0) $$;

-- Host tables.
create table if not exists qs36f."D.RESK" (rktofr numeric(6) not null default 0);
alter table qs36f."D.RESK" add column if not exists rnvnfr char(30) not null default '',
  add column if not exists radrfr char(30) not null default '', add column if not exists rad2fr char(30) not null default '',
  add column if not exists rpnrfr char(4) not null default '', add column if not exists rpadfr char(25) not null default '',
  add column if not exists rtl3fr char(15) not null default '', add column if not exists rrrsfr char(1) not null default '',
  add column if not exists rkodfr char(1) not null default '';
create table if not exists qs36f."D.BREG" (bregfb char(10) not null default '');
alter table qs36f."D.BREG" add column if not exists bmrkfb char(15) not null default '',
  add column if not exists bmkdfb char(15) not null default '', add column if not exists bkodfb char(1) not null default '',
  add column if not exists bchnfb char(20) not null default '', add column if not exists bmarfb numeric(4,0) not null default 0,
  add column if not exists bfrgfb numeric(8,0) not null default 0, add column if not exists bbtpfb char(2) not null default '',
  add column if not exists bbnrfb numeric(6) not null default 0, add column if not exists bklkfb char(2) not null default '',
  add column if not exists bbdtfb numeric(8) not null default 0, add column if not exists bsvkfb char(3) not null default '',
  add column if not exists bbkdfb char(2) not null default '', add column if not exists bsvbfb numeric(8) not null default 0;
-- Campaign rows per car (jkfdfg/jktdfg the period, jskdfg the done-code), and the regnr list a campaign update reads.
create table if not exists qs36f."D.GKMP" (jregfg char(10) not null default '');
alter table qs36f."D.GKMP" add column if not exists jkkdfg char(10) not null default '',
  add column if not exists jskdfg char(1) not null default '', add column if not exists jkfdfg numeric(8) not null default 0,
  add column if not exists jktdfg numeric(8) not null default 0;
create table if not exists qs36f."D.GKMPR" (jregfg char(10) not null default '');
-- PKK (roadworthiness) register: characters 39-46 of sftxwg hold the deadline as yyyymmdd.
create table if not exists qs36f.a_gpkk (sregfg char(10) not null default '');
alter table qs36f.a_gpkk add column if not exists sftxwg char(80) not null default '';
-- Operation codes (fixed prices), in the column order Operasjonskode.Lagre inserts them.
create table if not exists qs36f."D.GOPR" (okodfg char(1) not null default '', omrkfg char(15) not null default '',
  oopkfg char(10) not null default '', omkdfg char(15) not null default '', okfkfg numeric(5,2) not null default 0,
  osknfg char(2) not null default '', otidfg char(7) not null default '', otxtfg char(40) not null default '',
  ovkdfg numeric(1) not null default 0, omtkfg numeric(1) not null default 0, ockdfg char(1) not null default '',
  oid1fg char(1) not null default '', osorfg char(2) not null default '', ortdfg numeric(3) not null default 0,
  ofprfg char(11) not null default '', otprfg char(11) not null default '', ottkfg char(15) not null default '',
  oid2fg char(1) not null default '', osnwfg numeric(5) not null default 0, okatfg char(10) not null default '');
-- Workshop order heads (GHEAD, 09_workshop_orders.sql): pkodfg 'U' deleted, pfnrfg the invoice number (0 while unsettled).
-- Parts, stock per store, customer back orders and purchase orders.
create table if not exists qs36f."D.VARE" (vvnrff char(20) not null default '');
alter table qs36f."D.VARE" add column if not exists vtxtff char(30) not null default '',
  add column if not exists vsprff numeric(11,2) not null default 0, add column if not exists vmrkff char(3) not null default '',
  add column if not exists vgrnff char(5) not null default '';
create table if not exists qs36f."D.LAGER" (lvnrfv char(20) not null default '');
alter table qs36f."D.LAGER" add column if not exists llnrfv numeric(2) not null default 0,
  add column if not exists lbehfv numeric(9,2) not null default 0, add column if not exists lkstfv numeric(11,2) not null default 0,
  add column if not exists llplfv char(10) not null default '';
create table if not exists qs36f."D.REST" (evnrfv char(20) not null default '');
alter table qs36f."D.REST" add column if not exists eknrfv numeric(6) not null default 0,
  add column if not exists enrfv numeric(7) not null default 0, add column if not exists ebtpfv char(1) not null default '',
  add column if not exists ebesfv numeric(9,2) not null default 0, add column if not exists elevfv numeric(9,2) not null default 0,
  add column if not exists edatfv date not null default '0001-01-01', add column if not exists esnrfv char(3) not null default '',
  add column if not exists erabfv numeric(5,2) not null default 0, add column if not exists eeprfv numeric(11,2) not null default 0,
  add column if not exists estpfv char(1) not null default '', add column if not exists erekfv char(10) not null default '',
  add column if not exists eftpfv char(1) not null default '', add column if not exists etxtfv char(30) not null default '',
  add column if not exists eflvfv date not null default '0001-01-01', add column if not exists eflbfv char(3) not null default '',
  add column if not exists eautfv char(1) not null default '', add column if not exists erstfv numeric(9,2) not null default 0,
  add column if not exists elnrfv numeric(2) not null default 0;
create table if not exists qs36f."D.BESTR" (ovnrfv char(20) not null default '');
alter table qs36f."D.BESTR" add column if not exists okodfv char(1) not null default '',
  add column if not exists odatfv numeric(8) not null default 0, add column if not exists oantfv numeric(9,2) not null default 0,
  add column if not exists olntfv numeric(9,2) not null default 0, add column if not exists orstfv numeric(9,2) not null default 0,
  add column if not exists olukfv numeric(4) not null default 0, add column if not exists olevfv numeric(5) not null default 0,
  add column if not exists olnrfv numeric(2) not null default 0, add column if not exists obnrfv numeric(7) not null default 0,
  add column if not exists obtpfv char(1) not null default '';

-- This stand-in's own keeping.
create table ixnera.kampanje (kode text primary key, fra numeric(8) not null, til numeric(8) not null, tekst text not null);
create table ixnera.fakturautskrift (id serial primary key, ordrenr numeric(7) not null, formular text not null,
  skriver text not null, skuff text not null);
create table if not exists ixnera.rapportvalg (program text, brukerid text, verdier text[] not null,
  primary key (program, brukerid));
create table ixnera.henvisning (fra text primary key, til text not null);
create table ixnera.leverandorlager (prefiks char(1) not null, firma text not null, merke text not null, delenr text not null,
  antall numeric not null);
create table ixnera.reservasjon (delenr text not null, regnr text not null, dato date not null, antall numeric not null,
  ordrenr numeric(7) not null);

-- dtp031r: a car's campaigns (regnr, code, period from/to, done-code, text).
create function ixnera.dtp031r(regnr text) returns table (reg text, kode text, fra text, til text, flagg text, tekst text)
language sql as $$
  select g.jregfg, g.jkkdfg, g.jkfdfg::text, g.jktdfg::text, g.jskdfg, coalesce(k.tekst, '')
  from qs36f."D.GKMP" g left join ixnera.kampanje k on k.kode = trim(g.jkkdfg)
  where g.jregfg = trim(dtp031r.regnr) order by g.jkfdfg, g.jkkdfg $$;

-- dtp226r: "00" when the car (by regnr, or by chassisnr through BREG) has a campaign not yet done, else "51".
create procedure ixnera.dtp226r(inout chassisnr text, inout regnr text, inout retur text) language plpgsql as $$
begin
  retur := case when exists (select from qs36f."D.GKMP" g where g.jskdfg = '' and (g.jregfg = trim(dtp226r.regnr)
    or g.jregfg in (select b.bregfb from qs36f."D.BREG" b where trim(chassisnr) <> '' and b.bchnfb = trim(chassisnr))))
    then '00' else '51' end;
end $$;

-- dtp227r: sets the done-code of a car's campaign; "00", or "51" when the car is not in it.
create procedure ixnera.dtp227r(inout regnr text, inout kode text, inout status text, inout retur text) language plpgsql as $$
begin
  update qs36f."D.GKMP" set jskdfg = coalesce(status, '') where jregfg = trim(regnr) and jkkdfg = trim(kode);
  retur := case when found then '00' else '51' end;
end $$;

-- dtp283cl: "01" reads a campaign's period (yyyymmdd) and text ("00", or "51" when unknown); "06" stores the campaign
-- and puts every regnr of the list file (in the read library) into it, keeping the done-code of cars already there.
create procedure ixnera.dtp283cl(inout kode text, inout fra text, inout til text, inout tekst text, inout fil text,
  inout retur text) language plpgsql as $$
declare k ixnera.kampanje;
begin
  if retur = '06' then
    insert into ixnera.kampanje values (trim(kode), ixnera.dtp_ymd(fra), ixnera.dtp_ymd(til), coalesce(trim(tekst), ''))
    on conflict on constraint kampanje_pkey do update set fra = excluded.fra, til = excluded.til, tekst = excluded.tekst returning * into k;
    update qs36f."D.GKMP" set jkfdfg = k.fra, jktdfg = k.til where jkkdfg = k.kode;
    execute format('insert into qs36f."D.GKMP" (jregfg, jkkdfg, jkfdfg, jktdfg) select distinct r.jregfg, $1, $2, $3
      from qs36f.%I r where not exists (select from qs36f."D.GKMP" g where g.jregfg = r.jregfg and g.jkkdfg = $1)',
      trim(fil)) using k.kode, k.fra, k.til;
    retur := '00';
  else
    select * into k from ixnera.kampanje c where c.kode = trim(dtp283cl.kode);
    if found then
      fra := k.fra::text; til := k.til::text; tekst := k.tekst; retur := '00';
    else
      retur := '51';
    end if;
  end if;
end $$;

-- dtp0521r: the cars of a campaign (of one class, or all when blank) with owner, PKK deadline and last workshop visit.
create function ixnera.dtp0521r(klass text, kampanje text) returns table (regnr text, kundenr text, pkkdato text,
  klasse text, navn text, adresse1 text, adresse2 text, poststed text, mobil text, merke text, modell text, fregdato text,
  aarsmodell text, postnr text, land text, samtykke text, reservert text, sistbesok text) language sql as $$
  select g.jregfg, b.bbnrfb::text, coalesce(substr(p.sftxwg, 39, 8), ''), b.bklkfb, r.rnvnfr, r.radrfr, r.rad2fr, r.rpadfr,
    r.rtl3fr, b.bmrkfb, b.bmkdfb, b.bfrgfb::text, b.bmarfb::text, r.rpnrfr, '', '', r.rrrsfr, b.bsvbfb::text
  from qs36f."D.GKMP" g join qs36f."D.BREG" b on b.bregfb = g.jregfg and b.bkodfb = ''
  join qs36f."D.RESK" r on r.rktofr = b.bbnrfb and r.rkodfr = '' left join qs36f.a_gpkk p on p.sregfg = g.jregfg
  where g.jkkdfg = trim(kampanje) and (trim(klass) = '' or b.bklkfb = trim(klass)) order by g.jregfg $$;

-- dtp225cl ("06" prints an order's invoice, "07" as a test) is in 09_workshop_orders.sql.

-- dtp254cl: "01" reads the copy form, printer and drawer last used for the order ("00", or "51" when it was never
-- printed); "06" prints a copy with those sent and logs them ("00", or "51" when the order is not in GHEAD).
create procedure ixnera.dtp254cl(inout ordrenr text, inout formular text, inout skriver text, inout skuff text,
  inout retur text) language plpgsql as $$
declare u ixnera.fakturautskrift;
begin
  if retur = '06' then
    if exists (select from qs36f."D.GHEAD" h where h.pon2fg = ixnera.dtp_nr(ordrenr) and h.pkodfg = '') then
      insert into ixnera.fakturautskrift (ordrenr, formular, skriver, skuff)
      values (ixnera.dtp_nr(ordrenr), coalesce(trim(formular), ''), coalesce(trim(skriver), ''), coalesce(trim(skuff), ''));
      retur := '00';
    else
      retur := '51';
    end if;
  else
    select * into u from ixnera.fakturautskrift f where f.ordrenr = ixnera.dtp_nr(dtp254cl.ordrenr) order by f.id desc limit 1;
    if found then
      formular := u.formular; skriver := u.skriver; skuff := u.skuff; retur := '00';
    else
      retur := '51';
    end if;
  end if;
end $$;

-- dtp401r: "01" reads the selections last run (handed back as sent before any run); "06" stores them and answers with
-- one line per unsettled order (GHEAD, not deleted, no invoice number) dated between from and to, sorted as flagged.
create procedure ixnera.dtp401r(inout fradato text, inout tildato text, inout a_deler text, inout kostpris text,
  inout selger text, inout fakturatype text, inout avdeling text, inout bilmerke text, inout retur text)
language plpgsql as $$
declare v text[];
begin
  if retur = '06' then
    insert into ixnera.rapportvalg values ('dtp401r', upper(current_user), array[fradato, tildato, a_deler, kostpris, selger, fakturatype,
      avdeling, bilmerke]) on conflict on constraint rapportvalg_pkey do update set verdier = excluded.verdier;
    drop table if exists reply;
    create temp table reply as
    select rpad(h.pon2fg::text, 8) || to_char(to_date(nullif(h.podtfg, 0)::text, 'YYYYMMDD'), 'DD.MM.YYYY') || ' '
      || rpad(h.pregfg, 11) || rpad(coalesce(b.bmrkfb, ''), 16) || rpad(h.psnrfg, 4) || h.pitpfg linje
    from qs36f."D.GHEAD" h left join qs36f."D.BREG" b on b.bregfb = h.pregfg
    where h.pkodfg = '' and h.pfnrfg = 0
      and h.podtfg between ixnera.dtp_ymd(fradato) and coalesce(nullif(ixnera.dtp_ymd(tildato), 0), 99999999)
    order by case when trim(selger) = 'X' then h.psnrfg end, case when trim(fakturatype) = 'X' then h.pitpfg end,
      case when trim(bilmerke) = 'X' then b.bmrkfb end, h.pon2fg;
  else
    select r.verdier into v from ixnera.rapportvalg r where r.program = 'dtp401r' and r.brukerid = upper(current_user);
    if found then
      fradato := v[1]; tildato := v[2]; a_deler := v[3]; kostpris := v[4];
      selger := v[5]; fakturatype := v[6]; avdeling := v[7]; bilmerke := v[8];
    end if;
  end if;
end $$;

-- dlw893cl: a part in one store: text, location, old/new reference numbers, sales price without and with 25 % VAT,
-- stock, customer back orders, workshop reservations, what is free, and cost. An unknown part is handed back as sent.
create procedure ixnera.dlw893cl(inout delenr text, inout lagernr text, inout p3 text, inout p4 text, inout p5 text,
  inout p6 text, inout p7 text, inout p8 text, inout p9 text, inout p10 text, inout p11 text, inout p12 text,
  inout p13 text, inout p14 text, inout p15 text, inout p16 text, inout p17 text, inout p18 text, inout p19 text,
  inout p20 text, inout p21 text, inout rest text, inout reservert text, inout disp text, inout kost text)
language plpgsql as $$
declare nr text := trim(delenr); d record;
begin
  select v.vtxtff, l.llplfv, coalesce((select h.fra from ixnera.henvisning h where h.til = nr limit 1), '') gml,
    coalesce((select h.til from ixnera.henvisning h where h.fra = nr), '') ny, v.vsprff, l.lbehfv, x.rest, x.res, l.lkstfv
  into d from qs36f."D.VARE" v join qs36f."D.LAGER" l on l.lvnrfv = v.vvnrff and l.llnrfv = ixnera.dtp_nr(lagernr),
  lateral (select coalesce((select sum(e.erstfv) from qs36f."D.REST" e where e.evnrfv = nr), 0) rest,
    coalesce((select sum(r.antall) from ixnera.reservasjon r where r.delenr = nr), 0) res) x
  where v.vvnrff = nr;
  if found then
    select d.vtxtff, d.llplfv, d.gml, d.ny, d.vsprff::text, (d.vsprff * 1.25)::numeric(11,2)::text, d.lbehfv::text,
      d.rest::text, d.res::text, (d.lbehfv - d.res)::text, d.lkstfv::text
    into p3, p4, p6, p7, p12, p13, p19, rest, reservert, disp, kost;
  end if;
end $$;

-- dlp207R: "01" looks a part up with its new and old reference numbers and their texts ("00", or "51" when the part is
-- unknown); "21" refers the part to a new number (and an old number, when one is sent, to the part): "00", or "51"
-- when one of the numbers is not a part.
create procedure ixnera.dlp207r(inout delenr text, inout tekst text, inout nytt text, inout nytttekst text,
  inout gammelt text, inout gammelttekst text, inout retur text) language plpgsql as $$
declare nr text := trim(delenr);
begin
  if retur = '21' then
    if (select count(*) from qs36f."D.VARE" v where v.vvnrff in (nr, trim(nytt))) < 2
       or (trim(gammelt) <> '' and not exists (select from qs36f."D.VARE" v where v.vvnrff = trim(gammelt))) then
      retur := '51';
      return;
    end if;
    insert into ixnera.henvisning values (nr, trim(nytt)) on conflict (fra) do update set til = excluded.til;
    if trim(gammelt) <> '' then
      insert into ixnera.henvisning values (trim(gammelt), nr) on conflict (fra) do update set til = excluded.til;
    end if;
    retur := '00';
  else
    select v.vtxtff into tekst from qs36f."D.VARE" v where v.vvnrff = nr;
    if not found then
      retur := '51';
      return;
    end if;
    nytt := coalesce((select h.til from ixnera.henvisning h where h.fra = nr), '');
    gammelt := coalesce((select h.fra from ixnera.henvisning h where h.til = nr limit 1), '');
    nytttekst := coalesce((select v.vtxtff from qs36f."D.VARE" v where v.vvnrff = nytt), '');
    gammelttekst := coalesce((select v.vtxtff from qs36f."D.VARE" v where v.vvnrff = gammelt), '');
    retur := '00';
  end if;
end $$;

-- dlp005R: every part number the part is linked to by references, either way (number, text).
create function ixnera.dlp005r(delenr text) returns table (henvist text, tekst text) language sql as $$
  with recursive k(nr) as (select trim(delenr) union select case when h.fra = k.nr then h.til else h.fra end
    from ixnera.henvisning h join k on k.nr in (h.fra, h.til))
  select k.nr, coalesce(v.vtxtff, '') from k left join qs36f."D.VARE" v on v.vvnrff = k.nr
  where k.nr <> trim(dlp005r.delenr) order by k.nr $$;

-- dlp204R: what the brand's suppliers have of a part, in p3.
create procedure ixnera.dlp204r(inout delenr text, inout merke text, inout antall text, inout retur text)
language plpgsql as $$
begin
  antall := coalesce((select sum(s.antall) from ixnera.leverandorlager s
    where s.delenr = trim(dlp204r.delenr) and s.merke = trim(dlp204r.merke)), 0)::text;
  retur := '00';
end $$;

-- dlp205R: "03" gives the suppliers' one-character prefixes in p4; "01" what the supplier of a prefix has of a part
-- (p3) and its name (p5); "02" what all of them have together.
create procedure ixnera.dlp205r(inout delenr text, inout prefiks text, inout antall text, inout prio text,
  inout firma text, inout retur text) language plpgsql as $$
begin
  if retur = '03' then
    prio := coalesce((select string_agg(distinct s.prefiks, '' order by s.prefiks) from ixnera.leverandorlager s), '');
  else
    antall := coalesce((select sum(s.antall) from ixnera.leverandorlager s
      where s.delenr = trim(dlp205r.delenr) and (retur = '02' or s.prefiks = trim(dlp205r.prefiks))), 0)::text;
    firma := case when retur = '02' then '' else
      coalesce((select s.firma from ixnera.leverandorlager s where s.prefiks = trim(dlp205r.prefiks) limit 1), '') end;
  end if;
  retur := '00';
end $$;

-- dtp040r: a part's workshop reservations (part, text, regnr, date, quantity, order), of one regnr or all when blank.
create function ixnera.dtp040r(delenr text, regnr text) returns table (del text, tekst text, reg text, dato text,
  antall text, ordre text) language sql as $$
  select r.delenr, coalesce(v.vtxtff, ''), r.regnr, to_char(r.dato, 'DD.MM.YYYY'), r.antall::text, r.ordrenr::text
  from ixnera.reservasjon r left join qs36f."D.VARE" v on v.vvnrff = r.delenr
  where r.delenr = trim(dtp040r.delenr) and (trim(dtp040r.regnr) = '' or r.regnr = trim(dtp040r.regnr))
  order by r.dato, r.ordrenr $$;

-- dtp039r: a part's customer back orders still outstanding (REST), of one customer or all when blank.
create function ixnera.dtp039r(delenr text, kundenr text) returns table (del text, lager text, tekst text,
  kunde text, dato text, besttype text, rest text, ordrenr text, ordretype text, forventet text, bekreftet text)
language sql as $$
  select e.evnrfv, e.elnrfv::text, e.etxtfv, e.eknrfv::text, to_char(e.edatfv, 'DD.MM.YYYY'), e.ebtpfv, e.erstfv::text,
    e.enrfv::text, e.estpfv, to_char(e.eflvfv, 'DD.MM.YYYY'), e.eflbfv
  from qs36f."D.REST" e where e.evnrfv = trim(delenr) and e.erstfv > 0
    and (trim(kundenr) = '' or e.eknrfv = ixnera.dtp_nr(kundenr)) order by e.edatfv, e.enrfv $$;

-- dtp038r: a part's purchase orders not deleted (BESTR): part, store, order, type, date, quantity, rest, delivery week.
create function ixnera.dtp038r(delenr text) returns table (del text, lager text, bestnr text, besttype text,
  dato text, antall text, rest text, uke text) language sql as $$
  select o.ovnrfv, o.olnrfv::text, o.obnrfv::text, o.obtpfv, o.odatfv::text, o.oantfv::text, o.orstfv::text, o.olukfv::text
  from qs36f."D.BESTR" o where o.ovnrfv = trim(delenr) and o.okodfv <> 'U' order by o.odatfv, o.obnrfv $$;

-- dlp0041r / dlp0031r: parts whose number starts with, or whose text matches (the caller sends "%text"), the search,
-- of one brand or all when blank; one row per store (number, text, price, brand, stock, store, group, location).
create function ixnera.dlp0041r(sok text, merke text) returns table (del text, tekst text, pris text, merkekode text,
  antall text, lager text, gruppe text, lokalisering text) language sql as $$
  select v.vvnrff, v.vtxtff, v.vsprff::text, v.vmrkff, coalesce(l.lbehfv::text, '0'), coalesce(l.llnrfv::text, ''), v.vgrnff,
    coalesce(l.llplfv, '')
  from qs36f."D.VARE" v left join qs36f."D.LAGER" l on l.lvnrfv = v.vvnrff
  where v.vvnrff like trim(sok) || '%' and (trim(merke) = '' or v.vmrkff = trim(merke)) order by v.vvnrff, l.llnrfv $$;
create function ixnera.dlp0031r(sok text, merke text) returns table (del text, tekst text, pris text, merkekode text,
  antall text, lager text, gruppe text, lokalisering text) language sql as $$
  select v.vvnrff, v.vtxtff, v.vsprff::text, v.vmrkff, coalesce(l.lbehfv::text, '0'), coalesce(l.llnrfv::text, ''), v.vgrnff,
    coalesce(l.llplfv, '')
  from qs36f."D.VARE" v left join qs36f."D.LAGER" l on l.lvnrfv = v.vvnrff
  where upper(v.vtxtff) like upper(trim(sok)) || '%' and (trim(merke) = '' or v.vmrkff = trim(merke))
  order by v.vvnrff, l.llnrfv $$;

-- dlp206R "22": registers a new part (number, text, brand, sales price, group) with its store, location and cost;
-- "00", or "51" when the number is blank or already a part. Other codes are handed back as sent.
create procedure ixnera.dlp206r(inout delenr text, inout tekst text, inout enhet text, inout merke text, inout netto text,
  inout veil text, inout salgspris text, inout p8 text, inout p9 text, inout p10 text, inout p11 text, inout p12 text,
  inout p13 text, inout p14 text, inout gruppe text, inout p16 text, inout p17 text, inout p18 text, inout p19 text,
  inout p20 text, inout p21 text, inout p22 text, inout p23 text, inout lagernr text, inout lagerplass text, inout p26 text,
  inout p27 text, inout p28 text, inout p29 text, inout p30 text, inout kostpris text, inout p32 text, inout p33 text,
  inout p34 text, inout retur text) language plpgsql as $$
begin
  if retur <> '22' then return; end if;
  if trim(delenr) = '' or exists (select from qs36f."D.VARE" v where v.vvnrff = trim(delenr)) then
    retur := '51';
    return;
  end if;
  insert into qs36f."D.VARE" (vvnrff, vtxtff, vmrkff, vsprff, vgrnff)
  values (trim(delenr), coalesce(trim(tekst), ''), coalesce(trim(merke), ''), ixnera.dtp_nr(salgspris), coalesce(trim(gruppe), ''));
  insert into qs36f."D.LAGER" (lvnrfv, llnrfv, llplfv, lkstfv)
  values (trim(delenr), ixnera.dtp_nr(lagernr), coalesce(trim(lagerplass), ''), ixnera.dtp_nr(kostpris));
  retur := '00';
end $$;
