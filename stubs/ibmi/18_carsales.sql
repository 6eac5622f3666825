-- Stand-in for the IBM i's car-sales stock and sold-car files, the sold-car statistics library, the supplier register and the programs dbp201R and dtp018R.
set client_min_messages = warning;
\o /dev/null

-- The vehicle register's columns that the stock lists and the master-data program read (types as in the vehicles' part 2).
select pg_temp.vh_cols('qs36f."D.BREG"', 'numeric(6,0)', 'benrfb bdnrfb bbnrfb bcnrfb'),
  pg_temp.vh_cols('qs36f."D.BREG"', 'numeric(7,0)', 'bkmsfb'), pg_temp.vh_cols('qs36f."D.BREG"', 'numeric(8,0)', 'bsvbfb bavufb bldufb'),
  pg_temp.vh_cols('qs36f."D.BREG"', 'numeric(11,2)', 'bgkvfb bpkofb bpkufb'),
  pg_temp.vh_cols('qs36f."D.BREG"', 'char(1)', 'bbkdfb bsakfb bklbfb bskdfb'), pg_temp.vh_cols('qs36f."D.BREG"', 'char(2)', 'bklkfb bvkdfb'),
  pg_temp.vh_cols('qs36f."D.BREG"', 'char(3)', 'bfkifb bkvtfb bklsfb bbk1fb bbk2fb bbk3fb bbk4fb bbk5fb'),
  pg_temp.vh_cols('qs36f."D.BREG"', 'char(10)', 'bnnrfb binrfb'), pg_temp.vh_cols('qs36f."D.BREG"', 'char(15)', 'bmk2fb'),
  pg_temp.vh_cols('qs36f."D.BREG"', 'char(20)', 'bmnrfb'), pg_temp.vh_cols('qs36f."D.BREG"', 'char(30)', 'befifb bmb2fb');
select pg_temp.vh_cols('qs36f."D.BKOD"', 'char(1)', 'xkodfb');
-- Notes on a vehicle (counted by dbp201R).
create table if not exists qs36f."D.BMRK" (mregfb char(10) not null default '');
select pg_temp.vh_cols('qs36f."D.BMRK"', 'char(1)', 'mkodfb'), pg_temp.vh_cols('qs36f."D.BMRK"', 'numeric(3,0)', 'mseqfb'),
  pg_temp.vh_cols('qs36f."D.BMRK"', 'char(60)', 'manmfb');
-- Car-sales order heads and lines not yet invoiced (same layout as BHHD/BHDT).
create table if not exists qs36f."D.BHEAD" (ponrfb numeric(7,0) not null default 0);
select pg_temp.vh_cols('qs36f."D.BHEAD"', 'numeric(3,0)', 'psqtfb'), pg_temp.vh_cols('qs36f."D.BHEAD"', 'numeric(8,0)', 'podtfb pffdfb'),
  pg_temp.vh_cols('qs36f."D.BHEAD"', 'numeric(6,0)', 'pknrfb'), pg_temp.vh_cols('qs36f."D.BHEAD"', 'char(10)', 'pregfb pibnfb'),
  pg_temp.vh_cols('qs36f."D.BHEAD"', 'char(1)', 'ptypfb'), pg_temp.vh_cols('qs36f."D.BHEAD"', 'char(2)', 'pftpfb'),
  pg_temp.vh_cols('qs36f."D.BHEAD"', 'char(3)', 'pkodfb psnrfb psknfb pstsfb psstfb pbkdfb');
create table if not exists qs36f."D.BDET" (qonrfb numeric(7,0) not null default 0);
select pg_temp.vh_cols('qs36f."D.BDET"', 'numeric(3,0)', 'qseqfb'), pg_temp.vh_cols('qs36f."D.BDET"', 'numeric(11,2)', 'qtotfb');
-- The accounts' customer extension (Z): e-mail text, zseqfr 1 the first.
create table if not exists qs36f."R01.Z" (zktofr numeric(6,0) not null default 0, zseqfr numeric(3,0) not null default 0,
  ztxtfr char(60) not null default '');
-- The supplier register.
create table if not exists qs36f."D.RESKL" (rktofrl numeric(6,0) not null default 0);
select pg_temp.vh_cols('qs36f."D.RESKL"', 'char(30)', 'rnvnfrl radrfrl rad2frl'), pg_temp.vh_cols('qs36f."D.RESKL"', 'char(25)', 'rpadfrl'),
  pg_temp.vh_cols('qs36f."D.RESKL"', 'char(15)', 'rtlffrl rtl2frl rtl3frl rtl4frl rfaxfrl'),
  pg_temp.vh_cols('qs36f."D.RESKL"', 'char(60)', 'readfrl'), pg_temp.vh_cols('qs36f."D.RESKL"', 'char(1)', 'rkodfrl');
-- The sold-car statistics library (SQL tables, read untrimmed): cars, car invoices and customers.
create table if not exists bilsalg.biler2 (bregfs varchar(10) not null default '');
select pg_temp.vh_cols('bilsalg.biler2', 'varchar(30)', 'merke modellnavn bmrkfs bmdkfs bmdtfs');
create table if not exists bilsalg.bilfakt (pregfb varchar(10) not null default '', pknrfb numeric(6,0) not null default 0,
  ptypfb varchar(1) not null default '');
create table if not exists bilsalg.kunder (rktofr numeric(6,0) not null default 0);
select pg_temp.vh_cols('bilsalg.kunder', 'varchar(60)', 'rnvnfr rad1fr rpnrfr rpstfr rtl3fr ztxtfr');

-- DB2 compares a number with a character column by the number the characters hold (RKTOFR=SFAKFB, PFNRFB=SEFNFB, SEFNFB > 0);
-- characters that hold no number match nothing.
create or replace function public.db2_tall(bpchar) returns numeric language sql immutable as
  $$select case when trim($1) ~ '^-?\d+(\.\d*)?$' then trim($1)::numeric end$$;
create or replace function public.db2_num_eq(numeric, bpchar) returns boolean language sql immutable as 'select $1 = public.db2_tall($2)';
create or replace function public.db2_num_eq(bpchar, numeric) returns boolean language sql immutable as 'select public.db2_tall($1) = $2';
create or replace function public.db2_num_gt(bpchar, numeric) returns boolean language sql immutable as 'select public.db2_tall($1) > $2';
select format('create operator public.%s (leftarg = %s, rightarg = %s, function = public.%s)', o, l, r, f)
from (values ('=', 'numeric', 'bpchar', 'db2_num_eq'), ('=', 'bpchar', 'numeric', 'db2_num_eq'), ('>', 'bpchar', 'numeric', 'db2_num_gt')) x(o, l, r, f)
where not exists (select from pg_operator where oprname = o and oprleft = l::regtype and oprright = r::regtype) \gexec

-- dbp201R: a car's stock status: regnr, bilstatus, lagersekvens, solgtsekvens, number of notes, number of control codes
-- (handed back: nothing here keeps them), returkode. '00' for a registered car, else the code as sent.
create procedure ixnera.dbp201r(inout regnr text, inout bilstatus text, inout lagersekvens text, inout solgtsekvens text,
  inout antallanmerkninger text, inout antallstyrskoder text, inout returkode text) language plpgsql as $$
declare b record;
begin
  select x.*, (select count(*) from qs36f."D.BMRK" m where m.mregfb = x.bregfb and m.mkodfb <> 'U') anm into b
  from qs36f."D.BREG" x where x.bregfb = dbp201r.regnr and x.bkodfb <> 'U';
  if not found then return; end if;
  select b.bskdfb, b.bslsfb, b.bsssfb, b.anm, '00' into bilstatus, lagersekvens, solgtsekvens, antallanmerkninger, returkode;
end $$;

-- dbp2031R and dbp203R ('01' reads a car's master data) are in 14_vehicles.sql.

-- dtp018R: the printout of a workshop order (ordrenr, visAlleLinjer), one text line a row: head, lines (operations marked
-- '*Operasjon') and, unless visAlleLinjer is 'N', each line's registered time under its marker line. No rows for an
-- unknown order.
create function ixnera.dtp018r(ordrenr text, visallelinjer text) returns table(linje text) language plpgsql stable as $$
declare o record; l record; t record; strek text := repeat('-', 50);
begin
  select x.*, coalesce(r.rnvnfr, '') navn into o from ixnera.ordre x left join qs36f."D.RESK" r on r.rktofr = x.kundenr
  where x.ordrenr = ixnera.wo_nr(dtp018r.ordrenr);
  if not found then return; end if;
  return query values ('Arbeidsordre ' || o.ordrenr), ('Kunde: ' || o.kundenr || ' ' || trim(o.navn)),
    ('Regnr: ' || o.regnr || ' ' || o.regnrbeskrivelse), (''), (o.beskrivelse), (''), (strek);
  for l in select * from ixnera.ordrelinje x where x.ordrenr = o.ordrenr and x.tilbud = '' and x.slettet = ''
           order by x.sekvensnr, x.datalinjenr loop
    if l.opkode <> '' then linje := '  *Operasjon'; return next; end if;
    linje := rpad(l.tekst, 40) || case when l.linjetype like 'T%' then ''
      else ixnera.wo_tall(l.antall) || ' x ' || ixnera.wo_tall(l.pris) end;
    return next;
    if coalesce(visallelinjer, '') <> 'N' and exists (select from ixnera.tidlinje x where x.ordrenr = o.ordrenr and x.datalinjenr = l.datalinjenr) then
      linje := '  Tid fra tidregistrering..: QTID'; return next;
      for t in select * from ixnera.tidlinje x where x.ordrenr = o.ordrenr and x.datalinjenr = l.datalinjenr order by x.sekvensnr loop
        linje := '  ' || t.mekanikernr || ' ' || ixnera.wo_tall(t.timer_effektiv) || ' t'; return next;
      end loop;
    end if;
  end loop;
  return query values (strek), ('');
end $$;

-- dap207r (the KID of a car invoice) is in 17_salesdesk.sql.
\o
