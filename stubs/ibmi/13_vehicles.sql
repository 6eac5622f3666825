-- Stand-in for the IBM i's vehicle files (BKOD, BREG, BREGAU, BSLG, BLAG, BHHD, BHDT, AUTSYS*) and programs.
set client_min_messages = warning;
\o /dev/null
-- Adds the columns named in cols (space separated) of one type to a table, each NOT NULL with a blank/zero default.
create function pg_temp.vh_cols(tab text, typ text, cols text) returns void language plpgsql as $$
declare c text;
begin
  foreach c in array string_to_array(cols, ' ') loop
    execute format('alter table %s add column if not exists %I %s not null default %L', tab, c, typ,
      case when typ like 'numeric%' or typ like 'int%' then '0' else '' end);
  end loop;
end $$;

-- Code table: 'A' model, 'J' brand, 'AA' sellers, ...
create table if not exists qs36f."D.BKOD" (xtypfb char(2) not null default '');
select pg_temp.vh_cols('qs36f."D.BKOD"', 'char(15)', 'xkeyfb'), pg_temp.vh_cols('qs36f."D.BKOD"', 'char(30)', 'xtxtfb');

-- The local vehicle register and its copy from the national register (AutoSys).
create table if not exists qs36f."D.BREG" (bregfb char(10) not null default '');
create table if not exists qs36f."D.BREGAU" (bregfb char(10) not null default '');
select pg_temp.vh_cols(t, 'char(1)', 'bkodfb bbevfb'), pg_temp.vh_cols(t, 'char(2)', 'bathfb'), pg_temp.vh_cols(t, 'char(15)', 'bmrkfb bmkdfb bgarfb'),
  pg_temp.vh_cols(t, 'char(30)', 'bmbtfb'), pg_temp.vh_cols(t, 'char(20)', 'bchnfb bgumfb'),
  pg_temp.vh_cols(t, 'numeric(4,0)', 'bmarfb'), pg_temp.vh_cols(t, 'numeric(8,0)', 'bfrgfb'),
  pg_temp.vh_cols(t, 'char(3)', 'bfkufb'), pg_temp.vh_cols(t, 'char(2)', 'bbtpfb'), pg_temp.vh_cols(t, 'char(12)', 'btgkfb'),
  pg_temp.vh_cols(t, 'numeric(5,0)', 'bvktfb bvolfb')
from unnest(array['qs36f."D.BREG"', 'qs36f."D.BREGAU"']) t;
select pg_temp.vh_cols('qs36f."D.BREG"', 'char(3)', 'bfslfb'), pg_temp.vh_cols('qs36f."D.BREG"', 'numeric(3,0)', 'bslsfb bsssfb');

-- Sale records (solgt sekvens); dates are yyyymmdd numbers.
create table if not exists qs36f."D.BSLG" (sregfb char(10) not null default '');
select pg_temp.vh_cols('qs36f."D.BSLG"', 'numeric(3,0)', 'sseqfb sibsfb'),
  pg_temp.vh_cols('qs36f."D.BSLG"', 'numeric(8,0)', 'ssdtfb srgdfb slldfb skdtfb smdtfb sedtfb sndtfb ssfffb'),
  pg_temp.vh_cols('qs36f."D.BSLG"', 'char(1)', 'skodfb sexkfb sfkdfb sinbfb sskifb sftpfb'),
  pg_temp.vh_cols('qs36f."D.BSLG"', 'char(2)', 'skjkfb sbbkfb ssstfb'), pg_temp.vh_cols('qs36f."D.BSLG"', 'char(3)', 'ssasfb sfslfb'),
  pg_temp.vh_cols('qs36f."D.BSLG"', 'char(10)', 'sibnfb sktnfb sfknfb skfnfb skokfb sefnfb sfakfb sknnfb skrkfb skvlfb');

-- Stock periods (lager sekvens); dates are yyyymmdd numbers, lfpufb is yyyyww.
create table if not exists qs36f."D.BLAG" (lregfb char(10) not null default '');
select pg_temp.vh_cols('qs36f."D.BLAG"', 'numeric(3,0)', 'lseqfb'), pg_temp.vh_cols('qs36f."D.BLAG"', 'numeric(6,0)', 'lfpufb'),
  pg_temp.vh_cols('qs36f."D.BLAG"', 'numeric(8,0)', 'lbdifb lflifb lfidfb lidtfb ltdtfb lrtdfb lsmdfb ladtfb labdfb lpdtfb'),
  pg_temp.vh_cols('qs36f."D.BLAG"', 'numeric(11,2)', 'lfprfb linpfb linbfb lb01fb lb02fb lb03fb lb04fb lb05fb lb06fb lb07fb lb08fb lb09fb'),
  pg_temp.vh_cols('qs36f."D.BLAG"', 'char(1)', 'lkodfb lskifb'), pg_temp.vh_cols('qs36f."D.BLAG"', 'char(2)', 'llstfb lkkdfb'),
  pg_temp.vh_cols('qs36f."D.BLAG"', 'char(3)', 'laslfb lrasfb'), pg_temp.vh_cols('qs36f."D.BLAG"', 'char(15)', 'lbfifb lfnifb ltntfb llokfb lafnfb');

-- Invoice heads and lines, as the sale summary reads them.
create table if not exists qs36f."D.BHHD" (ponrfb numeric(7,0) not null default 0);
select pg_temp.vh_cols('qs36f."D.BHHD"', 'numeric(3,0)', 'pslsfb psssfb psqsfb psqtfb'),
  pg_temp.vh_cols('qs36f."D.BHHD"', 'numeric(8,0)', 'pfdtfb podtfb pffdfb'), pg_temp.vh_cols('qs36f."D.BHHD"', 'numeric(7,0)', 'pfnrfb phonfb'),
  pg_temp.vh_cols('qs36f."D.BHHD"', 'numeric(6,0)', 'pknrfb'), pg_temp.vh_cols('qs36f."D.BHHD"', 'char(10)', 'pregfb pibnfb prekfb ptlffb'),
  pg_temp.vh_cols('qs36f."D.BHHD"', 'numeric(11,2)', 'pb01fb pb02fb pb03fb pb04fb pb05fb pb06fb pb07fb pb08fb pb09fb pb10fb'),
  pg_temp.vh_cols('qs36f."D.BHHD"', 'char(3)', 'pkodfb ptypfb pvadfb psnrfb pmvafb psknfb pstsfb pslqfb pqutfb plnrfb pftpfb pbbkfb psstfb pbkdfb');
create table if not exists qs36f."D.BHDT" (qonrfb numeric(7,0) not null default 0);
select pg_temp.vh_cols('qs36f."D.BHDT"', 'numeric(3,0)', 'qseqfb qlinfb qaslfb'), pg_temp.vh_cols('qs36f."D.BHDT"', 'numeric(8,0)', 'qtrdfb'),
  pg_temp.vh_cols('qs36f."D.BHDT"', 'numeric(11,2)', 'qntofb qmvbfb qtotfb qgrlfb qorefb qfgrfb qantfb qbelfb qrabfb qlsmfb qntifb'),
  pg_temp.vh_cols('qs36f."D.BHDT"', 'char(30)', 'qtxtfb qtx2fb'), pg_temp.vh_cols('qs36f."D.BHDT"', 'char(15)', 'qvnrfb'),
  pg_temp.vh_cols('qs36f."D.BHDT"', 'char(3)', 'qkodfb qltpfb qrecfb qmvlfb qmvafb qvgrfb qskdfb qenhfb qsknfb qlnrfb qspkfb qsnrfb qdatfb');

-- AutoSys: model and brand registers, and the technical data per regnr (also read by the AUTOSYS user).
create table if not exists dagvdta.autmodreg (modid integer not null default 0, modmkod char(15) not null default '');
create table if not exists dagvdta.autsysmrk (mrkkod numeric(5,0) not null default 0, mrktxt char(30) not null default '',
  mrkmrk char(15) not null default '');
create table if not exists ixnera_f.autsystot (totreg char(10) not null default '');
select pg_temp.vh_cols('ixnera_f.autsystot', 'char(30)', 'totuni totamd totrfn totfrg totmrk totmrt totmbt totbtp tottbt totkgr totmyt totsvo '
  || 'totdsk totdst totlen totbre totsdf totsdb totsff totsfb totmlf totmlb totmhf totmhb totmif totmib totmsf totmsb tottvk totevk tottfl '
  || 'tottbl totvat totver totbim totbit totard totaka totakd tottvm tottvu tottle tottmb totmtl totvtv totymk totymt totspk totnpk totsrd '
  || 'totrmd totco2 toteun totspt totfpf totfpt tottgn toteuh totrka totmmr totgks totdba totomd totgun totdhj totvka totida');
select 'create role autosys login' where not exists (select from pg_roles where rolname = 'autosys') \gexec
alter role autosys password 'PASSWORD_PLACEHOLDER';
grant usage on schema ixnera_f to autosys;
grant select on ixnera_f.autsystot to autosys;

-- Service tables (dtp066r), service data per vehicle (dtp314r) and the runs of batch routines (dap002r).
create table if not exists ixnera.servicetabell (kode char(3) not null default '', navn char(30) not null default '');
create table if not exists ixnera.servicedata (regnr char(10) not null default '');
select pg_temp.vh_cols('ixnera.servicedata', 'char(30)', 'siste_kode_gj siste_tekst_gj siste_dato_gj siste_kode siste_tekst siste_dato '
  || 'neste_kode neste_tekst neste_dato servicetabell aarsakskode kmstand kmstand_dato beregnet_kmstand aarsservice_tekst aarsservice_dato');
create table if not exists ixnera.rutinestatus (rutine char(10) not null default '', bibliotek char(10) not null default '',
  prefiks char(1) not null default '', tekst char(50) not null default '', datostartet date, klokkenstartet time,
  datoferdig date, klokkenferdig time, brukerid char(10) not null default '', status varchar(20) not null default '');

-- Helpers: a number from text (blank is 0, a decimal comma is read), a date from text (dd/mm/yyyy, dd.mm.yyyy,
-- yyyymmdd or yyyy-mm-dd, else none), and one error flag a field ('D' date yyyymmdd,
-- 'N' number, other positions always blank), 'X' where the value is wrong.
create function ixnera.vh_num(v text) returns numeric language sql immutable as
  $$select coalesce(nullif(replace(trim(v), ',', '.'), '')::numeric, 0)$$;
create function ixnera.vh_dato(v text) returns date language plpgsql immutable as $$
begin
  v := trim(coalesce(v, ''));
  return case when v ~ '^\d{1,2}[./]\d{1,2}[./]\d{4}$' then to_date(translate(v, '.', '/'), 'DD/MM/YYYY')
    when v ~ '^\d{8}$' and v <> '00000000' then to_date(v, 'YYYYMMDD') when v ~ '^\d{4}-\d\d-\d\d' then to_date(left(v, 10), 'YYYY-MM-DD') end;
exception when others then return null;
end $$;
create function ixnera.vh_flagg(v text[], maske text) returns text language plpgsql immutable as $$
declare f text := ''; x text; m text;
begin
  for i in 1 .. length(maske) loop
    x := trim(coalesce(v[i], ''));
    m := substr(maske, i, 1);
    begin
      f := f || case when m = 'D' and x not in ('', '0') and (x !~ '^\d{8}$' or to_char(to_date(x, 'YYYYMMDD'), 'YYYYMMDD') <> x) then 'X'
                     when m in ('D', 'N') and x !~ '^-?\d*([.,]\d*)?$' then 'X' else ' ' end;
    exception when others then f := f || 'X';
    end;
  end loop;
  return f;
end $$;

-- dtp066r: the service tables, code and name.
create function ixnera.dtp066r() returns table(kode char(3), navn char(30)) language sql as
  $$select s.kode, s.navn from ixnera.servicetabell s order by s.kode$$;

-- dbp219r: copies the flagged fields ('J') of the national-register copy (rows kept, bbevfb '1') into BREG.
create procedure ixnera.dbp219r(inout mkd text, inout mbt text, inout chn text, inout mar text, inout frg text, inout fku text,
  inout mrk text, inout btp text, inout vkt text, inout tgk text, inout vol text, inout gum text, inout gar text, inout ath text,
  inout kode text) language sql as $$
  update qs36f."D.BREG" b set bmkdfb = case when mkd = 'J' then a.bmkdfb else b.bmkdfb end,
    bmbtfb = case when mbt = 'J' then a.bmbtfb else b.bmbtfb end, bchnfb = case when chn = 'J' then a.bchnfb else b.bchnfb end,
    bmarfb = case when mar = 'J' then a.bmarfb else b.bmarfb end, bfrgfb = case when frg = 'J' then a.bfrgfb else b.bfrgfb end,
    bfkufb = case when fku = 'J' then a.bfkufb else b.bfkufb end, bmrkfb = case when mrk = 'J' then a.bmrkfb else b.bmrkfb end,
    bbtpfb = case when btp = 'J' then a.bbtpfb else b.bbtpfb end, bvktfb = case when vkt = 'J' then a.bvktfb else b.bvktfb end,
    btgkfb = case when tgk = 'J' then a.btgkfb else b.btgkfb end, bvolfb = case when vol = 'J' then a.bvolfb else b.bvolfb end,
    bgumfb = case when gum = 'J' then a.bgumfb else b.bgumfb end, bgarfb = case when gar = 'J' then a.bgarfb else b.bgarfb end,
    bathfb = case when ath = 'J' then a.bathfb else b.bathfb end
  from qs36f."D.BREGAU" a where a.bregfb = b.bregfb and a.bbevfb = '1' and a.bkodfb <> 'U' and b.bkodfb <> 'U';
  select mkd, mbt, chn, mar, frg, fku, mrk, btp, vkt, tgk, vol, gum, gar, ath, '00';
$$;

-- dbp220r: runs the AutoSys data generation (routine DBP505R) for the system's data library; dap002r (07_crm.sql) reports the run.
create procedure ixnera.dbp220r(inout kode text) language sql as $$
  delete from ixnera.rutinestatus where rutine = 'DBP505R' and (bibliotek, prefiks) = (select lib_qs36f, prefix_qs36f from ixnera.sysrec);
  insert into ixnera.rutinestatus select 'DBP505R', lib_qs36f, prefix_qs36f, 'Generer AutoSys-data', current_date, localtime(0),
    current_date, localtime(0), upper(current_user), 'Fullført' from ixnera.sysrec;
  select '00';
$$;

-- dtp2081r: the AutoSys technical data of a regnr.
create function ixnera.dtp2081r(regnr text, kode text) returns setof ixnera_f.autsystot language sql as
  $$select * from ixnera_f.autsystot t where t.totreg = regnr$$;

-- dtp8013r: '21' stores the last and next PKK dates of a chassis number (dd/mm/yyyy; other text is no date) for dtp229cl.
create table if not exists ixnera.pkkdato (chassisnr char(20) primary key, sist date, neste date);
create procedure ixnera.dtp8013r(inout chassisnr text, inout sist text, inout neste text, inout kode text) language plpgsql as $$
begin
  if kode <> '21' then return; end if;
  insert into ixnera.pkkdato values (chassisnr, ixnera.vh_dato(sist), ixnera.vh_dato(neste))
    on conflict on constraint pkkdato_pkey do update set sist = excluded.sist, neste = excluded.neste;
  kode := '00';
end $$;

-- dtp314r: service history and next service of a regnr; returkode '00' when the vehicle has service data.
create procedure ixnera.dtp314r(inout regnr text, inout p2 text, inout p3 text, inout p4 text, inout p5 text, inout p6 text,
  inout p7 text, inout p8 text, inout p9 text, inout p10 text, inout p11 text, inout p12 text, inout p13 text, inout p14 text,
  inout p15 text, inout p16 text, inout p17 text, inout returkode text) language plpgsql as $$
declare r text := regnr; k text := returkode;
begin
  select rpad(s.regnr, 10), s.siste_kode_gj, s.siste_tekst_gj, s.siste_dato_gj, s.siste_kode, s.siste_tekst, s.siste_dato, s.neste_kode,
    s.neste_tekst, s.neste_dato, s.servicetabell, s.aarsakskode, s.kmstand, s.kmstand_dato, s.beregnet_kmstand, s.aarsservice_tekst,
    s.aarsservice_dato, '00'
  into regnr, p2, p3, p4, p5, p6, p7, p8, p9, p10, p11, p12, p13, p14, p15, p16, p17, returkode
  from ixnera.servicedata s where s.regnr = r;
  if not found then
    select r, '', '', '', '', '', '', '', '', '', '', '', '', '', '', '', '', k
    into regnr, p2, p3, p4, p5, p6, p7, p8, p9, p10, p11, p12, p13, p14, p15, p16, p17, returkode;
  end if;
end $$;

-- dbp202R: lays out a new regnr in the register; '00' when it was added, the code as sent when it was there already.
create procedure ixnera.dbp202r(inout regnr text, inout returkode text) language plpgsql as $$
begin
  if not exists (select from qs36f."D.BREG" b where b.bregfb = dbp202r.regnr) then
    insert into qs36f."D.BREG" (bregfb) values (dbp202r.regnr);
    returkode := '00';
  end if;
end $$;

-- dbp206R: '21' opens a new stock period (next sequence, the given status) for a registered car, '29' sets the status
-- of its current period. Hands back the current stock and sale sequences and '00'; an unknown regnr keeps the code sent.
create procedure ixnera.dbp206r(inout regnr text, inout status text, inout lagersekvens text, inout solgtsekvens text,
  inout returkode text) language plpgsql as $$
declare b record;
begin
  select * into b from qs36f."D.BREG" r where r.bregfb = dbp206r.regnr and r.bkodfb <> 'U';
  if not found or returkode not in ('21', '29') then return; end if;
  if returkode = '21' then
    b.bslsfb := (select coalesce(max(lseqfb), 0) + 1 from qs36f."D.BLAG" where lregfb = dbp206r.regnr);
    insert into qs36f."D.BLAG" (lregfb, lseqfb, lskifb, lidtfb) values (dbp206r.regnr, b.bslsfb, status, to_char(current_date, 'YYYYMMDD')::numeric);
    update qs36f."D.BREG" set bslsfb = b.bslsfb where bregfb = dbp206r.regnr;
  else
    update qs36f."D.BLAG" set lskifb = status where lregfb = dbp206r.regnr and lseqfb = b.bslsfb;
  end if;
  lagersekvens := b.bslsfb::text;
  solgtsekvens := b.bsssfb::text;
  returkode := '00';
end $$;

-- dbp205R: a sale record. '01' reads it ('00' when found); '21' checks the fields (28 flags, 'X' at a wrong date or number)
-- and saves the record when all are blank ('00'), else answers '99'. Other codes are handed back as sent.
create procedure ixnera.dbp205r(inout regnr text, inout sekvens text, inout p3 text, inout p4 text, inout p5 text, inout p6 text,
  inout p7 text, inout p8 text, inout p9 text, inout p10 text, inout p11 text, inout p12 text, inout p13 text, inout p14 text,
  inout p15 text, inout p16 text, inout p17 text, inout p18 text, inout p19 text, inout p20 text, inout p21 text, inout p22 text,
  inout p23 text, inout p24 text, inout p25 text, inout p26 text, inout p27 text, inout p28 text, inout p29 text, inout p30 text,
  inout returkode text, inout feilstatuskoder text) language plpgsql as $$
declare s numeric := ixnera.vh_num(sekvens);
begin
  if returkode = '01' then
    if not exists (select from qs36f."D.BSLG" x where x.sregfb = regnr and x.sseqfb = s) then return; end if;
    select x.ssasfb, x.ssdtfb, x.sibnfb, x.srgdfb, x.skjkfb, x.sbbkfb, x.sfslfb, x.slldfb, x.sexkfb, x.sfkdfb, x.sktnfb, x.skdtfb,
      x.sfknfb, x.skfnfb, x.smdtfb, x.skokfb, x.sefnfb, x.sedtfb, x.sfakfb, x.sknnfb, x.sndtfb, x.skrkfb, x.sinbfb, x.sskifb, x.ssfffb,
      x.skvlfb, x.sftpfb, x.ssstfb, '00'
    into p3, p4, p5, p6, p7, p8, p9, p10, p11, p12, p13, p14, p15, p16, p17, p18, p19, p20, p21, p22, p23, p24, p25, p26, p27, p28,
      p29, p30, returkode
    from qs36f."D.BSLG" x where x.sregfb = regnr and x.sseqfb = s;
  end if;
  if returkode <> '21' then return; end if;
  feilstatuskoder := ixnera.vh_flagg(array[p3, p4, p5, p6, p7, p8, p9, p10, p11, p12, p13, p14, p15, p16, p17, p18, p19, p20, p21,
    p22, p23, p24, p25, p26, p27, p28, p29, p30], ' D D   D   D  D  D  D   DN  ');
  if trim(feilstatuskoder) <> '' then returkode := '99'; return; end if;
  insert into qs36f."D.BSLG" (sregfb, sseqfb) select regnr, s
    where not exists (select from qs36f."D.BSLG" x where x.sregfb = regnr and x.sseqfb = s);
  update qs36f."D.BSLG" x set ssasfb = p3, ssdtfb = ixnera.vh_num(p4), sibnfb = p5, srgdfb = ixnera.vh_num(p6), skjkfb = p7,
    sbbkfb = p8, sfslfb = p9, slldfb = ixnera.vh_num(p10), sexkfb = p11, sfkdfb = p12, sktnfb = p13, skdtfb = ixnera.vh_num(p14),
    sfknfb = p15, skfnfb = p16, smdtfb = ixnera.vh_num(p17), skokfb = p18, sefnfb = p19, sedtfb = ixnera.vh_num(p20), sfakfb = p21,
    sknnfb = p22, sndtfb = ixnera.vh_num(p23), skrkfb = p24, sinbfb = p25, sskifb = p26, ssfffb = ixnera.vh_num(p27), skvlfb = p28,
    sftpfb = p29, ssstfb = p30
  where x.sregfb = regnr and x.sseqfb = s;
  returkode := '00';
end $$;

-- dbp204R: '01' reads a stock period ('00' when found); '21' saves one after checking its fields (22 flags, 'X' at a wrong
-- date or number; '99' and no save when any is set); other codes are handed back as sent. The production week comes as wwyyyy, as the readers show it,
-- and is stored as yyyyww.
create procedure ixnera.dbp204r(inout regnr text, inout sekvens text, inout p3 text, inout p4 text, inout p5 text, inout p6 text,
  inout p7 text, inout p8 text, inout p9 text, inout p10 text, inout p11 text, inout p12 text, inout p13 text, inout p14 text,
  inout p15 text, inout p16 text, inout p17 text, inout p18 text, inout p19 text, inout p20 text, inout p21 text, inout p22 text,
  inout p23 text, inout p24 text, inout p25 text, inout p26 text, inout p27 text, inout p28 text, inout p29 text, inout p30 text,
  inout p31 text, inout p32 text, inout p33 text, inout p34 text, inout p35 text, inout returkode text, inout feilstatuser text)
language plpgsql as $$
declare s numeric := ixnera.vh_num(sekvens);
begin
  if returkode = '01' and exists (select from qs36f."D.BLAG" x where x.lregfb = regnr and x.lseqfb = s) then
    select x.llstfb, x.laslfb, x.lbfifb, x.lbdifb, case when x.lfpufb > 0 then right(x.lfpufb::text, 2) || left(x.lfpufb::text, 4) else '' end,
      x.lflifb, x.lfnifb, x.lfidfb, x.lidtfb, x.ltdtfb, x.ltntfb, x.lrtdfb, x.lrasfb, x.lskifb, x.lkkdfb, x.llokfb, x.lfprfb, x.lsmdfb,
      x.ladtfb, x.lafnfb, x.labdfb, x.lpdtfb, x.linpfb, x.linbfb, x.lb01fb, x.lb02fb, x.lb03fb, x.lb04fb, x.lb05fb, x.lb06fb, x.lb07fb,
      x.lb08fb, x.lb09fb, '00'
    into p3, p4, p5, p6, p7, p8, p9, p10, p11, p12, p13, p14, p15, p16, p17, p18, p19, p20, p21, p22, p23, p24, p25, p26, p27, p28,
      p29, p30, p31, p32, p33, p34, p35, returkode
    from qs36f."D.BLAG" x where x.lregfb = regnr and x.lseqfb = s;
  end if;
  if returkode <> '21' then return; end if;
  feilstatuser := ixnera.vh_flagg(array[p3, p4, p5, p6, p7, p8, p9, p10, p11, p12, p13, p14, p15, p16, p17, p18, p19, p20, p21,
    p22, p23, p24], '   DND DDD D    NDD DD');
  if trim(feilstatuser) <> '' then returkode := '99'; return; end if;
  insert into qs36f."D.BLAG" (lregfb, lseqfb) select regnr, s
    where not exists (select from qs36f."D.BLAG" x where x.lregfb = regnr and x.lseqfb = s);
  update qs36f."D.BLAG" x set llstfb = p3, laslfb = p4, lbfifb = p5, lbdifb = ixnera.vh_num(p6),
    lfpufb = ixnera.vh_num(case when length(trim(p7)) = 6 then substr(trim(p7), 3, 4) || substr(trim(p7), 1, 2) end),
    lflifb = ixnera.vh_num(p8), lfnifb = p9, lfidfb = ixnera.vh_num(p10), lidtfb = ixnera.vh_num(p11), ltdtfb = ixnera.vh_num(p12),
    ltntfb = p13, lrtdfb = ixnera.vh_num(p14), lrasfb = p15, lskifb = p16, lkkdfb = p17, llokfb = p18, lfprfb = ixnera.vh_num(p19),
    lsmdfb = ixnera.vh_num(p20), ladtfb = ixnera.vh_num(p21), lafnfb = p22, labdfb = ixnera.vh_num(p23), lpdtfb = ixnera.vh_num(p24),
    linpfb = ixnera.vh_num(p25), linbfb = ixnera.vh_num(p26), lb01fb = ixnera.vh_num(p27), lb02fb = ixnera.vh_num(p28),
    lb03fb = ixnera.vh_num(p29), lb04fb = ixnera.vh_num(p30), lb05fb = ixnera.vh_num(p31), lb06fb = ixnera.vh_num(p32),
    lb07fb = ixnera.vh_num(p33), lb08fb = ixnera.vh_num(p34), lb09fb = ixnera.vh_num(p35)
  where x.lregfb = regnr and x.lseqfb = s;
  returkode := '00';
end $$;
\o
