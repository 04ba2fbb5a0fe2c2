-- Access Dimensions stand-in (schema dbo) and the CRM's copies (schema zaccounts, per operating company) of its
-- ledger lookups: sales/purchase analysis codes, sales ledger terms, VAT statuses and lookup texts (024's SL
-- Analysis, PL Analysis, SL Terms, VAT Status and Sys Lookup Text items).
create table if not exists dbo.pl_analysis (
  pacode varchar(25) primary key,
  padescription varchar(60)
);
create table if not exists dbo.sl_terms (
  terms_code varchar(10) primary key,
  terms_description varchar(60),
  terms_days integer
);
create table if not exists dbo.sys_vat_status (
  vat_status_code varchar(10) primary key,
  vat_status_description varchar(60)
);
create table if not exists dbo.sys_lookup_text (
  txt_origin varchar(10) not null,
  txt_primary varchar(30) not null,
  txt_user_text varchar(255),
  primary key (txt_origin, txt_primary)
);
create schema if not exists zaccounts;
create table if not exists zaccounts.dimensions_sl_analysis (
  opco varchar(30) not null,
  customsort varchar(25) not null,
  code varchar(25),
  description varchar(60),
  type char(1),
  primary key (opco, customsort)
);
create table if not exists zaccounts.dimensions_pl_analysis (
  opco varchar(30) not null,
  customsort varchar(25) not null,
  code varchar(25),
  description varchar(60),
  primary key (opco, customsort)
);
create table if not exists zaccounts.dimensions_sl_terms (
  opco varchar(30) not null,
  code varchar(10) not null,
  description varchar(60),
  days integer,
  primary key (opco, code)
);
create table if not exists zaccounts.dimensions_vatstatus (
  opco varchar(30) not null,
  code varchar(10) not null,
  description varchar(60),
  primary key (opco, code)
);
create table if not exists zaccounts.dimensions_sys_lookup_text (
  opco varchar(30) not null,
  origin varchar(10) not null,
  primary_code varchar(30) not null,
  user_text varchar(255),
  primary key (opco, origin, primary_code)
);
