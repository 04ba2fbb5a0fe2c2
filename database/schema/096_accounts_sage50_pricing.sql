-- Sage 50 stand-in pricing (schema sage): price lists (type, pricing_ref; currency: sage.currency number) with their
-- products' prices, the list a customer account is on, and the stock records' quantity discount sets A-E (ten levels each: quantity and rate).
-- The CRM side: dba.pricelist (026's) takes the lists' product prices (type G) and each customer's (type S);
-- dba.discmatrix the discount sets per product (002's Discounts).
create table if not exists sage.price_list (
  type char(1) not null default 'C',
  pricing_ref varchar(30) not null,
  name varchar(60),
  currency integer default 0,
  has_static_prices integer default 1,
  primary key (type, pricing_ref)
);
create table if not exists sage.price (
  price_id integer primary key,
  type char(1) not null default 'C',
  pricing_ref varchar(30) not null,
  stock_code varchar(30) not null,
  stored_price numeric(14,4)
);
alter table sage.sales_ledger add column if not exists price_list_ref varchar(30);
create table if not exists sage.stock_discount (
  stock_code varchar(30) not null,
  disc_set char(1) not null,
  level integer not null,
  qty numeric(14,4),
  rate numeric(8,4),
  primary key (stock_code, disc_set, level)
);
create table if not exists dba.discmatrix (
  opco varchar(30) not null,
  discountgroup varchar(30) not null,
  discountmatrix varchar(40) not null,
  discounttype varchar(1) not null,
  discountdesc varchar(255),
  quantity1 numeric(14,4), quantity2 numeric(14,4), quantity3 numeric(14,4), quantity4 numeric(14,4), quantity5 numeric(14,4),
  quantity6 numeric(14,4), quantity7 numeric(14,4), quantity8 numeric(14,4), quantity9 numeric(14,4), quantity10 numeric(14,4),
  qtydiscount1 numeric(8,4), qtydiscount2 numeric(8,4), qtydiscount3 numeric(8,4), qtydiscount4 numeric(8,4), qtydiscount5 numeric(8,4),
  qtydiscount6 numeric(8,4), qtydiscount7 numeric(8,4), qtydiscount8 numeric(8,4), qtydiscount9 numeric(8,4), qtydiscount10 numeric(8,4),
  primary key (opco, discountgroup, discountmatrix, discounttype)
);
-- Sage's own price lists and prices as they are (002's Sage50 Price List / Sage50 Price items, offered when the CRM
-- has zaccounts.sage50_price_list and sage50_price): the record dates and deleted flag, a price's calculation and
-- rounding. The CRM's copies are per operating company.
alter table sage.price_list add column if not exists record_create_date timestamp;
alter table sage.price_list add column if not exists record_modify_date timestamp;
alter table sage.price_list add column if not exists record_deleted integer default 0;
alter table sage.price add column if not exists calc_value numeric(14,4);
alter table sage.price add column if not exists calc_method integer default 0;
alter table sage.price add column if not exists rounder_method integer default 0;
alter table sage.price add column if not exists rounder_direction integer default 0;
alter table sage.price add column if not exists rounder_multiple_of numeric(14,4) default 0;
alter table sage.price add column if not exists rounder_adjustment numeric(14,4) default 0;
alter table sage.price add column if not exists record_create_date timestamp;
alter table sage.price add column if not exists record_modify_date timestamp;
alter table sage.price add column if not exists record_deleted integer default 0;
create schema if not exists zaccounts;
create table if not exists zaccounts.sage50_price_list (
  opco_code varchar(30) not null,
  type char(1) not null,
  pricing_ref varchar(30) not null,
  name varchar(60),
  currency integer,
  has_static_prices integer,
  record_create_date timestamp,
  record_modify_date timestamp,
  record_deleted integer,
  primary key (opco_code, type, pricing_ref)
);
create table if not exists zaccounts.sage50_price (
  opco_code varchar(30) not null,
  price_id integer not null,
  type char(1),
  pricing_ref varchar(30),
  stock_code varchar(30),
  calc_value numeric(14,4),
  calc_method integer,
  stored_price numeric(14,4),
  rounder_method integer,
  rounder_direction integer,
  rounder_multiple_of numeric(14,4),
  rounder_adjustment numeric(14,4),
  record_create_date timestamp,
  record_modify_date timestamp,
  record_deleted integer,
  primary key (opco_code, price_id)
);
