-- Stand-in for the IBM i side of time registration (Tidreg): its tables and the clock-in, clock-out, list and code programs.
-- A clocking is a dtds001 row (running while its out date is 0001-01-01); dtia001 holds each employee's state, dtir001
-- each order's totals, dtin001 the note lines (this stand-in's own keeping). Dates go in and out as dd/mm/yyyy, times hh:mm:ss.

-- Host tables the code names, declared additively.
create table if not exists tidrdta.dtia001 (aansft numeric(5) not null default 0);
alter table tidrdta.dtia001 add column if not exists anvnft char(30) not null default '',
  add column if not exists aavdft numeric(3) not null default 0, add column if not exists akodft char(1) not null default '',
  add column if not exists aaonft numeric(7) not null default 0, add column if not exists ajtpft char(2) not null default '',
  add column if not exists afkdft char(1) not null default '', add column if not exists askdft char(1) not null default '',
  add column if not exists astdft char(2) not null default '', add column if not exists apkdft char(1) not null default '',
  add column if not exists adaift date not null default '0001-01-01', add column if not exists asklft time not null default '00:00',
  add column if not exists adauft date not null default '0001-01-01', add column if not exists asutft time not null default '00:00';
create table if not exists tidrdta.dtds001 (slnrft numeric(9) not null default 0);
alter table tidrdta.dtds001 add column if not exists sansft numeric(5) not null default 0,
  add column if not exists saonft numeric(7) not null default 0, add column if not exists sjtpft char(2) not null default '',
  add column if not exists sfkdft char(1) not null default '', add column if not exists savdft numeric(3) not null default 0,
  add column if not exists sskdft char(1) not null default '', add column if not exists spkdft char(1) not null default '',
  add column if not exists simpft char(1) not null default '', add column if not exists smntft numeric(5) not null default 0,
  add column if not exists sdaift date not null default '0001-01-01', add column if not exists sinkft time not null default '00:00',
  add column if not exists sdauft date not null default '0001-01-01', add column if not exists sutkft time not null default '00:00';
create table if not exists tidrdta.dtir001 (raonft numeric(7) not null default 0);
alter table tidrdta.dtir001 add column if not exists rskdft numeric(1) not null default 0,
  add column if not exists rmntft numeric(7) not null default 0, add column if not exists rtmnft numeric(7) not null default 0;
create table if not exists tidrdta.dtiq001 (qansft numeric(5) not null default 0);
alter table tidrdta.dtiq001 add column if not exists qdnrft numeric(7) not null default 0,
  add column if not exists qseqft numeric(3) not null default 0, add column if not exists qidtft date not null default '0001-01-01',
  add column if not exists qiklft time not null default '00:00', add column if not exists qtmnft numeric(5) not null default 0;
create table if not exists tidrdta.dtix001 (xtypft char(2) not null default '');
alter table tidrdta.dtix001 add column if not exists xkeyft char(10) not null default '',
  add column if not exists xtxtft char(30) not null default '';
create table if not exists dagvdta.dsit001 (tdnrfs numeric(7) not null default 0);
alter table dagvdta.dsit001 add column if not exists tknrfs numeric(6) not null default 0,
  add column if not exists tregfs char(10) not null default '', add column if not exists tsd3fs date not null default '0001-01-01',
  add column if not exists tsk3fs time not null default '00:00', add column if not exists ton2fs numeric(7) not null default 0,
  add column if not exists tsn1fs char(3) not null default '', add column if not exists ttl3fs char(15) not null default '';
create table if not exists tidrdta.dtin001 (nlnrft numeric(9) not null default 0, nseqft numeric(3) not null default 0,
  ntxtft char(60) not null default '', nspkft char(1) not null default '');

-- Values as the programs get them: dd/mm/yyyy, hh:mm:ss, numbers as text (blank is none).
create or replace function ixnera.tr_dato(s text) returns date language sql immutable as
  $$select to_date(nullif(trim(s), ''), 'DD/MM/YYYY')$$;
create or replace function ixnera.tr_tid(s text) returns time language sql immutable as $$select nullif(trim(s), '')::time$$;
create or replace function ixnera.tr_nr(s text) returns numeric language sql immutable as $$select nullif(trim(s), '')::numeric$$;

-- After a change to an employee's clockings: minutes of the closed ones, the employee's state (from the running clocking,
-- else the latest) and the totals of the orders touched (billable: clockings with a billing code).
create or replace procedure ixnera.tr_oppdater(a numeric, o numeric[]) language sql as $$
  update tidrdta.dtds001 set smntft = floor(extract(epoch from (sdauft + sutkft) - (sdaift + sinkft)) / 60)
  where sansft = a and sdauft > '0001-01-01';
  update tidrdta.dtia001 i set akodft = case when s.sdauft = '0001-01-01' then 'I' else ' ' end,
    aaonft = case when s.sdauft = '0001-01-01' then s.saonft else 0 end, ajtpft = coalesce(s.sjtpft, ''),
    afkdft = coalesce(s.sfkdft, ''), askdft = coalesce(s.sskdft, ''), adaift = coalesce(s.sdaift, '0001-01-01'),
    asklft = coalesce(s.sinkft, '00:00'), adauft = coalesce(s.sdauft, '0001-01-01'), asutft = coalesce(s.sutkft, '00:00')
  from (select 1) x left join lateral (select * from tidrdta.dtds001 where sansft = a
    order by sdauft = '0001-01-01' desc, sdaift desc, sinkft desc, slnrft desc limit 1) s on true
  where i.aansft = a and i.akodft <> 'U';
  delete from tidrdta.dtir001 where raonft = any(o);
  insert into tidrdta.dtir001 (raonft, rskdft, rmntft, rtmnft)
  select saonft, max(case when sdauft = '0001-01-01' then 1 else 0 end), coalesce(sum(smntft) filter (where sfkdft <> ''), 0),
    sum(smntft) from tidrdta.dtds001 where saonft = any(o) and saonft <> 0 group by saonft;
$$;

-- dtp212cl: kode 1 clocks in now (or, with a running number, reads that clocking back), 3 registers a clocking with the
-- given times (running when the end is 01/01/0001), 2 corrects one, 4 deletes one, 6 clocks the employee out (of the
-- given order only, when one is given). Clock-in takes only employees in dtia001.
create or replace procedure ixnera.dtp212cl(inout ordre text, inout ansatt text, inout jobb text, inout fakt text,
  inout avd text, inout skift text, inout fradato text, inout frakl text, inout tildato text, inout tilkl text,
  inout lnr text, inout kode text) language plpgsql as $$
declare n numeric := ixnera.tr_nr(lnr); a numeric := ixnera.tr_nr(ansatt); s tidrdta.dtds001; o numeric[];
begin
  if kode in ('1', '3') and n is null then
    if not exists (select from tidrdta.dtia001 where aansft = a and akodft <> 'U') then return; end if;
    select coalesce(max(slnrft), 0) + 1 into n from tidrdta.dtds001;
    insert into tidrdta.dtds001 (slnrft, sansft, saonft, sjtpft, sfkdft, savdft, sskdft, sdaift, sinkft, sdauft, sutkft)
    values (n, a, coalesce(ixnera.tr_nr(ordre), 0), jobb, fakt, coalesce(ixnera.tr_nr(avd), 0), skift,
      case when kode = '1' then current_date else ixnera.tr_dato(fradato) end,
      case when kode = '1' then localtime(0) else ixnera.tr_tid(frakl) end,
      case when kode = '1' then '0001-01-01' else ixnera.tr_dato(tildato) end,
      case when kode = '1' then '00:00' else ixnera.tr_tid(tilkl) end) returning * into s;
    lnr := n;
  elsif kode = '1' then
    select * into s from tidrdta.dtds001 where slnrft = n;
    if found then
      ordre := s.saonft; ansatt := s.sansft; jobb := s.sjtpft; fakt := s.sfkdft; avd := s.savdft; skift := s.sskdft;
      fradato := to_char(s.sdaift, 'DD/MM/YYYY'); frakl := to_char(s.sinkft, 'HH24:MI:SS');
      tildato := to_char(s.sdauft, 'DD/MM/YYYY'); tilkl := to_char(s.sutkft, 'HH24:MI:SS');
    end if;
    return;
  elsif kode = '2' then
    select array[saonft] into o from tidrdta.dtds001 where slnrft = n;
    update tidrdta.dtds001 set saonft = ixnera.tr_nr(ordre), sansft = a, sjtpft = jobb, sfkdft = fakt,
      savdft = coalesce(ixnera.tr_nr(avd), 0), sdaift = ixnera.tr_dato(fradato), sinkft = ixnera.tr_tid(frakl),
      sdauft = ixnera.tr_dato(tildato), sutkft = ixnera.tr_tid(tilkl) where slnrft = n returning * into s;
  elsif kode = '4' then
    delete from tidrdta.dtin001 where nlnrft = n;
    delete from tidrdta.dtds001 where slnrft = n returning * into s;
  elsif kode = '6' then
    select array_agg(saonft) into o from tidrdta.dtds001
    where sansft = a and sdauft = '0001-01-01' and (trim(ordre) = '' or saonft = ixnera.tr_nr(ordre));
    update tidrdta.dtds001 set sdauft = current_date, sutkft = localtime(0)
    where sansft = a and sdauft = '0001-01-01' and saonft = any(o);
  end if;
  if s.sansft is not null then a := s.sansft; end if;
  call ixnera.tr_oppdater(a, coalesce(o, '{}') || s.saonft);
end $$;

-- dtp2121cl: kode 6 clocks the employee out and answers with the closed clocking and 00 (01: not clocked in);
-- kode 7 answers with clocking lopenr (01: none).
create or replace procedure ixnera.dtp2121cl(inout ordre text, inout ansatt text, inout jobb text, inout fakt text,
  inout avd text, inout skift text, inout fradato text, inout frakl text, inout tildato text, inout tilkl text,
  inout minutter text, inout lnr text, inout kode text) language plpgsql as $$
declare s tidrdta.dtds001;
begin
  if kode = '6' then
    select * into s from tidrdta.dtds001 where sansft = ixnera.tr_nr(ansatt) and sdauft = '0001-01-01'
    order by slnrft desc limit 1;
    if found then
      update tidrdta.dtds001 set sdauft = current_date, sutkft = localtime(0), sskdft = coalesce(nullif(skift, ''), sskdft)
      where slnrft = s.slnrft;
      call ixnera.tr_oppdater(s.sansft, array[s.saonft]);
    end if;
  end if;
  select * into s from tidrdta.dtds001 where slnrft = coalesce(s.slnrft, ixnera.tr_nr(lnr));
  if not found then kode := '01'; return; end if;
  ordre := s.saonft; ansatt := s.sansft; jobb := s.sjtpft; fakt := s.sfkdft; avd := s.savdft; skift := s.sskdft;
  fradato := to_char(s.sdaift, 'DD/MM/YYYY'); frakl := to_char(s.sinkft, 'HH24:MI:SS');
  tildato := to_char(s.sdauft, 'DD/MM/YYYY'); tilkl := to_char(s.sutkft, 'HH24:MI:SS');
  minutter := s.smntft; lnr := s.slnrft; kode := '00';
end $$;

-- dtp285cl: clocks out everyone clocked in within the employee and department ranges (blank: open); 00, or 01 when
-- nobody was.
create or replace procedure ixnera.dtp285cl(inout framek text, inout tilmek text, inout fraavd text, inout tilavd text,
  inout retur text) language plpgsql as $$
declare r record;
begin
  retur := '01';
  for r in select s.sansft, array_agg(s.saonft) o from tidrdta.dtds001 s join tidrdta.dtia001 i on i.aansft = s.sansft
    where s.sdauft = '0001-01-01' and i.akodft <> 'U'
      and s.sansft between coalesce(ixnera.tr_nr(framek), 0) and coalesce(ixnera.tr_nr(tilmek), 99999)
      and i.aavdft between coalesce(ixnera.tr_nr(fraavd), 0) and coalesce(ixnera.tr_nr(tilavd), 999) group by s.sansft loop
    update tidrdta.dtds001 set sdauft = current_date, sutkft = localtime(0) where sansft = r.sansft and sdauft = '0001-01-01';
    call ixnera.tr_oppdater(r.sansft, r.o);
    retur := '00';
  end loop;
end $$;

-- dtp270r: the employee's state (kode 01), or (kode 21) moves the running clocking's start to the given date and time:
-- 01 when that is no valid time, lies ahead or the employee is not clocked in. An unknown employee gets the call back.
create or replace procedure ixnera.dtp270r(inout ansatt text, inout status text, inout ordre text, inout arbtype text,
  inout fakt text, inout avd text, inout skift text, inout inndato text, inout innkl text, inout utdato text,
  inout utkl text, inout kode text) language plpgsql as $$
declare a numeric := ixnera.tr_nr(ansatt); t timestamp; i tidrdta.dtia001;
begin
  if kode = '21' then
    begin
      t := ixnera.tr_dato(inndato) + ixnera.tr_tid(innkl);
    exception when others then t := null;
    end;
    update tidrdta.dtds001 set sdaift = t::date, sinkft = t::time, sskdft = coalesce(nullif(skift, ''), sskdft)
    where sansft = a and sdauft = '0001-01-01' and t <= localtimestamp;
    if not found then kode := '01'; return; end if;
    call ixnera.tr_oppdater(a, '{}');
  end if;
  select * into i from tidrdta.dtia001 where aansft = a and akodft <> 'U';
  if not found then return; end if;
  status := i.akodft; ordre := i.aaonft; arbtype := i.ajtpft; fakt := i.afkdft; avd := i.aavdft; skift := i.askdft;
  inndato := to_char(i.adaift, 'DD/MM/YYYY'); innkl := to_char(i.asklft, 'HH24:MI:SS');
  utdato := to_char(i.adauft, 'DD/MM/YYYY'); utkl := to_char(i.asutft, 'HH24:MI:SS'); kode := '00';
end $$;

-- dtp216cl: stores note line sekvens of a clocking, named by its running number or by the employee (then the clocking
-- registered last); 01 when there is none.
create or replace procedure ixnera.dtp216cl(inout linjenr text, inout sekvens text, inout txt text, inout kode text)
language plpgsql as $$
declare n numeric;
begin
  select slnrft into n from tidrdta.dtds001 where slnrft = ixnera.tr_nr(linjenr);
  if n is null then
    select max(slnrft) into n from tidrdta.dtds001 where sansft = ixnera.tr_nr(linjenr);
  end if;
  if n is null then kode := '01'; return; end if;
  delete from tidrdta.dtin001 where nlnrft = n and nseqft = ixnera.tr_nr(sekvens);
  insert into tidrdta.dtin001 (nlnrft, nseqft, ntxtft) values (n, ixnera.tr_nr(sekvens), coalesce(txt, ''));
  kode := '00';
end $$;

-- dtp286r: marks clocking nr of the order as imported; 01 when there is none.
create or replace procedure ixnera.dtp286r(inout ordre text, inout nr text, inout kode text) language sql as $$
  with u as (update tidrdta.dtds001 set simpft = 'I' where slnrft = ixnera.tr_nr(nr) and saonft = ixnera.tr_nr(ordre)
    returning 1)
  select ordre, nr, case when exists (select from u) then '00' else '01' end;
$$;

-- dtp026R: the note lines of a clocking.
create or replace function ixnera.dtp026r(linjenr text) returns table(tekst char(60), sekvens numeric(3), sperret char(1))
language sql as $$
  select ntxtft, nseqft, nspkft from tidrdta.dtin001 where nlnrft = ixnera.tr_nr(linjenr) order by nseqft
$$;

-- dtp021R: an employee's clockings, last registered first, as blank-separated fixed-width text (order, department, start date and
-- time, end date and time, billing code, job type) and the running number. The first row is the running clocking, its
-- job type given as "løper", or a line with running number 0 saying that the employee is not clocked in.
create or replace function ixnera.dtp021r(ansatt text) returns table(tekst text, linjenr numeric) language sql as $$
  select t, l from (
    select 0 k, 'Ikke innstemplet' t, 0::numeric l
    where not exists (select from tidrdta.dtds001 where sansft = trim(ansatt)::numeric and sdauft = '0001-01-01')
    union all
    select case when sdauft = '0001-01-01' then 0 else 1 end, rpad(saonft::text, 7) || ' ' || rpad(savdft::text, 3) || ' '
      || to_char(sdaift + sinkft, 'DD/MM/YYYY HH24:MI:SS ') || to_char(sdauft + sutkft, 'DD/MM/YYYY HH24:MI:SS ')
      || rpad(sfkdft, 1) || ' ' || rpad(case when sdauft = '0001-01-01' then 'løper' else sjtpft end, 5), slnrft
    from tidrdta.dtds001 where sansft = trim(ansatt)::numeric) x
  order by k, l desc
$$;

-- dtp062r: the employees clocked in now and their orders (all orders when ordrenr is blank).
create or replace function ixnera.dtp062r(ordrenr text) returns table(ansattnr text, ordre text) language sql as $$
  select aansft::text, aaonft::text from tidrdta.dtia001
  where aaonft <> 0 and akodft <> 'U' and (trim(ordrenr) = '' or aaonft = ixnera.tr_nr(ordrenr)) order by aansft
$$;

-- dtp024R: clockings within the employee, order and date ranges (blank: open), with the employee's name.
create or replace function ixnera.dtp024r(fraansatt text, tilansatt text, fraordre text, tilordre text, fradato text,
  tildato text) returns table(ansattnr text, inn_dato text, inn_klokken text, ut_dato text, ut_klokken text,
  antall_minutter text, avdeling text, skift_kode text, jobb_type text, fakt_kode text, pris_kode text,
  ordrenr_verksted text, linjenr text, anmerkning text, importkode text, ansattnavn text) language sql as $$
  select s.sansft::text, to_char(s.sdaift, 'DD/MM/YYYY'), to_char(s.sinkft, 'HH24:MI:SS'), to_char(s.sdauft, 'DD/MM/YYYY'),
    to_char(s.sutkft, 'HH24:MI:SS'), s.smntft::text, s.savdft::text, s.sskdft::text, s.sjtpft::text, s.sfkdft::text,
    s.spkdft::text, s.saonft::text, s.slnrft::text,
    case when exists (select from tidrdta.dtin001 n where n.nlnrft = s.slnrft) then '1' else '0' end, s.simpft::text,
    coalesce(i.anvnft::text, '')
  from tidrdta.dtds001 s left join tidrdta.dtia001 i on i.aansft = s.sansft
  where s.sansft between coalesce(ixnera.tr_nr(fraansatt), 0) and coalesce(ixnera.tr_nr(tilansatt), 99999)
    and s.saonft between coalesce(ixnera.tr_nr(fraordre), 0) and coalesce(ixnera.tr_nr(tilordre), 9999999)
    and s.sdaift between coalesce(ixnera.tr_dato(fradato), '0001-01-01') and coalesce(ixnera.tr_dato(tildato), '9999-12-31')
  order by s.sansft, s.sdaift, s.sinkft
$$;

-- dtp061r: the work matrix, one row a day in the range with the given times and the day's ISO weekday number as code.
create or replace function ixnera.dtp061r(fradato text, tildato text, frakl text, tilkl text)
returns table(dato date, fra time, til time, kode text) language sql as $$
  select d::date, ixnera.tr_tid(frakl), ixnera.tr_tid(tilkl), to_char(d, 'ID')
  from generate_series(ixnera.tr_dato(fradato), ixnera.tr_dato(tildato), interval '1 day') d
$$;

-- dtp023R and dtp022R: the departments (code table type 02) and job types (type 03).
create or replace function ixnera.dtp023r() returns table(kode char(10), tekst char(30)) language sql as
  $$select xkeyft, xtxtft from tidrdta.dtix001 where xtypft = '02' order by xkeyft$$;
create or replace function ixnera.dtp022r() returns table(kode char(10), tekst char(30)) language sql as
  $$select xkeyft, xtxtft from tidrdta.dtix001 where xtypft = '03' order by xkeyft$$;
