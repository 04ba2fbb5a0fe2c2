-- Tables of 019 (WeldaVan.UI): the grid layouts users save (column widths, order, visibility, sort)
create table if not exists dba.system_dwlayout (
  dwname varchar(128) not null,
  actiontype varchar(30) not null,
  objectname varchar(128) not null,
  propertyname varchar(128) not null,
  propertyvalue varchar(2000),
  dictionary varchar(60) not null default 'default',
  usercode varchar(30) not null,
  context varchar(128) not null default '',
  primary key (dwname, actiontype, objectname, propertyname, dictionary, usercode, context)
);

-- Document types (templates of letters, e-mails and faxes) and their groups, offered by 019's DocumentTypeSelection
create table if not exists dba.doctypegroup (
  docgroupcd varchar(30) primary key,
  docgroupdesc varchar(128)
);
create table if not exists dba.doctype (
  doctypecd varchar(30) primary key,
  typedesc varchar(128),
  docgroupcd varchar(30) references dba.doctypegroup (docgroupcd),
  email smallint not null default 0,
  texttemplate smallint not null default 0
);

-- Record detail screens (019 CRM.Detail): quote columns the quote detail fills and saves
alter table dba.quotehdr add column if not exists leadno integer;
alter table dba.quotehdr add column if not exists probno integer;
alter table dba.quotehdr add column if not exists salesperson varchar(30);
alter table dba.quotehdr add column if not exists enquirysource varchar(30);
alter table dba.quotehdr add column if not exists enquirysourceother varchar(128);
alter table dba.quotehdr add column if not exists enquirysourceactivity varchar(128);
alter table dba.quotehdr add column if not exists enddate date;
alter table dba.quotehdr add column if not exists fcurr varchar(10);
alter table dba.quotehdr add column if not exists targetledger varchar(30);
alter table dba.quotehdr add column if not exists compoundoveralldiscount smallint default 0;
alter table dba.quotehdr add column if not exists overalldiscountpercent numeric(8,4) default 0;
alter table dba.quotehdr add column if not exists settlementdiscountpercent1 numeric(8,4) default 0;
alter table dba.quotehdr add column if not exists settlementdiscountpercent2 numeric(8,4) default 0;
alter table dba.quotehdr add column if not exists settlementdays1 integer default 0;
alter table dba.quotehdr add column if not exists settlementdays2 integer default 0;

-- User restrictions by account manager (006 XmlApi.UserRestriction; the detail screens' userrestriction_status):
-- 0 no access, 1 read only, 2 open and modify, 3 open, modify and create. dba.userrestriction holds the rules set
-- for a user and an account manager (a user, or '' / '_*_' for records without one); mv_userrestriction gives
-- every pair, 3 where no rule is set.
create table if not exists dba.userrestriction (
  usercode varchar(30) not null,
  acctmgr varchar(30) not null,
  companystatus smallint, divisionstatus smallint, contactstatus smallint, leadstatus smallint,
  problemstatus smallint, quotestatus smallint, documentstatus smallint,
  primary key (usercode, acctmgr)
);
create or replace view dba.mv_userrestriction as
  select u.usercode, m.acctmgr,
         coalesce(r.companystatus, 3) as companystatus, coalesce(r.divisionstatus, 3) as divisionstatus,
         coalesce(r.contactstatus, 3) as contactstatus, coalesce(r.leadstatus, 3) as leadstatus,
         coalesce(r.problemstatus, 3) as problemstatus, coalesce(r.quotestatus, 3) as quotestatus,
         coalesce(r.documentstatus, 3) as documentstatus
    from dba."user" u
    cross join (select usercode as acctmgr from dba."user" union select '' union select '_*_') m
    left join dba.userrestriction r on r.usercode = u.usercode and r.acctmgr = m.acctmgr;

-- The CRM's object types and their pictures (006 XmlApi.Ancestor, 028 detail pages)
create table if not exists dba.system_image (
  imageindex integer primary key,
  icon1616 varchar(255)
);
create table if not exists dba.system_object (
  objecttype varchar(30) primary key,
  tableowner varchar(30) not null default 'dba',
  tablename varchar(128),
  friendlyname varchar(60),
  explorerpicture integer references dba.system_image (imageindex),
  hierarchysequence integer
);

-- A record and the records above it (contact -> division -> company; quote, lead, problem -> contact),
-- the record first (sequence as_sequence, each parent one more), with the texts breadcrumbs show
-- (desc3 of a company or division is its account manager).
create or replace function dba.system_getobjecthierarchy(as_objecttype varchar, as_objectid varchar, ai_sequence integer, as_detailname varchar)
returns table (objecttype varchar, objectid varchar, opco varchar, sequence integer,
               title1 varchar, desc1 varchar, title2 varchar, desc2 varchar,
               title3 varchar, desc3 varchar, title4 varchar, desc4 varchar)
language plpgsql stable as $$
declare
  t varchar := lower(as_objecttype);
  id varchar := as_objectid;
  s integer := coalesce(ai_sequence, 0);
  parent_type varchar;
  parent_id varchar;
begin
  while t is not null and coalesce(id, '') <> '' loop
    parent_type := null;
    parent_id := null;
    if t = 'company' then
      return query select 'company'::varchar, c.compno::varchar, null::varchar, s,
        'Company'::varchar, c.compname::varchar, 'Type'::varchar, c.comptypecd::varchar,
        'Account Manager'::varchar, c.owner::varchar, null::varchar, null::varchar
        from dba.company c where c.compno::varchar = id;
    elsif t = 'division' then
      return query select 'division'::varchar, d.divno::varchar, d.opcompany::varchar, s,
        'Division'::varchar, d.divname::varchar, 'Company'::varchar, c.compname::varchar,
        'Account Manager'::varchar, c.owner::varchar, null::varchar, null::varchar
        from dba.division d left join dba.company c on c.compno = d.compno where d.divno::varchar = id;
      select 'company', d.compno::varchar into parent_type, parent_id from dba.division d where d.divno::varchar = id;
    elsif t in ('contact', 'contactb2c') then
      return query select 'contact'::varchar, ct.contno::varchar, null::varchar, s,
        'Contact'::varchar, trim(coalesce(ct.forename, '') || ' ' || coalesce(ct.surname, ''))::varchar,
        'Job Title'::varchar, ct.jobtitle::varchar, 'Email'::varchar, ct.email::varchar,
        null::varchar, null::varchar
        from dba.contact ct where ct.contno::varchar = id;
      select 'division', ct.divno::varchar into parent_type, parent_id from dba.contact ct where ct.contno::varchar = id;
    elsif t = 'quote' then
      return query select 'quote'::varchar, q.quoteno::varchar, q.opco_code::varchar, s,
        'Quote'::varchar, q.quoteno::varchar, 'Reference'::varchar, q.customerorderref::varchar,
        'Salesperson'::varchar, q.salesperson::varchar, null::varchar, null::varchar
        from dba.quotehdr q where q.quoteno::varchar = id;
      select 'contact', q.contno::varchar into parent_type, parent_id from dba.quotehdr q where q.quoteno::varchar = id;
    elsif t = 'lead' then
      return query select 'lead'::varchar, l.leadno::varchar, null::varchar, s,
        'Lead'::varchar, l.description::varchar, 'Status'::varchar, l.leadsttscd::varchar,
        null::varchar, null::varchar, null::varchar, null::varchar
        from dba.lead l where l.leadno::varchar = id;
      select 'contact', l.contno::varchar into parent_type, parent_id from dba.lead l where l.leadno::varchar = id;
    elsif t = 'problem' then
      return query select 'problem'::varchar, p.probno::varchar, null::varchar, s,
        'Problem'::varchar, p.description::varchar, 'Status'::varchar, p.probsttscd::varchar,
        null::varchar, null::varchar, null::varchar, null::varchar
        from dba.problem p where p.probno::varchar = id;
      select 'contact', p.contno::varchar into parent_type, parent_id from dba.problem p where p.probno::varchar = id;
    end if;
    t := parent_type;
    id := parent_id;
    s := s + 1;
  end loop;
end $$;

-- The tab items of a detail screen (019 BaseDetail): "<valid bits>-<records exist bits>", one bit per
-- tab of the frame program's detail window; this database defines no such tabs.
create or replace function dba.detail_tabitems(as_detailname varchar, ai_requesttype integer, as_objectid varchar)
returns varchar language sql stable as $$ select '-'::varchar $$;

-- A change to a table the CRM caches gives its cache section (dba.system_cache, 'datavalues' + the trigger's
-- argument) and the cache summary a new hash, so the CRM's cache manager (006) loads it anew.
create or replace function dba.system_cache_changed() returns trigger language plpgsql as $$
begin
  insert into dba.system_cache (sectionname, itemid, md5hash) values ('datavalues', tg_argv[0], md5(random()::text || clock_timestamp()::text))
    on conflict (sectionname, itemid) do update set md5hash = excluded.md5hash;
  update dba.system_cache set md5hash = md5(random()::text || clock_timestamp()::text)
   where sectionname = 'system_cache' and itemid = 'summary';
  return null;
end $$;
drop trigger if exists system_customsearch_cache on dba.system_customsearch;
create trigger system_customsearch_cache after insert or update or delete on dba.system_customsearch
  for each statement execute function dba.system_cache_changed('customsearch');

-- The infobase (019 InfobaseSearchDialog): problems kept as articles (infobase = 1) with their type, symptoms and
-- solution, and the articles found useful for a problem.
alter table dba.problem add column if not exists probtypecd varchar(30);
alter table dba.problem add column if not exists symptoms text;
alter table dba.problem add column if not exists solution text;
alter table dba.problem add column if not exists infobase smallint not null default 0;
create table if not exists dba.probtype (
  probtypecd varchar(30) primary key,
  typedesc varchar(128)
);
create table if not exists dba.infobase_seealso (
  probno integer not null,
  infobaseno integer not null,
  entrydate date,
  enteredby varchar(30),
  primary key (probno, infobaseno)
);
