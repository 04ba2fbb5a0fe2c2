-- Tables 006 (core006) reads: cache summary, XML API options, licensed modules, operating companies.
-- Cache hashes per section/item; CacheManager reloads a cached report when its md5hash changes.
create table dba.system_cache (
  sectionname varchar(60) not null,
  itemid varchar(128) not null,
  md5hash varchar(64),
  primary key (sectionname, itemid)
);
-- Options of the XML API (PsSystem.GetXmlApiOption)
create table dba.xmlapioptions (
  xmlapioption varchar(128) primary key,
  optionvalue varchar(2000)
);
-- Licensed modules: written by the licence code only (used = 1 when licensed); ships empty.
create table dba.modules (
  module varchar(60) primary key,
  used integer
);
-- Operating companies (PsSystem.GetOperatingCompanies, d_ddl_opco)
create table dba.homecurrency (
  opco_code varchar(30) primary key,
  opco_desc varchar(128)
);
-- Plug-ins per application, served by the OData API as SystemExtensions (006 Extensibility.ExtensionFactory)
create table dba.system_extensions (
  extensionid varchar(128) primary key,
  applicationname varchar(128) not null,
  initialisationobject varchar(255),
  description varchar(255),
  dictionarycode varchar(30),
  cacheid varchar(128),
  sequence integer default 0,
  obsolete integer default 0
);
-- Outgoing e-mail/SMS queue (006 Messaging); the message sender service sends the 'P' (pending) rows.
create table dba.system_messagequeue (
  itemid integer primary key,
  type varchar(10) not null,
  fromaddress varchar(255),
  fromname varchar(255),
  toaddresses text,
  ccaddresses text,
  bccaddresses text,
  subject varchar(255),
  stddocument varchar(30),
  bodycontent text,
  mergefieldsobjtype varchar(30),
  mergefieldsobjid varchar(30),
  documentid integer,
  sendattemptsremaining integer,
  statusflag char(1),
  priority integer,
  mergedata text
);
-- SQL Anywhere's catalog views that 006 reads (DataStoreFactory: a table's columns, defaults and key columns).
create view sys.systable as
  select c.oid::bigint as table_id, c.relname::varchar(128) as table_name, n.nspname::varchar(128) as creator
    from pg_class c join pg_namespace n on n.oid = c.relnamespace
   where c.relkind in ('r', 'v') and n.nspname in ('dba', 'zaccounts');
create view sys.syscolumn as
  select a.attrelid::bigint as table_id, a.attnum::integer as column_id, a.attname::varchar(128) as column_name,
         pg_get_expr(d.adbin, d.adrelid)::varchar(255) as "default",
         (case when exists (select 1 from pg_index i where i.indrelid = a.attrelid and i.indisprimary and a.attnum = any (i.indkey))
               then 'Y' else 'N' end)::char(1) as pkey
    from pg_attribute a left join pg_attrdef d on d.adrelid = a.attrelid and d.adnum = a.attnum
   where a.attnum > 0 and not a.attisdropped;
-- User and profile settings (006 AppProfile: d_cache_usersetting, system_setusersetting, system_getusersetting).
-- publisher or usercode '%' means: for all.
create table dba.system_usersettings (
  publisher varchar(128) not null,
  usercode varchar(128) not null,
  sectionname varchar(128) not null,
  settingname varchar(128) not null,
  settingvalue text,
  primary key (publisher, usercode, sectionname, settingname)
);
-- (A CALL of a procedure reaches PostgreSQL as "select * from ...", see database/SqlTranslation, so it is a function.)
create function dba.system_setusersetting(as_publisher varchar, as_usercode varchar, as_section varchar, as_setting varchar, as_value text)
  returns void language sql volatile as $$
  insert into dba.system_usersettings (publisher, usercode, sectionname, settingname, settingvalue) values ($1, $2, $3, $4, $5)
  on conflict (publisher, usercode, sectionname, settingname) do update set settingvalue = excluded.settingvalue
$$;
create function dba.system_getusersetting(as_publisher varchar, as_usercode varchar, as_section varchar, as_setting varchar)
  returns text language sql stable as $$
  select settingvalue from dba.system_usersettings
   where lower(sectionname) = lower($3) and lower(settingname) = lower($4)
     and (lower(publisher) = lower($1) or publisher = '%') and (lower(usercode) = lower($2) or usercode = '%')
   order by usercode = '%', publisher = '%' limit 1
$$;
-- Custom searches per object type (019's search screens, 006 resource d_cache_customsearch)
create table dba.system_customsearch (
  searchid integer primary key,
  objecttype varchar(30) not null,
  displayname varchar(128),
  reportid varchar(128),
  argumentsform varchar(128),
  querymode varchar(30),
  sequence integer default 0,
  "lock" char(1),
  dictionary varchar(30) default 'default'
);
-- CRM users (019's search screens read their dictionary through 006's d_cache_userlist; 019 NotifyDialog their e-mail)
create table if not exists dba."user" (
  usercode varchar(30) primary key,
  username varchar(128),
  emailaddr varchar(255),
  dictionary varchar(30) default 'default'
);
