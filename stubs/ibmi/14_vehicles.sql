-- Stand-in for the IBM i's vehicle register, history, notes and the vehicle programs (extends 13_vehicles.sql).
set client_min_messages = warning;
\o /dev/null

-- The vehicle register's other columns; customer numbers, km, dates (yyyymmdd) and amounts are numbers.
select pg_temp.vh_cols('qs36f."D.BREG"', 'numeric(6,0)', 'benrfb bdnrfb bbnrfb bcnrfb'),
  pg_temp.vh_cols('qs36f."D.BREG"', 'numeric(7,0)', 'bkmsfb bbkmfb'),
  pg_temp.vh_cols('qs36f."D.BREG"', 'numeric(8,0)', 'bsvbfb bbdtfb bavufb bldufb bksdfb'),
  pg_temp.vh_cols('qs36f."D.BREG"', 'numeric(11,2)', 'bgkvfb bpkofb bpkufb'),
  pg_temp.vh_cols('qs36f."D.BREG"', 'char(1)', 'bbkdfb bsakfb bklbfb bskdfb'),
  pg_temp.vh_cols('qs36f."D.BREG"', 'char(2)', 'bklkfb bvkdfb'),
  pg_temp.vh_cols('qs36f."D.BREG"', 'char(3)', 'bfkifb bsvkfb bkvtfb bklsfb bbk1fb bbk2fb bbk3fb bbk4fb bbk5fb'),
  pg_temp.vh_cols('qs36f."D.BREG"', 'char(10)', 'bnnrfb binrfb brrnfb brsnfb bfskfb bfktfb baukfb bsmsfb bsaafb bniafb bdssfb biocfb bsopfb bbrnfb bbsnfb'),
  pg_temp.vh_cols('qs36f."D.BREG"', 'char(15)', 'bmk2fb'), pg_temp.vh_cols('qs36f."D.BREG"', 'char(20)', 'bmnrfb'),
  pg_temp.vh_cols('qs36f."D.BREG"', 'char(30)', 'befifb bmb2fb');

-- The customer register, as the vehicle loaders join it.
create table if not exists qs36f."D.RESK" (rktofr numeric(6) not null default 0);
select pg_temp.vh_cols('qs36f."D.RESK"', 'char(30)', 'rnvnfr radrfr rad2fr'), pg_temp.vh_cols('qs36f."D.RESK"', 'char(4)', 'rpnrfr'),
  pg_temp.vh_cols('qs36f."D.RESK"', 'char(25)', 'rpadfr'), pg_temp.vh_cols('qs36f."D.RESK"', 'char(15)', 'rtl3fr'),
  pg_temp.vh_cols('qs36f."D.RESK"', 'char(1)', 'rkodfr refdfr'), pg_temp.vh_cols('qs36f."D.RESK"', 'char(11)', 'rbenfr'),
  pg_temp.vh_cols('qs36f."D.RESK"', 'char(3)', 'rkktfr');

-- Notes on a vehicle.
create table if not exists qs36f."D.BMRK" (mregfb char(10) not null default '');
select pg_temp.vh_cols('qs36f."D.BMRK"', 'char(1)', 'mkodfb'), pg_temp.vh_cols('qs36f."D.BMRK"', 'numeric(3,0)', 'mseqfb'),
  pg_temp.vh_cols('qs36f."D.BMRK"', 'char(60)', 'manmfb');

-- History lines of a vehicle (dtp048r, dbp216cl): type, date yyyymmdd, reference, amount, VAT code, seller, stock and sale
-- sequence (0 none), history/budget, record number, brand and model, payer.
create table if not exists qs36f."D.BHST" (hregfb char(10) not null default '');
select pg_temp.vh_cols('qs36f."D.BHST"', 'char(2)', 'htkdfb'), pg_temp.vh_cols('qs36f."D.BHST"', 'numeric(8,0)', 'htdtfb'),
  pg_temp.vh_cols('qs36f."D.BHST"', 'char(10)', 'hrnrfb'), pg_temp.vh_cols('qs36f."D.BHST"', 'numeric(11,2)', 'hbelfb'),
  pg_temp.vh_cols('qs36f."D.BHST"', 'char(1)', 'hmvafb hhbkfb'), pg_temp.vh_cols('qs36f."D.BHST"', 'char(3)', 'hslgfb'),
  pg_temp.vh_cols('qs36f."D.BHST"', 'numeric(3,0)', 'hsnlfb hsnsfb'), pg_temp.vh_cols('qs36f."D.BHST"', 'numeric(7,0)', 'hrecfb'),
  pg_temp.vh_cols('qs36f."D.BHST"', 'char(30)', 'hbmmfb'), pg_temp.vh_cols('qs36f."D.BHST"', 'numeric(6,0)', 'hbtkfb');

-- This stand-in's own keeping: the PKK marked on a workshop order (dtp230cl), campaign codes (dtp330r), the
-- next-service info with its twenty free fields (dbp224R) and the date of the km reading (dtp207cl, yyyymmdd).
create table if not exists ixnera.pkkordre (regnr char(10) not null, ordrenr char(10) not null, primary key (regnr, ordrenr));
create table if not exists ixnera.kampanjekode (regnr char(10) not null, kode char(10) not null, primary key (regnr, kode));
create table if not exists ixnera.tilleggsinfo (regnr char(10) primary key, neste_service char(6) not null default '',
  ledig text[] not null default array_fill(''::text, array[20]));
create table if not exists ixnera.bil_kmdato (regnr char(10) primary key, dato numeric(8,0) not null default 0);

-- Helpers: a yyyymmdd number as dd/mm/yyyy ('' when none), text as a yyyymmdd number (0 when no date), an amount as text
-- with a decimal comma.
create function ixnera.vh_dmy(n numeric) returns text language sql immutable as
  $$select coalesce(to_char(ixnera.vh_dato(n::text), 'DD/MM/YYYY'), '')$$;
create function ixnera.vh_ymd(v text) returns numeric language sql immutable as
  $$select coalesce(to_char(ixnera.vh_dato(v), 'YYYYMMDD')::numeric, 0)$$;
create function ixnera.vh_belop(n numeric) returns text language sql immutable as
  $$select replace(to_char(n, 'FM9999999990.00'), '.', ',')$$;

-- dtp048r: a vehicle's history lines: type, date dd.mm.yyyy, reference, amount, VAT code, seller number and name, stock and
-- sale sequence (blank when none), payer, record number.
create function ixnera.dtp048r(regnr text, kode text) returns table(type char(2), dato text, referanse char(10), belop text,
  mvakode char(1), selgernr char(3), selgernavn char(30), lagersekvens text, solgtsekvens text, betaler text, recordnr text)
language sql as $$
  select h.htkdfb, coalesce(to_char(ixnera.vh_dato(h.htdtfb::text), 'DD.MM.YYYY'), ''), h.hrnrfb, ixnera.vh_belop(h.hbelfb), h.hmvafb,
    h.hslgfb, coalesce(s.xtxtfb, ''), coalesce(nullif(h.hsnlfb, 0)::text, ''), coalesce(nullif(h.hsnsfb, 0)::text, ''),
    coalesce(nullif(h.hbtkfb, 0)::text, ''), h.hrecfb::text
  from qs36f."D.BHST" h left join qs36f."D.BKOD" s on s.xtypfb = 'AA' and trim(s.xkeyfb) = trim(h.hslgfb)
  where h.hregfb = rtrim(regnr) order by h.htdtfb, h.hrecfb $$;

-- dbp216cl: '22' adds a history line under the next record number, '21' changes the line of that record number ('51' when
-- there is none); '99' and no change when the date is not a date. Hands the line back as dtp048r shows it.
create procedure ixnera.dbp216cl(inout regnr text, inout transkode text, inout transdato text, inout refnr text, inout belop text,
  inout mvakode text, inout selgernr text, inout lagersekvens text, inout solgtsekvens text, inout budsjett text, inout recordnr text,
  inout merke_modell text, inout selgernavn text, inout beh_kode text, inout returkode text) language plpgsql as $$
declare d date := ixnera.vh_dato(transdato);
begin
  if beh_kode not in ('21', '22') then return; end if;
  if d is null then returkode := '99'; return; end if;
  if beh_kode = '22' then
    recordnr := (select coalesce(max(hrecfb), 0) + 1 from qs36f."D.BHST");
    insert into qs36f."D.BHST" (hregfb, hrecfb) values (regnr, recordnr::numeric);
  end if;
  update qs36f."D.BHST" set htkdfb = transkode, htdtfb = to_char(d, 'YYYYMMDD')::numeric, hrnrfb = refnr, hbelfb = ixnera.vh_num(belop),
    hmvafb = mvakode, hslgfb = selgernr, hsnlfb = ixnera.vh_num(lagersekvens), hsnsfb = ixnera.vh_num(solgtsekvens), hhbkfb = budsjett,
    hbmmfb = merke_modell
  where hregfb = rtrim(regnr) and hrecfb = ixnera.vh_num(recordnr);
  if not found then returkode := '51'; return; end if;
  select h.dato, h.belop, h.selgernavn, h.lagersekvens, h.solgtsekvens into transdato, belop, selgernavn, lagersekvens, solgtsekvens
  from ixnera.dtp048r(dbp216cl.regnr, '01') h where h.recordnr = ixnera.vh_num(dbp216cl.recordnr)::text;
  returkode := '00';
end $$;

-- dbp014R: the lines of an order's invoice copy: a head line, then each invoice line's text and amount.
create function ixnera.dbp014r(ordrenr text, kode text) returns table(linje text) language sql as $$
  select l from (
    select 0 s, 0 n, format('Faktura %s  %s  %s', h.pfnrfb, to_char(ixnera.vh_dato(h.pfdtfb::text), 'DD.MM.YYYY'), h.pregfb) l
    from qs36f."D.BHHD" h where h.ponrfb = ixnera.vh_num(ordrenr)
    union all
    select 1, d.qseqfb, rpad(d.qtxtfb, 30) || lpad(ixnera.vh_belop(d.qtotfb), 14) from qs36f."D.BHDT" d where d.qonrfb = ixnera.vh_num(ordrenr)
  ) x order by s, n $$;

-- dtp033r (a vehicle's workshop invoices) is in 10_workshop_orders2.sql.

-- dtp063r (the open workshop orders) is in 09_workshop_orders.sql.

-- dtp207cl: a vehicle as the Car model holds it ('01' reads: '00', or '51' when the regnr is not registered; '21' saves),
-- dates dd/mm/yyyy; the stock fields are those of the current stock period (bslsfb), the last registration date that of
-- the current sale (bsssfb). Called with 38 parameters (nokkelnr before returkode) or 37 (without).
create procedure ixnera.dtp207cl(inout regnr text, inout merke text, inout modellkode text, inout modelltekst text,
  inout fargekodeutv text, inout fargeutv text, inout fargekodeinv text, inout fargeinnv text, inout utstyr text,
  inout aarsmodell text, inout vekt text, inout fregdato text, inout sregdato text, inout lagersted text, inout ankommetdato text,
  inout reservertselger text, inout reservertdato text, inout kmstand text, inout kmdato text, inout forventetpris text,
  inout teknmodellkode text, inout chassisnr text, inout interntnr text, inout produksjonsdato text, inout bilkode text,
  inout biltype text, inout klassekode text, inout beregnetkm text, inout servavtalekode text, inout servavtaledato text,
  inout typegodkjennelse text, inout motorvolum text, inout dekkdimensjon text, inout girkasse text, inout drivhjul text,
  inout eierskundenr text, inout nokkelnr text, inout returkode text) language plpgsql as $$
begin
  if returkode = '01' then
    select b.bmrkfb, b.bmkdfb, b.bmbtfb, b.bfkufb, coalesce(u.xtxtfb, ''), b.bfkifb, coalesce(i.xtxtfb, ''), b.befifb, b.bmarfb,
      b.bvktfb, ixnera.vh_dmy(b.bfrgfb), ixnera.vh_dmy(coalesce(s.srgdfb, 0)), coalesce(l.llstfb, ''), ixnera.vh_dmy(coalesce(l.lidtfb, 0)),
      coalesce(l.lrasfb, ''), ixnera.vh_dmy(coalesce(l.lrtdfb, 0)), b.bkmsfb, ixnera.vh_dmy(coalesce(k.dato, 0)), coalesce(trunc(l.lfprfb)::text, ''), b.bmk2fb,
      b.bchnfb, b.binrfb, ixnera.vh_dmy(coalesce(l.lpdtfb, 0)), b.bbkdfb, b.bbtpfb, b.bklkfb, b.bbkmfb, b.bsakfb,
      ixnera.vh_dmy(b.bavufb), b.btgkfb, b.bvolfb, b.bgumfb, b.bgarfb, b.bathfb, b.benrfb, b.bnnrfb, '00'
    into merke, modellkode, modelltekst, fargekodeutv, fargeutv, fargekodeinv, fargeinnv, utstyr, aarsmodell, vekt, fregdato,
      sregdato, lagersted, ankommetdato, reservertselger, reservertdato, kmstand, kmdato, forventetpris, teknmodellkode, chassisnr,
      interntnr, produksjonsdato, bilkode, biltype, klassekode, beregnetkm, servavtalekode, servavtaledato, typegodkjennelse,
      motorvolum, dekkdimensjon, girkasse, drivhjul, eierskundenr, nokkelnr, returkode
    from qs36f."D.BREG" b left join qs36f."D.BKOD" u on u.xtypfb = 'B' and u.xkeyfb = b.bfkufb
      left join qs36f."D.BKOD" i on i.xtypfb = 'M' and i.xkeyfb = b.bfkifb
      left join qs36f."D.BSLG" s on s.sregfb = b.bregfb and s.sseqfb = b.bsssfb
      left join qs36f."D.BLAG" l on l.lregfb = b.bregfb and l.lseqfb = b.bslsfb
      left join ixnera.bil_kmdato k on k.regnr = b.bregfb
    where b.bregfb = rtrim(dtp207cl.regnr);
    if not found then returkode := '51'; end if;
  elsif returkode = '21' then
    update qs36f."D.BREG" set bmrkfb = merke, bmkdfb = modellkode, bmbtfb = modelltekst, bfkufb = fargekodeutv, bfkifb = fargekodeinv,
      befifb = utstyr, bmarfb = ixnera.vh_num(aarsmodell), bvktfb = ixnera.vh_num(vekt), bfrgfb = ixnera.vh_ymd(fregdato),
      bkmsfb = ixnera.vh_num(kmstand), bmk2fb = teknmodellkode, bchnfb = chassisnr, binrfb = interntnr, bbkdfb = bilkode,
      bbtpfb = biltype, bklkfb = klassekode, bbkmfb = ixnera.vh_num(beregnetkm), bsakfb = servavtalekode,
      bavufb = ixnera.vh_ymd(servavtaledato), btgkfb = typegodkjennelse, bvolfb = ixnera.vh_num(motorvolum), bgumfb = dekkdimensjon,
      bgarfb = trim(girkasse), bathfb = trim(drivhjul), benrfb = ixnera.vh_num(eierskundenr), bnnrfb = coalesce(nokkelnr, bnnrfb)
    where bregfb = rtrim(dtp207cl.regnr);
    if not found then returkode := '51'; return; end if;
    insert into ixnera.bil_kmdato values (rtrim(dtp207cl.regnr), ixnera.vh_ymd(kmdato))
      on conflict on constraint bil_kmdato_pkey do update set dato = excluded.dato;
    update qs36f."D.BLAG" l set llstfb = lagersted, lidtfb = ixnera.vh_ymd(ankommetdato), lrasfb = reservertselger,
      lrtdfb = ixnera.vh_ymd(reservertdato), lfprfb = ixnera.vh_num(forventetpris)
    from qs36f."D.BREG" b where b.bregfb = rtrim(dtp207cl.regnr) and l.lregfb = b.bregfb and l.lseqfb = b.bslsfb;
    update qs36f."D.BSLG" s set srgdfb = ixnera.vh_ymd(sregdato)
    from qs36f."D.BREG" b where b.bregfb = rtrim(dtp207cl.regnr) and s.sregfb = b.bregfb and s.sseqfb = b.bsssfb;
    returkode := '00';
  end if;
end $$;
create procedure ixnera.dtp207cl(inout p1 text, inout p2 text, inout p3 text, inout p4 text, inout p5 text, inout p6 text,
  inout p7 text, inout p8 text, inout p9 text, inout p10 text, inout p11 text, inout p12 text, inout p13 text, inout p14 text,
  inout p15 text, inout p16 text, inout p17 text, inout p18 text, inout p19 text, inout p20 text, inout p21 text, inout p22 text,
  inout p23 text, inout p24 text, inout p25 text, inout p26 text, inout p27 text, inout p28 text, inout p29 text, inout p30 text,
  inout p31 text, inout p32 text, inout p33 text, inout p34 text, inout p35 text, inout p36 text, inout returkode text)
language plpgsql as $$
declare nokkel text;
begin
  call ixnera.dtp207cl(p1, p2, p3, p4, p5, p6, p7, p8, p9, p10, p11, p12, p13, p14, p15, p16, p17, p18, p19, p20, p21, p22, p23,
    p24, p25, p26, p27, p28, p29, p30, p31, p32, p33, p34, p35, p36, nokkel, returkode);
end $$;

-- dbp2031R (47 fields, the last the leasing value code) and dbp203R (46, without it): '01' reads a registered car's master
-- data ('00'; an unknown regnr keeps the code and fields sent); other codes save it. 44 flags, 'X' at a wrong number or date (yyyymmdd); '99' and no save when any is set, '00' when saved; an unknown
-- regnr keeps the code sent. Blank service-agreement and leasing end dates are stored as 10101.
create procedure ixnera.dbp2031r(inout regnr text, inout f2 text, inout f3 text, inout f4 text, inout f5 text, inout f6 text,
  inout f7 text, inout f8 text, inout f9 text, inout f10 text, inout f11 text, inout f12 text, inout f13 text, inout f14 text,
  inout f15 text, inout f16 text, inout f17 text, inout f18 text, inout f19 text, inout f20 text, inout f21 text, inout f22 text,
  inout f23 text, inout f24 text, inout f25 text, inout f26 text, inout f27 text, inout f28 text, inout f29 text, inout f30 text,
  inout f31 text, inout f32 text, inout f33 text, inout f34 text, inout f35 text, inout f36 text, inout f37 text, inout f38 text,
  inout f39 text, inout f40 text, inout f41 text, inout f42 text, inout f43 text, inout f44 text, inout f45 text,
  inout leasingverdikode text, inout returkode text, inout feilstatuskoder text) language plpgsql as $$
declare b record;
begin
  if returkode = '01' then
    select * into b from qs36f."D.BREG" x where x.bregfb = dbp2031r.regnr and x.bkodfb <> 'U';
    if not found then return; end if;
    select b.benrfb, b.bdnrfb, b.bbnrfb, b.bcnrfb, b.bvolfb, b.bmnrfb, b.bgarfb, b.bathfb, b.bbtpfb, b.bbkdfb, b.befifb, b.bchnfb,
      b.bmkdfb, b.bmk2fb, b.bmbtfb, b.bmb2fb, b.bkmsfb, b.bgumfb, b.bfrgfb, b.bmarfb, b.bnnrfb, b.bsvbfb, b.bsakfb, b.bklbfb, b.bavufb,
      b.binrfb, b.bfkufb, b.bfkifb, b.btgkfb, b.bmrkfb, b.bfslfb, b.bbk1fb, b.bbk2fb, b.bbk3fb, b.bbk4fb, b.bbk5fb, b.bvktfb, b.bkvtfb,
      b.bldufb, b.bgkvfb, b.bpkofb, b.bpkufb, b.bklkfb, b.bklsfb, b.bvkdfb, '00'
    into f2, f3, f4, f5, f6, f7, f8, f9, f10, f11, f12, f13, f14, f15, f16, f17, f18, f19, f20, f21, f22, f23, f24, f25, f26, f27,
      f28, f29, f30, f31, f32, f33, f34, f35, f36, f37, f38, f39, f40, f41, f42, f43, f44, f45, leasingverdikode, returkode;
    return;
  end if;
  feilstatuskoder := ixnera.vh_flagg(array[f2, f3, f4, f5, f6, f7, f8, f9, f10, f11, f12, f13, f14, f15, f16, f17, f18, f19, f20,
    f21, f22, f23, f24, f25, f26, f27, f28, f29, f30, f31, f32, f33, f34, f35, f36, f37, f38, f39, f40, f41, f42, f43, f44, f45],
    'NNNNN' || repeat(' ', 11) || 'N DN D  D' || repeat(' ', 11) || 'N DNNN  ');
  if trim(feilstatuskoder) <> '' then returkode := '99'; return; end if;
  update qs36f."D.BREG" set benrfb = ixnera.vh_num(f2), bdnrfb = ixnera.vh_num(f3), bbnrfb = ixnera.vh_num(f4),
    bcnrfb = ixnera.vh_num(f5), bvolfb = ixnera.vh_num(f6), bmnrfb = f7, bgarfb = f8, bathfb = f9, bbtpfb = f10, bbkdfb = f11,
    befifb = f12, bchnfb = f13, bmkdfb = f14, bmk2fb = f15, bmbtfb = f16, bmb2fb = f17, bkmsfb = ixnera.vh_num(f18), bgumfb = f19,
    bfrgfb = ixnera.vh_num(f20), bmarfb = ixnera.vh_num(f21), bnnrfb = f22, bsvbfb = ixnera.vh_num(f23), bsakfb = f24, bklbfb = f25,
    bavufb = coalesce(nullif(ixnera.vh_num(f26), 0), 10101), binrfb = f27, bfkufb = f28, bfkifb = f29, btgkfb = f30, bmrkfb = f31,
    bfslfb = f32, bbk1fb = f33, bbk2fb = f34, bbk3fb = f35, bbk4fb = f36, bbk5fb = f37, bvktfb = ixnera.vh_num(f38), bkvtfb = f39,
    bldufb = coalesce(nullif(ixnera.vh_num(f40), 0), 10101), bgkvfb = ixnera.vh_num(f41), bpkofb = ixnera.vh_num(f42),
    bpkufb = ixnera.vh_num(f43), bklkfb = f44, bklsfb = f45, bvkdfb = coalesce(leasingverdikode, bvkdfb)
  where bregfb = rtrim(regnr);
  if found then returkode := '00'; end if;
end $$;
create procedure ixnera.dbp203r(inout regnr text, inout f2 text, inout f3 text, inout f4 text, inout f5 text, inout f6 text,
  inout f7 text, inout f8 text, inout f9 text, inout f10 text, inout f11 text, inout f12 text, inout f13 text, inout f14 text,
  inout f15 text, inout f16 text, inout f17 text, inout f18 text, inout f19 text, inout f20 text, inout f21 text, inout f22 text,
  inout f23 text, inout f24 text, inout f25 text, inout f26 text, inout f27 text, inout f28 text, inout f29 text, inout f30 text,
  inout f31 text, inout f32 text, inout f33 text, inout f34 text, inout f35 text, inout f36 text, inout f37 text, inout f38 text,
  inout f39 text, inout f40 text, inout f41 text, inout f42 text, inout f43 text, inout f44 text, inout f45 text,
  inout returkode text, inout feilstatuskoder text) language plpgsql as $$
declare leasingverdikode text;
begin
  call ixnera.dbp2031r(regnr, f2, f3, f4, f5, f6, f7, f8, f9, f10, f11, f12, f13, f14, f15, f16, f17, f18, f19, f20, f21, f22,
    f23, f24, f25, f26, f27, f28, f29, f30, f31, f32, f33, f34, f35, f36, f37, f38, f39, f40, f41, f42, f43, f44, f45,
    leasingverdikode, returkode, feilstatuskoder);
end $$;

-- dbp001R: the registered regnrs whose regnr, chassis number or internal number is the search term.
create function ixnera.dbp001r(sokebegrep text) returns table(regnr char(10)) language sql as $$
  select b.bregfb from qs36f."D.BREG" b
  where upper(trim(sokebegrep)) in (b.bregfb, upper(b.bchnfb), upper(b.binrfb)) and trim(sokebegrep) <> '' order by 1 $$;

-- Remarks (dtp050r, dtp253cl) are in 08_services.sql.

-- dap207r (a KID) is in 17_salesdesk.sql.

-- dtp229cl (the PKK status of a regnr on an order) is in 09_workshop_orders.sql.

-- dtp230cl: '02' marks the PKK as done on an order, '04' takes the mark away.
create procedure ixnera.dtp230cl(inout regnr text, inout ordrenr text, inout returkode text) language plpgsql as $$
begin
  delete from ixnera.pkkordre o where o.regnr = rtrim(dtp230cl.regnr) and o.ordrenr = trim(dtp230cl.ordrenr);
  if returkode = '02' then insert into ixnera.pkkordre values (regnr, trim(ordrenr)); end if;
  if returkode in ('02', '04') then returkode := '00'; end if;
end $$;

-- dtp238r: a vehicle's owner, user, payer and lessee ('01' reads, '21' saves); '00', or '51' when the regnr is not registered.
create procedure ixnera.dtp238r(inout regnr text, inout eier text, inout bruker text, inout betaler text, inout leaser text,
  inout returkode text) language plpgsql as $$
begin
  if returkode = '21' then
    update qs36f."D.BREG" set benrfb = ixnera.vh_num(eier), bbnrfb = ixnera.vh_num(bruker), bcnrfb = ixnera.vh_num(betaler),
      bdnrfb = ixnera.vh_num(leaser) where bregfb = rtrim(dtp238r.regnr);
  end if;
  select b.benrfb, b.bbnrfb, b.bcnrfb, b.bdnrfb, '00' into eier, bruker, betaler, leaser, returkode
  from qs36f."D.BREG" b where b.bregfb = rtrim(dtp238r.regnr);
  if not found then returkode := '51'; end if;
end $$;

-- dtp298r: brand code and text, model code and text (BKOD 'J' and 'A') and the vehicle's own model text; '00' or '51'.
create procedure ixnera.dtp298r(inout regnr text, inout merkekode text, inout merketekst text, inout modellkode text,
  inout modelltekst text, inout omodelltekst text, inout retkode text) language plpgsql as $$
begin
  select b.bmrkfb, coalesce(j.xtxtfb, ''), b.bmkdfb, coalesce(a.xtxtfb, ''), b.bmbtfb, '00'
  into merkekode, merketekst, modellkode, modelltekst, omodelltekst, retkode
  from qs36f."D.BREG" b left join qs36f."D.BKOD" j on j.xtypfb = 'J' and j.xkeyfb = b.bmrkfb
    left join qs36f."D.BKOD" a on a.xtypfb = 'A' and a.xkeyfb = b.bmkdfb
  where b.bregfb = rtrim(dtp298r.regnr);
  if not found then select '', '', '', '', '', '51' into merkekode, merketekst, modellkode, modelltekst, omodelltekst, retkode; end if;
end $$;

-- dtp330r: a vehicle's campaign codes separated by ';'; '00', or '51' when it has none.
create procedure ixnera.dtp330r(inout regnr text, inout koder text, inout returkode text) language plpgsql as $$
begin
  select coalesce(string_agg(trim(k.kode), ';' order by k.kode), '') into koder from ixnera.kampanjekode k where k.regnr = rtrim(dtp330r.regnr);
  returkode := case when koder = '' then '51' else '00' end;
end $$;

-- dbp224R: a registered vehicle's next service (month and year) and twenty free fields; '01' reads ('51' when none is kept),
-- '21' saves; '00'. An unregistered regnr keeps the code sent.
create procedure ixnera.dbp224r(inout regnr text, inout neste text, inout l1 text, inout l2 text, inout l3 text, inout l4 text,
  inout l5 text, inout l6 text, inout l7 text, inout l8 text, inout l9 text, inout l10 text, inout l11 text, inout l12 text,
  inout l13 text, inout l14 text, inout l15 text, inout l16 text, inout l17 text, inout l18 text, inout l19 text, inout l20 text,
  inout retur text) language plpgsql as $$
declare t ixnera.tilleggsinfo;
begin
  if not exists (select from qs36f."D.BREG" b where b.bregfb = rtrim(dbp224r.regnr)) or retur not in ('01', '21') then return; end if;
  if retur = '21' then
    insert into ixnera.tilleggsinfo values (regnr, coalesce(neste, ''), array[l1, l2, l3, l4, l5, l6, l7, l8, l9, l10, l11, l12, l13,
      l14, l15, l16, l17, l18, l19, l20]) on conflict on constraint tilleggsinfo_pkey do update set neste_service = excluded.neste_service,
      ledig = excluded.ledig;
  end if;
  select * into t from ixnera.tilleggsinfo i where i.regnr = rtrim(dbp224r.regnr);
  if found then retur := '00'; else retur := '51'; t.neste_service := ''; t.ledig := array_fill(''::text, array[20]); end if;
  select t.neste_service, t.ledig[1], t.ledig[2], t.ledig[3], t.ledig[4], t.ledig[5], t.ledig[6], t.ledig[7], t.ledig[8],
    t.ledig[9], t.ledig[10], t.ledig[11], t.ledig[12], t.ledig[13], t.ledig[14], t.ledig[15], t.ledig[16], t.ledig[17], t.ledig[18],
    t.ledig[19], t.ledig[20]
  into neste, l1, l2, l3, l4, l5, l6, l7, l8, l9, l10, l11, l12, l13, l14, l15, l16, l17, l18, l19, l20;
end $$;

-- dbp207R: '22' puts a number transfer (from 7 + to 7 characters) in the user's work file (made here, library QS36F) and
-- names it; '00', or '51' when the from-number is not registered or the to-number is blank.
create procedure ixnera.dbp207r(inout franr text, inout tilnr text, inout arbeidsfil text, inout returkode text)
language plpgsql as $$
begin
  if returkode <> '22' then return; end if;
  arbeidsfil := 'NROV' || left(upper(current_user), 6);
  if trim(coalesce(tilnr, '')) = '' or not exists (select from qs36f."D.BREG" b where b.bregfb = trim(franr)) then
    returkode := '51'; return;
  end if;
  execute format('create table if not exists qs36f.%I (f00001 char(14) not null default %L)', arbeidsfil, '');
  execute format('insert into qs36f.%I values ($1)', arbeidsfil) using rpad(trim(franr), 7) || rpad(trim(tilnr), 7);
  returkode := '00';
end $$;

-- dbp208R: '06' runs the transfers of a work file: each vehicle's register, stock, sale, note and history rows take the
-- to-number, and the rows done leave the file; '00', '51' when the file is missing, '99' when a to-number is registered
-- already (that row stays).
create procedure ixnera.dbp208r(inout arbeidsfil text, inout returkode text) language plpgsql as $$
declare r record; fra text; til text; feil boolean := false;
begin
  if returkode <> '06' then return; end if;
  if to_regclass(format('qs36f.%I', trim(arbeidsfil))) is null then returkode := '51'; return; end if;
  for r in execute format('select f00001 from qs36f.%I', trim(arbeidsfil)) loop
    fra := trim(substr(r.f00001, 1, 7));
    til := trim(substr(r.f00001, 8, 7));
    if exists (select from qs36f."D.BREG" where bregfb = til) then feil := true; continue; end if;
    update qs36f."D.BREG" set bregfb = til where bregfb = fra;
    update qs36f."D.BLAG" set lregfb = til where lregfb = fra;
    update qs36f."D.BSLG" set sregfb = til where sregfb = fra;
    update qs36f."D.BMRK" set mregfb = til where mregfb = fra;
    update qs36f."D.BHST" set hregfb = til where hregfb = fra;
    execute format('delete from qs36f.%I where f00001 = $1', trim(arbeidsfil)) using r.f00001;
  end loop;
  returkode := case when feil then '99' else '00' end;
end $$;

-- dtp206r: the text (BKOD 'J', padded) and the AutoSys brand id of a brand code.
create procedure ixnera.dtp206r(inout kode text, inout merketekst text, inout merkekode text) language plpgsql as $$
begin
  merketekst := rpad(coalesce((select j.xtxtfb from qs36f."D.BKOD" j where j.xtypfb = 'J' and j.xkeyfb = trim(kode)), ''), 30);
  merkekode := coalesce((select min(m.mrkkod)::text from dagvdta.autsysmrk m where m.mrkmrk = trim(kode)), '');
end $$;

-- dtp017r: the brands (BKOD 'J'): number, text, code. dtp027R: the AutoSys brands linked to a code: code, text.
create function ixnera.dtp017r() returns table(nr bigint, tekst char(30), kode char(15)) language sql as $$
  select row_number() over (order by j.xtxtfb), j.xtxtfb, j.xkeyfb from qs36f."D.BKOD" j where j.xtypfb = 'J' order by j.xtxtfb $$;
create function ixnera.dtp027r() returns table(kode char(15), tekst char(30)) language sql as $$
  select m.mrkmrk, m.mrktxt from dagvdta.autsysmrk m where m.mrkmrk <> '' order by m.mrkmrk $$;

-- dtp007R: a customer's registered vehicles: regnr, chassis number, model year, first registration, km, brand, model code,
-- exterior colour, model text.
create function ixnera.dtp007r(kundenr text, kode text) returns table(regnr char(10), chassisnr char(20), aarsmodell numeric,
  forstereg numeric, km numeric, merke char(15), modellkode char(15), farge char(3), modelltekst char(30)) language sql as $$
  select b.bregfb, b.bchnfb, b.bmarfb, b.bfrgfb, b.bkmsfb, b.bmrkfb, b.bmkdfb, b.bfkufb, b.bmbtfb from qs36f."D.BREG" b
  where b.benrfb = ixnera.vh_num(kundenr) and b.bkodfb <> 'U' order by b.bregfb $$;
\o
