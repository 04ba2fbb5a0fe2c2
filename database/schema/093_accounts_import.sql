-- 015/020 (accounts import): the CRM tables the imports fill (those 026's files do not create), and the catalogues (d_list_prodcatalogue) whose
-- sequence decides which import may update a product row.
create table if not exists dba.prodcatalogue (
  cataloguecode varchar(30) primary key,
  description varchar(128),
  sequence integer not null,
  prefix varchar(10),
  postfix varchar(10)
);
alter table dba.prodcatalogue add column if not exists prefix varchar(10);
alter table dba.prodcatalogue add column if not exists postfix varchar(10);
alter table dba.proditem add column if not exists cataloguecode varchar(30);
alter table dba.proditem add column if not exists templateprodref varchar(40);
alter table dba.proditem add column if not exists memo text;
alter table dba.proditem add column if not exists altref1 varchar(40);
alter table dba.proditem add column if not exists manufacturer varchar(60);
alter table dba.proditem add column if not exists manufacturerref varchar(60);
alter table dba.proditem add column if not exists barcode varchar(60);
-- A catalogue's (supplier's) record of a product (015 ProditemImportItem): its supplier references.
create table if not exists dba.proditemsupplier (
  opco varchar(30) not null,
  prodref varchar(40) not null,
  supaccount varchar(30) not null,
  supref varchar(60),
  supplierref varchar(60),
  cataloguecode varchar(30),
  primary key (opco, prodref, supaccount)
);
create table if not exists dba.warehouse (
  opco varchar(30) not null,
  warehousecode varchar(30) not null,
  warehousename varchar(128),
  cataloguecode varchar(30),
  obsolete integer default 0,
  primary key (opco, warehousecode)
);
-- prodcatg, stockbywarehouse, vatrate and vatcountry come from 026_xmlapi_s2.sql; the imports add what they stamp or
-- fill there.
alter table dba.stockbywarehouse add column if not exists cataloguecode varchar(30);
alter table dba.vatcountry add column if not exists country varchar(60);
create table if not exists dba.pledger (
  opco varchar(30) not null,
  pledgerid varchar(30) not null,
  name varchar(128),
  address1 varchar(128), address2 varchar(128), address3 varchar(128), address4 varchar(128),
  postcode varchar(20),
  country varchar(60),
  telephone varchar(30),
  fax varchar(30),
  email varchar(128),
  currencycode varchar(10),
  closed integer default 0,
  primary key (opco, pledgerid)
);

-- Stand-in for a customer's accounts system reached over ODBC (020's import_odbc_* reports select from it):
-- schema odbcaccounts, reached through the connection rows in rows/093_accounts_import.sql.
create schema if not exists odbcaccounts;
create table if not exists odbcaccounts.productcategory (code varchar(30) primary key, description varchar(128));
create table if not exists odbcaccounts.product (
  code varchar(40) primary key, description varchar(255), category varchar(30), sellingprice numeric(18,4),
  costprice numeric(18,4), taxcode varchar(10), unit varchar(30));
create table if not exists odbcaccounts.stocklevel (
  productcode varchar(40) not null, warehouse varchar(30) not null, instock numeric(18,4), allocated numeric(18,4),
  onorder numeric(18,4), primary key (productcode, warehouse));
create table if not exists odbcaccounts.taxcountry (code varchar(10) primary key, name varchar(60));
create table if not exists odbcaccounts.taxrate (code varchar(10) primary key, description varchar(60), rate numeric(9,4));
create table if not exists odbcaccounts.warehouse (code varchar(30) primary key, name varchar(128));
create table if not exists odbcaccounts.salesledger (
  account varchar(30) primary key, name varchar(128), street1 varchar(128), street2 varchar(128), town varchar(128),
  county varchar(128), postcode varchar(20), country varchar(60), vatnumber varchar(30), taxcode varchar(10));
create table if not exists odbcaccounts.purchaseledger (
  account varchar(30) primary key, name varchar(128), street1 varchar(128), street2 varchar(128), town varchar(128),
  county varchar(128), postcode varchar(20), country varchar(60), telephone varchar(30), email varchar(128),
  currency varchar(10));

-- A sales ledger's credit standing (027 SalesLedgerFactory.GetCheckCredit; amounts in hundredths).
alter table dba.sledger add column if not exists closed varchar(1) default '0';
alter table dba.sledger add column if not exists onstop varchar(1) default '0';
alter table dba.sledger add column if not exists balance bigint;
alter table dba.sledger add column if not exists creditlimit bigint;

-- The named connections and the modules mapped to them are cached by the CRM (006 PsSystem: sections
-- datavalues\system_moduleconnections, system_dbsystem, system_dbconnections): a change gives the section a new hash
-- (029_ui.sql's dba.system_cache_changed), so the next import of an operating company finds its connection.
drop trigger if exists system_moduleconnections_cache on dba.system_moduleconnections;
create trigger system_moduleconnections_cache after insert or update or delete on dba.system_moduleconnections
  for each statement execute function dba.system_cache_changed('system_moduleconnections');
drop trigger if exists system_dbconnections_cache on dba.system_dbconnections;
create trigger system_dbconnections_cache after insert or update or delete on dba.system_dbconnections
  for each statement execute function dba.system_cache_changed('system_dbconnections');
drop trigger if exists system_dbsystem_cache on dba.system_dbsystem;
create trigger system_dbsystem_cache after insert or update or delete on dba.system_dbsystem
  for each statement execute function dba.system_cache_changed('system_dbsystem');

-- Contact roles (015's division import: the role its new contacts get, d_ddl_role).
create table if not exists dba.role (
  rolecd varchar(30) primary key,
  roledesc varchar(128)
);
-- The purchase ledger account a division is linked to (015 DivisionImportItem, supplier side).
alter table dba.division add column if not exists pledgerno varchar(30);
-- When a division was made, and the "SingleCompany" mark the division import's finish gives a new division that is its
-- company's only one, and that company (015 DivisionImportItem.OnFinished).
alter table dba.division add column if not exists created timestamp default (now() at time zone 'utc');
alter table dba.division add column if not exists combinedentity varchar(30);
alter table dba.company add column if not exists combinedentity varchar(30);
