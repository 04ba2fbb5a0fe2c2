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
-- Bills of materials (stk_assembly: a parent stock record's components) and account-specific prices (prc_acc_specific:
-- an account's price of a stock record) — 024's Bill of Materials and Sales Ledger Acc Specific items. The CRM keeps
-- the components in dba.bom and the account prices as its sales-ledger price lists (dba.pricelist, type S).
create table if not exists dbo.stk_assembly (
  ass_parent_code varchar(15) not null,
  ass_component_code varchar(15) not null,
  ass_qty numeric(14,4),
  primary key (ass_parent_code, ass_component_code)
);
create table if not exists dbo.prc_acc_specific (
  pas_account varchar(10) not null,
  pas_stock_code varchar(15) not null,
  pas_price numeric(14,4),
  primary key (pas_account, pas_stock_code)
);
create table if not exists dba.bom (
  opco varchar(30) not null,
  customsort varchar(40) not null,
  parentref varchar(40),
  componentref varchar(40),
  quantity numeric(14,4),
  primary key (opco, customsort)
);
-- The CRM's copy of Access's sales order statuses (the SOP lookup texts; 024's Order Status, which marks removed ones
-- obsolete).
create table if not exists zaccounts.dimensions_orderstatus (
  opco varchar(30) not null,
  code varchar(10) not null,
  description varchar(255),
  sequence integer,
  obsolete integer default 0,
  primary key (opco, code)
);
