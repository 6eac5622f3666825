-- Stand-in for the IBM i's customer register (RESK, RESKT) and the programs behind customers, settings sets, e-mail addresses, consent, customer journals and the message queue.
set client_min_messages = warning;

-- Host tables.
create table if not exists qs36f."D.RESK" (rktofr numeric(6) not null default 0);
alter table qs36f."D.RESK" add column if not exists rnvnfr char(30) not null default '',
  add column if not exists radrfr char(30) not null default '', add column if not exists rpnrfr char(4) not null default '',
  add column if not exists rpadfr char(25) not null default '', add column if not exists rtl3fr char(15) not null default '',
  add column if not exists rad2fr char(30) not null default '', add column if not exists ralffr char(15) not null default '',
  add column if not exists rrrsfr char(1) not null default '', add column if not exists rktpfr char(1) not null default '',
  add column if not exists rkodfr char(1) not null default '', add column if not exists rtlffr char(15) not null default '';
create table if not exists qs36f."D.RESKT" (rktofrt numeric(6) not null default 0);
alter table qs36f."D.RESKT" add column if not exists rforfrt char(1) not null default '';
create table if not exists dagvdta.dsie001 (emkdfs char(2) not null default '');
alter table dagvdta.dsie001 add column if not exists eseqfs numeric(3) not null default 0,
  add column if not exists etxtfs char(70) not null default '';
create table if not exists dagvdta.dsif001 (fmnrfs numeric(9) not null default 0);
alter table dagvdta.dsif001 add column if not exists ftnrfs char(15) not null default '',
  add column if not exists feadfs char(60) not null default '', add column if not exists ftxtfs char(804) not null default '',
  add column if not exists fsd2fs char(8) not null default '', add column if not exists fsk2fs char(6) not null default '',
  add column if not exists fsd3fs char(8) not null default '', add column if not exists fsk3fs char(6) not null default '',
  add column if not exists fstsfs char(2) not null default '';
create table if not exists dagvdta.dsit001 (tdnrfs numeric(7) not null default 0);
alter table dagvdta.dsit001 add column if not exists tknrfs numeric(6) not null default 0,
  add column if not exists tregfs char(10) not null default '', add column if not exists tsd3fs date not null default '0001-01-01',
  add column if not exists ton2fs numeric(7) not null default 0;
create table if not exists dagvdta.dsio001 (odnrfs numeric(7) not null default 0);
alter table dagvdta.dsio001 add column if not exists ostsfs char(1) not null default '';
create table if not exists dagvdta.dsin001 (ntnrfs numeric(7) not null default 0);
alter table dagvdta.dsin001 add column if not exists nseqfs numeric(4) not null default 0,
  add column if not exists ntxtfs char(105) not null default '';
create table if not exists qs36f."D.BREG" (bregfb char(10) not null default '');
alter table qs36f."D.BREG" add column if not exists bskdfb char(1) not null default '';

-- This stand-in's own keeping: a customer's 33 dtp2042cl fields (f[1] the number .. f[33] delivery
-- land) and what the other customer programs keep for it.
create table if not exists ixnera.kunde (kundenr numeric(6) primary key, f text[] not null,
  sone text not null default '', fakturavalg text not null default '', kredittkode text not null default '',
  forfallstid text not null default '', betbetkode text not null default '', betbettekst text not null default '',
  kredittgrense numeric(11, 2) not null default 0, saldo numeric(11, 2) not null default 0);
create table if not exists ixnera.innstillinger (brukerid text, kode text, data text not null, primary key (brukerid, kode));
create table if not exists ixnera.kundeepost (kundenr numeric(6), sekvens numeric(3), epost text not null,
  kontakttype text not null default '', primary key (kundenr, sekvens));
create table if not exists ixnera.forhandsvalg (kundenr numeric(6), regnr text, v text[] not null, primary key (kundenr, regnr));
create table if not exists ixnera.kontaktvalg (kundenr numeric(6) primary key, v text[] not null);
-- Every customer the programs know: those in this stand-in's keeping, and those that only the host's register RESK
-- holds (number, search term, name, address, phones; the rest blank).
create or replace view ixnera.kunder as
  select * from ixnera.kunde
  union all
  select r.rktofr, array[lpad(r.rktofr::text, 6, '0'), trim(r.ralffr), trim(r.rnvnfr), trim(r.radrfr), trim(r.rad2fr),
    trim(r.rpnrfr), trim(r.rpadfr), '', trim(r.rtlffr), '', trim(r.rtl3fr)] || array_fill(''::text, array[22]),
    '', '', '', '', '', '', 0, 0
  from qs36f."D.RESK" r where not exists (select from ixnera.kunde k where k.kundenr = r.rktofr);
-- Takes a customer that only RESK holds into this stand-in's keeping, before a program stores something for it.
create or replace function ixnera.kunde_egen(n numeric) returns void language sql as $$
  insert into ixnera.kunde select * from ixnera.kunder k where k.kundenr = n on conflict do nothing $$;

-- A number as the programs get it ("42", "000042"); null when blank or not a number.
create or replace function ixnera.kunde_nr(s text) returns numeric language sql immutable as
  $$select case when trim(s) ~ '^\d{1,9}$' then trim(s)::numeric end$$;

-- dtp215R(brukerid, kode, data, retur): 01 hands back the stored set "k|v;k|v", 21 stores the one sent.
create or replace procedure ixnera.dtp215r(inout brukerid text, inout kode text, inout data text, inout retur text)
  language plpgsql as $$
begin
  if retur = '21' then
    insert into ixnera.innstillinger values (trim(brukerid), trim(kode), coalesce(data, ''))
      on conflict on constraint innstillinger_pkey do update set data = excluded.data;
  else
    select i.data into data from ixnera.innstillinger i where i.brukerid = trim($1) and i.kode = trim($2);
    data := coalesce(data, '');
  end if;
  retur := '00';
end $$;

-- The customer record behind dtp2042cl: kode 01 reads, 22 creates under the next number, 21 updates;
-- a field sent as null keeps what is stored. RESK gets the fields that SQL reads (f[2] search term
-- as the alpha key, f[9] the home phone as RTLFFR, f[11] the mobile as RTL3FR). 99: no such customer.
create or replace function ixnera.kunde_2042(g text[], kode text, out f text[], out retur text) language plpgsql as $$
declare n numeric := ixnera.kunde_nr(g[1]); o text[];
begin
  f := g;
  select k.f into o from ixnera.kunder k where k.kundenr = n;
  if kode = '22' then
    select coalesce(max(x), 0) + 1 into n from (select rktofr x from qs36f."D.RESK" union all select kundenr from ixnera.kunde) m;
    o := array_fill(''::text, array[33]);
  elsif o is null or kode not in ('01', '21') then
    retur := '99';
    return;
  end if;
  if kode = '01' then
    f := o;
  else
    f := array(select coalesce(x, y, '') from unnest(g, o) with ordinality u(x, y, i) order by i);
    f[1] := lpad(n::text, 6, '0');
    insert into ixnera.kunde (kundenr, f) values (n, f) on conflict (kundenr) do update set f = excluded.f;
    update qs36f."D.RESK" set ralffr = left(upper(f[2]), 15), rnvnfr = left(f[3], 30), radrfr = left(f[4], 30),
      rad2fr = left(f[5], 30), rpnrfr = left(f[6], 4), rpadfr = left(f[7], 25), rtlffr = left(f[9], 15), rtl3fr = left(f[11], 15) where rktofr = n;
    if not found then
      insert into qs36f."D.RESK" (rktofr, rktpfr, ralffr, rnvnfr, radrfr, rad2fr, rpnrfr, rpadfr, rtlffr, rtl3fr)
      values (n, 'D', left(upper(f[2]), 15), left(f[3], 30), left(f[4], 30), left(f[5], 30), left(f[6], 4), left(f[7], 25),
        left(f[9], 15), left(f[11], 15));
    end if;
  end if;
  retur := '00';
end $$;

-- dtp2042cl: 33 fields + kode (Save, Load), or 26 without land and delivery + kode (SaveSpecialHegre).
create or replace procedure ixnera.dtp2042cl(inout p1 text, inout p2 text, inout p3 text, inout p4 text,
  inout p5 text, inout p6 text, inout p7 text, inout p8 text, inout p9 text, inout p10 text, inout p11 text,
  inout p12 text, inout p13 text, inout p14 text, inout p15 text, inout p16 text, inout p17 text, inout p18 text,
  inout p19 text, inout p20 text, inout p21 text, inout p22 text, inout p23 text, inout p24 text, inout p25 text,
  inout p26 text, inout p27 text, inout p28 text, inout p29 text, inout p30 text, inout p31 text, inout p32 text,
  inout p33 text, inout kode text) language sql as $$
  select coalesce(f[1], p1), f[2], f[3], f[4], f[5], f[6], f[7], f[8], f[9], f[10], f[11], f[12], f[13], f[14], f[15],
    f[16], f[17], f[18], f[19], f[20], f[21], f[22], f[23], f[24], f[25], f[26], f[27], f[28], f[29], f[30], f[31],
    f[32], f[33], retur
  from ixnera.kunde_2042(array[p1, p2, p3, p4, p5, p6, p7, p8, p9, p10, p11, p12, p13, p14, p15, p16, p17, p18, p19,
    p20, p21, p22, p23, p24, p25, p26, p27, p28, p29, p30, p31, p32, p33], kode) $$;
create or replace procedure ixnera.dtp2042cl(inout p1 text, inout p2 text, inout p3 text, inout p4 text,
  inout p5 text, inout p6 text, inout p7 text, inout p8 text, inout p9 text, inout p10 text, inout p11 text,
  inout p12 text, inout p13 text, inout p14 text, inout p15 text, inout p16 text, inout p17 text, inout p18 text,
  inout p19 text, inout p20 text, inout p21 text, inout p22 text, inout p23 text, inout p24 text, inout p25 text,
  inout p26 text, inout kode text) language sql as $$
  select coalesce(f[1], p1), f[2], f[3], f[4], f[5], f[6], f[7], f[9], f[10], f[11], f[12], f[13], f[14], f[15],
    f[16], f[17], f[18], f[19], f[20], f[21], f[22], f[23], f[24], f[25], f[26], f[27], retur
  from ixnera.kunde_2042(array[p1, p2, p3, p4, p5, p6, p7, null, p8, p9, p10, p11, p12, p13, p14, p15, p16, p17, p18,
    p19, p20, p21, p22, p23, p24, p25, p26, null, null, null, null, null, null], kode) $$;

-- dtp2041cl(kid, 25 fields, kode 23 / 24): marks the customer deleted (RKODFR 'U'); 99 when there is none.
create or replace procedure ixnera.dtp2041cl(inout p1 text, inout p2 text, inout p3 text, inout p4 text,
  inout p5 text, inout p6 text, inout p7 text, inout p8 text, inout p9 text, inout p10 text, inout p11 text,
  inout p12 text, inout p13 text, inout p14 text, inout p15 text, inout p16 text, inout p17 text, inout p18 text,
  inout p19 text, inout p20 text, inout p21 text, inout p22 text, inout p23 text, inout p24 text, inout p25 text,
  inout p26 text, inout kode text) language plpgsql as $$
begin
  update qs36f."D.RESK" set rkodfr = 'U' where rktofr = ixnera.kunde_nr(p1) and rkodfr <> 'U';
  kode := case when found then '00' else '99' end;
end $$;

-- dtp0041R(navn, adr, adr2, post, kundepar): customers of that type whose alpha key or name starts
-- with navn, addresses with adr / adr2 and postcode or place with post; deleted ones left out.
create or replace function ixnera.dtp0041r(text, text, text, text, text) returns table (navn char(30), adresse char(30),
  adresse2 char(30), postadresse text, nr numeric(6), telefon char(15), sokeord char(15)) language sql as $$
  select r.rnvnfr, r.radrfr, r.rad2fr, trim(r.rpnrfr) || ' ' || trim(r.rpadfr), r.rktofr, r.rtl3fr, r.ralffr
  from qs36f."D.RESK" r
  where (r.ralffr like upper(trim($1)) || '%' or upper(r.rnvnfr) like upper(trim($1)) || '%')
    and upper(r.radrfr) like upper(trim($2)) || '%' and upper(r.rad2fr) like upper(trim($3)) || '%'
    and (r.rpnrfr like trim($4) || '%' or upper(r.rpadfr) like upper(trim($4)) || '%')
    and r.rktpfr = trim($5) and r.rkodfr <> 'U'
  order by r.rnvnfr $$;

-- dtp309r(kundenr, kode E/H/blank, retur): 01 reads the invoice choice, 21 stores it.
create or replace procedure ixnera.dtp309r(inout kundenr text, inout valg text, inout retur text) language plpgsql as $$
begin
  if retur = '21' then
    perform ixnera.kunde_egen(ixnera.kunde_nr($1));
    update ixnera.kunde set fakturavalg = coalesce(trim(valg), '') where ixnera.kunde.kundenr = ixnera.kunde_nr($1);
  else
    select k.fakturavalg into valg from ixnera.kunder k where k.kundenr = ixnera.kunde_nr($1);
  end if;
  retur := case when found then '00' else '99' end;
end $$;

-- dtp313r(kundenr, sone, reklamereserv, kode): 01 reads, 21 stores (the reservation is RESK's RRRSFR).
create or replace procedure ixnera.dtp313r(inout kundenr text, inout sone text, inout reserv text, inout retur text)
  language plpgsql as $$
declare n numeric := ixnera.kunde_nr(kundenr);
begin
  if retur = '21' then
    perform ixnera.kunde_egen(n);
    update ixnera.kunde set sone = coalesce(trim($2), '') where ixnera.kunde.kundenr = n;
    update qs36f."D.RESK" set rrrsfr = left(coalesce(trim(reserv), ''), 1) where rktofr = n;
  else
    select k.sone, r.rrrsfr into sone, reserv from ixnera.kunder k join qs36f."D.RESK" r on r.rktofr = k.kundenr where k.kundenr = n;
  end if;
  retur := case when found then '00' else '99' end;
end $$;

-- dtp237r(kid, kredkode, retur) reads and dtp293R(kundenr, kredittkode, forfallstid, kode 01 / 21)
-- reads or stores a customer's credit code and due days.
create or replace procedure ixnera.dtp237r(inout kid text, inout kredkode text, inout retur text) language plpgsql as $$
begin
  select k.kredittkode into kredkode from ixnera.kunder k where k.kundenr = ixnera.kunde_nr(kid);
  retur := case when found then '00' else '99' end;
end $$;
create or replace procedure ixnera.dtp293r(inout kundenr text, inout kode text, inout forfall text, inout retur text)
  language plpgsql as $$
begin
  if retur = '21' then
    perform ixnera.kunde_egen(ixnera.kunde_nr($1));
    update ixnera.kunde set kredittkode = coalesce(trim(kode), ''), forfallstid = coalesce(trim(forfall), '')
      where ixnera.kunde.kundenr = ixnera.kunde_nr($1);
  else
    select k.kredittkode, k.forfallstid into kode, forfall from ixnera.kunder k where k.kundenr = ixnera.kunde_nr($1);
  end if;
  retur := case when found then '00' else '99' end;
end $$;

-- dtp294R(kundenr, retur): the customer's unpaid items: 10 when it has an open balance (dtp259r's saldo), 00 when
-- it has none, 99 when there is no such customer.
create or replace procedure ixnera.dtp294r(inout kundenr text, inout retur text) language sql as $$
  select kundenr, coalesce((select case when k.saldo <> 0 then '10' else '00' end from ixnera.kunder k
    where k.kundenr = ixnera.kunde_nr($1)), '99') $$;

-- dtp259r(kundenr, betbetingkode, kredgrense, saldo, betbetingtekst, kode): payment terms and balance,
-- as fixed-width CHAR fields.
create or replace procedure ixnera.dtp259r(inout kundenr text, inout betkode text, inout grense text, inout saldo text,
  inout bettekst text, inout retur text) language plpgsql as $$
begin
  select rpad(k.betbetkode, 2), to_char(k.kredittgrense, 'FM999999990.00'), to_char(k.saldo, 'FM999999990.00'),
    rpad(k.betbettekst, 30) into betkode, grense, saldo, bettekst from ixnera.kunder k where k.kundenr = ixnera.kunde_nr($1);
  retur := case when found then '00' else '99' end;
end $$;

-- dtp258r(kundenr, regnr, 11 order options, kode 01): the options kept for the customer and vehicle,
-- else for the customer alone: 00; 51 when the customer has none; 99 when there is no such customer.
create or replace procedure ixnera.dtp258r(inout kundenr text, inout regnr text, inout p3 text, inout p4 text,
  inout p5 text, inout p6 text, inout p7 text, inout p8 text, inout p9 text, inout p10 text, inout p11 text,
  inout p12 text, inout p13 text, inout retur text) language plpgsql as $$
declare n numeric := ixnera.kunde_nr(kundenr); v text[];
begin
  select f.v into v from ixnera.forhandsvalg f where f.kundenr = n and f.regnr in (trim($2), '')
    order by f.regnr desc limit 1;
  if v is not null then
    p3 := v[1]; p4 := v[2]; p5 := v[3]; p6 := v[4]; p7 := v[5]; p8 := v[6]; p9 := v[7];
    p10 := v[8]; p11 := v[9]; p12 := v[10]; p13 := v[11];
    retur := '00';
  else
    retur := case when exists (select from ixnera.kunder k where k.kundenr = n) then '51' else '99' end;
  end if;
end $$;

-- dtp077r(kundenr): the customer's e-mail addresses; SEKVENS 1 is the main one on the customer record.
create or replace function ixnera.dtp077r(text) returns table (sekvens numeric(3), epostadresse text, kode3 text)
  language sql as $$
  select 1::numeric(3), k.f[14], ''::text from ixnera.kunder k where k.kundenr = ixnera.kunde_nr($1) and trim(k.f[14]) <> ''
  union all
  select e.sekvens, e.epost, e.kontakttype from ixnera.kundeepost e where e.kundenr = ixnera.kunde_nr($1)
  order by 1 $$;

-- dtp2043r(kundenr, sekvens, epost, type, delsystem, adressetype, kontakttype, antall, kode): 22 adds
-- (the sequence handed back), 21 changes, 23 deletes; 00 done, 99 no such address.
create or replace procedure ixnera.dtp2043r(inout kundenr text, inout sekvens text, inout epost text, inout eposttype text,
  inout delsystem text, inout adressetype text, inout kontakttype text, inout antall text, inout retur text)
  language plpgsql as $$
declare n numeric := ixnera.kunde_nr(kundenr);
begin
  if retur = '22' then
    select greatest(coalesce(max(e.sekvens), 1), 1) + 1 into sekvens from ixnera.kundeepost e where e.kundenr = n;
    insert into ixnera.kundeepost values (n, sekvens::numeric, trim(epost), coalesce(trim(kontakttype), ''));
  elsif retur = '21' then
    update ixnera.kundeepost e set epost = trim($3), kontakttype = coalesce(trim($7), '')
      where e.kundenr = n and e.sekvens = ixnera.kunde_nr($2);
  else
    delete from ixnera.kundeepost e where e.kundenr = n and e.sekvens = ixnera.kunde_nr($2);
  end if;
  retur := case when found then '00' else '99' end;
  kundenr := n::text;
  select count(*)::text into antall from ixnera.kundeepost e where e.kundenr = n;
end $$;

-- dtp319r(kundenr, 8 consent flags, 9 audit fields, kode): 01 reads, 21 stores the flags and the web
-- fetch date and time as sent and stamps created / changed (date, time, user; the previous changer).
create or replace procedure ixnera.dtp319r(inout kundenr text, inout p2 text, inout p3 text, inout p4 text,
  inout p5 text, inout p6 text, inout p7 text, inout p8 text, inout p9 text, inout p10 text, inout p11 text,
  inout p12 text, inout p13 text, inout p14 text, inout p15 text, inout p16 text, inout p17 text, inout p18 text,
  inout retur text) language plpgsql as $$
declare n numeric := ixnera.kunde_nr(kundenr); v text[];
begin
  select k.v into v from ixnera.kontaktvalg k where k.kundenr = n;
  if retur = '21' and n is not null then
    v := array[p2, p3, p4, p5, p6, p7, p8, p9, coalesce(v[9], to_char(localtimestamp, 'DD.MM.YYYY')),
      coalesce(v[10], to_char(localtimestamp, 'HH24.MI.SS')), coalesce(v[11], upper(current_user)),
      to_char(localtimestamp, 'DD.MM.YYYY'), to_char(localtimestamp, 'HH24.MI.SS'), upper(current_user), p16, p17, v[14]];
    insert into ixnera.kontaktvalg values (n, v) on conflict on constraint kontaktvalg_pkey do update set v = excluded.v;
  end if;
  if v is null then
    retur := '99';
    return;
  end if;
  p2 := v[1]; p3 := v[2]; p4 := v[3]; p5 := v[4]; p6 := v[5]; p7 := v[6]; p8 := v[7]; p9 := v[8]; p10 := v[9];
  p11 := v[10]; p12 := v[11]; p13 := v[12]; p14 := v[13]; p15 := v[14]; p16 := v[15]; p17 := v[16]; p18 := v[17];
  retur := '00';
end $$;

-- dtp290r(ordrenr, kode 06): queues the follow-up text (DSIE001 code O1, its lines in sequence order) for the
-- mobile of the order's customer now, through dtp239r; 00 when queued, else kode comes back as sent.
create or replace procedure ixnera.dtp290r(inout ordrenr text, inout kode text) language plpgsql as $$
declare m text := (select k.f[11] from ixnera.ordre o join ixnera.kunder k on k.kundenr = o.kundenr
  where o.ordrenr = ixnera.kunde_nr($1));
  t text := (select string_agg(trim(e.etxtfs), ' ' order by e.eseqfs) from dagvdta.dsie001 e where e.emkdfs = 'O1');
  k text := '97'; d text := to_char(localtimestamp, 'DD/MM/YYYY'); kl text := to_char(localtimestamp, 'HH24:MI:00');
begin
  call ixnera.dtp239r(k, m, t, d, kl, kode);
end $$;

-- dtp020R(kundenr, kode): the customer's journals: number, date, registration number, status.
create or replace function ixnera.dtp020r(text, text) returns table (dagboknr numeric(7), dato text, regnr char(10),
  status char(1)) language sql as $$
  select t.tdnrfs, to_char(t.tsd3fs, 'DD.MM.YYYY'), t.tregfs, coalesce(o.ostsfs, '')
  from dagvdta.dsit001 t left join dagvdta.dsio001 o on o.odnrfs = t.tdnrfs
  where t.tknrfs = ixnera.kunde_nr($1) order by t.tdnrfs $$;

-- dtp049r (a customer's open orders) is in 09_workshop_orders.sql.

-- dtp041r(nummer): the messages queued for a phone number or e-mail address, newest first: number,
-- e-mail, planned date and time, sent date and time, text, message number, status.
create or replace function ixnera.dtp041r(text) returns table (nummer char(15), epost char(60), planlagt_dato char(8),
  planlagt_kl char(6), sendt_dato char(8), sendt_kl char(6), melding char(804), mldnr numeric(9), status char(2))
  language sql as $$
  select f.ftnrfs, f.feadfs, f.fsd2fs, f.fsk2fs, f.fsd3fs, f.fsk3fs, f.ftxtfs, f.fmnrfs, f.fstsfs from dagvdta.dsif001 f
  where trim($1) <> '' and (f.ftnrfs = trim($1) or f.feadfs = trim($1)) order by f.fsd2fs desc, f.fmnrfs desc $$;

-- dtp324r(mldnr, kode 23): deletes the queued message; 00 done, 99 no such message.
create or replace procedure ixnera.dtp324r(inout mldnr text, inout kode text) language plpgsql as $$
begin
  delete from dagvdta.dsif001 where fmnrfs = ixnera.kunde_nr(mldnr);
  kode := case when found then '00' else '99' end;
end $$;

-- dtp068r(kode): the lines of the fixed message text with that code (DSIE001), in sequence order.
create or replace function ixnera.dtp068r(text) returns table (tekst char(70)) language sql as $$
  select e.etxtfs from dagvdta.dsie001 e where e.emkdfs = trim($1) order by e.eseqfs $$;

-- Remarks (dtp050r, dtp253cl) are in 08_services.sql.
