-- Sage 50 stand-in (schema sage), what Sage Data Objects and the order connector (stubs/sdoengine, stubs/AcsSop)
-- read and write: customer accounts (the sales ledger), their transactions with what is still outstanding (the
-- audit header), the company's setup, stock records (products) and sales orders with their items.
create schema if not exists sage;
create table if not exists sage.sales_ledger (
  account_ref varchar(8) primary key,
  name varchar(60),
  address_1 varchar(60), address_2 varchar(60), address_3 varchar(60), address_4 varchar(60), address_5 varchar(60),
  contact_name varchar(30),
  telephone varchar(30),
  fax varchar(30),
  e_mail varchar(255),
  vat_reg_number varchar(20),
  country_code varchar(2),
  currency integer default 0,
  def_tax_code integer default 1,
  credit_limit numeric(14,2) default 0,
  balance numeric(14,2) default 0,
  account_status integer default 0,
  account_on_hold integer default 0
);
-- Transactions: SI invoice, SC credit, SR receipt, SA payment on account; outstanding is what is still unpaid.
create table if not exists sage.audit_header (
  tran_number serial primary key,
  account_ref varchar(8) not null,
  type varchar(2) not null,
  date date not null,
  due_date date,
  net_amount numeric(14,2),
  outstanding numeric(14,2) default 0
);
-- The company's settings (one row).
create table if not exists sage.setup (
  customer_country_code varchar(2),
  qty_decimals integer default 2,
  price_decimals integer default 2
);
-- Whether the Foreign Trader module is on (the order connector then takes orders in other currencies).
alter table sage.setup add column if not exists foreign_trader integer default 0;
-- The aged debtors of an operating company's accounts (002's Aged Debtors import).
create table if not exists dba.ageddebtors (
  opco varchar(30) not null,
  sledgerid varchar(30) not null,
  balancefuture numeric(14,2),
  balancecurrent numeric(14,2),
  balanceperiod1 numeric(14,2),
  balanceperiod2 numeric(14,2),
  balanceperiod3 numeric(14,2),
  balanceolder numeric(14,2),
  balancetotal numeric(14,2),
  primary key (opco, sledgerid)
);
-- A customer account's defaults the connector copies from a model account.
alter table sage.sales_ledger add column if not exists dept_number integer;
alter table sage.sales_ledger add column if not exists price_list_ref varchar(8);
alter table sage.sales_ledger add column if not exists def_nom_code varchar(8);
alter table sage.sales_ledger add column if not exists analysis1 varchar(60);
alter table sage.sales_ledger add column if not exists analysis2 varchar(60);
alter table sage.sales_ledger add column if not exists analysis3 varchar(60);
alter table sage.sales_ledger add column if not exists discount_type integer;
alter table sage.sales_ledger add column if not exists discount_rate numeric(9,4);
-- Stock records (products).
create table if not exists sage.stock (
  stock_code varchar(30) primary key,
  description varchar(60),
  stock_cat integer,
  location varchar(16),
  sales_price numeric(14,4),
  last_purchase_price numeric(14,4),
  tax_code integer,
  ignore_stk_lvl_flag integer default 0,
  disc_mat varchar(8),
  dept_number integer,
  nominal_code varchar(8),
  purchase_nominal_code varchar(8),
  barcode varchar(60)
);
-- Sales orders and their items, as the order connector writes them.
create table if not exists sage.sales_order (
  order_number integer primary key,
  order_type varchar(2),
  account_ref varchar(8) not null,
  name varchar(60),
  address_1 varchar(60), address_2 varchar(60), address_3 varchar(60), address_4 varchar(60), address_5 varchar(60),
  delivery_name varchar(60),
  del_address_1 varchar(60), del_address_2 varchar(60), del_address_3 varchar(60), del_address_4 varchar(60), del_address_5 varchar(60),
  cust_order_number varchar(30),
  order_date date default current_date,
  despatch_date date,
  taken_by varchar(60),
  notes_1 varchar(60), notes_2 varchar(60), notes_3 varchar(60),
  currency integer,
  currency_used integer,
  foreign_rate numeric(14,6),
  global_dept_number integer,
  cust_disc_rate numeric(9,4),
  settlement_disc_rate numeric(9,4),
  settlement_due_days integer,
  items_net numeric(14,2),
  items_tax numeric(14,2),
  carr_net numeric(14,2),
  carr_nom_code varchar(8)
);
create table if not exists sage.sales_order_item (
  order_number integer not null,
  item_number integer not null,
  stock_code varchar(30),
  description varchar(60),
  text varchar(1000),
  comment_1 varchar(60),
  comment_2 varchar(60),
  qty_order numeric(14,4),
  unit_price numeric(14,4),
  discount_rate numeric(9,4),
  add_disc_rate numeric(9,4),
  discount_amount numeric(14,2),
  net_amount numeric(14,2),
  tax_code integer,
  tax_rate numeric(9,4),
  tax_flag integer,
  dept_number integer,
  delivery_date date,
  primary key (order_number, item_number)
);
-- Stock levels of a stock record (Sage 50 has one stock location) and the departments (Sage's department numbers).
alter table sage.stock add column if not exists qty_in_stock numeric(14,4) default 0;
alter table sage.stock add column if not exists qty_allocated numeric(14,4) default 0;
create table if not exists sage.department (
  number integer primary key,
  name varchar(60)
);
create table if not exists dba.department (
  opco varchar(30) not null,
  department integer not null,
  description varchar(60),
  primary key (opco, department)
);
-- Countries with their EU membership (Sage's country codes); a CRM VAT country's home/EC/registered flags.
create table if not exists sage.country (
  code varchar(2) primary key,
  name varchar(60),
  eu_member integer default 0
);
alter table dba.vatcountry add column if not exists vathome varchar(1) default '0';
alter table dba.vatcountry add column if not exists ecmember varchar(1) default '0';
alter table dba.vatcountry add column if not exists vatregistered varchar(1) default '0';
-- Stock categories and supplier accounts (the purchase ledger).
create table if not exists sage.stock_cat (
  number integer primary key,
  name varchar(60)
);
create table if not exists sage.purchase_ledger (
  account_ref varchar(8) primary key,
  name varchar(60),
  address_1 varchar(60), address_2 varchar(60), address_3 varchar(60), address_4 varchar(60), address_5 varchar(60),
  telephone varchar(30),
  fax varchar(30),
  e_mail varchar(255)
);
-- The extra-fields rows the master-data imports of 002 and 024 make for every row at their finish (key columns only;
-- dba.sledger_xtra is 098_exchequer.sql's).
create table if not exists dba.pledger_xtra (
  opco varchar(30) not null,
  pledgerid varchar(30) not null,
  primary key (opco, pledgerid)
);
create table if not exists dba.prodcatg_xtra (
  opco_code varchar(30) not null,
  prodcateg varchar(30) not null,
  primary key (opco_code, prodcateg)
);
create table if not exists dba.proditem_xtra (
  opco_code varchar(30) not null,
  prodref varchar(40) not null,
  primary key (opco_code, prodref)
);
-- A stock record's average and last discounted purchase prices (002's Products: the cost the CRM takes by option).
alter table sage.stock add column if not exists average_cost_price numeric(14,4);
alter table sage.stock add column if not exists last_disc_purchase_price numeric(14,4);
-- The CRM's sales order history: order headers taken from the accounts system (002's Sales Order Headers).
create table if not exists dba.salesorder_header (
  opco varchar(30) not null,
  ordernumber varchar(20) not null,
  sledgerid varchar(30),
  orderdate date,
  customerorderref varchar(60),
  deliveryname varchar(128),
  despatchdate date,
  netvalue numeric(14,2),
  taxvalue numeric(14,2),
  carriage numeric(14,2),
  primary key (opco, ordernumber)
);
-- The CRM's sales order history: the order lines (002's Sales Orders).
create table if not exists dba.salesorder (
  opco varchar(30) not null,
  ordernumber varchar(20) not null,
  itemnumber integer not null,
  sledgerid varchar(30),
  orderdate date,
  prodref varchar(40),
  description varchar(255),
  qty numeric(14,4),
  unitprice numeric(14,4),
  netvalue numeric(14,2),
  taxcode varchar(10),
  primary key (opco, ordernumber, itemnumber)
);
