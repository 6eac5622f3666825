-- Stand-in for the IBM i's tables and programs behind the services area: dealer-service links, remarks, the consent key, code lists, the dealer login and part search, the tyre hotel, BKOD codes and postcodes.
set client_min_messages = warning;

-- Dealer-service (OAuth) link per user.
create table if not exists dsb_mazd.dsia002 (adusfs char(10) not null default '');
alter table dsb_mazd.dsia002 add column if not exists afhnfs char(10) not null default '',
  add column if not exists adiufs char(50) not null default '', add column if not exists adipfs varchar(2048) not null default '',
  add column if not exists adirfs varchar(2048) not null default '', add column if not exists acrdfs date,
  add column if not exists acrtfs time, add column if not exists aexafs numeric(9) not null default 0;

-- Remarks on a registration number, a customer number or both (dtp050r, dtp252r, dtp253cl).
create table if not exists ixnera.merknad (regnr char(10) not null default '', kundenr char(10) not null default '',
  sekvens char(3) not null default '', kunpaordre char(1) not null default '', tekst char(70) not null default '');

create or replace function ixnera.dtp050r(p_regnr text, p_kundenr text)
  returns table (regnr char(10), kundenr char(10), sekvens char(3), kunpaordre char(1), tekst char(70))
  language sql as $$
  select m.regnr, m.kundenr, m.sekvens, m.kunpaordre, m.tekst from ixnera.merknad m
  where (trim(p_regnr) <> '' and m.regnr = trim(p_regnr)) or (trim(p_kundenr) <> '' and m.kundenr = trim(p_kundenr))
  order by m.regnr, m.kundenr, m.sekvens $$;

-- Reply code: 81 remarks on both, 82 on the regnr, 83 on the customer, 51 none, 99 no key given.
create or replace procedure ixnera.dtp252r(inout p_regnr text, inout p_kundenr text, inout returkode text)
  language plpgsql as $$
declare r boolean; k boolean;
begin
  r := exists (select from ixnera.merknad where trim(p_regnr) <> '' and regnr = trim(p_regnr));
  k := exists (select from ixnera.merknad where trim(p_kundenr) <> '' and kundenr = trim(p_kundenr));
  returkode := case when trim(p_regnr) = '' and trim(p_kundenr) = '' then '99'
    when r and k then '81' when r then '82' when k then '83' else '51' end;
end $$;

-- returkode 22 adds (and hands back the new sequence), 21 changes text and display code, 23 deletes.
create or replace procedure ixnera.dtp253cl(inout p_regnr text, inout p_kundenr text, inout p_tekst text,
  inout p_kunpaordre text, inout p_sekvens text, inout returkode text) language plpgsql as $$
begin
  if returkode = '22' then
    select lpad((coalesce(max(sekvens::int), 0) + 1)::text, 3, '0') into p_sekvens from ixnera.merknad
      where regnr = coalesce(trim(p_regnr), '') and kundenr = coalesce(trim(p_kundenr), '');
    insert into ixnera.merknad values (coalesce(p_regnr, ''), coalesce(p_kundenr, ''), p_sekvens, coalesce(p_kunpaordre, ''), coalesce(p_tekst, ''));
  elsif returkode = '21' then
    update ixnera.merknad set tekst = coalesce(p_tekst, ''), kunpaordre = coalesce(p_kunpaordre, '')
      where regnr = coalesce(trim(p_regnr), '') and kundenr = coalesce(trim(p_kundenr), '') and sekvens = trim(p_sekvens);
  elsif returkode = '23' then
    delete from ixnera.merknad
      where regnr = coalesce(trim(p_regnr), '') and kundenr = coalesce(trim(p_kundenr), '') and sekvens = trim(p_sekvens);
  end if;
end $$;

-- dap209r: the key of an outside service, by its id.
create table if not exists ixnera.apinokkel (id char(20) not null default '', apikey char(100) not null default '');
create or replace procedure ixnera.dap209r(inout p_id text, inout p_apikey text, inout kode text) language plpgsql as $$
begin
  select apikey into p_apikey from ixnera.apinokkel where id = trim(p_id);
  p_apikey := coalesce(p_apikey, '');
end $$;

-- dtp015r: the service codes (dtp016r, a journal's job lines, is in 11_journal.sql beside dtp211cl).
create table if not exists ixnera.servicekode (kode char(3) not null default '', tekst char(40) not null default '');
create or replace function ixnera.dtp015r() returns table (kode char(3), tekst char(40)) language sql as $$
  select kode, tekst from ixnera.servicekode order by kode $$;

-- Dealer logins (the dealer-login IBM i's user profile is the one its connection string names) and
-- the parts they share.
create table if not exists devdata.forhid (forhid varchar(10) not null default '');
alter table devdata.forhid add column if not exists forhpwd varchar(10) not null default '';
do $$ begin
  if not exists (select from pg_roles where rolname = '<user>') then create role "<user>" login; end if;
end $$;
alter role "<user>" password '<password>';
grant usage on schema devdata to "<user>";
grant select on devdata.forhid to "<user>";
create table if not exists kimdata.forhid (forhid varchar(10) not null default '');
alter table kimdata.forhid add column if not exists forhtxt char(30) not null default '',
  add column if not exists forhadr char(40) not null default '', add column if not exists forheadr char(50) not null default '',
  add column if not exists forht01 char(15) not null default '';
create table if not exists kimdata.deledata (forhid varchar(10) not null default '');
alter table kimdata.deledata add column if not exists lvnrfv char(20) not null default '',
  add column if not exists vtxtff char(30) not null default '', add column if not exists vsprff numeric(11, 2) not null default 0,
  add column if not exists vmrkff char(3) not null default '', add column if not exists lbehfv numeric(7) not null default 0;

-- Tyre hotel.
create table if not exists lvsqldta.dekklagcx (dc_regnr char(10) not null default '');
create table if not exists lvsqldta.dekklaglo (do_type numeric(1) not null default 0, do_tekst char(30) not null default '');
create table if not exists lvsqldta.dekklager (dl_regnr char(10) not null default '');
alter table lvsqldta.dekklager add column if not exists dl_tosettm char(1) not null default '',
  add column if not exists dl_komment char(100) not null default '', add column if not exists dl_bestedv char(30) not null default '',
  add column if not exists dl_dekkin2 char(1) not null default '',
  add column if not exists dl_sd_dim char(20) not null default '', add column if not exists dl_sd_dim2 char(20) not null default '',
  add column if not exists dl_sd_mdy char(5) not null default '', add column if not exists dl_sd_mdyb char(5) not null default '',
  add column if not exists dl_sd_fel char(20) not null default '', add column if not exists dl_sd_fel2 char(20) not null default '',
  add column if not exists dl_sd_likc char(10) not null default '', add column if not exists dl_sd_lokr char(10) not null default '',
  add column if not exists dl_sd_lokh char(10) not null default '',
  add column if not exists dl_vd_dim char(20) not null default '', add column if not exists dl_vd_dim2 char(20) not null default '',
  add column if not exists dl_vd_mdy char(5) not null default '', add column if not exists dl_vd_mdyb char(5) not null default '',
  add column if not exists dl_vd_fel char(20) not null default '', add column if not exists dl_vd_fel2 char(20) not null default '',
  add column if not exists dl_vd_likc char(10) not null default '', add column if not exists dl_vd_lokr char(10) not null default '',
  add column if not exists dl_vd_lokh char(10) not null default '', add column if not exists dl_vd_pigf char(2) not null default '';

-- Code register and postcodes.
create table if not exists qs36f."D.BKOD" (xtypfb char(2) not null default '');
alter table qs36f."D.BKOD" add column if not exists xkeyfb char(15) not null default '',
  add column if not exists xtxtfb char(30) not null default '', add column if not exists xkodfb char(1) not null default '';
create table if not exists ixnera_f.postdb (pn_pnr char(4) not null default '');
alter table ixnera_f.postdb add column if not exists pn_pnavn char(30) not null default '';
