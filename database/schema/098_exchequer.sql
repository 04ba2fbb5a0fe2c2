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
-- The CRM's copies of Exchequer's job analysis codes and the catalogue of its job types (011's job costing imports).
alter table zaccounts.exch_jc_job_type add column if not exists cataloguecode varchar(30);
create table if not exists zaccounts.exch_jc_analysis (
  opco_code varchar(30) not null,
  code varchar(10) not null,
  description varchar(60),
  type integer,
  line_type integer,
  pnl_ledger_code integer,
  wip_ledger_code integer,
  cataloguecode varchar(30),
  primary key (opco_code, code)
);
-- The CRM's copy of Exchequer's stock price bands (011's StockPriceBandsImportItem): a product's price in band A..H.
create table if not exists zaccounts.exch_sp_priceband (
  opco_code varchar(30) not null,
  prodref varchar(30) not null,
  band varchar(1) not null,
  currencycode varchar(10),
  price numeric(18,4),
  primary key (opco_code, prodref, band)
);
-- The CRM's copies of Exchequer's quantity breaks of stock items and special prices of customer accounts (011's
-- StockQuantityBreakImportItem and AccountDiscountImportItem): a break from a start date and quantity, its type (a new
-- price of a band, a band discount percentage, a mark-up or a value off) and currency.
create table if not exists zaccounts.exch_sp_stockqtybreak (
  opco_code varchar(30) not null,
  stockcode varchar(30) not null,
  startdate date not null,
  enddate date,
  startqty numeric(30,6) not null,
  endqty numeric(30,6),
  currencycode varchar(10),
  discountpercent numeric(18,4),
  discountvalue numeric(18,4),
  upliftpercent numeric(18,4),
  price numeric(18,4),
  priceband varchar(1),
  typecode integer,
  useeffectivedates integer,
  primary key (opco_code, stockcode, startdate, startqty)
);
create table if not exists zaccounts.exch_sp_accountdiscount (
  opco_code varchar(30) not null,
  sledgerid varchar(30) not null,
  stockcode varchar(30) not null,
  startdate date not null,
  enddate date,
  startqty numeric(30,6) not null,
  endqty numeric(30,6),
  currencycode varchar(10) not null,
  consolidated integer not null,
  discountpercent numeric(18,4),
  discountvalue numeric(18,4),
  upliftpercent numeric(18,4),
  price numeric(18,4),
  priceband varchar(1),
  typecode integer,
  useeffectivedates integer,
  primary key (opco_code, sledgerid, stockcode, currencycode, consolidated, startdate, startqty)
);
-- What 011's sales order header import brings from Exchequer's sales orders besides the columns salesorder_header has.
alter table dba.salesorder_header add column if not exists accountsid varchar(30);
alter table dba.salesorder_header add column if not exists customerref varchar(60);
alter table dba.salesorder_header add column if not exists currencycode varchar(10);
alter table dba.salesorder_header add column if not exists grossvalue numeric(14,2);
alter table dba.salesorder_header add column if not exists basenetvalue numeric(14,2);
alter table dba.salesorder_header add column if not exists basetaxvalue numeric(14,2);
alter table dba.salesorder_header add column if not exists basegrossvalue numeric(14,2);
alter table dba.salesorder_header add column if not exists platform varchar(30);
-- When an invoice imported from Exchequer is due to be paid (011's PaymentsImportItem: due date and paid flag).
alter table dba.salestrans add column if not exists paydue date;
-- Which Exchequer record field (acccolumnname, e.g. acUserDef1) fills which CRM column (crmtablename.crmcolumnname)
-- in 011's user-defined field imports, per operating company and schedule (0: any schedule); lookuplist prefixes the
-- value with a lookup list's code.
create table if not exists dba.int_udfmapping (
  opco varchar(30) not null,
  scheduleid integer not null default 0,
  crmtablename varchar(128) not null,
  crmcolumnname varchar(128) not null,
  acccolumnname varchar(128) not null,
  lookuplist varchar(30),
  primary key (opco, scheduleid, crmtablename, crmcolumnname)
);
-- What 011's sales invoice import brings from Exchequer's posted invoices' lines besides the columns salestrans has.
-- inv_document holds the document's number (SIN0000001), as 011's and 002's imports write it.
alter table dba.salestrans alter column inv_document type varchar(20);
alter table dba.salestrans add column if not exists quoteref varchar(30);
alter table dba.salestrans add column if not exists deliveryref varchar(20);
alter table dba.salestrans add column if not exists glcode integer;
alter table dba.salestrans add column if not exists departmentcode varchar(10);
alter table dba.salestrans add column if not exists qtyfactor integer;
alter table dba.salestrans add column if not exists costdecimals integer;
alter table dba.salestrans add column if not exists warehousecode varchar(30);
alter table dba.salestrans add column if not exists basecurrdecimals integer;
alter table dba.salestrans add column if not exists inv_duedate date;
alter table dba.salestrans add column if not exists inv_expiredate date;
alter table dba.salestrans add column if not exists inv_contract varchar(60);
alter table dba.salestrans add column if not exists proformaref varchar(30);
alter table dba.salestrans add column if not exists deliverydate date;
alter table dba.salestrans add column if not exists job_code varchar(30);
alter table dba.salestrans add column if not exists shuser2 varchar(60);
alter table dba.salestrans add column if not exists shuser3 varchar(60);
alter table dba.salestrans add column if not exists shuser4 varchar(60);
-- What 011's product supplier import brings from Exchequer's alternative stock codes (a supplier's code, description,
-- reorder price in its currency and reorder quantity) besides the columns proditemsupplier has.
alter table dba.proditemsupplier add column if not exists supdesc varchar(60);
alter table dba.proditemsupplier add column if not exists supfcurrcode varchar(10);
alter table dba.proditemsupplier add column if not exists supcost bigint;
alter table dba.proditemsupplier add column if not exists costdecimals integer;
alter table dba.proditemsupplier add column if not exists supecqty numeric(14,4);
-- What 011's purchase order import brings from Exchequer's outstanding purchase orders, deliveries and invoices (one row
-- a line; values in pence) besides the columns purchaseorder has (orderno, pledgerid and description take its order
-- number, supplier and line description).
alter table dba.purchaseorder add column if not exists inv_document varchar(20);
alter table dba.purchaseorder add column if not exists invoiceno varchar(20);
alter table dba.purchaseorder add column if not exists inv_ledger varchar(30);
alter table dba.purchaseorder add column if not exists transactiontype varchar(1);
alter table dba.purchaseorder add column if not exists inv_price bigint;
alter table dba.purchaseorder add column if not exists pricedecimals integer;
alter table dba.purchaseorder add column if not exists qtytype varchar(1);
alter table dba.purchaseorder add column if not exists qtyfactor integer;
alter table dba.purchaseorder add column if not exists glcode integer;
alter table dba.purchaseorder add column if not exists departmentcode varchar(10);
alter table dba.purchaseorder add column if not exists currcode varchar(10);
alter table dba.purchaseorder add column if not exists currdecimals integer;
alter table dba.purchaseorder add column if not exists basecurrdecimals integer;
alter table dba.purchaseorder add column if not exists inv_linevalue bigint;
alter table dba.purchaseorder add column if not exists valuegross bigint;
alter table dba.purchaseorder add column if not exists basevalue bigint;
alter table dba.purchaseorder add column if not exists basevaluegross bigint;
alter table dba.purchaseorder add column if not exists quoteref varchar(30);
alter table dba.purchaseorder add column if not exists deliveryref varchar(20);
alter table dba.purchaseorder add column if not exists analysis1 varchar(30);
alter table dba.purchaseorder add column if not exists job_code varchar(30);
alter table dba.purchaseorder add column if not exists phuser1 varchar(60);
alter table dba.purchaseorder add column if not exists phuser2 varchar(60);
alter table dba.purchaseorder add column if not exists phuser3 varchar(60);
alter table dba.purchaseorder add column if not exists phuser4 varchar(60);
-- 011's sales order import updates the CRM's sales transaction lines by their document (SOR/SDN/SIN) and line, with
-- what kind of document the line is now (D delivered, U invoiced).
alter table dba.salestrans add column if not exists transactiontype varchar(1);
-- What 011's purchase credit import updates on the CRM's purchase invoice lines, keyed by the credit's number
-- (orderno holds PCR0000001-), besides the columns purchaseinvoice has (pledgerid and description take its supplier
-- and line description); values in pence.
alter table dba.purchaseinvoice add column if not exists inv_document varchar(20);
alter table dba.purchaseinvoice add column if not exists inv_orderno varchar(60);
alter table dba.purchaseinvoice add column if not exists inv_ledger varchar(30);
alter table dba.purchaseinvoice add column if not exists inv_extendeddesc text;
alter table dba.purchaseinvoice add column if not exists warehousecode varchar(30);
alter table dba.purchaseinvoice add column if not exists inv_orderqty numeric(14,4);
alter table dba.purchaseinvoice add column if not exists inv_invoiceqty numeric(14,4);
alter table dba.purchaseinvoice add column if not exists qtydelivered numeric(14,4);
alter table dba.purchaseinvoice add column if not exists qtytype varchar(1);
alter table dba.purchaseinvoice add column if not exists qtydecimals integer;
alter table dba.purchaseinvoice add column if not exists qtyfactor integer;
alter table dba.purchaseinvoice add column if not exists inv_price bigint;
alter table dba.purchaseinvoice add column if not exists pricedecimals integer;
alter table dba.purchaseinvoice add column if not exists glcode integer;
alter table dba.purchaseinvoice add column if not exists departmentcode varchar(10);
alter table dba.purchaseinvoice add column if not exists currcode varchar(10);
alter table dba.purchaseinvoice add column if not exists currdecimals integer;
alter table dba.purchaseinvoice add column if not exists basecurrdecimals integer;
alter table dba.purchaseinvoice add column if not exists inv_linevalue bigint;
alter table dba.purchaseinvoice add column if not exists valuegross bigint;
alter table dba.purchaseinvoice add column if not exists basevalue bigint;
alter table dba.purchaseinvoice add column if not exists basevaluegross bigint;
alter table dba.purchaseinvoice add column if not exists inv_invoicedate date;
alter table dba.purchaseinvoice add column if not exists inv_duedate date;
alter table dba.purchaseinvoice add column if not exists quoteref varchar(30);
alter table dba.purchaseinvoice add column if not exists deliveryref varchar(20);
alter table dba.purchaseinvoice add column if not exists analysis1 varchar(30);
alter table dba.purchaseinvoice add column if not exists job_code varchar(30);
