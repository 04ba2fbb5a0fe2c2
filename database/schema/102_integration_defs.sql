-- The tables and columns the accounting plug-ins' remaining definitions read.
-- Access Dimensions' stock sub-analyses, the warehouses when the company's option "use sub-analysis as warehouse in
-- access" is 1 or 2 (024's Warehouses and Stock Levels), and the stock held under each.
create table if not exists dbo.stk_sub_analysis (
  sa_code varchar(10) primary key,
  sa_description varchar(60),
  sa_do_not_use smallint default 0
);
create table if not exists dbo.stk_sub_stock (
  ss_stkcode varchar(15) not null,
  ss_sub_analysis varchar(10) not null,
  ss_physical numeric(14,4) default 0,
  ss_allocated numeric(14,4) default 0,
  primary key (ss_stkcode, ss_sub_analysis)
);
-- 011's purchase invoices carry the lines' four user fields; its purchase payments mark an invoice's lines paid.
alter table dba.purchaseinvoice add column if not exists phuser1 varchar(60);
alter table dba.purchaseinvoice add column if not exists phuser2 varchar(60);
alter table dba.purchaseinvoice add column if not exists phuser3 varchar(60);
alter table dba.purchaseinvoice add column if not exists phuser4 varchar(60);
alter table dba.purchaseinvoice add column if not exists inv_paidflag varchar(1);
-- The serial and batch numbers on Exchequer's sales documents (011's Orders Serial Batch and Transaction Serial Batch),
-- keyed by the hash the items build of each entry.
create table if not exists zaccounts.exch_serialbatch (
  opco varchar(30) not null,
  customsort varchar(64) not null,
  serbatno integer,
  serialno varchar(30),
  batchno varchar(30),
  type integer,
  sold varchar(1),
  batchqty numeric(14,4),
  batchqtysold numeric(14,4),
  bincode varchar(30),
  usebydate date,
  indocref varchar(20),
  indocline integer,
  inorderref varchar(20),
  inorderline integer,
  outdocref varchar(20),
  outdocline integer,
  outorderref varchar(20),
  outorderline integer,
  primary key (opco, customsort)
);
-- Whether a warehouse's stock levels are imported (011's Stock By Warehouse reads the warehouses set to 1 through
-- d_admin_warehouse); a warehouse takes part unless it is set to 0.
alter table dba.warehouse add column if not exists importstocklevels integer default 1;
-- The older user-defined-field mappings 011's UDF items read when a database has no dba.int_udfmapping: the product
-- items' (x_rber_epudf_mappings) and the sales and purchase ledgers' (x_rber_exch_mapping), in int_udfmapping's form.
create table if not exists dba.x_rber_epudf_mappings (
  opco varchar(30) not null,
  scheduleid integer not null default 0,
  crmtablename varchar(128) not null,
  crmcolumnname varchar(128) not null,
  acccolumnname varchar(128) not null,
  lookuplist varchar(30),
  primary key (opco, scheduleid, crmtablename, crmcolumnname)
);
create table if not exists dba.x_rber_exch_mapping (
  opco varchar(30) not null,
  scheduleid integer not null default 0,
  crmtablename varchar(128) not null,
  crmcolumnname varchar(128) not null,
  acccolumnname varchar(128) not null,
  lookuplist varchar(30),
  primary key (opco, scheduleid, crmtablename, crmcolumnname)
);
