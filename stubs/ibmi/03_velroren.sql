-- Stand-in for the SMS queue of the IBM i: the message table DSIF001 and the program ixneRa.dtp239r.
create table if not exists dagvdta.dsif001 (fmnrfs numeric(9) not null default 0);
alter table dagvdta.dsif001 add column if not exists ftnrfs char(15) not null default '',
  add column if not exists feadfs char(60) not null default '',
  add column if not exists ftxtfs char(804) not null default '',
  add column if not exists fsd2fs char(8) not null default '', add column if not exists fsk2fs char(6) not null default '',
  add column if not exists fsd3fs char(8) not null default '', add column if not exists fsk3fs char(6) not null default '',
  add column if not exists fstsfs char(2) not null default '';

-- dtp239r(kode 97 send / 96 mass queue, mobnr, melding, dd/MM/yyyy, HH:mm:00, retur): queues the
-- message for a phone number with a text, planned date yyyymmdd and time hhmmss, status = kode, and
-- answers "00"; a blank or non-numeric number or a blank text is not queued and retur comes back as sent.
create or replace procedure ixnera.dtp239r(inout kode text, inout mobnr text, inout melding text,
  inout senddate text, inout sendkl text, inout retur text) language plpgsql as $$
begin
  if trim(mobnr) ~ '^\+?[0-9]{1,14}$' and trim(melding) <> '' then
    insert into dagvdta.dsif001 (fmnrfs, ftnrfs, ftxtfs, fsd2fs, fsk2fs, fstsfs)
    select coalesce(max(fmnrfs), 0) + 1, trim(mobnr), melding,
      to_char(to_date(senddate, 'DD/MM/YYYY'), 'YYYYMMDD'), replace(sendkl, ':', ''), kode
    from dagvdta.dsif001;
    retur := '00';
  end if;
end $$;
