-- The dba schema of the CRM database, in its plainest form, for the PostgreSQL stand-in of SQL Anywhere.
-- Only the tables, procedures and functions that the suite's jobs read and write.
create schema if not exists dba authorization dba;
create schema if not exists sys authorization dba;
set search_path = dba, sys, public;

-- SQL Anywhere's one-row table
create table sys.dummy (dummy_col integer not null);
insert into sys.dummy values (0);

-- SQL Anywhere built-ins that PostgreSQL lacks under that name
create function dba.today() returns date language sql stable as 'select current_date';
create function dba.getdate() returns timestamp language sql stable as 'select localtimestamp';

-- DataWindow definitions, read by 006's DataStoreFactory.GetReportSyntaxFromDb when a library has none
create table dba.system_reportdefs (
  reportid varchar(128) primary key,
  reportdef text, reportdef2 text, reportdef3 text, reportdef4 text, reportdef5 text,
  reportdef6 text, reportdef7 text, reportdef8 text, reportdef9 text, reportdef10 text,
  reportdef11 text, reportdef12 text, reportdef13 text, reportdef14 text, reportdef15 text
);

-- Named extra connections and the accounts systems they belong to
create table dba.system_dbsystem (
  systemcode varchar(30) primary key,
  description varchar(128),
  extensionid varchar(128)
);
create table dba.system_dbconnections (
  connection_name varchar(128) primary key,
  parameters varchar(2000),
  dbsystem varchar(30) references dba.system_dbsystem (systemcode)
);
create table dba.system_moduleconnections (
  module varchar(60) not null,
  opco varchar(30) not null,
  connection_name varchar(128),
  primary key (module, opco)
);

-- System options (general and per operating company)
create table dba.options (
  "option" varchar(128) primary key,
  "value" varchar(2000)
);
create table dba.options_homecurrency (
  "option" varchar(128) not null,
  opco_code varchar(30) not null,
  "value" varchar(2000),
  primary key ("option", opco_code)
);

-- Key generator: dba.getnextprimary('table.column') hands out the next number of an increment and
-- returns 0 for a name that has no increment.
create table dba.system_increments (
  incrementname varchar(128) primary key,
  lastvalue integer not null default 0
);
create function dba.getnextprimary(incrementname varchar) returns integer language sql volatile as $$
  update dba.system_increments set lastvalue = lastvalue + 1
   where lower(system_increments.incrementname) = lower($1)
  returning lastvalue
$$;
