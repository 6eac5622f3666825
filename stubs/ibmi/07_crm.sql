-- Stand-in for the IBM i side of the CRM lists and PKK recall: the list-building programs, the stored criteria and pick
-- options, the reports they read and the run status of the batch routines (dap002r).
-- The lists are built from the vehicle register (BREG, owner benrfb) and the customer register (RESK); dates there are
-- yyyymmdd numbers. ixnera.crm_sel, crm_service, crm_pkk (the built lists) and crm_lagret (criteria, options and period
-- per program) are this stand-in's own keeping.

-- Host tables the programs read, declared additively.
create table if not exists qs36f."D.RESK" (rktofr numeric(6) not null default 0);
alter table qs36f."D.RESK" add column if not exists rkodfr char(1) not null default '',
  add column if not exists rnvnfr char(30) not null default '', add column if not exists radrfr char(30) not null default '',
  add column if not exists rad2fr char(30) not null default '', add column if not exists rpnrfr char(4) not null default '',
  add column if not exists rpadfr char(25) not null default '', add column if not exists rtlffr char(15) not null default '',
  add column if not exists rtl3fr char(15) not null default '', add column if not exists rrrsfr char(1) not null default '';
create table if not exists qs36f."D.BREG" (bregfb char(10) not null default '');
alter table qs36f."D.BREG" add column if not exists bkodfb char(1) not null default '',
  add column if not exists benrfb numeric(6) not null default 0, add column if not exists bmrkfb char(15) not null default '',
  add column if not exists bmkdfb char(15) not null default '', add column if not exists bmbtfb char(30) not null default '',
  add column if not exists bmarfb numeric(4) not null default 0, add column if not exists bfrgfb numeric(8) not null default 0,
  add column if not exists bbtpfb char(2) not null default '', add column if not exists bbkdfb char(1) not null default '',
  add column if not exists bskdfb char(1) not null default '', add column if not exists bkmsfb numeric(7) not null default 0,
  add column if not exists bsvbfb numeric(8) not null default 0, add column if not exists bbdtfb numeric(8) not null default 0,
  add column if not exists bsvkfb char(3) not null default '', add column if not exists bsakfb char(1) not null default '',
  add column if not exists bavufb numeric(8) not null default 0, add column if not exists bkvtfb char(3) not null default '',
  add column if not exists bksdfb numeric(8) not null default 0, add column if not exists bklkfb char(2) not null default '';

-- The runs of batch routines, as dap002r reports them.
create table if not exists ixnera.rutinestatus (rutine char(10) not null default '', bibliotek char(10) not null default '',
  prefiks char(1) not null default '', tekst char(50) not null default '', datostartet date, klokkenstartet time,
  datoferdig date, klokkenferdig time, brukerid char(10) not null default '', status varchar(20) not null default '');
create or replace function ixnera.dap002r(prg text, bibl text, prfx text, kode text) returns table(rutine char(10), tekst char(50),
  datostartet date, klokkenstartet time, datoferdig date, klokkenferdig time, brukerid char(10), status varchar(20)) language sql as $$
  select r.rutine, r.tekst, r.datostartet, r.klokkenstartet, r.datoferdig, r.klokkenferdig, r.brukerid, r.status from ixnera.rutinestatus r
  where r.rutine = prg and (bibl = '' or r.bibliotek = bibl) and (prfx = '' or r.prefiks = prfx)
$$;

-- The built lists and what the programs keep.
create table if not exists ixnera.crm_sel (regnr text, kundenr text, biltype text, bilkode text, km_siden_verkbes
  text, mnd_siden_verkbes text, siste_kmstand text, ber_km_pr_dag text, f_regdato text, aarsmod text,
  dato_siste_verkbes text, servavtkode text, servavtutl text, bilstatuskode text, servtabkode text, berkmstand text,
  tlfpriv text, modbet text, eiersnavn text, eiersadr text, eiersadr2 text, postadr text, bilmerke text, aktkode text,
  modellkode text, mobilnr text, postnr text, land text, samtykke_reklame text, reservasjonskode text);
create table if not exists ixnera.crm_service (regnr text, kundenr text, beregnet_service text,
  beregnet_neste_servicedato text, siste_besok_kmstand text, siste_besok_dato text, aarsakskode text,
  serviceavtalekode text, serviceavtaledato text, leasingkode text, biltype text, bilkode text, navn text, adresse1
  text, adresse2 text, postadresse text, mobilnr text, merke text, modellkode text, modellbetegnelse text, fregdato
  text, aarsmodell text, beregnet_service_tekst text, beregnet_kmstand text, postnr text, land text, samtykke text,
  reservasjonskode text);
create table if not exists ixnera.crm_pkk (regnr text, kundenr text, pkkdato text, klassifisering text, navn text,
  adresse1 text, adresse2 text, postadr text, mobilnr text, merke text, modell text, fregdato text, aarsmodell text,
  postnr text, land text, samtykke text, reservasjonskode text, sist_verkstedbesok text);
create table if not exists ixnera.crm_lagret (program text primary key, verdier text[]);

-- Values as the registers hold them: yyyymmdd (0: none) and numbers as text (blank: 0).
create or replace function ixnera.crm_dato(s text) returns date language sql immutable as
  $$select case when trim(s) ~ '^\d{8}$' and trim(s) <> '00000000' then to_date(trim(s), 'YYYYMMDD') end$$;
create or replace function ixnera.crm_nr(s text) returns numeric language sql immutable as
  $$select coalesce(nullif(trim(s), '')::numeric, 0)$$;
-- A criterion: x within fra..til (a blank bound is open), x one of a list (all blank: any).
create or replace function ixnera.crm_inn(x text, fra text, til text) returns boolean language sql immutable as
  $$select (coalesce(trim(fra), '') = '' or x >= trim(fra)) and (coalesce(trim(til), '') = '' or x <= trim(til))$$;
create or replace function ixnera.crm_en_av(x text, l text[]) returns boolean language sql immutable as
  $$select not exists (select from unnest(l) e where coalesce(trim(e), '') <> '') or x = any(select trim(e) from unnest(l) e)$$;

-- Each active vehicle with its owner: the register's fields as text, its next PKK (two years after the last EU control,
-- else four after first registration), months since the last workshop visit, km a day since first registration and the
-- km reckoned from the last visit until today.
create or replace function ixnera.crm_bil() returns table(regnr text, kundenr text, biltype text, bilkode text, status text,
  merke text, modellkode text, modell text, aarsmod text, freg text, siste_km numeric, besok text, neste_service text,
  servicekode text, avtalekode text, avtale_utl text, servicetabell text, klass text, pkkdato date, mnd_siden numeric,
  km_pr_dag numeric, ber_km numeric, navn text, adr text, adr2 text, postnr text, postadr text, tlf text, mobil text,
  reservert text) language sql stable as $$
  select b.bregfb::text, b.benrfb::text, b.bbtpfb::text, b.bbkdfb::text, b.bskdfb::text, b.bmrkfb::text, b.bmkdfb::text,
    b.bmbtfb::text, b.bmarfb::text, b.bfrgfb::text, k.km, b.bsvbfb::text, b.bbdtfb::text, b.bsvkfb::text, b.bsakfb::text,
    b.bavufb::text, b.bkvtfb::text, b.bklkfb::text, coalesce(d.eu + interval '2 years', d.freg + interval '4 years')::date,
    extract(year from age(current_date, d.besok)) * 12 + extract(month from age(current_date, d.besok)), k.pr_dag,
    k.km + coalesce(k.pr_dag * (current_date - d.besok), 0), r.rnvnfr::text, r.radrfr::text, r.rad2fr::text,
    r.rpnrfr::text, r.rpadfr::text, r.rtlffr::text, r.rtl3fr::text, r.rrrsfr::text
  from qs36f."D.BREG" b join qs36f."D.RESK" r on r.rktofr::text = b.benrfb::text and r.rkodfr <> 'U'
  cross join lateral (select ixnera.crm_dato(b.bfrgfb::text) freg, ixnera.crm_dato(b.bsvbfb::text) besok,
    ixnera.crm_dato(b.bksdfb::text) eu) d
  cross join lateral (select ixnera.crm_nr(b.bkmsfb::text) km,
    coalesce(round(ixnera.crm_nr(b.bkmsfb::text) / nullif(current_date - d.freg, 0)), 0) pr_dag) k
  where b.bkodfb <> 'U'
$$;

-- Stored values of a program: kode 21 stores them (01 when a number field is not digits), then the stored ones come
-- back with 00; with none stored the call comes back as sent.
create or replace function ixnera.crm_valg(prog text, kode text, v text[], tall int[]) returns text[] language plpgsql as $$
begin
  if kode = '21' then
    if exists (select from unnest(tall) i where coalesce(trim(v[i]), '') !~ '^\d*$') then return v || '01'::text; end if;
    delete from ixnera.crm_lagret where program = prog;
    insert into ixnera.crm_lagret values (prog, v);
  end if;
  return coalesce((select l.verdier || '00'::text from ixnera.crm_lagret l where l.program = prog), v || kode);
end $$;

-- A pick (kode 06): stores the options and runs the routine, which finishes at once ("Fullført"); kode 01 reads them.
create or replace function ixnera.crm_utplukk(prog text, rutine text, tekst text, kode text, v text[]) returns text[]
language plpgsql as $$
begin
  if kode = '06' then
    delete from ixnera.crm_lagret where program = prog;
    insert into ixnera.crm_lagret values (prog, v);
    delete from ixnera.rutinestatus r where r.rutine = crm_utplukk.rutine;
    insert into ixnera.rutinestatus (rutine, bibliotek, prefiks, tekst, datostartet, klokkenstartet, datoferdig, klokkenferdig,
      brukerid, status)
    select crm_utplukk.rutine, s.lib_qs36f, s.prefix_qs36f, crm_utplukk.tekst, current_date, localtime(0), current_date,
      localtime(0), upper(current_user), 'Fullført' from ixnera.sysrec s;
  end if;
  return coalesce((select l.verdier || '00'::text from ixnera.crm_lagret l where l.program = prog), v || kode);
end $$;

-- dtp263r: builds the contact list of every active vehicle and owner; dtp058r reads it.
create or replace procedure ixnera.dtp263r(inout kode text) language sql as $$
  delete from ixnera.crm_sel;
  insert into ixnera.crm_sel select regnr, kundenr, biltype, bilkode, (ber_km - siste_km)::text, coalesce(mnd_siden::text, ''),
    siste_km::text, km_pr_dag::text, freg, aarsmod, besok, avtalekode, avtale_utl, status, servicetabell, ber_km::text, tlf,
    modell, navn, adr, adr2, postadr, merke, '', modellkode, mobil, postnr, '', '', reservert from ixnera.crm_bil();
  select '00';
$$;
create or replace function ixnera.dtp058r() returns setof ixnera.crm_sel language sql as
  $$select * from ixnera.crm_sel order by regnr$$;

-- dtp262r: builds the service list from the dtp303r criteria (brands, models, statuses, types, service tables), each
-- vehicle with its reason: 1 next service within the days given, 2 reckoned km at the maximum, 3 months since the last
-- visit at the maximum. dtp057r reads the vehicles of one reason (blank: all).
create or replace procedure ixnera.dtp262r(inout kode text) language sql as $$
  delete from ixnera.crm_service;
  insert into ixnera.crm_service select regnr, kundenr, servicekode, neste_service, siste_km::text, besok, a, avtalekode,
    avtale_utl, '', biltype, bilkode, navn, adr, adr2, postadr, mobil, merke, modellkode, modell,
    coalesce(to_char(ixnera.crm_dato(freg), 'DDMMYYYY'), freg), aarsmod, '', ber_km::text, postnr, '', '', reservert
  from ixnera.crm_bil(), (select (select verdier from ixnera.crm_lagret where program = 'DTP303R') v) c,
  lateral (select case
    when coalesce(trim(v[19]), '') || coalesce(trim(v[20]), '') <> '' and ixnera.crm_dato(neste_service)
      between current_date + ixnera.crm_nr(v[19])::int and current_date + coalesce(nullif(trim(v[20]), '')::int, 99999) then '1'
    when coalesce(trim(v[21]), '') <> '' and ber_km >= ixnera.crm_nr(v[21]) then '2'
    when coalesce(trim(v[22]), '') <> '' and mnd_siden >= ixnera.crm_nr(v[22]) then '3' end a) x
  where a is not null and ixnera.crm_inn(merke, v[1], v[2]) and ixnera.crm_en_av(merke, v[3:7])
    and ixnera.crm_inn(modellkode, v[8], v[9]) and ixnera.crm_en_av(status, v[10:14]) and ixnera.crm_inn(biltype, v[15], v[16])
    and ixnera.crm_inn(servicetabell, v[17], v[18]);
  select '00';
$$;
create or replace function ixnera.dtp057r(aarsak text) returns setof ixnera.crm_service language sql as
  $$select * from ixnera.crm_service where coalesce(trim(aarsak), '') in ('', aarsakskode) order by regnr$$;

-- dtp261r: builds the PKK list from the dtp307r criteria (brands, models, statuses, classes, PKK due within the months
-- given, postcode ranges, maximum reckoned km, at most the months given since the last visit). dtp052r reads one class
-- (blank: all); the PKK date and the last visit are yyyymmdd, or 0.
create or replace procedure ixnera.dtp261r(inout kode text) language sql as $$
  delete from ixnera.crm_pkk;
  insert into ixnera.crm_pkk select regnr, kundenr, coalesce(to_char(pkkdato, 'YYYYMMDD'), '0'), klass, navn, adr, adr2,
    postadr, mobil, merke, modell, freg, aarsmod, postnr, '', '', reservert,
    coalesce(to_char(ixnera.crm_dato(besok), 'YYYYMMDD'), '0')
  from ixnera.crm_bil(), (select (select verdier from ixnera.crm_lagret where program = 'DTP307R') v) c
  where ixnera.crm_inn(merke, v[1], v[2]) and ixnera.crm_inn(modellkode, v[3], v[4]) and ixnera.crm_en_av(status, v[5:9])
    and ixnera.crm_inn(klass, v[10], v[11])
    and (coalesce(trim(v[12]), '') = '' or pkkdato <= current_date + make_interval(months => ixnera.crm_nr(v[12])::int))
    and (not exists (select from generate_series(13, 31, 2) i where coalesce(trim(v[i]), '') || coalesce(trim(v[i + 1]), '') <> '')
      or exists (select from generate_series(13, 31, 2) i where coalesce(trim(v[i]), '') || coalesce(trim(v[i + 1]), '') <> ''
        and ixnera.crm_inn(postnr, v[i], v[i + 1])))
    and (coalesce(trim(v[33]), '') = '' or ber_km <= ixnera.crm_nr(v[33]))
    and (coalesce(trim(v[34]), '') = '' or mnd_siden <= ixnera.crm_nr(v[34]));
  select '00';
$$;
create or replace function ixnera.dtp052r(klass text) returns setof ixnera.crm_pkk language sql as
  $$select * from ixnera.crm_pkk where coalesce(trim(klass), '') in ('', klassifisering) order by regnr$$;

-- dtp327r: the period reported in (mmyyyy to mmyyyy): kode 21 stores it (01 when not two such months in order), 01
-- reads it.
create or replace procedure ixnera.dtp327r(inout fra text, inout til text, inout kode text) language plpgsql as $$
declare v text[];
begin
  if kode = '21' then
    if coalesce(fra, '') !~ '^(0[1-9]|1[0-2])\d{4}$' or coalesce(til, '') !~ '^(0[1-9]|1[0-2])\d{4}$'
      or right(fra, 4) || left(fra, 2) > right(til, 4) || left(til, 2) then kode := '01'; return; end if;
    delete from ixnera.crm_lagret where program = 'DTP327R';
    insert into ixnera.crm_lagret values ('DTP327R', array[fra, til]);
  end if;
  select verdier into v from ixnera.crm_lagret where program = 'DTP327R';
  if found then fra := v[1]; til := v[2]; kode := '00'; end if;
end $$;

-- dtp303r: the service recall criteria (numbers: days to service from and to, maximum km, maximum months); dtp307r the PKK
-- selection criteria (numbers: months to recall, the postcodes, maximum km and months); dtp304r and dtp308r the picks
-- of the service (routine DGH200H) and PKK (DGH230) recall.
create or replace procedure ixnera.dtp303r(inout p1 text, inout p2 text, inout p3 text, inout p4 text, inout p5 text,
  inout p6 text, inout p7 text, inout p8 text, inout p9 text, inout p10 text, inout p11 text, inout p12 text, inout
  p13 text, inout p14 text, inout p15 text, inout p16 text, inout p17 text, inout p18 text, inout p19 text, inout p20
  text, inout p21 text, inout p22 text, inout kode text) language sql as $$
  select r[1], r[2], r[3], r[4], r[5], r[6], r[7], r[8], r[9], r[10], r[11], r[12], r[13], r[14], r[15], r[16], r[17],
    r[18], r[19], r[20], r[21], r[22], r[23] from ixnera.crm_valg('DTP303R', kode, array[p1, p2, p3, p4, p5, p6, p7,
    p8, p9, p10, p11, p12, p13, p14, p15, p16, p17, p18, p19, p20, p21, p22], '{19,20,21,22}') r
$$;
create or replace procedure ixnera.dtp307r(inout p1 text, inout p2 text, inout p3 text, inout p4 text, inout p5 text,
  inout p6 text, inout p7 text, inout p8 text, inout p9 text, inout p10 text, inout p11 text, inout p12 text, inout
  p13 text, inout p14 text, inout p15 text, inout p16 text, inout p17 text, inout p18 text, inout p19 text, inout p20
  text, inout p21 text, inout p22 text, inout p23 text, inout p24 text, inout p25 text, inout p26 text, inout p27
  text, inout p28 text, inout p29 text, inout p30 text, inout p31 text, inout p32 text, inout p33 text, inout p34
  text, inout kode text) language sql as $$
  select r[1], r[2], r[3], r[4], r[5], r[6], r[7], r[8], r[9], r[10], r[11], r[12], r[13], r[14], r[15], r[16], r[17],
    r[18], r[19], r[20], r[21], r[22], r[23], r[24], r[25], r[26], r[27], r[28], r[29], r[30], r[31], r[32], r[33],
    r[34], r[35] from ixnera.crm_valg('DTP307R', kode, array[p1, p2, p3, p4, p5, p6, p7, p8, p9, p10, p11, p12, p13,
    p14, p15, p16, p17, p18, p19, p20, p21, p22, p23, p24, p25, p26, p27, p28, p29, p30, p31, p32, p33, p34],
    array[12, 33, 34] || array(select generate_series(13, 32))) r
$$;
create or replace procedure ixnera.dtp304r(inout p1 text, inout p2 text, inout p3 text, inout p4 text, inout p5 text,
  inout p6 text, inout kode text) language sql as $$
  select r[1], r[2], r[3], r[4], r[5], r[6], r[7] from ixnera.crm_utplukk('DTP304R', 'DGH200H', 'Serviceinnkalling',
    kode, array[p1, p2, p3, p4, p5, p6]) r
$$;
create or replace procedure ixnera.dtp308r(inout p1 text, inout p2 text, inout p3 text, inout p4 text, inout p5 text,
  inout p6 text, inout kode text) language sql as $$
  select r[1], r[2], r[3], r[4], r[5], r[6], r[7] from ixnera.crm_utplukk('DTP308R', 'DGH230', 'PKK-innkalling', kode,
    array[p1, p2, p3, p4, p5, p6]) r
$$;
