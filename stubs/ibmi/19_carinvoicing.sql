-- Stand-in for the IBM i's car-sales orders (BHEAD, BDET) and invoices (BHHD, BHDT) and the programs dbp209CL, dbp210CL, dbp212CL, dbp213CL, dbp214cl, dbp218r and dbp222R.
set client_min_messages = warning;
\o /dev/null
-- Adds the columns named in cols (space separated) of one type to a table, each NOT NULL with a blank/zero default.
create or replace function pg_temp.bf_cols(tab text, typ text, cols text) returns void language plpgsql as $$
declare c text;
begin
  foreach c in array string_to_array(cols, ' ') loop
    execute format('alter table %s add column if not exists %I %s not null default %L', tab, c, typ,
      case when typ like 'numeric%' then '0' else '' end);
  end loop;
end $$;

-- Order heads (BHEAD) and invoice heads (BHHD) have one layout, order lines (BDET) and invoice lines (BHDT)
-- another. Dates are yyyymmdd numbers. Lines: qltpfb BB amount (qrecfb B), TX text (T), SM sum line (S).
create table if not exists qs36f."D.BHEAD" (ponrfb numeric(7,0) not null default 0);
create table if not exists qs36f."D.BHHD" (ponrfb numeric(7,0) not null default 0);
select pg_temp.bf_cols(t, 'numeric(3,0)', 'pslsfb psssfb psqsfb psqtfb'), pg_temp.bf_cols(t, 'numeric(8,0)', 'pfdtfb podtfb pffdfb'),
  pg_temp.bf_cols(t, 'numeric(7,0)', 'pfnrfb phonfb'), pg_temp.bf_cols(t, 'numeric(6,0)', 'pknrfb'),
  pg_temp.bf_cols(t, 'char(10)', 'pregfb pibnfb prekfb ptlffb'),
  pg_temp.bf_cols(t, 'numeric(11,2)', 'pb01fb pb02fb pb03fb pb04fb pb05fb pb06fb pb07fb pb08fb pb09fb pb10fb'),
  pg_temp.bf_cols(t, 'char(1)', 'ptypfb pitpfb'), pg_temp.bf_cols(t, 'char(2)', 'pftpfb'),
  pg_temp.bf_cols(t, 'char(3)', 'pkodfb pvadfb psnrfb pmvafb psknfb pstsfb pslqfb pqutfb plnrfb pbbkfb psstfb pbkdfb')
from unnest(array['qs36f."D.BHEAD"', 'qs36f."D.BHHD"']) t;
-- The invoice listing compares order type and category untrimmed ("F", "NB").
alter table qs36f."D.BHEAD" alter column ptypfb type char(1), alter column pftpfb type char(2);
alter table qs36f."D.BHHD" alter column ptypfb type char(1), alter column pftpfb type char(2);
create table if not exists qs36f."D.BDET" (qonrfb numeric(7,0) not null default 0);
create table if not exists qs36f."D.BHDT" (qonrfb numeric(7,0) not null default 0);
select pg_temp.bf_cols(t, 'numeric(3,0)', 'qseqfb qlinfb qaslfb'), pg_temp.bf_cols(t, 'numeric(8,0)', 'qtrdfb'),
  pg_temp.bf_cols(t, 'numeric(11,2)', 'qntofb qmvbfb qtotfb qgrlfb qorefb qfgrfb qantfb qbelfb qrabfb qlsmfb qntifb'),
  pg_temp.bf_cols(t, 'char(30)', 'qtxtfb qtx2fb'), pg_temp.bf_cols(t, 'char(15)', 'qvnrfb'), pg_temp.bf_cols(t, 'char(1)', 'qspkfb'),
  pg_temp.bf_cols(t, 'char(3)', 'qkodfb qltpfb qrecfb qmvlfb qmvafb qvgrfb qskdfb qenhfb qsknfb qlnrfb qsnrfb qdatfb')
from unnest(array['qs36f."D.BDET"', 'qs36f."D.BHDT"']) t;
-- The line readers compare the offer-only flag untrimmed ("1").
alter table qs36f."D.BDET" alter column qspkfb type char(1);
alter table qs36f."D.BHDT" alter column qspkfb type char(1);

-- Other host tables these jobs read: customers, vehicles, sellers (BKOD 'AA') and stock periods.
create table if not exists qs36f."D.RESK" (rktofr numeric(6) not null default 0);
select pg_temp.bf_cols('qs36f."D.RESK"', 'char(30)', 'rnvnfr'), pg_temp.bf_cols('qs36f."D.RESK"', 'char(1)', 'rkodfr');
create table if not exists qs36f."D.BREG" (bregfb char(10) not null default '');
select pg_temp.bf_cols('qs36f."D.BREG"', 'char(15)', 'bmrkfb'), pg_temp.bf_cols('qs36f."D.BREG"', 'char(30)', 'bmbtfb');
create table if not exists qs36f."D.BKOD" (xtypfb char(2) not null default '');
select pg_temp.bf_cols('qs36f."D.BKOD"', 'char(15)', 'xkeyfb'), pg_temp.bf_cols('qs36f."D.BKOD"', 'char(30)', 'xtxtfb');
create table if not exists qs36f."D.BLAG" (lregfb char(10) not null default '');
select pg_temp.bf_cols('qs36f."D.BLAG"', 'numeric(3,0)', 'lseqfb'), pg_temp.bf_cols('qs36f."D.BLAG"', 'numeric(8,0)', 'lidtfb'),
  pg_temp.bf_cols('qs36f."D.BLAG"', 'numeric(11,2)', 'linpfb lb02fb lfprfb'), pg_temp.bf_cols('qs36f."D.BLAG"', 'char(2)', 'lkkdfb'),
  pg_temp.bf_cols('qs36f."D.BLAG"', 'char(3)', 'laslfb');
\o

-- A number as the programs take it ("1.234,50", "-2,00"); blank is 0, anything else null.
create or replace function ixnera.bf_tall(t text) returns numeric language sql immutable as $$
  select case when coalesce(trim(t), '') = '' then 0
    when replace(replace(trim(t), '.', ''), ',', '.') ~ '^-?\d+(\.\d+)?$' then replace(replace(trim(t), '.', ''), ',', '.')::numeric end
$$;
-- An amount as the programs answer it: "1234,50", or "1.234,50" with thousands marked (dbp209CL).
create or replace function ixnera.bf_belop(n numeric, tusen boolean default false) returns text language sql immutable as $$
  select translate(to_char(n, case when tusen then 'FM999,999,990.00' else 'FM99999999990.00' end), ',.', '.,')
$$;
-- dd.mm.yyyy as a yyyymmdd number; blank is 0, anything else null.
create or replace function ixnera.bf_dato(t text) returns numeric language plpgsql immutable as $$
begin
  if coalesce(trim(t), '') = '' then return 0; end if;
  if trim(t) !~ '^\d\d\.\d\d\.\d{4}$' then return null; end if;
  return to_char(to_date(trim(t), 'DD.MM.YYYY'), 'YYYYMMDD')::numeric;
exception when others then return null;
end $$;
create or replace function ixnera.bf_datotekst(n numeric) returns text language sql immutable as $$
  select case when coalesce(n, 0) = 0 then '' else to_char(to_date(n::bigint::text, 'YYYYMMDD'), 'DD.MM.YYYY') end
$$;
-- A vehicle's make and model, as the programs describe a regnr.
create or replace function ixnera.bf_beskrivelse(regnr text) returns text language sql stable as $$
  select coalesce((select trim(bmrkfb) || ' ' || trim(bmbtfb) from qs36f."D.BREG" where bregfb = regnr limit 1), '')
$$;
-- Copies an order's rows from one table to another in the columns both have (order to invoice).
create or replace procedure ixnera.bf_kopier(fra text, til text, nokkel text, n numeric) language plpgsql as $$
declare cols text;
begin
  select string_agg(quote_ident(c.column_name), ',') into cols from information_schema.columns c
  where c.table_schema = 'qs36f' and c.table_name = fra
    and exists (select from information_schema.columns d where d.table_schema = 'qs36f' and d.table_name = til and d.column_name = c.column_name);
  execute format('insert into qs36f.%I (%s) select %s from qs36f.%I where %I = $1', til, cols, cols, fra, nokkel) using n;
end $$;

-- The order's sum line (SM), as the program keeps it after each amount line: netto is the sum of the line
-- sums, VAT 25 % of the lines whose VAT code is not 0, and the rounding (qorefb) brings the total to whole kroner.
create or replace procedure ixnera.bf_sumlinje(n numeric) language plpgsql as $$
declare netto numeric; grunnlag numeric; sq numeric;
begin
  select coalesce(sum(qlsmfb), 0), coalesce(sum(qlsmfb) filter (where trim(qmvafb) <> '0'), 0) into netto, grunnlag
  from qs36f."D.BDET" where qonrfb = n and qltpfb = 'BB' and qkodfb <> 'U';
  select qseqfb into sq from qs36f."D.BDET" where qonrfb = n and qltpfb = 'SM';
  if sq is null then
    select coalesce(max(qseqfb), 0) + 1 into sq from qs36f."D.BDET" where qonrfb = n;
    insert into qs36f."D.BDET" (qonrfb, qseqfb, qltpfb, qrecfb) values (n, sq, 'SM', 'S');
  end if;
  update qs36f."D.BDET" set qntofb = netto, qgrlfb = grunnlag, qfgrfb = grunnlag, qmvbfb = round(grunnlag * 0.25, 2),
    qtotfb = netto + round(grunnlag * 0.25, 2), qorefb = round(netto + round(grunnlag * 0.25, 2)) - (netto + round(grunnlag * 0.25, 2))
  where qonrfb = n and qseqfb = sq;
  update qs36f."D.BHEAD" set psqtfb = sq where ponrfb = n;
end $$;

-- dbp209CL: the order head. The return code slot carries the request: 22 creates the order (numbered after the
-- highest in BHEAD and BHHD), 21 changes it, 01 reads it. 22 and 21 keep their code when done, 01 answers 00.
-- Refusals: 51 no such order, 54 invoiced, 55 deleted, 53 finished (21), 61 no order number, 62 unknown
-- customer, 63 order date not dd.mm.yyyy, 66 order type not F, C or T, 99 an amount that is not a number.
-- The answer is the head as stored, amounts as "1.234,50", the date as dd.mm.yyyy.
create or replace procedure ixnera.dbp209cl(inout ordrenr text, inout kundenr text, inout ordredato text, inout regnr text,
  inout selgernr text, inout ordretype text, inout ordrekategori text, inout salgskanal text, inout mvakode text,
  inout betalingsmetode text, inout salgsted text, inout innbytteregnr text, inout regnrinfo text, inout selgernavn text,
  inout ordrestatus text, inout bilpris text, inout engangsavgift text, inout b1 text, inout b2 text, inout b3 text,
  inout b4 text, inout b5 text, inout b6 text, inout b7 text, inout b8 text, inout behkode text, inout returkode text)
language plpgsql as $$
declare kode text := trim(coalesce(returkode, '')); n numeric; h record;
  belop numeric[] := array[ixnera.bf_tall(bilpris), ixnera.bf_tall(engangsavgift), ixnera.bf_tall(b1), ixnera.bf_tall(b2),
    ixnera.bf_tall(b3), ixnera.bf_tall(b4), ixnera.bf_tall(b5), ixnera.bf_tall(b6), ixnera.bf_tall(b7), ixnera.bf_tall(b8)];
begin
  if kode in ('01', '21') then
    n := ixnera.bf_tall(ordrenr);
    if coalesce(n, 0) = 0 then returkode := '61'; return; end if;
    select * into h from qs36f."D.BHEAD" where ponrfb = n;
    if not found then
      returkode := case when exists (select from qs36f."D.BHHD" where ponrfb = n) then '54' else '51' end;
      return;
    end if;
    if h.pkodfb = 'U' then returkode := '55'; return; end if;
    if kode = '21' and h.pstsfb = 'S' then returkode := '53'; return; end if;
  end if;
  if kode in ('21', '22') then
    if not exists (select from qs36f."D.RESK" where rktofr = ixnera.bf_tall(kundenr) and rkodfr <> 'U') then returkode := '62'; return; end if;
    if coalesce(ixnera.bf_dato(ordredato), 0) = 0 then returkode := '63'; return; end if;
    if coalesce(trim(ordretype), '') not in ('F', 'C', 'T') then returkode := '66'; return; end if;
    if array_position(belop, null) is not null then returkode := '99'; return; end if;
    if kode = '22' then
      select coalesce(max(x), 0) + 1 into n from (select ponrfb x from qs36f."D.BHEAD" union all select ponrfb from qs36f."D.BHHD") m;
      insert into qs36f."D.BHEAD" (ponrfb) values (n);
    end if;
    update qs36f."D.BHEAD" set pknrfb = ixnera.bf_tall(kundenr), podtfb = ixnera.bf_dato(ordredato),
      pregfb = upper(left(trim(coalesce(regnr, '')), 10)), psnrfb = left(trim(coalesce(selgernr, '')), 3), ptypfb = trim(ordretype),
      pftpfb = left(trim(coalesce(ordrekategori, '')), 2), psknfb = left(trim(coalesce(salgskanal, '')), 3),
      pmvafb = left(trim(coalesce(mvakode, '')), 3), pbbkfb = left(trim(coalesce(betalingsmetode, '')), 3),
      psstfb = left(trim(coalesce(salgsted, '')), 3), pibnfb = upper(left(trim(coalesce(innbytteregnr, '')), 10)),
      pb01fb = belop[1], pb02fb = belop[2], pb03fb = belop[3], pb04fb = belop[4], pb05fb = belop[5], pb06fb = belop[6],
      pb07fb = belop[7], pb08fb = belop[8], pb09fb = belop[9], pb10fb = belop[10]
    where ponrfb = n;
  end if;
  if kode not in ('01', '21', '22') then return; end if;
  select * into h from qs36f."D.BHEAD" where ponrfb = n;
  ordrenr := h.ponrfb::text; kundenr := h.pknrfb::text; ordredato := ixnera.bf_datotekst(h.podtfb); regnr := trim(h.pregfb);
  selgernr := trim(h.psnrfb); ordretype := trim(h.ptypfb); ordrekategori := trim(h.pftpfb); salgskanal := trim(h.psknfb);
  mvakode := trim(h.pmvafb); betalingsmetode := trim(h.pbbkfb); salgsted := trim(h.psstfb); innbytteregnr := trim(h.pibnfb);
  regnrinfo := ixnera.bf_beskrivelse(h.pibnfb); ordrestatus := trim(h.pstsfb);
  selgernavn := coalesce((select trim(xtxtfb) from qs36f."D.BKOD" where xtypfb = 'AA' and trim(xkeyfb) = trim(h.psnrfb) limit 1), '');
  bilpris := ixnera.bf_belop(h.pb01fb, true); engangsavgift := ixnera.bf_belop(h.pb02fb, true);
  b1 := ixnera.bf_belop(h.pb03fb, true); b2 := ixnera.bf_belop(h.pb04fb, true); b3 := ixnera.bf_belop(h.pb05fb, true);
  b4 := ixnera.bf_belop(h.pb06fb, true); b5 := ixnera.bf_belop(h.pb07fb, true); b6 := ixnera.bf_belop(h.pb08fb, true);
  b7 := ixnera.bf_belop(h.pb09fb, true); b8 := ixnera.bf_belop(h.pb10fb, true);
  if kode = '01' then returkode := '00'; end if;
end $$;

-- dbp212CL: an amount line (BB) of an open order; behkode 22 adds it as the last data line (at sekvensnr, or
-- last), 21 changes the line datalinjenr, 23 deletes it (marks it U). The line sum is quantity times price
-- less the discount in per cent (the price alone when the quantity is 0), and the sum line follows.
-- Answers 00 with the line as stored; 51 no such order or line, 54 not an amount line, 56 deleted before,
-- 61 quantity, 63 price or discount not a number.
create or replace procedure ixnera.dbp212cl(inout ordrenr text, inout datalinjenr text, inout sekvensnr text, inout antall text,
  inout rabatt text, inout pris text, inout salgskanal text, inout momskode text, inout tekst text, inout belopfeltskode text,
  inout behkode text, inout returkode text) language plpgsql as $$
declare n numeric := ixnera.bf_tall(ordrenr); sq numeric := ixnera.bf_tall(datalinjenr); l record;
  a numeric := ixnera.bf_tall(antall); r numeric := ixnera.bf_tall(rabatt); p numeric := ixnera.bf_tall(pris);
  kode text := trim(coalesce(behkode, ''));
begin
  if not exists (select from qs36f."D.BHEAD" where ponrfb = n and pkodfb <> 'U') then returkode := '51'; return; end if;
  if kode in ('21', '23') then
    select * into l from qs36f."D.BDET" where qonrfb = n and qseqfb = sq;
    if not found then returkode := '51'; return; end if;
    if l.qkodfb = 'U' then returkode := '56'; return; end if;
    if l.qltpfb <> 'BB' then returkode := '54'; return; end if;
  end if;
  if kode = '23' then
    update qs36f."D.BDET" set qkodfb = 'U' where qonrfb = n and qseqfb = sq;
  elsif kode in ('21', '22') then
    if a is null then returkode := '61'; return; end if;
    if p is null or r is null then returkode := '63'; return; end if;
    if kode = '22' then
      select coalesce(max(qseqfb), 0) + 1 into sq from qs36f."D.BDET" where qonrfb = n;
      insert into qs36f."D.BDET" (qonrfb, qseqfb, qltpfb, qrecfb, qlinfb) values (n, sq, 'BB', 'B',
        coalesce(nullif(ixnera.bf_tall(sekvensnr), 0), (select coalesce(max(qlinfb), 0) + 1 from qs36f."D.BDET" where qonrfb = n)));
    end if;
    update qs36f."D.BDET" set qantfb = a, qrabfb = r, qbelfb = p,
      qlsmfb = case when a = 0 then p else round(round(a * p, 2) * (1 - r / 100), 2) end,
      qsknfb = left(trim(coalesce(salgskanal, '')), 3), qmvafb = left(trim(coalesce(momskode, '')), 3),
      qtx2fb = left(trim(coalesce(tekst, '')), 30), qdatfb = left(trim(coalesce(belopfeltskode, '')), 3)
    where qonrfb = n and qseqfb = sq;
  else
    return;
  end if;
  call ixnera.bf_sumlinje(n);
  select * into l from qs36f."D.BDET" where qonrfb = n and qseqfb = sq;
  datalinjenr := l.qseqfb::text; sekvensnr := l.qlinfb::text; antall := ixnera.bf_belop(l.qantfb);
  rabatt := ixnera.bf_belop(l.qrabfb); pris := ixnera.bf_belop(l.qbelfb); salgskanal := trim(l.qsknfb);
  momskode := trim(l.qmvafb); tekst := trim(l.qtx2fb); belopfeltskode := trim(l.qdatfb); returkode := '00';
end $$;

-- dbp210CL: a text line (TX) of an open order; behkode 22 adds it (at sekvensnr, or last), 21 changes the text
-- of line datalinjenr, 23 deletes it (marks it U). Answers 00 with the line's numbers, 51 when there is no such
-- order or text line.
create or replace procedure ixnera.dbp210cl(inout ordrenr text, inout datalinjenr text, inout sekvensnr text, inout tekst text,
  inout erstatt_tekst text, inout behkode text, inout retur text) language plpgsql as $$
declare n numeric := ixnera.bf_tall(ordrenr); sq numeric := ixnera.bf_tall(datalinjenr); kode text := trim(coalesce(behkode, ''));
begin
  if not exists (select from qs36f."D.BHEAD" where ponrfb = n and pkodfb <> 'U') then retur := '51'; return; end if;
  if kode = '22' then
    select coalesce(max(qseqfb), 0) + 1 into sq from qs36f."D.BDET" where qonrfb = n;
    insert into qs36f."D.BDET" (qonrfb, qseqfb, qltpfb, qrecfb, qlinfb, qtxtfb) values (n, sq, 'TX', 'T',
      coalesce(nullif(ixnera.bf_tall(sekvensnr), 0), (select coalesce(max(qlinfb), 0) + 1 from qs36f."D.BDET" where qonrfb = n)),
      left(rtrim(coalesce(tekst, '')), 30));
  elsif kode in ('21', '23') then
    if not exists (select from qs36f."D.BDET" where qonrfb = n and qseqfb = sq and qltpfb = 'TX' and qkodfb <> 'U') then
      retur := '51'; return;
    end if;
    update qs36f."D.BDET" set qkodfb = case when kode = '23' then 'U' else qkodfb end,
      qtxtfb = case when kode = '21' then left(rtrim(coalesce(tekst, '')), 30) else qtxtfb end
    where qonrfb = n and qseqfb = sq;
  else
    return;
  end if;
  datalinjenr := sq::text;
  sekvensnr := (select qlinfb::text from qs36f."D.BDET" where qonrfb = n and qseqfb = sq);
  retur := '00';
end $$;

-- dbp213CL: an open order's status; 01 reads it (00, or 51 when there is no open order), 02 marks the order
-- finished (pstsfb S), 09 reopens it.
create or replace procedure ixnera.dbp213cl(inout ordrenr text, inout ordrestatus text, inout belop text, inout ordredato text,
  inout ordretype text, inout fakturadato text, inout forfallsdato text, inout forfallstid text, inout regnr text,
  inout regnrbeskrivelse text, inout kundenr text, inout kundenavn text, inout returkode text) language plpgsql as $$
declare n numeric := ixnera.bf_tall(ordrenr); h record; kode text := trim(coalesce(returkode, ''));
begin
  select * into h from qs36f."D.BHEAD" where ponrfb = n and pkodfb <> 'U';
  if not found then returkode := '51'; return; end if;
  if kode in ('02', '09') then
    update qs36f."D.BHEAD" set pstsfb = case when kode = '02' then 'S' else '' end where ponrfb = n;
    returkode := '00';
  elsif kode = '01' then
    ordrestatus := trim(h.pstsfb); ordredato := ixnera.bf_datotekst(h.podtfb); ordretype := trim(h.ptypfb);
    belop := ixnera.bf_belop(coalesce((select qtotfb + qorefb from qs36f."D.BDET" where qonrfb = n and qltpfb = 'SM'), 0));
    fakturadato := ixnera.bf_datotekst(h.pfdtfb); forfallsdato := ixnera.bf_datotekst(h.pffdfb); regnr := trim(h.pregfb);
    regnrbeskrivelse := ixnera.bf_beskrivelse(h.pregfb); kundenr := h.pknrfb::text;
    kundenavn := coalesce((select trim(rnvnfr) from qs36f."D.RESK" where rktofr = h.pknrfb limit 1), '');
    returkode := '00';
  end if;
end $$;

-- dbp214cl: invoicing. 01 reads the order's invoice data (00; 54 with the invoice's when it is invoiced, 51 when
-- there is neither); 08 invoices the open order: it becomes invoice number max(pfnrfb) + 1 dated fakturadato
-- (dd.mm.yyyy, today when blank) in BHHD/BHDT and leaves BHEAD/BDET (51, 55 deleted, 54 invoiced, 52 no lines,
-- 63 a date that is not dd.mm.yyyy). The print settings are handed back as sent.
create or replace procedure ixnera.dbp214cl(inout ordrenr text, inout ordredato text, inout belop text, inout ordrestatus text,
  inout ordretype text, inout fakturaformular text, inout kopierantall text, inout kopierformular text, inout printerid text,
  inout fakturadato text, inout forfallsdato text, inout forfallstid text, inout regnr text, inout regnrbeskrivelse text,
  inout betalerskundenr text, inout betalersnavn text, inout retur text) language plpgsql as $$
declare n numeric := ixnera.bf_tall(ordrenr); h record; kode text := trim(coalesce(retur, ''));
  fdato numeric := ixnera.bf_dato(fakturadato); ffdato numeric := ixnera.bf_dato(forfallsdato); sumtab text := 'D.BDET';
  apen boolean;
begin
  select * into h from qs36f."D.BHEAD" where ponrfb = n;
  apen := found;
  if kode = '08' then
    if not apen then retur := case when exists (select from qs36f."D.BHHD" where ponrfb = n) then '54' else '51' end; return; end if;
    if h.pkodfb = 'U' then retur := '55'; return; end if;
    if not exists (select from qs36f."D.BDET" where qonrfb = n and qltpfb = 'BB' and qkodfb <> 'U') then retur := '52'; return; end if;
    if fdato is null or ffdato is null then retur := '63'; return; end if;
    if fdato = 0 then fdato := to_char(current_date, 'YYYYMMDD')::numeric; end if;
    call ixnera.bf_kopier('D.BHEAD', 'D.BHHD', 'ponrfb', n);
    update qs36f."D.BHHD" set pfnrfb = (select coalesce(max(pfnrfb), 0) + 1 from qs36f."D.BHHD"), pfdtfb = fdato, pffdfb = ffdato
    where ponrfb = n;
    delete from qs36f."D.BDET" where qonrfb = n and qkodfb = 'U';
    call ixnera.bf_kopier('D.BDET', 'D.BHDT', 'qonrfb', n);
    delete from qs36f."D.BDET" where qonrfb = n;
    delete from qs36f."D.BHEAD" where ponrfb = n;
  elsif kode <> '01' then
    return;
  end if;
  if kode = '08' or not apen then
    select * into h from qs36f."D.BHHD" where ponrfb = n;
    if not found then retur := '51'; return; end if;
    sumtab := 'D.BHDT';
  end if;
  ordredato := ixnera.bf_datotekst(h.podtfb); ordrestatus := trim(h.pstsfb); ordretype := trim(h.ptypfb);
  execute format('select qtotfb + qorefb from qs36f.%I where qonrfb = $1 and qltpfb = %L', sumtab, 'SM') into belop using n;
  belop := ixnera.bf_belop(coalesce(belop::numeric, 0));
  fakturadato := ixnera.bf_datotekst(case when h.pfdtfb = 0 then to_char(current_date, 'YYYYMMDD')::numeric else h.pfdtfb end);
  forfallsdato := ixnera.bf_datotekst(h.pffdfb); regnr := trim(h.pregfb); regnrbeskrivelse := ixnera.bf_beskrivelse(h.pregfb);
  betalerskundenr := h.pknrfb::text;
  betalersnavn := coalesce((select trim(rnvnfr) from qs36f."D.RESK" where rktofr = h.pknrfb limit 1), '');
  retur := case when kode = '01' and sumtab = 'D.BHDT' then '54' else '00' end;
end $$;

-- dbp218r: an order's internal code (pitpfb); 21 sets it on the open order, 01 reads it from the order or its
-- invoice. Answers 00, or 51 when there is no such order.
create or replace procedure ixnera.dbp218r(inout ordrenr text, inout internkode text, inout returkode text) language plpgsql as $$
declare n numeric := ixnera.bf_tall(ordrenr); k text;
begin
  if trim(returkode) = '21' then
    update qs36f."D.BHEAD" set pitpfb = left(trim(coalesce(internkode, '')), 1) where ponrfb = n;
    returkode := case when found then '00' else '51' end;
  elsif trim(returkode) = '01' then
    select pitpfb into k from (select pitpfb from qs36f."D.BHEAD" where ponrfb = n union all select pitpfb from qs36f."D.BHHD" where ponrfb = n) m limit 1;
    returkode := case when k is null then '51' else '00' end;
    internkode := coalesce(k, '');
  end if;
end $$;

-- dbp222R: starts EHF processing of a car invoice (08) or order (06); the code shows nothing it hands back.
create or replace procedure ixnera.dbp222r(inout nr text, inout ft text, inout kode text) language plpgsql as $$
begin
end $$;
