-- Stand-in for the IBM i programs of workshop orders part 2: service-order part lines and history, line objects, sub-orders, VAT transfer and waiting orders.
-- Builds on 09_workshop_orders.sql (the orders in GHEAD/GHHD and their lines in GDET/GHDT, as ixnera.ordre and
-- ordrelinje, and the wo_* helpers), which keeps the sub-order values and the lines' net price and product group too;
-- ixnera.mvaflytting (as in 20_workshop_invoicing.sql) keeps moved VAT.

create table if not exists ixnera.mvaflytting (fraordre numeric(7) primary key, tilordre numeric(7) not null,
  momsbelop numeric(11, 2) not null default 0);

-- Host tables: waiting orders.
create table if not exists dagvdta.dsio001 (odnrfs numeric(7) not null default 0);
alter table dagvdta.dsio001 add column if not exists ostsfs char(1) not null default '',
  add column if not exists oknrfs numeric(6) not null default 0, add column if not exists oseqfs numeric(5) not null default 0,
  add column if not exists otxtfs char(60) not null default '', add column if not exists oregfs char(10) not null default '',
  add column if not exists oon2fs numeric(7) not null default 0, add column if not exists ood1fs date not null default '0001-01-01',
  add column if not exists ook1fs time not null default '00:00';

-- An order's net sum and VAT (25 % on lines whose VAT code is not 0), as dtp292R counts them.
create or replace function ixnera.wo_sum(o numeric, out netto numeric, out mva numeric) language sql stable as $$
  select coalesce(sum(ixnera.wo_belop(l)), 0), round(coalesce(sum(ixnera.wo_belop(l)) filter (where l.mvakode <> '0'), 0) * 0.25, 2)
  from ixnera.ordrelinje l where l.ordrenr = o and l.tilbud = '' and l.slettet = '' $$;

-- dtp219CL with 18 slots (no delivered, back-ordered, order and rest codes, no program info/data): as the 24-slot one.
create or replace procedure ixnera.dtp219cl(inout ordrenr text, inout datalinjenr text, inout sekvensnr text,
  inout linjetype text, inout kunpaafaktura text, inout skaffekode text, inout delenummer text, inout antall text,
  inout rabatt text, inout pris text, inout deletekst text, inout salgskanal text, inout momskode text,
  inout enhetsbetegnelse text, inout lagernr text, inout tilbud text, inout behkode text, inout retkode text)
  language plpgsql as $$
declare a text; b text; c text; d text; e text; f text;
begin
  call ixnera.dtp219cl(ordrenr, datalinjenr, sekvensnr, linjetype, kunpaafaktura, skaffekode, delenummer, antall, a, b, c, d,
    rabatt, pris, deletekst, salgskanal, momskode, enhetsbetegnelse, lagernr, e, f, tilbud, behkode, retkode);
end $$;
-- dtp218CL with 10 slots (no opnr): as the 11-slot one, the line's opnr kept.
create or replace procedure ixnera.dtp218cl(inout ordrenr text, inout datalinjenr text, inout sekvensnr text,
  inout linjetype text, inout kunpaafaktura text, inout tekst text, inout erstatttxt text, inout tilbud text,
  inout behkode text, inout returkode text) language plpgsql as $$
declare o text;
begin
  call ixnera.dtp218cl(ordrenr, datalinjenr, sekvensnr, linjetype, kunpaafaktura, tekst, erstatttxt, tilbud, o, behkode, returkode);
end $$;

-- dtp0371r: an order's (tilbud A: an offer's) part lines: order, data line, sequence, part, text, amount, price, discount,
-- line sum, VAT code, skaffekode, unit, sales channel, store, seller, location, delivered, back-ordered, order code,
-- priority, stock, alternative part, available (the last three blank: no stock here), net price, product group,
-- kunpaafaktura, price after discount.
create or replace function ixnera.dtp0371r(o text, t text) returns table (ordrenr text, datalinjenr text, sekvensnr text,
  delenr text, tekst text, antall text, pris text, rabatt text, belop text, mvakode text, skaffekode text, enhet text,
  salgskanal text, lagernr text, selger text, lokasjon text, levert text, restnotert text, bestillingskode text,
  prioritet text, beholdning text, alternativtnr text, tilgjengelig text, nettopris text, varegruppe text,
  kunpaafaktura text, netpris text) language sql stable as $$
  select l.ordrenr::text, l.datalinjenr::text, l.sekvensnr::text, l.delenr, l.tekst, ixnera.wo_tall(l.antall),
    ixnera.wo_tall(l.pris), ixnera.wo_tall(l.rabatt), ixnera.wo_tall(ixnera.wo_belop(l)), l.mvakode, l.skaffekode, l.enhet,
    l.salgskanal, l.lagernr, coalesce(h.selgernr, ''), '', ixnera.wo_tall(l.antalllevert), ixnera.wo_tall(l.antallrestnotert),
    l.bestillingskode, l.deleprioritet, '', '', '', ixnera.wo_tall(l.nettopris), l.varegruppe, l.kunpaafaktura,
    ixnera.wo_tall(round(l.pris * (1 - l.rabatt / 100), 2))
  from ixnera.ordrelinje l left join ixnera.ordre h on h.ordrenr = l.ordrenr and l.tilbud = ''
  where l.ordrenr = ixnera.wo_nr($1) and l.tilbud = upper(trim(coalesce($2, ''))) and l.slettet = '' and l.delenr <> ''
  order by l.sekvensnr $$;

-- Invoice history of the invoiced orders: per order (newest invoice first) a "P" row, then its lines' text and type;
-- every row carries the head: date, invoice, km, type, total (VAT added, whole kroner), layout, order, payer, seller,
-- user code, operation codes, user, and the payer's and user's names.
create or replace function ixnera.wo_historikk(r text, f numeric, k numeric, hoder boolean)
  returns table (fakturadato text, fakturanr text, km text, fakturatype text, fakturasum text, layoutkode text,
  ordrenr text, tekst text, linjetype text, betaler text, selger text, brukerkode text, opkoder text, bruker text,
  betalernavn text, brukernavn text, regnr text) language sql stable as $$
  select ixnera.wo_dag(h.fakturadato), h.fakturanr::text, h.km, h.fakturatype, ixnera.wo_tall(round(s.netto + s.mva)),
    h.layout, h.ordrenr::text, x.tekst, x.linjetype, h.betaler::text, h.selgernr, h.brukerkode,
    coalesce((select string_agg(distinct l.opkode, ' ') from ixnera.ordrelinje l where l.ordrenr = h.ordrenr
              and l.tilbud = '' and l.slettet = '' and l.opkode <> ''), ''),
    h.kundenr::text, coalesce(b.rnvnfr::text, ''), coalesce(u.rnvnfr::text, ''), h.regnr
  from ixnera.ordre h cross join ixnera.wo_sum(h.ordrenr) s
    left join qs36f."D.RESK" b on b.rktofr = h.betaler left join qs36f."D.RESK" u on u.rktofr = h.kundenr
    cross join lateral (select '' tekst, 'P' linjetype, -1 n
                        union all
                        select l.tekst, l.linjetype, l.sekvensnr from ixnera.ordrelinje l
                        where l.ordrenr = h.ordrenr and l.tilbud = '' and l.slettet = '' and not $4) x
  where h.status = 'F' and ($1 is null or h.regnr = trim($1)) and ($2 is null or h.fakturanr = $2)
    and ($3 is null or $3 in (h.kundenr, h.betaler))
  order by h.fakturadato desc, h.fakturanr desc, x.n $$;
-- dtp033r: by regnr (kode 1 and 5; 2 the invoices without lines) or by invoice number (kode 3).
create or replace function ixnera.dtp033r(a text, kode text) returns table (fakturadato text, fakturanr text, km text,
  fakturatype text, fakturasum text, layoutkode text, ordrenr text, tekst text, linjetype text, betaler text, selger text,
  brukerkode text, opkoder text, bruker text, betalernavn text, brukernavn text) language sql stable as $$
  select h.fakturadato, h.fakturanr, h.km, h.fakturatype, h.fakturasum, h.layoutkode, h.ordrenr, h.tekst, h.linjetype,
    h.betaler, h.selger, h.brukerkode, h.opkoder, h.bruker, h.betalernavn, h.brukernavn
  from ixnera.wo_historikk(case when trim($2) = '3' then null else $1 end,
    case when trim($2) = '3' then ixnera.wo_nr($1) end, null, trim($2) = '2') h $$;
-- dtp076r: a customer's (user or payer) invoices; column 13 the regnr.
create or replace function ixnera.dtp076r(a text, kode text) returns table (fakturadato text, fakturanr text, km text,
  fakturatype text, fakturasum text, layoutkode text, ordrenr text, tekst text, linjetype text, betaler text, selger text,
  brukerkode text, opkoder text, regnr text, bruker text, brukernavn text, betalernavn text) language sql stable as $$
  select h.fakturadato, h.fakturanr, h.km, h.fakturatype, h.fakturasum, h.layoutkode, h.ordrenr, h.tekst, h.linjetype,
    h.betaler, h.selger, h.brukerkode, h.opkoder, h.regnr, h.bruker, h.brukernavn, h.betalernavn
  from ixnera.wo_historikk(null, null, ixnera.wo_nr($1), false) h $$;

-- dtp291R: a line's net price and product group, "01" read ("11" an offer's line), "21" write ("31" an offer's);
-- "00", or "51" when there is no such line (read: both blank).
create or replace procedure ixnera.dtp291r(inout ordrenr text, inout datalinjenr text, inout nettopris text,
  inout varegruppe text, inout returkode text) language plpgsql as $$
#variable_conflict use_variable
declare k text := trim(coalesce(returkode, '')); t text := case when k in ('11', '31') then 'A' else '' end;
  l ixnera.ordrelinje;
begin
  if k in ('21', '31') then
    update ixnera.ordrelinje x set nettopris = ixnera.wo_nr(nettopris), varegruppe = trim(coalesce(varegruppe, ''))
    where x.ordrenr = ixnera.wo_nr(ordrenr) and x.tilbud = t and x.datalinjenr = ixnera.wo_nr(datalinjenr) and x.slettet = ''
    returning * into l;
  else
    select * into l from ixnera.ordrelinje x where x.ordrenr = ixnera.wo_nr(ordrenr) and x.tilbud = t
      and x.datalinjenr = ixnera.wo_nr(datalinjenr) and x.slettet = '';
  end if;
  nettopris := case when l.ordrenr is null then '' else ixnera.wo_tall(l.nettopris) end; varegruppe := coalesce(l.varegruppe, '');
  returkode := case when l.ordrenr is null then '51' else '00' end;
end $$;

-- dtp236r: sub-orders. "01" reads the order's payer, regnr and invoice values, "22" makes a new sub-order of its main
-- order (the next free number of the same hundred) with the values sent (payer and regnr blank: the order's), the
-- order number coming back; "21" saves the values sent on the order. "00", or "51" when there is no such order.
create or replace procedure ixnera.dtp236r(inout ordrenr text, inout regnr text, inout betaler text, inout makspris text,
  inout egenandel text, inout fakturatype text, inout layout text, inout salgskanal text, inout momskode text,
  inout jobbtype text, inout avdeling text, inout brukerkode text, inout tillatkredittadvarsel text, inout retur text)
  language plpgsql as $$
#variable_conflict use_variable
declare k text := trim(coalesce(retur, '')); h ixnera.ordre; n numeric;
begin
  select * into h from ixnera.ordre x where x.ordrenr = ixnera.wo_nr(ordrenr);
  if not found then retur := '51'; return; end if;
  if k in ('21', '22') then
    n := h.ordrenr;
    if k = '22' then
      select max(x.ordrenr) + 1 into n from ixnera.ordre x where floor(x.ordrenr / 100) = floor(h.ordrenr / 100);
      insert into ixnera.ordre (ordrenr, kundenr, betaler, regnr, regnrbeskrivelse, selgernr, lagernr)
      values (n, h.kundenr, h.betaler, h.regnr, h.regnrbeskrivelse, h.selgernr, h.lagernr);
    end if;
    update ixnera.ordre x set regnr = coalesce(nullif(trim(regnr), ''), x.regnr),
      betaler = coalesce(nullif(ixnera.wo_nr(betaler), 0), x.betaler), makspris = trim(coalesce(makspris, '')),
      egenandel = trim(coalesce(egenandel, '')), fakturatype = trim(coalesce(fakturatype, '')),
      layout = trim(coalesce(layout, '')), salgskanal = trim(coalesce(salgskanal, '')), mvakode = trim(coalesce(momskode, '')),
      jobbtype = trim(coalesce(jobbtype, '')), avdeling = trim(coalesce(avdeling, '')),
      brukerkode = trim(coalesce(brukerkode, ''))
    where x.ordrenr = n returning * into h;
  end if;
  ordrenr := h.ordrenr; regnr := h.regnr; betaler := h.betaler; makspris := h.makspris; egenandel := h.egenandel;
  fakturatype := h.fakturatype; layout := h.layout; salgskanal := h.salgskanal; momskode := h.mvakode;
  jobbtype := h.jobbtype; avdeling := h.avdeling; brukerkode := h.brukerkode; retur := '00';
end $$;

-- dtp036r: the orders linked to an order (those of the same hundred, itself included): order and status.
create or replace function ixnera.dtp036r(o text) returns table (ordrenr text, fakturastatus text) language sql stable as $$
  select x.ordrenr::text, x.status from ixnera.ordre x where floor(x.ordrenr / 100) = floor(ixnera.wo_nr($1) / 100)
  order by x.ordrenr $$;

-- dtp235r: VAT moved from one order to another. "01" gives where the order's VAT was moved (to-order, amount, "F"), or
-- when not moved the order's VAT; "21" moves the amount sent (blank: the order's VAT) to the to-order ("53" when it
-- was moved before); "23" undoes a move ("51" when there is none). "51" when an order is not there.
create or replace procedure ixnera.dtp235r(inout ordrefra text, inout ordretil text, inout momsbelop text,
  inout overforingskode text, inout returkode text) language plpgsql as $$
#variable_conflict use_variable
declare k text := trim(coalesce(returkode, '')); f numeric := ixnera.wo_nr(ordrefra); m ixnera.mvaflytting;
begin
  if not exists (select from ixnera.ordre x where x.ordrenr = f)
     or (k = '21' and not exists (select from ixnera.ordre x where x.ordrenr = ixnera.wo_nr(ordretil) and x.ordrenr <> f)) then
    returkode := '51'; return;
  end if;
  select * into m from ixnera.mvaflytting x where x.fraordre = f;
  if k = '21' then
    if m.fraordre is not null then returkode := '53'; return; end if;
    insert into ixnera.mvaflytting values (f, ixnera.wo_nr(ordretil),
      case when trim(coalesce(momsbelop, '')) = '' then (ixnera.wo_sum(f)).mva else ixnera.wo_nr(momsbelop) end);
  elsif k = '23' then
    delete from ixnera.mvaflytting x where x.fraordre = f and x.tilordre = ixnera.wo_nr(ordretil);
    returkode := case when found then '00' else '51' end; return;
  elsif m.fraordre is not null then
    ordretil := m.tilordre; momsbelop := ixnera.wo_tall(m.momsbelop); overforingskode := 'F';
  else
    ordretil := ''; momsbelop := ixnera.wo_tall((ixnera.wo_sum(f)).mva); overforingskode := '';
  end if;
  returkode := '00';
end $$;
