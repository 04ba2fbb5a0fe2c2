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
