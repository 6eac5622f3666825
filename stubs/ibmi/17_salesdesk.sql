-- Stand-in for the IBM i side of the parts sales desk: part orders, their lines, notes and invoices, and the programs.
-- Open orders live in DHEAD/DDET; invoicing moves them to DHHD/DHDT and writes the invoice's totals to DFTOT (dates: yyyymmdd
-- numbers). ixnera.sd_ordre (the 34 header fields as the programs take them), sd_notat (order notes), sd_oppsett (stored print
-- settings, the KID code) and sd_lagerinngang (stock intake by part) are this stand-in's own keeping.
set client_min_messages = warning;
\o /dev/null
create schema if not exists ixnera_m;
-- Adds the columns named in cols (space separated) of one type to a table, each NOT NULL with a blank/zero default.
create function pg_temp.sd_cols(tab text, typ text, cols text) returns void language plpgsql as $$
declare c text;
begin
  foreach c in array string_to_array(cols, ' ') loop
    execute format('alter table %s add column if not exists %I %s not null default %L', tab, c, typ,
      case when typ like 'numeric%' then '0' else '' end);
  end loop;
end $$;
-- Makes program <navn> (n INOUT text parameters) that hands array a of its values (NULL as blank) to expr and takes back the array it gives.
create function pg_temp.sd_program(navn text, n int, expr text) returns void language plpgsql as $$
declare p text := (select string_agg('p' || i, ',') from generate_series(1, n) i);
begin
  execute format('create or replace procedure %s(%s) language plpgsql as $b$ declare a text[] := array[%s]; begin a := %s; select %s into %s; end $b$',
    navn, (select string_agg('inout p' || i || ' text', ',') from generate_series(1, n) i),
    (select string_agg('coalesce(p' || i || ', '''')', ',') from generate_series(1, n) i), expr,
    (select string_agg('a[' || i || ']', ',') from generate_series(1, n) i), p);
end $$;

-- Order heads: open (DHEAD) and invoiced (DHHD) in one layout. pkodfv 'U' deleted; pvadfv '1' delivery address, '2' invoice
-- address, '3' both (ADRV rows of that vtypfv); pkttfv the invoice type; pid1fv the payment type.
create table if not exists qs36f."D.DHEAD" (ponrfv numeric(7) not null default 0);
create table if not exists qs36f."D.DHHD" (ponrfv numeric(7) not null default 0);
select pg_temp.sd_cols(t, 'numeric(6)', 'pknrfv pbknfv pfacfv psfkfv'), pg_temp.sd_cols(t, 'numeric(8)', 'podtfv pfdtfv pffdfv'),
  pg_temp.sd_cols(t, 'numeric(7)', 'pfnrfv'), pg_temp.sd_cols(t, 'numeric(3)', 'psvlfv pfftfv'),
  pg_temp.sd_cols(t, 'numeric(11,2)', 'potofv'), pg_temp.sd_cols(t, 'char(10)', 'pregfv'), pg_temp.sd_cols(t, 'char(15)', 'prekfv'),
  pg_temp.sd_cols(t, 'char(2)', 'psknfv plnrfv pid1fv'), pg_temp.sd_cols(t, 'char(1)', 'penffv pstsfv pffkfv pkttfv pvadfv pkodfv')
from unnest(array['qs36f."D.DHEAD"', 'qs36f."D.DHHD"']) t;
-- Order lines: open (DDET) and invoiced (DHDT). qrecfv '' part, 'T' text, 'F' fee (texts of T and F in qkomfv); qkodfv 'U' deleted.
create table if not exists qs36f."D.DDET" (qonrfv numeric(7) not null default 0);
create table if not exists qs36f."D.DHDT" (qonrfv numeric(7) not null default 0);
select pg_temp.sd_cols(t, 'numeric(3)', 'qlinfv'), pg_temp.sd_cols(t, 'numeric(8)', 'qtrdfv'),
  pg_temp.sd_cols(t, 'numeric(9,2)', 'qbesfv qlevfv qrstfv'), pg_temp.sd_cols(t, 'numeric(5,2)', 'qrabfv'),
  pg_temp.sd_cols(t, 'numeric(11,2)', 'qsprfv qntifv qlsmfv qorefv qntofv qfblfv'), pg_temp.sd_cols(t, 'char(20)', 'qvnrfv'),
  pg_temp.sd_cols(t, 'char(30)', 'qtxtfv'), pg_temp.sd_cols(t, 'char(60)', 'qkomfv'), pg_temp.sd_cols(t, 'char(10)', 'qlplfv qid1fv q3i1fv'),
  pg_temp.sd_cols(t, 'char(5)', 'qvgrfv qgrlfv'), pg_temp.sd_cols(t, 'char(3)', 'qenhfv qsnrfv'), pg_temp.sd_cols(t, 'char(2)', 'qsknfv qlnrfv'),
  pg_temp.sd_cols(t, 'char(1)', 'qskdfv qbtpfv qrdkfv qrecfv qstkfv qkodfv')
from unnest(array['qs36f."D.DDET"', 'qs36f."D.DHDT"']) t;
-- Invoice totals (tfklfv the time as hhmm) and the addresses attached to an order.
create table if not exists qs36f."D.DFTOT" (tfnrfv numeric(7) not null default 0);
select pg_temp.sd_cols('qs36f."D.DFTOT"', 'numeric(8)', 'tfdtfv'), pg_temp.sd_cols('qs36f."D.DFTOT"', 'numeric(4)', 'tfklfv'),
  pg_temp.sd_cols('qs36f."D.DFTOT"', 'numeric(11,2)', 'tfblfv tgrlfv torefv tntofv');
create table if not exists qs36f."D.ADRV" (vonrfv numeric(7) not null default 0);
select pg_temp.sd_cols('qs36f."D.ADRV"', 'char(1)', 'vtypfv vkodfv'), pg_temp.sd_cols('qs36f."D.ADRV"', 'char(30)', 'vnvnfv vadrfv'),
  pg_temp.sd_cols('qs36f."D.ADRV"', 'char(4)', 'vpnrfv'), pg_temp.sd_cols('qs36f."D.ADRV"', 'char(25)', 'vpstfv');
create table if not exists qs36f."D.RESK" (rktofr numeric(6) not null default 0);
alter table qs36f."D.RESK" add column if not exists rnvnfr char(30) not null default '';
create table if not exists qs36f."D.VARE" (vvnrff char(20) not null default '');
alter table qs36f."D.VARE" add column if not exists vtxtff char(30) not null default '',
  add column if not exists vsprff numeric(11,2) not null default 0, add column if not exists vmrkff char(3) not null default '',
  add column if not exists vgrnff char(5) not null default '';
create table if not exists ixnera.rutinestatus (rutine char(10) not null default '', bibliotek char(10) not null default '',
  prefiks char(1) not null default '', tekst char(50) not null default '', datostartet date, klokkenstartet time,
  datoferdig date, klokkenferdig time, brukerid char(10) not null default '', status varchar(20) not null default '');
create table if not exists ixnera.sd_ordre (ordrenr numeric(7) primary key, f text[] not null);
create table if not exists ixnera.sd_notat (ordrenr numeric(7), sekvens int, tekst text, kort text, kode text, av text, til text,
  lest text, primary key (ordrenr, sekvens));
create table if not exists ixnera.sd_oppsett (navn text primary key, verdier text[] not null);
create table if not exists ixnera.sd_lagerinngang (dato numeric(8) not null, varenr char(20) not null, type char(1) not null,
  antall numeric(9,2) not null);

-- Small forms: yyyymmdd of a date, dd.mm.yyyy of yyyymmdd, an amount with a decimal comma, an order's state.
create function ixnera.sd_ymd(d date) returns numeric language sql immutable as $$select to_char(d, 'YYYYMMDD')::numeric$$;
create function ixnera.sd_dato(d numeric) returns text language sql immutable as
  $$select case when d > 0 then to_char(to_date(d::text, 'YYYYMMDD'), 'DD.MM.YYYY') else '' end$$;
create function ixnera.sd_tall(v numeric) returns text language sql immutable as $$select replace(v::text, '.', ',')$$;
create function ixnera.sd_status(nr numeric) returns text language sql as $$
  select coalesce((select case when h.pkodfv = 'U' then 'slettet' else 'apen' end from qs36f."D.DHEAD" h where h.ponrfv = nr limit 1),
    (select 'fakturert' from qs36f."D.DHHD" h where h.ponrfv = nr limit 1), 'ukjent') $$;
create function ixnera.sd_sum(nr numeric) returns void language sql as $$
  update qs36f."D.DHEAD" set potofv = (select coalesce(sum(d.qlsmfv), 0) from qs36f."D.DDET" d where d.qonrfv = nr and d.qkodfv = '')
  where ponrfv = nr $$;
-- KID: customer number (6) and invoice number (7) with a MOD10 check digit.

-- dlp2011CL (and dlp265CL, the web-shop offer): an order head's 34 fields, behkode, retkode: "22" create, "21" update,
-- "01" fetch. behkode "00" and the stored fields, or behkode "01" and retkode 51 not found, 54 invoiced, 55 deleted,
-- 62 unknown customer. A blank name takes the customer's; dlp2011CL hands kundepostnr back as 5 digits, dlp265CL as sent.
create function ixnera.sd_hode(a text[], tilbud boolean) returns text[] language plpgsql as $$
declare nr numeric := ixnera.dtp_nr(a[1]); kode text := trim(a[36]); st text; navn text;
begin
  if kode = '22' then
    navn := (select r.rnvnfr from qs36f."D.RESK" r where r.rktofr = ixnera.dtp_nr(a[2]) and trim(a[2]) <> '' limit 1);
    if navn is null and not (tilbud and trim(a[2]) = '') then return a[1:34] || array['01', '62']; end if;
    if trim(a[5]) = '' then a[5] := coalesce(trim(navn), ''); end if;
    nr := greatest(170000, (select max(ponrfv) from qs36f."D.DHEAD"), (select max(ponrfv) from qs36f."D.DHHD")) + 1;
    insert into qs36f."D.DHEAD" (ponrfv, podtfv) values (nr, ixnera.sd_ymd(coalesce(ixnera.dtp_dato(a[3]), current_date)));
  else
    st := ixnera.sd_status(nr);
    if st <> 'apen' and not (kode = '01' and st = 'fakturert') then
      return a[1:34] || array['01', case st when 'ukjent' then '51' when 'slettet' then '55' else '54' end];
    end if;
  end if;
  if kode in ('21', '22') then
    a[1] := nr::text;
    insert into ixnera.sd_ordre values (nr, a[1:34]) on conflict (ordrenr) do update set f = excluded.f;
    update qs36f."D.DHEAD" set pknrfv = ixnera.dtp_nr(a[2]), podtfv = coalesce(ixnera.sd_ymd(ixnera.dtp_dato(a[3])), podtfv),
      pregfv = left(upper(trim(a[22])), 10), pkttfv = left(a[25], 1), psknfv = left(a[26], 2), prekfv = left(a[30], 15),
      penffv = left(a[31], 1), pstsfv = left(a[34], 1), pvadfv = case when trim(a[16]) <> '' then '1' else '' end where ponrfv = nr;
    delete from qs36f."D.ADRV" where vonrfv = nr and vtypfv = '1';
    insert into qs36f."D.ADRV" (vonrfv, vtypfv, vnvnfv, vadrfv, vpnrfv, vpstfv)
    select nr, '1', left(a[16], 30), left(a[17], 30), left(trim(a[19]), 4), left(trim(trim(a[19]) || ' ' || trim(a[20])), 25) where trim(a[16]) <> '';
  end if;
  select o.f into a from ixnera.sd_ordre o where o.ordrenr = nr;
  select a[1:2] || array[ixnera.sd_dato(h.podtfv), ixnera.sd_tall(h.potofv)] || a[5:34] into a
  from (select podtfv, potofv from qs36f."D.DHEAD" where ponrfv = nr union all select podtfv, potofv from qs36f."D.DHHD" where ponrfv = nr) h limit 1;
  if not tilbud and trim(a[8]) ~ '^\d{1,5}$' then a[8] := lpad(trim(a[8]), 5, '0'); end if;
  return a[1:34] || array['00', kode];
end $$;
select pg_temp.sd_program('ixnera.dlp2011cl', 36, 'ixnera.sd_hode(a, false)'), pg_temp.sd_program('ixnera.dlp265cl', 36, 'ixnera.sd_hode(a, true)');

-- dlp216CL: ordrenr, behkode "24", retur: marks an open order and its lines deleted; retur 51 not found, 54 invoiced, 55 deleted.
create procedure ixnera.dlp216cl(inout ordrenr text, inout behkode text, inout retur text) language plpgsql as $$
declare nr numeric := ixnera.dtp_nr(ordrenr); st text := ixnera.sd_status(nr);
begin
  retur := case st when 'apen' then '00' when 'ukjent' then '51' when 'slettet' then '55' else '54' end;
  if st = 'apen' then
    update qs36f."D.DHEAD" set pkodfv = 'U' where ponrfv = nr;
    update qs36f."D.DDET" set qkodfv = 'U' where qonrfv = nr;
  end if;
end $$;

-- dlp0022R: open orders, by customer and/or regnr (ordrenr, kundenr, navn, dato, sum, status, regnr).
create function ixnera.dlp0022r(kundenr text, regnr text) returns table (ordrenr numeric, kundenr numeric, navn text, dato text,
  ordresum numeric, status text, regnr text) language sql as $$
  select h.ponrfv, h.pknrfv, o.f[5], ixnera.sd_dato(h.podtfv), h.potofv, h.pstsfv, h.pregfv
  from qs36f."D.DHEAD" h left join ixnera.sd_ordre o on o.ordrenr = h.ponrfv
  where h.pkodfv = '' and (trim(kundenr) = '' or trim(kundenr) ~ '^[0-9]+$' and h.pknrfv = trim(kundenr)::numeric)
    and (trim(regnr) = '' or h.pregfv = trim(regnr))
  order by h.ponrfv $$;
-- dlp009R: invoiced orders by customer and/or invoice number (ordrenr, kundenr, navn, fakturadato, sum, fakturanr).
create function ixnera.dlp009r(kundenr text, fakturanr text) returns table (ordrenr numeric, kundenr numeric, navn text, dato text,
  ordresum numeric, fakturanr numeric) language sql as $$
  select h.ponrfv, h.pknrfv, o.f[5], ixnera.sd_dato(h.pfdtfv), h.potofv, h.pfnrfv
  from qs36f."D.DHHD" h left join ixnera.sd_ordre o on o.ordrenr = h.ponrfv
  where h.pkodfv = '' and (trim(kundenr) = '' or h.pknrfv = ixnera.dtp_nr(kundenr)) and (trim(fakturanr) = '' or h.pfnrfv = ixnera.dtp_nr(fakturanr))
  order by h.pfdtfv desc, h.ponrfv $$;
-- dlp012r: an order's part lines, open or invoiced (20 columns).
create function ixnera.dlp012r(ordrenr text) returns table (ordrenr numeric, linjenr numeric, delenr text, tekst text, antall numeric,
  pris numeric, rabatt numeric, linjesum numeric, momskode text, skaffekode text, enhet text, salgskanal text, lagernr text,
  selger text, lagerplass text, levert numeric, restnotert numeric, bestillingskode text, nettopris numeric, varegruppe text) language sql as $$
  select d.qonrfv, d.qlinfv, d.qvnrfv, d.qtxtfv, d.qbesfv, d.qsprfv, d.qrabfv, d.qlsmfv, o.f[28], d.qskdfv, d.qenhfv, d.qsknfv,
    d.qlnrfv, d.qsnrfv, d.qlplfv, d.qlevfv, d.qrstfv, d.qbtpfv, d.qntifv, d.qgrlfv
  from (select * from qs36f."D.DDET" union all select * from qs36f."D.DHDT") d left join ixnera.sd_ordre o on o.ordrenr = d.qonrfv
  where d.qonrfv = ixnera.dtp_nr(dlp012r.ordrenr) and d.qrecfv = '' and d.qkodfv = '' order by d.qlinfv $$;
-- dlp001R: an order's lines as laid out for print (text, line, data line, line type), all as text.
create function ixnera.dlp001r(ordrenr text) returns table (tekst text, linje text, datalinje text, type text) language sql as $$
  select case when d.qrecfv = '' then rtrim(d.qvnrfv) || ' ' || rtrim(d.qtxtfv) else rtrim(d.qkomfv) end,
    (row_number() over (order by d.qlinfv))::text, d.qlinfv::text, d.qrecfv::text
  from (select * from qs36f."D.DDET" union all select * from qs36f."D.DHDT") d
  where d.qonrfv = ixnera.dtp_nr(dlp001r.ordrenr) and d.qkodfv = '' order by d.qlinfv $$;

-- dlp203CL: a part line (ordrenr, linjenr, 15 fields, behandlingskode "21" edit / "22" create / "23" delete, returkode) of an
-- open order. The line comes back as stored (price, text and product group from VARE where blank) and returkode "00";
-- "51" when the order is not open or the line is not there.
create function ixnera.sd_delelinje(a text[]) returns text[] language plpgsql as $$
declare nr numeric := ixnera.dtp_nr(a[1]); lnr numeric := ixnera.dtp_nr(a[2]); kode text := trim(a[18]); v record; pris numeric; rab numeric;
begin
  if ixnera.sd_status(nr) <> 'apen' then a[19] := '51'; return a; end if;
  if kode = '22' then
    lnr := coalesce((select max(qlinfv) from qs36f."D.DDET" where qonrfv = nr), 0) + 1;
    insert into qs36f."D.DDET" (qonrfv, qlinfv, qtrdfv, qsnrfv)
    select nr, lnr, ixnera.sd_ymd(current_date), left(coalesce((select o.f[23] from ixnera.sd_ordre o where o.ordrenr = nr), ''), 3);
  elsif not exists (select from qs36f."D.DDET" where qonrfv = nr and qlinfv = lnr and qrecfv = '' and qkodfv = '') then
    a[19] := '51'; return a;
  end if;
  a[19] := '00';
  if kode = '23' then
    delete from qs36f."D.DDET" where qonrfv = nr and qlinfv = lnr;
  else
    select vsprff, vtxtff, vgrnff into v from qs36f."D.VARE" where vvnrff = upper(trim(a[4]));
    pris := case when trim(a[11]) = '' then coalesce(v.vsprff, 0) else ixnera.dtp_nr(a[11]) end;
    rab := ixnera.dtp_nr(a[10]);
    update qs36f."D.DDET" set qskdfv = left(a[3], 1), qvnrfv = left(upper(trim(a[4])), 20), qbesfv = ixnera.dtp_nr(a[5]),
      qlevfv = ixnera.dtp_nr(a[6]), qrstfv = ixnera.dtp_nr(a[7]), qbtpfv = left(a[8], 1), qrdkfv = left(a[9], 1), qrabfv = rab,
      qsprfv = pris, qtxtfv = left(case when trim(a[12]) = '' then coalesce(v.vtxtff, '') else a[12] end, 30), qsknfv = left(a[13], 2),
      qenhfv = left(a[14], 3), qlnrfv = left(a[15], 2), qgrlfv = coalesce(v.vgrnff, qgrlfv), qntifv = round(pris * (100 - rab) / 100, 2),
      qlsmfv = round(ixnera.dtp_nr(a[5]) * pris * (100 - rab) / 100, 2)
    where qonrfv = nr and qlinfv = lnr;
    select a[1:1] || array[lpad(lnr::text, 3, '0'), qskdfv, qvnrfv, ixnera.sd_tall(qbesfv), ixnera.sd_tall(qlevfv), ixnera.sd_tall(qrstfv),
      qbtpfv, qrdkfv, ixnera.sd_tall(qrabfv), ixnera.sd_tall(qsprfv), qtxtfv, qsknfv, qenhfv, qlnrfv] || a[16:19] into a
    from qs36f."D.DDET" where qonrfv = nr and qlinfv = lnr;
  end if;
  perform ixnera.sd_sum(nr);
  return a;
end $$;
select pg_temp.sd_program('ixnera.dlp203cl', 19, 'ixnera.sd_delelinje(a)');

-- dlp202CL: a text line (ordrenr, linjenr, tekst, behandlingskode, kode "01" read / "21" edit / "22" create / "23" delete) of an
-- open order; behandlingskode comes back "00", or "51" when the order is not open or the line is not there.
create procedure ixnera.dlp202cl(inout ordrenr text, inout linjenr text, inout tekst text, inout behkode text, inout kode text)
language plpgsql as $$
declare nr numeric := ixnera.dtp_nr(ordrenr); lnr numeric := ixnera.dtp_nr(linjenr);
begin
  behkode := '51';
  if ixnera.sd_status(nr) <> 'apen' then return; end if;
  if trim(kode) = '22' then
    lnr := coalesce((select max(qlinfv) from qs36f."D.DDET" where qonrfv = nr), 0) + 1;
    insert into qs36f."D.DDET" (qonrfv, qlinfv, qrecfv, qkomfv, qtrdfv) values (nr, lnr, 'T', left(tekst, 60), ixnera.sd_ymd(current_date));
  elsif not exists (select from qs36f."D.DDET" d where d.qonrfv = nr and d.qlinfv = lnr and d.qrecfv = 'T' and d.qkodfv = '') then
    return;
  elsif trim(kode) = '21' then
    update qs36f."D.DDET" set qkomfv = left(tekst, 60) where qonrfv = nr and qlinfv = lnr;
  elsif trim(kode) = '23' then
    delete from qs36f."D.DDET" where qonrfv = nr and qlinfv = lnr;
  else
    tekst := (select d.qkomfv from qs36f."D.DDET" d where d.qonrfv = nr and d.qlinfv = lnr);
  end if;
  linjenr := lpad(lnr::text, 3, '0');
  behkode := '00';
end $$;

-- dlp248R: ordrenr, datalinjenr, nettopris, varegruppe, returkode "21" store / "01" read; returkode "00", or "51" without the line.
create procedure ixnera.dlp248r(inout ordrenr text, inout datalinjenr text, inout nettopris text, inout varegruppe text,
  inout returkode text) language plpgsql as $$
declare nr numeric := ixnera.dtp_nr(ordrenr); lnr numeric := ixnera.dtp_nr(datalinjenr); kode text := trim(returkode);
begin
  returkode := '51';
  if not exists (select from qs36f."D.DDET" d where d.qonrfv = nr and d.qlinfv = lnr and d.qrecfv = '' and d.qkodfv = '') then return; end if;
  if kode = '21' then
    update qs36f."D.DDET" set qntifv = ixnera.dtp_nr(nettopris), qgrlfv = left(trim(varegruppe), 5) where qonrfv = nr and qlinfv = lnr;
  end if;
  select ixnera.sd_tall(d.qntifv), d.qgrlfv into nettopris, varegruppe from qs36f."D.DDET" d where d.qonrfv = nr and d.qlinfv = lnr;
  returkode := '00';
end $$;

-- dtp0601r: an order's notes (ordrenr, sekvens, tekst, kort tekst, endrekode, av, til, lest av).
create function ixnera.dtp0601r(ordrenr text) returns table (ordrenr numeric, sekvens int, tekst text, kort text, kode text, av text,
  til text, lest text) language sql as $$
  select * from ixnera.sd_notat n where n.ordrenr = ixnera.dtp_nr(dtp0601r.ordrenr) order by n.sekvens $$;
-- dtp2651cl: ordrenr, sekvens, tekst, kort tekst, tekstkode, av, til, lest av, behkode "22" adds a note; returkode "00", or "51"
-- for an unknown order. A blank writer is the signed-on user, a blank short text the text's first 20 characters.
create function ixnera.sd_notat(a text[]) returns text[] language plpgsql as $$
declare nr numeric := ixnera.dtp_nr(a[1]);
begin
  if ixnera.sd_status(nr) = 'ukjent' then a[10] := '51'; return a; end if;
  if trim(a[9]) = '22' then
    a[2] := (coalesce((select max(n.sekvens) from ixnera.sd_notat n where n.ordrenr = nr), 0) + 1)::text;
    a[4] := coalesce(nullif(trim(a[4]), ''), left(trim(a[3]), 20));
    a[6] := coalesce(nullif(trim(a[6]), ''), upper(current_user));
    insert into ixnera.sd_notat values (nr, a[2]::int, a[3], a[4], a[5], a[6], a[7], a[8]);
  end if;
  a[10] := '00';
  return a;
end $$;
select pg_temp.sd_program('ixnera.dtp2651cl', 10, 'ixnera.sd_notat(a)');

-- Moves the orders' heads and lines between open and invoiced ('HEAD:HHD', 'DET:HDT', or back), in the columns both files have.
create function ixnera.sd_flytt(ordrer numeric[], par text[]) returns void language plpgsql as $$
declare k text; nr text;
begin
  foreach k in array par loop
    nr := case when k like '%DET%' then 'qonrfv' else 'ponrfv' end;
    execute format('insert into qs36f.%1$I (%3$s) select %3$s from qs36f.%2$I where %4$s = any($1)', 'D.D' || split_part(k, ':', 2),
      'D.D' || split_part(k, ':', 1), (select string_agg(quote_ident(c.column_name), ',') from information_schema.columns c
        join information_schema.columns d on d.table_schema = c.table_schema and d.column_name = c.column_name
        where c.table_schema = 'qs36f' and c.table_name = 'D.D' || split_part(k, ':', 1) and d.table_name = 'D.D' || split_part(k, ':', 2)),
      nr) using ordrer;
    execute format('delete from qs36f.%I where %s = any($1)', 'D.D' || split_part(k, ':', 1), nr) using ordrer;
  end loop;
end $$;

-- Invoices the orders as one invoice: heads and lines move to DHHD/DHDT, the totals (VAT 25 % unless the order's momskode is
-- "0", rounded to whole kroner) go to DFTOT, a payer's name becomes an invoice address (ADRV type 2). Returns the invoice number.
create function ixnera.sd_fakturer(ordrer numeric[], fdato date, forfall date, tid numeric, betaler numeric, betalernavn text)
returns numeric language plpgsql as $$
declare fnr numeric; netto numeric; mva numeric;
begin
  fnr := greatest(170000, (select max(pfnrfv) from qs36f."D.DHHD")) + 1;
  fdato := coalesce(fdato, current_date);
  forfall := coalesce(forfall, fdato + coalesce(nullif(tid, 0), 14)::int);
  perform ixnera.sd_sum(o) from unnest(ordrer) o;
  perform ixnera.sd_flytt(ordrer, array['HEAD:HHD', 'DET:HDT']);
  update qs36f."D.DHHD" set pfnrfv = fnr, pfdtfv = ixnera.sd_ymd(fdato), pffdfv = ixnera.sd_ymd(forfall), pfftfv = forfall - fdato,
    pbknfv = coalesce(betaler, 0), pvadfv = case when trim(betalernavn) = '' then pvadfv when pvadfv = '1' then '3' else '2' end
  where ponrfv = any(ordrer);
  insert into qs36f."D.ADRV" (vonrfv, vtypfv, vnvnfv) select o, '2', left(betalernavn, 30) from unnest(ordrer) o where trim(betalernavn) <> '';
  select coalesce(sum(d.qlsmfv), 0), coalesce(sum(d.qlsmfv) filter (where coalesce(trim(o.f[28]), '') <> '0'), 0) into netto, mva
  from qs36f."D.DHDT" d left join ixnera.sd_ordre o on o.ordrenr = d.qonrfv where d.qonrfv = any(ordrer) and d.qkodfv = '';
  insert into qs36f."D.DFTOT" (tfnrfv, tfdtfv, tfklfv, tfblfv, tgrlfv, torefv, tntofv)
  values (fnr, ixnera.sd_ymd(fdato), to_char(localtime, 'HH24MI')::numeric, round(netto + mva * 0.25), mva,
    round(netto + mva * 0.25) - (netto + mva * 0.25), netto);
  return fnr;
end $$;

-- dlp218CL: invoices an open order (returkode in "01"/"06"/"08"; an invoiced order is printed again) and answers with the invoice's
-- head: ordredato, belop, status "F", fakturatype, dates, regnr, payer; returkode "00", "61" for a bad order number, "51" unknown.
create function ixnera.sd_faktura(a text[]) returns text[] language plpgsql as $$
declare nr numeric := ixnera.dtp_nr(a[1]); st text := ixnera.sd_status(nr);
begin
  if nr = 0 then a[17] := '61'; return a; end if;
  if st not in ('apen', 'fakturert') then a[17] := '51'; return a; end if;
  if st = 'apen' then
    perform ixnera.sd_fakturer(array[nr], ixnera.dtp_dato(a[10]), ixnera.dtp_dato(a[11]), ixnera.dtp_nr(a[12]), ixnera.dtp_nr(a[15]), a[16]);
  end if;
  select a[1:1] || array[ixnera.sd_dato(h.podtfv), ixnera.sd_tall(t.tfblfv), 'F', h.pkttfv] || a[6:9] || array[ixnera.sd_dato(h.pfdtfv),
    ixnera.sd_dato(h.pffdfv), h.pfftfv::text, h.pregfv] || a[14:14] || array[coalesce(nullif(h.pbknfv, 0), h.pknrfv)::text] || a[16:17]
  into a from qs36f."D.DHHD" h left join qs36f."D.DFTOT" t on t.tfnrfv = h.pfnrfv where h.ponrfv = nr;
  a[17] := '00';
  return a;
end $$;
select pg_temp.sd_program('ixnera.dlp218cl', 17, 'ixnera.sd_faktura(a)');
-- dlp257R: ordrenr, kode: "85" once the order is invoiced, "52" while it is open, "51" otherwise.
create procedure ixnera.dlp257r(inout ordrenr text, inout kode text) language sql as $$
  select ordrenr, case ixnera.sd_status(ixnera.dtp_nr(ordrenr)) when 'fakturert' then '85' when 'apen' then '52' else '51' end $$;
-- dlp217CL (till invoice): the 12 StoreInvoice fields and returkode. "02" invoices the order as dlp218CL does (its returkode);
-- "09" takes an invoiced order back to open, its invoice totals and payer address gone: "00", "52" for an open order, else "51".
create function ixnera.sd_kasse(a text[]) returns text[] language plpgsql as $$
declare nr numeric := ixnera.dtp_nr(a[1]); st text := ixnera.sd_status(nr);
begin
  if trim(a[13]) = '02' then
    a[13] := (ixnera.sd_faktura(a[1:1] || array_fill(''::text, array[8]) || a[6:8] || array['', ''] || a[11:12] || array['']))[17];
  elsif st <> 'fakturert' then
    a[13] := case st when 'apen' then '52' else '51' end;
  else
    delete from qs36f."D.DFTOT" where tfnrfv = (select pfnrfv from qs36f."D.DHHD" where ponrfv = nr);
    delete from qs36f."D.ADRV" where vonrfv = nr and vtypfv = '2';
    perform ixnera.sd_flytt(array[nr], array['HHD:HEAD', 'HDT:DET']);
    update qs36f."D.DHEAD" set pfnrfv = 0, pfdtfv = 0, pffdfv = 0, pfftfv = 0, pbknfv = 0,
      pvadfv = case pvadfv when '3' then '1' when '2' then '' else pvadfv end where ponrfv = nr;
    a[13] := '00';
  end if;
  return a;
end $$;
-- dlp256R (the EHF send): the code reads nothing back.
select pg_temp.sd_program('ixnera.dlp217cl', 13, 'ixnera.sd_kasse(a)'), pg_temp.sd_program('ixnera.dlp256r', 2, 'a');

-- dap2041r: the KID code set up for part invoices; dap207r: firmakode, kundenr, fakturanr, KID, returkode: the KID of the
-- customer (6 digits) and number (7 digits) with its MOD10 digit; returkode "00" for a part or car invoice of that
-- customer, or "51" without such an invoice.
create procedure ixnera.dap2041r(inout kid text, inout returkode text) language sql as $$
  select coalesce((select verdier[1] from ixnera.sd_oppsett where navn = 'KID'), ''), '00' $$;
create or replace procedure ixnera.dap207r(inout firmakode text, inout kundenr text, inout fakturanr text, inout kid text,
  inout returkode text) language plpgsql as $$
declare k numeric := ixnera.dtp_nr(kundenr); f numeric := ixnera.dtp_nr(fakturanr);
begin
  kid := ixnera.mod10(lpad(regexp_replace(coalesce(kundenr, ''), '\D', '', 'g'), 6, '0')
    || lpad(regexp_replace(coalesce(fakturanr, ''), '\D', '', 'g'), 7, '0'));
  returkode := '51';
  if exists (select from qs36f."D.DHHD" where pfnrfv = f and pknrfv = k) or exists (select from qs36f."D.BHHD" where pfnrfb = f and pknrfb = k) then
    returkode := '00';
  end if;
end $$;

-- dlp221R/dlp221CL (packing slip): utskriftstype, ordrenr, kundenr, formularkode original, antall kopier, formularkode kopi,
-- skriverid, kundenavn, returkode. "01" gives the stored settings; "06" (print) and "07" (layout, rows of text) take an order,
-- fill in its customer, store the settings and answer "00", or "51" for an unknown order. Replies are fixed width.
create function ixnera.sd_pakkseddel(a text[]) returns text[] language plpgsql as $$
declare kode text := trim(a[9]); nr numeric := ixnera.dtp_nr(a[2]); s text[];
begin
  if kode = '01' then
    s := coalesce((select verdier from ixnera.sd_oppsett where navn = 'DLP221'), array['', '', '', '', '']);
    a := array[s[1], '', '', s[2], s[3], s[4], s[5], '', '00'];
  elsif ixnera.sd_status(nr) in ('ukjent', 'slettet') then
    a[9] := '51';
  else
    select a[1:2] || array[h.pknrfv::text] || a[4:7] || array[o.f[5]] || a[9:9] into a from (select ponrfv, pknrfv from qs36f."D.DHEAD" union all select ponrfv, pknrfv from qs36f."D.DHHD") h
      left join ixnera.sd_ordre o on o.ordrenr = h.ponrfv where h.ponrfv = nr;
    insert into ixnera.sd_oppsett values ('DLP221', array[a[1], a[4], a[5], a[6], a[7]]) on conflict (navn) do update set verdier = excluded.verdier;
    if kode = '07' then
      drop table if exists reply;
      create temp table reply as
      select 'PAKKSEDDEL ORDRE ' || nr || '  ' || trim(a[8]) linje, 0 n
      union all select rpad(trim(d.qvnrfv), 20) || rpad(trim(d.qtxtfv), 30) || lpad(ixnera.sd_tall(d.qbesfv), 10), d.qlinfv
      from (select * from qs36f."D.DDET" union all select * from qs36f."D.DHDT") d where d.qonrfv = nr and d.qrecfv = '' and d.qkodfv = ''
      order by 2;
    end if;
    a[9] := '00';
  end if;
  return array[rpad(a[1], 1), rpad(a[2], 7), rpad(a[3], 6), rpad(a[4], 10), rpad(a[5], 2), rpad(a[6], 10), rpad(a[7], 10), rpad(a[8], 30), a[9]];
end $$;
select pg_temp.sd_program('ixnera.dlp221r', 9, 'ixnera.sd_pakkseddel(a)'), pg_temp.sd_program('ixnera.dlp221cl', 9, 'ixnera.sd_pakkseddel(a)');

-- dlp220CL/dlp220R (batch invoicing): utskriftstype, kundenr, formularkode faktura, antall kopier, formularkode kopi, skriverid,
-- betalersnavn, returkode. "01" gives the stored settings; "06" stores them, and dlp220R also invoices each customer's open
-- orders (all customers', or the one given; orders with enkeltfakturakode "J" are left out) as one invoice per customer, answering
-- a row per invoice. Replies are fixed width.
create function ixnera.sd_bunt(a text[], fakturer boolean) returns text[] language plpgsql as $$
declare kode text := trim(a[8]); k record; fnr numeric;
begin
  if kode = '01' then
    a := coalesce((select verdier from ixnera.sd_oppsett where navn = 'DLP220'), array['', '', '', '', '', '', '']) || array[''];
  else
    insert into ixnera.sd_oppsett values ('DLP220', a[1:7]) on conflict (navn) do update set verdier = excluded.verdier;
  end if;
  if kode = '06' and fakturer then
    drop table if exists reply;
    create temp table reply (linje text);
    for k in select h.pknrfv, array_agg(h.ponrfv order by h.ponrfv) ordrer, sum(h.potofv) belop from qs36f."D.DHEAD" h
      where h.pkodfv = '' and h.penffv <> 'J' and (trim(a[2]) = '' or h.pknrfv = ixnera.dtp_nr(a[2])) group by h.pknrfv order by h.pknrfv loop
      fnr := ixnera.sd_fakturer(k.ordrer, null, null, 0, 0, '');
      insert into reply values ('Faktura ' || fnr || ' kunde ' || k.pknrfv || ' ordre ' || array_to_string(k.ordrer, ',') || ' netto ' || ixnera.sd_tall(k.belop));
    end loop;
  end if;
  return array[rpad(a[1], 1), rpad(a[2], 6), rpad(a[3], 10), rpad(a[4], 2), rpad(a[5], 10), rpad(a[6], 10), rpad(a[7], 30), '00'];
end $$;
select pg_temp.sd_program('ixnera.dlp220r', 8, 'ixnera.sd_bunt(a, true)'), pg_temp.sd_program('ixnera.dlp220cl', 8, 'ixnera.sd_bunt(a, false)');

-- dlp268CL: kundenr, delenummer, rabatt, pris, tekst, salgskanal, enhet, lagernr, programinfo, programdata, behandling "01",
-- returkode: the part's price and text from VARE and the user's store; returkode "00", or "51" for an unknown part. Fixed width.
create function ixnera.sd_delepris(a text[]) returns text[] language plpgsql as $$
begin
  a[12] := '51';
  a := coalesce((select a[1:3] || array[ixnera.sd_tall(v.vsprff), v.vtxtff] || a[6:11] || array['00'] from qs36f."D.VARE" v
    where v.vvnrff = upper(trim(a[2]))), a);
  a[8] := coalesce((select b.lagernr from ixnera.brukere b where b.brukerid = upper(current_user)), '');
  return array[rpad(a[1], 6), rpad(a[2], 20), rpad(a[3], 5), rpad(a[4], 11), rpad(a[5], 30), rpad(a[6], 2), rpad(a[7], 3), rpad(a[8], 2),
    rpad(a[9], 10), rpad(a[10], 10), a[11], a[12]];
end $$;
select pg_temp.sd_program('ixnera.dlp268cl', 12, 'ixnera.sd_delepris(a)');

-- dlp402R: stock intake between two dates, of the kinds flagged "X" (automatic, manual, adjusted, scrapped: types A, M, J, S),
-- of one make and/or up to five parts; a text row per intake.
create function ixnera.dlp402r(fra text, til text, auto text, manuell text, justert text, skrotet text, merke text, v1 text, v2 text,
  v3 text, v4 text, v5 text, kode text) returns table (linje text) language sql as $$
  select ixnera.sd_dato(i.dato) || ' ' || rpad(trim(i.varenr), 20) || rpad(coalesce(v.vtxtff, ''), 30) || i.type || lpad(ixnera.sd_tall(i.antall), 10)
  from ixnera.sd_lagerinngang i left join qs36f."D.VARE" v on v.vvnrff = i.varenr
  where i.dato between ixnera.sd_ymd(ixnera.dtp_dato(fra)) and ixnera.sd_ymd(ixnera.dtp_dato(til))
    and i.type = any(array[case when auto = 'X' then 'A' end, case when manuell = 'X' then 'M' end, case when justert = 'X' then 'J' end,
      case when skrotet = 'X' then 'S' end])
    and (trim(merke) = '' or v.vmrkff = trim(merke))
    and (trim(v1 || v2 || v3 || v4 || v5) = '' or trim(i.varenr) in (trim(v1), trim(v2), trim(v3), trim(v4), trim(v5)))
  order by i.dato, i.varenr $$;

-- ixnera_m.dlp263cl: starts the price update; the run is noted in the routine status.
create procedure ixnera_m.dlp263cl() language sql as $$
  delete from ixnera.rutinestatus where rutine = 'DLP263CL';
  insert into ixnera.rutinestatus (rutine, bibliotek, prefiks, tekst, datostartet, klokkenstartet, brukerid, status)
  select 'DLP263CL', lib_qs36f, prefix_qs36f, 'Prisoppdatering', current_date, localtime(0), upper(current_user), 'Startet' from ixnera.sysrec;
$$;
\o
