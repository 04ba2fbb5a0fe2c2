-- Access Dimensions stand-in (schema dbo): sales orders (ord_header, ord_detail) and the ledger's transaction lines
-- (sl_pl_nl_detail: det_type INV or CRN, linked to the order line they invoice), the stock record's quantity factor
-- (pack size: above 1 the CRM counts a quantity of packs as that many times the pack size) and the system's quantity
-- decimals (024's sales history).
create table if not exists dbo.ord_header (
  oh_primary serial primary key,
  oh_order_number varchar(20) not null,
  oh_account varchar(10),
  oh_date date,
  oh_description varchar(60),
  oh_cust_order_ref varchar(60)
);
create table if not exists dbo.ord_detail (
  od_primary serial primary key,
  od_order_number varchar(20) not null,
  od_stock_code varchar(15),
  od_details varchar(240),
  od_qtyord numeric(14,4) default 0,
  od_qtydelvd numeric(14,4) default 0,
  od_qtyinvd numeric(14,4) default 0,
  od_unit_price numeric(14,4),
  od_dimension varchar(30)
);
create table if not exists dbo.sl_pl_nl_detail (
  det_primary serial primary key,
  det_type varchar(3) not null,
  det_header_ref varchar(30) not null,
  det_account varchar(10),
  det_date date,
  det_stock_code varchar(15),
  det_description varchar(60),
  det_quantity numeric(14,4) default 0,
  det_unit_price numeric(14,4),
  det_nett numeric(14,2),
  det_vat numeric(14,2),
  det_order_link integer
);
alter table dbo.stk_stock add column if not exists stk_qty_factor numeric(14,4) default 1;
alter table dbo.sys_datainfo add column if not exists quantity_dps integer default 2;
-- A ledger transaction's unallocated (unpaid) amount and the date it was paid (024's Sales Payments).
alter table dbo.sl_transactions add column if not exists st_unallocated numeric(14,2) default 0;
alter table dbo.sl_transactions add column if not exists st_paid_date date;
-- Purchase orders (pop_header: status O open, C complete) and their lines (024's Purchase Orders (+Completed)).
create table if not exists dbo.pop_header (
  poh_primary serial primary key,
  poh_order_number varchar(20) not null,
  poh_account varchar(10),
  poh_date date,
  poh_status char(1) not null default 'O'
);
create table if not exists dbo.pop_detail (
  pod_primary serial primary key,
  pod_order_number varchar(20) not null,
  pod_stock_code varchar(15),
  pod_details varchar(240),
  pod_warehouse varchar(20),
  pod_qtyord numeric(14,4) default 0,
  pod_qtydelvd numeric(14,4) default 0,
  pod_qtyinvd numeric(14,4) default 0
);
-- An order's delivery address (the account's address code in sl_addresses), despatch date and values (024's Sales
-- Order Headers).
alter table dbo.ord_header add column if not exists oh_del_code varchar(30);
alter table dbo.ord_header add column if not exists oh_despatch_date date;
alter table dbo.ord_header add column if not exists oh_net numeric(14,2);
alter table dbo.ord_header add column if not exists oh_vat numeric(14,2);
-- The purchase ledger's transactions (pt_trantype INV for invoices; paid once nothing is unallocated) and the CRM's
-- record of paid purchase invoices (024's Purchase Payments: added once, never changed).
create table if not exists dbo.pl_transactions (
  pt_primary serial primary key,
  pt_copysupp varchar(10),
  pt_trantype varchar(3),
  pt_header_ref varchar(30),
  pt_date date,
  pt_gross numeric(14,2),
  pt_unallocated numeric(14,2) default 0,
  pt_paid_date date
);
create table if not exists dba.purchasepayment (
  opco varchar(30) not null,
  invoiceno varchar(30) not null,
  pledgerid varchar(30),
  paiddate date,
  amount numeric(14,2),
  primary key (opco, invoiceno)
);
