-- 011 Exchequer: the CRM's copies of Exchequer's job costing (schema zaccounts, read by the job import and the job
-- factory), and SQL Anywhere's catalogue view SYS.SYSCOLUMNS that the job factory reads column defaults from.
create schema if not exists zaccounts authorization dba;
create table if not exists zaccounts.exch_jc_job_type (
  opco_code varchar(30) not null,
  code varchar(10) not null,
  description varchar(60),
  primary key (opco_code, code)
);
create table if not exists zaccounts.exch_jc_job (
  opco_code varchar(30) not null,
  code varchar(10) not null,
  description varchar(60),
  parent_code varchar(10),
  alt_code varchar(30),
  contact varchar(60),
  manager varchar(60),
  completed integer default 0,
  start_date date,
  end_date date,
  revised_end_date date,
  type_code varchar(10),
  type varchar(10) default 'J',
  charge_type integer default 0,
  sor_number varchar(30),
  quoted_price integer,
  quotedcurr varchar(10),
  quotedcurrdec integer,
  qs_code varchar(30),
  status integer default 0,
  cost_centre varchar(10),
  sledger_code varchar(30),
  pledger_code varchar(30),
  udf1 varchar(60), udf2 varchar(60), udf3 varchar(60), udf4 varchar(60), udf5 varchar(60),
  udf6 varchar(60), udf7 varchar(60), udf8 varchar(60), udf9 varchar(60), udf10 varchar(60),
  cataloguecode varchar(30) default 'SYSTEM',
  statusflag varchar(1),
  primary key (opco_code, code)
);
create or replace view sys.syscolumns as
  select c.column_name::varchar as cname,
         case when c.is_nullable = 'YES' then 'Y' else 'N' end::varchar as nulls,
         regexp_replace(c.column_default, '::[a-z ]+$', '')::varchar as default_value,
         upper(c.table_schema)::varchar as creator,
         c.table_name::varchar as tname
  from information_schema.columns c;
-- The stock levels 011 imports per product and warehouse (StockByWarehouseImportItem) besides physical stock and sales
-- orders: free stock, stock on order, and the quantity decimals the quantities are scaled by.
alter table dba.stockbywarehouse add column if not exists freestock numeric(14,4);
alter table dba.stockbywarehouse add column if not exists onorder numeric(14,4);
alter table dba.stockbywarehouse add column if not exists qtydecimals integer;
-- What 011's product import brings from Exchequer's stock records besides the columns proditem has.
alter table dba.proditem add column if not exists binlocation varchar(30);
alter table dba.proditem add column if not exists costcentre varchar(10);
alter table dba.proditem add column if not exists department varchar(10);
alter table dba.proditem add column if not exists unitweight integer;
alter table dba.proditem add column if not exists unitweightdecimals integer;
alter table dba.proditem add column if not exists unitweightdesc varchar(10);
-- What 011's sales ledger import brings from Exchequer's customer accounts besides the columns sledger has.
alter table dba.sledger add column if not exists address5 varchar(128);
alter table dba.sledger add column if not exists lastinvoice date;
alter table dba.sledger add column if not exists lastreceipt date;
alter table dba.sledger add column if not exists invoiceto varchar(30);
alter table dba.sledger add column if not exists departmentcode varchar(10);
alter table dba.sledger add column if not exists costcentercode varchar(10);
alter table dba.sledger add column if not exists exch_glcode integer;
-- The sales ledger's extra (user defined) fields: one row a ledger, which the sales ledger import makes.
create table if not exists dba.sledger_xtra (
  opco varchar(30) not null,
  sledgerid varchar(30) not null,
  primary key (opco, sledgerid)
);
-- SQL Anywhere's SPACE(n) and HASH(s) (MD5 by default, 32 lower-case hex characters) as 011's items' generated reports
-- use them for their customsort key columns, as 000_core.sql gives today() and getdate().
create or replace function dba.space(n integer) returns text language sql immutable as $$ select repeat(' ', n) $$;
create or replace function dba.hash(s text) returns text language sql immutable as $$ select md5(s) $$;
-- The CRM's copies of Exchequer's cost centres, departments and general ledger codes (011's imports of them).
create table if not exists zaccounts.exch_cost_centre (
  opco_code varchar(30) not null,
  code varchar(10) not null,
  description varchar(60),
  obsolete integer default 0,
  cataloguecode varchar(30),
  primary key (opco_code, code)
);
create table if not exists zaccounts.exch_department (
  opco_code varchar(30) not null,
  code varchar(10) not null,
  description varchar(60),
  obsolete integer default 0,
  cataloguecode varchar(30),
  primary key (opco_code, code)
);
create table if not exists zaccounts.exch_general_ledger (
  opco varchar(30) not null,
  glcode integer not null,
  description varchar(60),
  gltype varchar(20),
  glparent integer,
  obsolete integer default 0,
  primary key (opco, glcode)
);
-- A product category's parent category, which 011's product category import brings from Exchequer's stock groups.
alter table dba.prodcatg add column if not exists parentcateg varchar(30);
-- What 011's purchase ledger import brings from Exchequer's supplier accounts besides the columns pledger has.
alter table dba.pledger add column if not exists balance bigint;
alter table dba.pledger add column if not exists lastinvoice date;
-- A VAT rate a country type (H home, U/R/N abroad) and transaction type (S standard, U ...) of a tax code, as the
-- accounting systems' VAT rate imports write them (011's: 4 x 2 rates of each of Exchequer's 25 VAT codes); rows with
-- none given are home, standard.
alter table dba.vatrate add column if not exists countrytype varchar(1) not null default 'H';
alter table dba.vatrate add column if not exists transactiontype varchar(1) not null default 'S';
alter table dba.vatrate drop constraint if exists vatrate_pkey;
alter table dba.vatrate add primary key (opco_code, countrytype, transactiontype, taxcode);
