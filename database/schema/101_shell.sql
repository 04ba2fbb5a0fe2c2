-- The shell's backstage, searches and dialogs.
-- Connected users (026's dbuserinfo, the backstage's connected users): SQL Anywhere's sa_conn_info(), one row a
-- connection to this database, from PostgreSQL's own list of them.
create or replace function dba.sa_conn_info()
returns table (number integer, name varchar, userid varchar, nodeaddr varchar, lastreqtime timestamp)
language sql stable as $$
  select pid, application_name::varchar, usename::varchar, coalesce(host(client_addr), '')::varchar, state_change::timestamp
  from pg_stat_activity where datname = current_database() and usename is not null
$$;
-- The reports whose fields a document type's messages merge (006 SearchAndReplace, 019's merge fields dialog):
-- replacetype 1 = the report's fields, 2/3 = the report itself, 4 = a custom event.
create table if not exists dba.doctypereports (
  doctypecd varchar(30) not null,
  reportid varchar(128) not null,
  replacetype integer,
  obsolete integer default 0,
  primary key (doctypecd, reportid)
);
-- The date each operating company was first seen (026's licensing stamps it; its key hash reads it).
alter table dba.homecurrency add column if not exists created timestamp;
-- Campaign activities (100_detail.sql makes the table too, with the same columns; made here for the add-contacts job).
create table if not exists dba.campaignactivity (
  campaignactivityid integer primary key,
  campaignid integer,
  description varchar(255),
  activitytype varchar(30),
  startdate timestamp,
  enddate timestamp,
  statusflag varchar(1)
);
-- The contacts of a campaign activity (019 AddContactsToActivityAction, 026 campaignactivitycontact objects).
create table if not exists dba.campaignactivitycontact (
  campaignactivityid integer not null,
  contno integer not null,
  primary key (campaignactivityid, contno)
);
-- Adds a list's contacts to an activity: the XML holds one <DATA> row (at the XPath) per list row, with the contact
-- (contact_contno / contno) or the division (division_divno / divno, all its contacts); keep = 0 first removes
-- the activity's contacts. One row: the activity's number of contacts.
create or replace function dba.campaign_add_contacts_to_activity_xml(p_activityid integer, p_xml text, p_xpath text, p_keep integer)
returns table (contacts bigint) language plpgsql as $$
begin
  if p_keep = 0 then
    delete from dba.campaignactivitycontact where campaignactivityid = p_activityid;
  end if;
  insert into dba.campaignactivitycontact (campaignactivityid, contno)
  select distinct p_activityid, c.contno
    from unnest(xpath(p_xpath, p_xml::xml)) as d(row)
    join dba.contact c
      on c.contno::text = coalesce(trim((xpath('/*/contact_contno/text()|/*/contno/text()', d.row))[1]::text), '')
      or c.divno::text = coalesce(trim((xpath('/*/division_divno/text()|/*/divno/text()', d.row))[1]::text), '')
  on conflict do nothing;
  return query select count(*) from dba.campaignactivitycontact where campaignactivityid = p_activityid;
end $$;
-- Takes the activity's deleted contacts off it again; one row: the contacts left.
create or replace function dba.campaign_filter_contacts_on_activity(p_activityid integer)
returns table (contacts bigint) language plpgsql as $$
begin
  delete from dba.campaignactivitycontact a using dba.contact c
   where a.campaignactivityid = p_activityid and c.contno = a.contno and coalesce(c.statusflag, '') = 'D';
  return query select count(*) from dba.campaignactivitycontact where campaignactivityid = p_activityid;
end $$;
-- Ends the update of the activity's contacts; one row: their number.
create or replace function dba.campaign_update_campaign_activity_contacts(p_activityid integer)
returns table (contacts bigint) language sql as $$
  select count(*) from dba.campaignactivitycontact where campaignactivityid = p_activityid
$$;
