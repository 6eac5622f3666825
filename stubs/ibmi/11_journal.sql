-- Stand-in for the IBM i side of the workshop calendar, absences, mechanics, schedule and journal (dagbok).
-- Host tables the code names are declared additively; ixnera.dagbok, dagbok_linje, kalender,
-- fakturapolicy and firma2 are this stand-in's own keeping for what the programs store.

-- Values as the programs get them: dd/mm/yyyy (also d/m/yyyy, dd.mm.yyyy [hh:mm:ss], yyyymmdd,
-- yyyy-mm-dd), hh:mm[:ss] (also after a date), and numbers as text (0 when blank or not a number).
create or replace function ixnera.dtp_dato(s text) returns date language sql immutable as $$
  select case when trim(coalesce(s, '')) = '' then null
    when trim(s) ~ '^\d{8}$' then to_date(trim(s), 'YYYYMMDD')
    when trim(s) ~ '^\d{4}-' then to_date(left(trim(s), 10), 'YYYY-MM-DD')
    else to_date(translate(split_part(trim(s), ' ', 1), '.', '/'), 'DD/MM/YYYY') end $$;
create or replace function ixnera.dtp_tid(s text) returns time language sql immutable as $$
  select make_time(m[1]::int, m[2]::int, coalesce(m[3], '0')::int)
  from (select regexp_match(coalesce(s, ''), '(\d{1,2})[:.](\d{2})(?:[:.](\d{2}))?\s*$') m) x $$;
create or replace function ixnera.dtp_nr(s text) returns numeric language sql immutable as $$
  select case when trim(coalesce(s, '')) ~ '^-?\d+([.,]\d+)?$' then replace(trim(s), ',', '.')::numeric else 0 end $$;

-- A program whose reply these jobs take as sent, made only when no file before has made it: it hands its
-- n parameters back as sent.
create or replace procedure ixnera.dtp_gjennom(navn text, n int) language plpgsql as $$
begin
  if not exists (select from pg_proc p join pg_namespace s on s.oid = p.pronamespace
                 where s.nspname = 'ixnera' and p.proname = navn and p.pronargs = n) then
    execute format('create procedure ixnera.%I(%s) language plpgsql as ''begin end''', navn,
      (select string_agg('inout p' || i || ' text', ',') from generate_series(1, n) i));
  end if;
end $$;

-- Host tables.
create table if not exists qs36f."D.RESK" (rktofr numeric(6) not null default 0);
alter table qs36f."D.RESK" add column if not exists rnvnfr char(30) not null default '',
  add column if not exists radrfr char(30) not null default '', add column if not exists rpnrfr char(4) not null default '',
  add column if not exists rpadfr char(25) not null default '', add column if not exists rtl3fr char(15) not null default '';
create table if not exists qs36f."D.RESKT" (rktofrt numeric(6) not null default 0);
alter table qs36f."D.RESKT" add column if not exists rforfrt char(1) not null default '';
create table if not exists qs36f."D.BREG" (bregfb char(10) not null default '');
alter table qs36f."D.BREG" add column if not exists bmrkfb char(15) not null default '',
  add column if not exists bmkdfb char(15) not null default '';
create table if not exists dagvdta.dsit001 (tdnrfs numeric(7) not null default 0);
alter table dagvdta.dsit001 add column if not exists tknrfs numeric(6) not null default 0,
  add column if not exists tregfs char(10) not null default '', add column if not exists tsd3fs date not null default '0001-01-01',
  add column if not exists tsk3fs time not null default '00:00', add column if not exists ton2fs numeric(7) not null default 0,
  add column if not exists tsn1fs char(3) not null default '', add column if not exists ttanfs numeric(9) not null default 0,
  add column if not exists ttabfs numeric(11, 2) not null default 0;
create table if not exists dagvdta.dsin001 (ntnrfs numeric(7) not null default 0);
alter table dagvdta.dsin001 add column if not exists nseqfs numeric(4) not null default 0,
  add column if not exists ntkdfs char(2) not null default '', add column if not exists ntxtfs char(105) not null default '';
create table if not exists dagvdta.dsio001 (odnrfs numeric(7) not null default 0);
alter table dagvdta.dsio001 add column if not exists ostsfs char(1) not null default '';
create table if not exists tidrdta.dtia001 (aansft char(5) not null default '');
alter table tidrdta.dtia001 add column if not exists anvnft char(30) not null default '',
  add column if not exists aavdft numeric(3) not null default 0, add column if not exists akodft char(1) not null default '',
  add column if not exists aaonft numeric(7) not null default 0;
create table if not exists tidrdta.dtiq001 (qansft numeric(5) not null default 0);
alter table tidrdta.dtiq001 add column if not exists qdnrft numeric(7) not null default 0,
  add column if not exists qseqft numeric(3) not null default 0, add column if not exists qidtft date not null default '0001-01-01',
  add column if not exists qiklft time not null default '00:00', add column if not exists qtmnft numeric(5) not null default 0;
create table if not exists tidrdta.dtiu001 (uansft numeric(5) not null default 0);
alter table tidrdta.dtiu001 add column if not exists urtpft numeric(1) not null default 0,
  add column if not exists uidtft date not null default '0001-01-01',
  add column if not exists urtdft date not null default '0001-01-01', add column if not exists ustsft char(2) not null default '',
  add column if not exists ufklft time not null default '00:00', add column if not exists utklft time not null default '00:00',
  add column if not exists urkdft char(2) not null default '', add column if not exists utxtft char(40) not null default '';

-- This stand-in's own keeping.
create table ixnera.kalender (id int primary key default 1, verdier text[] not null);
-- One journal: f[i] holds dtp210cl parameter i+1 (kundenr .. utskriftkode), dates as d/mm/yyyy, times hh:mm.
create table ixnera.dagbok (nr numeric(7) primary key, f text[] not null, opprettet timestamp not null default localtimestamp(0),
  levert text not null default '', parkert text not null default '', sendt text not null default '', tavle text not null default '');
create table ixnera.dagbok_linje (nr numeric(7), tilbud text, seq int, kode text, tekst text, primary key (nr, tilbud, seq));
create table ixnera.fakturapolicy (fakturatype text primary key, verdier text[] not null);
create table ixnera.firma2 (ordrenr text primary key, kode text not null);

-- dtp000r: the calendar's mode, 7 x start/end and 7 x lunch start/end, as one row.
create procedure ixnera.dtp000r() language plpgsql as $$
begin
  drop table if exists reply;
  if not exists (select from ixnera.kalender) then
    create temp table reply (c0 text);
    return;
  end if;
  execute (select 'create temp table reply as select ' || string_agg(format('%L::text c%s', v, i - 1), ',')
           from ixnera.kalender, unnest(verdier) with ordinality u(v, i));
end $$;

-- dtp202r: stores the calendar (30 = return code).
create procedure ixnera.dtp202r(inout p1 text, inout p2 text, inout p3 text, inout p4 text, inout p5 text,
  inout p6 text, inout p7 text, inout p8 text, inout p9 text, inout p10 text, inout p11 text, inout p12 text,
  inout p13 text, inout p14 text, inout p15 text, inout p16 text, inout p17 text, inout p18 text, inout p19 text,
  inout p20 text, inout p21 text, inout p22 text, inout p23 text, inout p24 text, inout p25 text, inout p26 text,
  inout p27 text, inout p28 text, inout p29 text, inout p30 text) language plpgsql as $$
begin
  insert into ixnera.kalender values (1, array[p1, p2, p3, p4, p5, p6, p7, p8, p9, p10, p11, p12, p13, p14, p15,
    p16, p17, p18, p19, p20, p21, p22, p23, p24, p25, p26, p27, p28, p29])
  on conflict (id) do update set verdier = excluded.verdier;
  p30 := '00';
end $$;

-- dtp221r: saves ("21") or deletes ("23") a mechanic's absence; "20" done, "51" nothing to delete. A day absence
-- (no repeat-to date) repeats to its own day.
create procedure ixnera.dtp221r(inout mek text, inout dato text, inout frakl text, inout tilkl text, inout kode text,
  inout reptype text, inout repkode text, inout reptil text, inout tekst text, inout retur text) language plpgsql as $$
begin
  delete from tidrdta.dtiu001 where uansft = ixnera.dtp_nr(mek) and uidtft = ixnera.dtp_dato(dato)
    and ufklft = ixnera.dtp_tid(frakl);
  if retur = '23' then
    retur := case when found then '20' else '51' end;
    return;
  end if;
  insert into tidrdta.dtiu001 (uansft, uidtft, ufklft, utklft, ustsft, urtpft, urkdft, urtdft, utxtft)
  values (ixnera.dtp_nr(mek), ixnera.dtp_dato(dato), ixnera.dtp_tid(frakl), ixnera.dtp_tid(tilkl), coalesce(kode, ''),
    ixnera.dtp_nr(reptype), coalesce(repkode, ''), greatest(ixnera.dtp_dato(dato), ixnera.dtp_dato(reptil)), coalesce(tekst, ''));
  retur := '20';
end $$;

-- dtp065R (all mechanics) and dtp028R (one): absences touching the period; a blank pair of bounds
-- (status, repeat type, repeat code) selects all.
create function ixnera.dtp028r(mek text, fra text, til text, stfra text, sttil text, rtfra text, rttil text,
  rkfra text, rktil text)
returns table (uansft numeric, uidtft date, ufklft time, utklft time, ustsft text, urtpft numeric, urkdft text,
  urtdft date, utxtft text) language sql as $$
  select u.uansft, u.uidtft, u.ufklft, u.utklft, u.ustsft::text, u.urtpft, u.urkdft::text, u.urtdft, u.utxtft::text
  from tidrdta.dtiu001 u
  where (mek is null or u.uansft = ixnera.dtp_nr(mek))
    and u.uidtft <= ixnera.dtp_dato(til) and greatest(u.uidtft, u.urtdft) >= ixnera.dtp_dato(fra)
    and (trim(stfra || sttil) = '' or trim(u.ustsft) between trim(stfra) and trim(sttil))
    and (trim(rtfra || rttil) = '' or u.urtpft between ixnera.dtp_nr(rtfra) and ixnera.dtp_nr(rttil))
    and (trim(rkfra || rktil) = '' or trim(u.urkdft) between trim(rkfra) and trim(rktil))
  order by u.uansft, u.uidtft, u.ufklft $$;
create function ixnera.dtp065r(fra text, til text, stfra text, sttil text, rtfra text, rttil text, rkfra text, rktil text)
returns table (uansft numeric, uidtft date, ufklft time, utklft time, ustsft text, urtpft numeric, urkdft text,
  urtdft date, utxtft text) language sql as $$
  select * from ixnera.dtp028r(null, fra, til, stfra, sttil, rtfra, rttil, rkfra, rktil) $$;

-- dtp289cl: is the mechanic's slot (date, time, minutes) free of other journals' bookings?
-- "71" with the colliding journal in p2, else "00".
create procedure ixnera.dtp289cl(inout mek text, inout dagboknr text, inout dato text, inout kl text, inout minutter text,
  inout handling text, inout retur text) language plpgsql as $$
declare t time := ixnera.dtp_tid(kl); annen numeric;
begin
  select q.qdnrft into annen from tidrdta.dtiq001 q
  where q.qansft = ixnera.dtp_nr(mek) and q.qidtft = ixnera.dtp_dato(dato) and q.qdnrft <> ixnera.dtp_nr(dagboknr)
    and q.qiklft < t + make_interval(mins => ixnera.dtp_nr(minutter)::int)
    and t < q.qiklft + make_interval(mins => q.qtmnft::int)
  order by q.qiklft limit 1;
  if found then
    dagboknr := annen::text;
    retur := '71';
  else
    retur := '00';
  end if;
end $$;

-- dtp201cl: the mechanic's schedule. "00" books the slot for the journal, "03" removes all the
-- journal's slots, "04" gives the slot at (mechanic, date, time) to the journal, "05" removes the
-- journal's slot at (mechanic, date, time). "00" done, "51" no such slot.
create procedure ixnera.dtp201cl(inout mek text, inout dagboknr text, inout dato text, inout kl text, inout minutter text,
  inout handling text, inout retur text) language plpgsql as $$
declare m numeric := ixnera.dtp_nr(mek); nr numeric := ixnera.dtp_nr(dagboknr);
  d date := ixnera.dtp_dato(dato); t time := ixnera.dtp_tid(kl);
begin
  if handling = '00' then
    insert into tidrdta.dtiq001 (qansft, qdnrft, qseqft, qidtft, qiklft, qtmnft)
    select m, nr, coalesce(max(qseqft), 0) + 1, d, t, ixnera.dtp_nr(minutter) from tidrdta.dtiq001 where qdnrft = nr;
  elsif handling = '03' then
    delete from tidrdta.dtiq001 where qdnrft = nr;
  elsif handling = '04' then
    update tidrdta.dtiq001 set qdnrft = nr, qtmnft = ixnera.dtp_nr(minutter) where qansft = m and qidtft = d and qiklft = t;
  else
    delete from tidrdta.dtiq001 where qansft = m and qdnrft = nr and qidtft = d and qiklft = t;
  end if;
  retur := case when found then '00' else '51' end;
end $$;

-- dtp214cl: moves the journal's slots from one mechanic to another.
create procedure ixnera.dtp214cl(inout framek text, inout tilmek text, inout dagboknr text) language plpgsql as $$
begin
  update tidrdta.dtiq001 set qansft = ixnera.dtp_nr(tilmek)
  where qansft = ixnera.dtp_nr(framek) and qdnrft = ixnera.dtp_nr(dagboknr);
end $$;

-- dtp001r: the mechanics at work (departments 0-899, not code U); dtp0011r (every employee) is in 15_registers.sql.
create function ixnera.dtp001r() returns table (id text, navn text, avdeling text) language sql as $$
  select trim(aansft::text), anvnft::text, aavdft::text from tidrdta.dtia001
  where aavdft between 0 and 899 and trim(akodft) <> 'U' order by 1 $$;

-- dtp002r: a mechanic's booked slots in a period, with the journal they belong to.
create function ixnera.dtp002r(mek text, fra text, til text)
returns table (mekaniker text, dagboknr text, dato text, kl text, minutter text, status text, ordrestatus text,
  avdeling_ text, tidregkode text, tidregmin text, ordrenr text, faktkode text, regnr text, ankommet text,
  utskrevet text, kundenavn text, bilmerke text, bilmodell text, k18 text, k19 text, depstatus text,
  depstatusbruker text, k22 text, fakturakode text, arbeidskode text, varekode text, avdeling text)
language sql as $$
  select q.qansft::text, q.qdnrft::text, to_char(q.qidtft, 'DD.MM.YYYY'), to_char(q.qiklft, 'HH24:MI:SS'),
    q.qtmnft::text, '', '', coalesce(d.f[26], ''), '', '0', coalesce(d.f[13], ''), '', coalesce(d.f[2], ''), '',
    '', coalesce(r.rnvnfr::text, ''), '', '', '', '', coalesce(d.sendt, ''), '', '', coalesce(d.f[21], ''),
    coalesce(d.f[25], ''), '', coalesce(nullif(trim(d.f[26]), ''), a.aavdft::text, '')
  from tidrdta.dtiq001 q
  left join ixnera.dagbok d on d.nr = q.qdnrft
  left join qs36f."D.RESK" r on r.rktofr = ixnera.dtp_nr(d.f[1])
  left join tidrdta.dtia001 a on trim(a.aansft::text) = q.qansft::text
  where q.qansft = ixnera.dtp_nr(mek) and q.qidtft between ixnera.dtp_dato(fra) and ixnera.dtp_dato(til)
  order by q.qidtft, q.qiklft $$;

-- dtp019R: the journal's slots (mechanic, journal, sequence, date, time, minutes).
create function ixnera.dtp019r(dagboknr text, kode text)
returns table (mekaniker numeric, dagbok numeric, seq numeric, dato date, kl time, minutter numeric) language sql as $$
  select qansft, qdnrft, qseqft, qidtft, qiklft, qtmnft from tidrdta.dtiq001
  where qdnrft = ixnera.dtp_nr(dagboknr) order by qidtft, qiklft $$;

-- dtp029R: the employees whose state names the order (code, id, department, name); the code is blank for one
-- stamped in on it (state I, 06_tidreg.sql), else the employee's state.
create function ixnera.dtp029r(ordrenr text) returns table (kode text, id text, avdeling text, navn text)
language sql as $$
  select case when akodft = 'I' then '' else akodft::text end, trim(aansft::text), aavdft::text, anvnft::text from tidrdta.dtia001
  where aaonft <> 0 and aaonft = ixnera.dtp_nr(ordrenr) order by 2 $$;

-- dtp210cl: the journal. Return code "01" reads journal p1 ("00", or "51" when there is none);
-- "22" (or no number) creates one and hands its number back in p1; "21" and any other action
-- update it, "23" also making its workshop order (GHEAD, 09_workshop_orders.sql: the next order number, in p14, with
-- the user, payer and regnr) where it has none. A blank order number keeps the stored
-- one; a blank user or payer customer (p17, p18) is the customer (p2); a blank sales rep (p29)
-- is the signed-on user's.
create procedure ixnera.dtp210cl(inout dagboknr text, inout kundenr text, inout regnr text, inout inndato text,
  inout hentesdato text, inout innkl text, inout henteskl text, inout varselomtime text, inout onskerleiebil text,
  inout varselmailsms text, inout onsketbetalmaate text, inout kunderef text, inout serviceraadgiver text,
  inout ordrenr text, inout antattantalltimer text, inout maksbelop text, inout brkundenr text, inout betkundenr text,
  inout servavtkode text, inout servavtdato text, inout beregnetkm text, inout fakturatype text,
  inout fakturalayout text, inout salgskanal text, inout momskode text, inout arbeidstype text, inout avdeling text,
  inout brukerkode text, inout selgernr text, inout tilbud text, inout utskriftkode text, inout returkode text)
language plpgsql as $$
declare n numeric := ixnera.dtp_nr(dagboknr); v text[];
begin
  select d.f into v from ixnera.dagbok d where d.nr = n;
  if returkode = '01' or (v is null and returkode <> '22' and n <> 0) then
    if v is null then
      returkode := '51';
      return;
    end if;
    select v[1], v[2], v[3], v[4], v[5], v[6], v[7], v[8], v[9], v[10], v[11], v[12], v[13], v[14], v[15], v[16],
      v[17], v[18], v[19], v[20], v[21], v[22], v[23], v[24], v[25], v[26], v[27], v[28], v[29], v[30]
    into kundenr, regnr, inndato, hentesdato, innkl, henteskl, varselomtime, onskerleiebil, varselmailsms,
      onsketbetalmaate, kunderef, serviceraadgiver, ordrenr, antattantalltimer, maksbelop, brkundenr, betkundenr,
      servavtkode, servavtdato, beregnetkm, fakturatype, fakturalayout, salgskanal, momskode, arbeidstype, avdeling,
      brukerkode, selgernr, tilbud, utskriftkode;
    returkode := '00';
    return;
  end if;
  if v is null then
    select coalesce(max(x.nr), 0) + 1 into n
    from (select d.nr from ixnera.dagbok d union all select s.tdnrfs from dagvdta.dsit001 s) x;
    dagboknr := n::text;
  end if;
  if trim(coalesce(ordrenr, '')) = '' then
    ordrenr := coalesce(v[13], '');
  end if;
  if returkode = '23' and ixnera.dtp_nr(ordrenr) = 0 then
    ordrenr := ixnera.wo_nytt_ordrenr();
  end if;
  if ixnera.dtp_nr(brkundenr) = 0 then brkundenr := kundenr; end if;
  if ixnera.dtp_nr(betkundenr) = 0 then betkundenr := kundenr; end if;
  if returkode = '23' and not ixnera.wo_finnes(ixnera.dtp_nr(ordrenr), '') then
    insert into ixnera.ordre (ordrenr, kundenr, betaler, regnr)
    values (ixnera.dtp_nr(ordrenr), ixnera.dtp_nr(brkundenr), ixnera.dtp_nr(betkundenr), left(trim(coalesce(regnr, '')), 10));
  end if;
  if trim(coalesce(selgernr, '')) = '' then
    select b.selgernr into selgernr from ixnera.brukere b where b.brukerid = upper(current_user);
  end if;
  v := array(select coalesce(e, '') from unnest(array[kundenr, regnr,
    to_char(ixnera.dtp_dato(inndato), 'FMDD/MM/YYYY'), to_char(ixnera.dtp_dato(hentesdato), 'FMDD/MM/YYYY'),
    to_char(ixnera.dtp_tid(innkl), 'HH24:MI'), to_char(ixnera.dtp_tid(henteskl), 'HH24:MI'), varselomtime,
    onskerleiebil, varselmailsms, onsketbetalmaate, kunderef, serviceraadgiver, ordrenr, antattantalltimer, maksbelop,
    brkundenr, betkundenr, servavtkode, to_char(ixnera.dtp_dato(servavtdato), 'FMDD/MM/YYYY'), beregnetkm,
    fakturatype, fakturalayout, salgskanal, momskode, arbeidstype, avdeling, brukerkode, selgernr, tilbud,
    utskriftkode]) with ordinality u(e, i) order by i);
  insert into ixnera.dagbok (nr, f) values (n, v) on conflict (nr) do update set f = excluded.f;
  update dagvdta.dsit001 set tknrfs = ixnera.dtp_nr(v[1]), tregfs = left(v[2], 10),
    tsd3fs = coalesce(ixnera.dtp_dato(v[3]), '0001-01-01'), tsk3fs = coalesce(ixnera.dtp_tid(v[5]), '00:00'),
    ton2fs = ixnera.dtp_nr(v[13]), tsn1fs = left(v[28], 3)
  where tdnrfs = n;
  if not found then
    insert into dagvdta.dsit001 (tdnrfs, tknrfs, tregfs, tsd3fs, tsk3fs, ton2fs, tsn1fs)
    values (n, ixnera.dtp_nr(v[1]), left(v[2], 10), coalesce(ixnera.dtp_dato(v[3]), '0001-01-01'),
      coalesce(ixnera.dtp_tid(v[5]), '00:00'), ixnera.dtp_nr(v[13]), left(v[28], 3));
  end if;
  returkode := '00';
end $$;

-- The layout before version 01930, without utskriftkode.
create procedure ixnera.dtp210cl(inout p1 text, inout p2 text, inout p3 text, inout p4 text, inout p5 text,
  inout p6 text, inout p7 text, inout p8 text, inout p9 text, inout p10 text, inout p11 text, inout p12 text,
  inout p13 text, inout p14 text, inout p15 text, inout p16 text, inout p17 text, inout p18 text, inout p19 text,
  inout p20 text, inout p21 text, inout p22 text, inout p23 text, inout p24 text, inout p25 text, inout p26 text,
  inout p27 text, inout p28 text, inout p29 text, inout p30 text, inout retur text) language plpgsql as $$
declare u text := '';
begin
  call ixnera.dtp210cl(p1, p2, p3, p4, p5, p6, p7, p8, p9, p10, p11, p12, p13, p14, p15, p16, p17, p18, p19, p20,
    p21, p22, p23, p24, p25, p26, p27, p28, p29, p30, u, retur);
end $$;

-- dtp2101r: reads the journal as dtp210cl "01" and answers with one row of its customer and car.
create procedure ixnera.dtp2101r(inout p1 text, inout p2 text, inout p3 text, inout p4 text, inout p5 text,
  inout p6 text, inout p7 text, inout p8 text, inout p9 text, inout p10 text, inout p11 text, inout p12 text,
  inout p13 text, inout p14 text, inout p15 text, inout p16 text, inout p17 text, inout p18 text, inout p19 text,
  inout p20 text, inout p21 text, inout p22 text, inout p23 text, inout p24 text, inout p25 text, inout p26 text,
  inout p27 text, inout p28 text, inout p29 text, inout p30 text, inout p31 text, inout retur text)
language plpgsql as $$
begin
  retur := '01';
  call ixnera.dtp210cl(p1, p2, p3, p4, p5, p6, p7, p8, p9, p10, p11, p12, p13, p14, p15, p16, p17, p18, p19, p20,
    p21, p22, p23, p24, p25, p26, p27, p28, p29, p30, p31, retur);
  drop table if exists reply;
  create temp table reply as
  select p2 kundenr, '' sokebegrep, coalesce(r.rnvnfr::text, '') navn, coalesce(r.radrfr::text, '') adresse1,
    '' adresse2, coalesce(r.rpnrfr::text, '') postnr, coalesce(r.rpadfr::text, '') poststed, '' land,
    '' telefonprivat, '' telefonarbeid, coalesce(r.rtl3fr::text, '') telefonmobil, '' faxpriv, '' faxarb,
    '' bankgironr, '0' personnr, '' kundekategori, '' samlefaktura, '' enkeltfaktura, p3 regnr,
    coalesce(b.bmrkfb::text, '') merke, coalesce(b.bmkdfb::text, '') modellkod, '' modellbet, '' fargekutvendig,
    '' fargekinnvend, '' utstyrfraimp, '0' arsmod, '0' vekt, '' forsteregd, '0' kilometerstand, '' tekniskmmodellk,
    '' chassisnummer, '' internnummer, '' biltype, '' bilkode, '' klassifkode, '' serviceavtale, '' servicadato,
    '' typegodkjennelse, '0' motorvolum, '' dekkdimensjon, '' drivhjul, '' nokkelnummer
  from (select 1) x
  left join qs36f."D.RESK" r on r.rktofr = ixnera.dtp_nr(p2)
  left join qs36f."D.BREG" b on trim(b.bregfb) = trim(p3)
  where retur = '00';
end $$;

-- dtp211cl: one job line of the journal (sequence, code, text) for the journal or its offer (p5);
-- line 0001 starts the list afresh.
create procedure ixnera.dtp211cl(inout dagboknr text, inout seq text, inout kode text, inout tekst text,
  inout tilbud text, inout retur text) language plpgsql as $$
declare n numeric := ixnera.dtp_nr(dagboknr); s int := ixnera.dtp_nr(seq)::int; t text := coalesce(trim(tilbud), '');
begin
  if s = 1 then
    delete from ixnera.dagbok_linje l where l.nr = n and l.tilbud = t;
  end if;
  insert into ixnera.dagbok_linje values (n, t, s, coalesce(kode, ''), coalesce(tekst, ''))
  on conflict on constraint dagbok_linje_pkey do update set kode = excluded.kode, tekst = excluded.tekst;
  retur := '00';
end $$;

-- dtp016r (work descriptions): the journal's job lines (code, text) for the journal or its offer.
create or replace function ixnera.dtp016r(dagboknr text, tilbud text) returns table (kode bpchar, tekst bpchar)
language sql as 'select l.kode::char(10), l.tekst::char(60) from ixnera.dagbok_linje l
  where l.nr = ixnera.dtp_nr(dagboknr) and l.tilbud = coalesce(trim(dtp016r.tilbud), '''') order by l.seq';

-- dtp241R: deletes the journal ("24") or the offer ("25"): "00", "51" no such journal or offer,
-- "52" the journal has a workshop order.
create procedure ixnera.dtp241r(inout dagboknr text, inout retur text) language plpgsql as $$
declare n numeric := ixnera.dtp_nr(dagboknr); v text[];
begin
  select d.f into v from ixnera.dagbok d where d.nr = n and (trim(d.f[29]) <> '') = (retur = '25');
  if v is null then
    retur := '51';
  elsif ixnera.dtp_nr(v[13]) <> 0 then
    retur := '52';
  else
    delete from ixnera.dagbok where nr = n;
    delete from ixnera.dagbok_linje where nr = n;
    delete from dagvdta.dsit001 where tdnrfs = n;
    retur := '00';
  end if;
end $$;

-- dtp267r (car delivered), dtp325r (car parked), dtp264r (sent to department, with the order),
-- dtp273r (sent to the department's board): "01" reads the journal's code into p2 (p3 for dtp264r),
-- "02" writes it; "00", or "51" when there is no such journal.
create procedure ixnera.dtp267r(inout dagboknr text, inout kode text, inout retur text) language plpgsql as $$
begin
  if retur = '02' then
    update ixnera.dagbok set levert = coalesce(kode, '') where nr = ixnera.dtp_nr(dagboknr);
  else
    select d.levert into kode from ixnera.dagbok d where d.nr = ixnera.dtp_nr(dagboknr);
  end if;
  retur := case when found then '00' else '51' end;
end $$;
create procedure ixnera.dtp325r(inout dagboknr text, inout kode text, inout retur text) language plpgsql as $$
begin
  if retur = '02' then
    update ixnera.dagbok set parkert = coalesce(kode, '') where nr = ixnera.dtp_nr(dagboknr);
  else
    select d.parkert into kode from ixnera.dagbok d where d.nr = ixnera.dtp_nr(dagboknr);
  end if;
  retur := case when found then '00' else '51' end;
end $$;
create procedure ixnera.dtp264r(inout dagboknr text, inout ordrenr text, inout kode text, inout retur text)
language plpgsql as $$
begin
  if retur = '02' then
    update ixnera.dagbok set sendt = coalesce(kode, '') where nr = ixnera.dtp_nr(dagboknr);
  else
    select d.sendt into kode from ixnera.dagbok d where d.nr = ixnera.dtp_nr(dagboknr);
  end if;
  retur := case when found then '00' else '51' end;
end $$;
create procedure ixnera.dtp273r(inout dagboknr text, inout kode text, inout retur text) language plpgsql as $$
begin
  update ixnera.dagbok set tavle = coalesce(kode, '') where nr = ixnera.dtp_nr(dagboknr);
  retur := case when found then '00' else '51' end;
end $$;

-- dtp265cl: adds a note (text p3, code p5) as the journal's next DSIN001 line, whose number comes back in p2.
create procedure ixnera.dtp265cl(inout dagboknr text, inout seq text, inout tekst text, inout kort text,
  inout kode text, inout av text, inout til text, inout lest text, inout behkode text, inout retur text)
language plpgsql as $$
declare n numeric := ixnera.dtp_nr(dagboknr);
begin
  select (coalesce(max(i.nseqfs), 0) + 1)::text into seq from dagvdta.dsin001 i where i.ntnrfs = n;
  insert into dagvdta.dsin001 (ntnrfs, nseqfs, ntkdfs, ntxtfs)
  values (n, seq::numeric, coalesce(kode, ''), left(coalesce(tekst, ''), 105));
  retur := '00';
end $$;

-- dtp060r: the journal's notes (journal, sequence, text, short text, change code, by, to, read by).
create function ixnera.dtp060r(dagboknr text) returns table (dagbok numeric, seq numeric, tekst text, kort text,
  endrekode text, av text, til text, lest text) language sql as $$
  select i.ntnrfs, i.nseqfs, i.ntxtfs::text, '', '', '', '', '' from dagvdta.dsin001 i
  where i.ntnrfs = ixnera.dtp_nr(dagboknr) order by i.nseqfs $$;

-- dtp255r: the invoice type's policy (p3-p21) from this stand-in's policy table; "51" when it has none.
create procedure ixnera.dtp255r(inout regnr text, inout fakturatype text, inout p3 text, inout p4 text,
  inout p5 text, inout p6 text, inout p7 text, inout p8 text, inout p9 text, inout p10 text, inout p11 text,
  inout p12 text, inout p13 text, inout p14 text, inout p15 text, inout p16 text, inout p17 text, inout p18 text,
  inout p19 text, inout p20 text, inout p21 text, inout retur text) language plpgsql as $$
begin
  select v[1], v[2], v[3], v[4], v[5], v[6], v[7], v[8], v[9], v[10], v[11], v[12], v[13], v[14], v[15], v[16],
    v[17], v[18], v[19]
  into p3, p4, p5, p6, p7, p8, p9, p10, p11, p12, p13, p14, p15, p16, p17, p18, p19, p20, p21
  from (select f.verdier v from ixnera.fakturapolicy f where f.fakturatype = trim(dtp255r.fakturatype)) x;
  retur := case when found then '00' else '51' end;
end $$;

-- dap211r: the order's "firma 2" code: "21" stores p2, "01" reads it back into p2.
create procedure ixnera.dap211r(inout ordrenr text, inout kode text, inout type text, inout retur text)
language plpgsql as $$
begin
  if retur = '21' then
    insert into ixnera.firma2 values (trim(ordrenr), coalesce(kode, ''))
    on conflict on constraint firma2_pkey do update set kode = excluded.kode;
  else
    kode := coalesce((select f.kode from ixnera.firma2 f where f.ordrenr = trim(dap211r.ordrenr)), '');
  end if;
  retur := '00';
end $$;

-- dtp288r: moves the arrival date and time (p2, p3) of the order's journal; "00", "63" (nothing changed) for a date or
-- time that is not one, or "51" when no journal has the order.
create procedure ixnera.dtp288r(inout ordrenr text, inout dato text, inout kl text, inout retur text) language plpgsql as $$
declare o numeric := ixnera.dtp_nr(ordrenr); d date; t time;
begin
  begin
    d := ixnera.dtp_dato(dato); t := ixnera.dtp_tid(kl);
  exception when data_exception then d := null;
  end;
  if d is null or t is null then retur := '63'; return; end if;
  update ixnera.dagbok set f[3] = to_char(d, 'FMDD/MM/YYYY'), f[5] = to_char(t, 'HH24:MI')
  where ixnera.dtp_nr(f[13]) = o and o <> 0;
  update dagvdta.dsit001 set tsd3fs = d, tsk3fs = t where ton2fs = o and o <> 0;
  retur := case when found then '00' else '51' end;
end $$;

-- dtp030r: journals coming in between two dates (journal, customer, regnr, date, time, order, status).
create function ixnera.dtp030r(fra text, til text) returns table (dagboknr numeric, kundenr text, regnr text,
  inndato text, innkl text, ordrenr text, status text) language sql as $$
  select d.nr, d.f[1], d.f[2], d.f[3], d.f[5], d.f[13], d.sendt from ixnera.dagbok d
  where ixnera.dtp_dato(d.f[3]) between ixnera.dtp_dato(fra) and ixnera.dtp_dato(til) order by d.nr $$;

-- dtp234r (the journal of an order number) is in 09_workshop_orders.sql.

-- dtp042r: the journals as created, newest first (journal, customer, regnr, date, time, status);
-- dtp0421r: those of one regnr and/or customer (a blank one matches any).
create function ixnera.dtp0421r(regnr text, kundenr text) returns table (dagboknr numeric, kunde text, reg text,
  dato text, kl text, status text) language sql as $$
  select d.nr, d.f[1], d.f[2], to_char(d.opprettet, 'DD.MM.YYYY'), to_char(d.opprettet, 'HH24:MI:SS'), d.sendt
  from ixnera.dagbok d
  where (trim(regnr) = '' or trim(d.f[2]) = trim(regnr))
    and (trim(kundenr) = '' or ixnera.dtp_nr(d.f[1]) = ixnera.dtp_nr(kundenr))
  order by d.opprettet desc, d.nr desc $$;
create function ixnera.dtp042r() returns table (dagboknr numeric, kunde text, reg text, dato text, kl text,
  status text) language sql as $$ select * from ixnera.dtp0421r('', '') $$;
