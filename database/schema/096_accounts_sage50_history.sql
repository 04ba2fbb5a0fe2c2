-- Sage 50 stand-in (schema sage) and the CRM's history tables for 002's history items: audit trail (header, split,
-- usage), sales invoices and credits (one Sage table, type I or C; posted_code 1 once posted) with their lines,
-- purchase orders, payments.
alter table sage.audit_header add column if not exists inv_ref varchar(30);
alter table sage.audit_header add column if not exists details varchar(60);
alter table sage.audit_header add column if not exists tax_amount numeric(14,2) default 0;
create table if not exists sage.audit_split (
  split_number integer primary key,
  header_number integer not null,
  type varchar(2) not null,
  nominal_code varchar(8),
  details varchar(60),
  net_amount numeric(14,2),
  tax_amount numeric(14,2),
  tax_code integer
);
create table if not exists sage.audit_usage (
  usage_number integer primary key,
  split_number integer not null,
  reference varchar(30),
  date date,
  amount numeric(14,2)
);
create table if not exists sage.invoice (
  invoice_number integer primary key,
  type char(1) not null default 'I',
  account_ref varchar(8) not null,
  invoice_date date,
  posted_code integer not null default 0,
  paid_flag char(1) not null default 'U',
  paid_date date
);
create table if not exists sage.invoice_item (
  invoice_number integer not null,
  item_number integer not null,
  stock_code varchar(30),
  description varchar(60),
  qty_order numeric(14,4),
  unit_price numeric(14,4),
  net_amount numeric(14,2),
  tax_amount numeric(14,2),
  cost_price numeric(14,4),
  primary key (invoice_number, item_number)
);
-- The CRM's copies, per operating company.
create table if not exists dba.audit_header (
  opco varchar(30) not null,
  tran_number integer not null,
  type varchar(2),
  account_ref varchar(30),
  tran_date date,
  inv_ref varchar(30),
  details varchar(60),
  net_amount numeric(14,2),
  tax_amount numeric(14,2),
  outstanding numeric(14,2),
  primary key (opco, tran_number)
);
create table if not exists dba.audit_split (
  opco varchar(30) not null,
  split_number integer not null,
  header_number integer,
  type varchar(2),
  nominal_code varchar(8),
  details varchar(60),
  net_amount numeric(14,2),
  tax_amount numeric(14,2),
  tax_code varchar(10),
  primary key (opco, split_number)
);
create table if not exists dba.audit_usage (
  opco varchar(30) not null,
  usage_number integer not null,
  split_number integer,
  reference varchar(30),
  usage_date date,
  amount numeric(14,2),
  primary key (opco, usage_number)
);
-- The CRM's sales transactions (dba.salestrans, the table 002's and 015's transaction items name): invoice and
-- credit lines (inv_document I or C; posted 1 or 0) keyed by the invoice number as eight digits and a line from 0
-- (as 002's payments key them); money in hundredths (whole units of the source's hundredths, as the items round
-- them); a line's paid flag and date (002's Sales Payments). 024's sales invoices key theirs by customsort and keep
-- the order date as the dd/MM/yyyy text the item makes (orderdate).
create table if not exists dba.salestrans (
  opco varchar(30) not null,
  customsort varchar(80),
  inv_document varchar(1),
  invoiceno varchar(20),
  inv_line integer,
  inv_orderno varchar(20),
  posted char(1),
  inv_account varchar(30),
  inv_ledger varchar(30),
  inv_invoicedate date,
  prodref varchar(40),
  inv_productdesc varchar(255),
  inv_orderqty numeric(14,4),
  inv_invoiceqty numeric(14,4),
  qtydelivered numeric(14,4),
  qtydecimals integer,
  qtytype varchar(1),
  inv_price integer,
  inv_linevalue integer,
  valuegross integer,
  basevalue integer,
  basevaluegross integer,
  selldecimals integer,
  currdecimals integer,
  currcode varchar(10),
  costprice integer,
  costvalue integer,
  custref varchar(60),
  analysis1 varchar(30),
  shuser1 varchar(60),
  inv_paidflag char(1),
  inv_paiddate date,
  orderdate varchar(10),
  inv_extendeddesc text
);
-- Sage's purchase orders (status O while open, C once complete; posted_code 1 once its invoice is posted) and their
-- lines; the CRM's open orders (purchaseorder) and complete ones (purchaseinvoice, posted 1 or 0), order number as
-- eight digits. 024's purchase order items update the CRM's order lines by customsort (quantities scaled as the CRM
-- keeps them, the warehouse).
create table if not exists sage.purchase_order (
  order_number integer primary key,
  account_ref varchar(8) not null,
  order_date date,
  delivery_date date,
  due_date date,
  status char(1) not null default 'O',
  posted_code integer not null default 0
);
create table if not exists sage.purchase_order_item (
  order_number integer not null,
  item_number integer not null,
  stock_code varchar(30),
  description varchar(60),
  qty_order numeric(14,4),
  unit_price numeric(14,4),
  net_amount numeric(14,2),
  primary key (order_number, item_number)
);
create table if not exists dba.purchaseorder (
  opco varchar(30) not null,
  orderno varchar(20) not null,
  inv_line integer not null,
  pledgerid varchar(30),
  orderdate date,
  deliverydate date,
  inv_duedate date,
  prodref varchar(40),
  description varchar(255),
  qty numeric(14,4),
  unitprice numeric(14,4),
  netvalue numeric(14,2),
  customsort varchar(80),
  warehousecode varchar(30),
  inv_orderqty numeric(14,4),
  inv_invoiceqty numeric(14,4),
  qtydelivered numeric(14,4),
  qtydecimals integer,
  inv_extendeddesc text,
  primary key (opco, orderno, inv_line)
);
create table if not exists dba.purchaseinvoice (
  opco varchar(30) not null,
  orderno varchar(20) not null,
  inv_line integer not null,
  posted char(1),
  pledgerid varchar(30),
  orderdate date,
  deliverydate date,
  prodref varchar(40),
  description varchar(255),
  qty numeric(14,4),
  unitprice numeric(14,4),
  netvalue numeric(14,2),
  primary key (opco, orderno, inv_line)
);
-- The CRM's payment history: one row per paid Sage invoice (002's Sales Payments (Historical), keyed on the invoice).
create table if not exists dba.salespayment (
  opco varchar(30) not null,
  invoiceno varchar(20) not null,
  sledgerid varchar(30),
  paiddate date,
  amount numeric(14,2),
  primary key (opco, invoiceno)
);
-- The order header's delivery address lines and the quote it came from (024's Sales Order Headers split the Access
-- address into the lines; quoteno is the CRM's own, which the import leaves alone).
alter table dba.salesorder_header add column if not exists deliveryaddress1 varchar(60);
alter table dba.salesorder_header add column if not exists deliveryaddress2 varchar(60);
alter table dba.salesorder_header add column if not exists deliveryaddress3 varchar(60);
alter table dba.salesorder_header add column if not exists deliveryaddress4 varchar(60);
alter table dba.salesorder_header add column if not exists quoteno integer;
