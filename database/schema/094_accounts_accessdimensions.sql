-- Stand-in for the Access Dimensions accounts database (SQL Server, reached by 024 over ODBC): its dbo tables in
-- schema dbo of the CRM database. The import items' sources read them through the CRM connection, as the CRM
-- database's proxy tables of the accounts database did; the factories reach them through the operating company's
-- module connections.
create schema if not exists dbo;
-- Currencies: code, ISO code, name and decimal places.
create table if not exists dbo.sys_currency_rec (
  currec_symbol varchar(10) primary key,
  currec_iso_code varchar(3),
  currec_name varchar(60),
  currec_decimals integer default 2
);
-- The CRM side of the currency import: an Access currency no longer there is kept, marked obsolete.
alter table dba.fcurrency add column if not exists obsolete integer default 0;
-- VAT codes: code, description and rate (percent).
create table if not exists dbo.sys_vat_codes (
  vat_code varchar(10) primary key,
  vat_description varchar(60),
  vat_rate numeric(9,4)
);
