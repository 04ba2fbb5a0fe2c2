-- Pegasus Opera's data as the schema opera of the CRM database (018's report imports read it through the Opera
-- connection: an OLE DB transaction whose data source names the ODBC data source, see stubs/Sybase.DataWindow).
-- Tables and columns as 018's own SQL names them (sname, pname, cname, cstwh, ihead, itran, iparm, ztax, vcntry;
-- sn_/pn_/cn_/cs_/ih_/it_/ip_/tx_/vt_), in their plainest form; money in Opera's own units (pounds, ih_/it_ values
-- in pence). sname is made by 028_opera.sql.
create schema if not exists opera authorization dba;
alter table opera.sname add column if not exists sn_addr1 varchar(40), add column if not exists sn_addr2 varchar(40),
  add column if not exists sn_addr3 varchar(40), add column if not exists sn_addr4 varchar(40),
  add column if not exists sn_pstcode varchar(10), add column if not exists sn_ctry varchar(3),
  add column if not exists sn_vrn varchar(20), add column if not exists sn_teleno varchar(20),
  add column if not exists sn_faxno varchar(20), add column if not exists sn_email varchar(60),
  add column if not exists sn_crlim numeric(14,2) default 0, add column if not exists sn_currbal numeric(14,2) default 0,
  add column if not exists sn_stop boolean default false, add column if not exists sn_dormant boolean default false,
  add column if not exists sn_tprfl varchar(4), add column if not exists sn_cprfl varchar(4),
  add column if not exists sn_fcurr varchar(3);
-- Purchase ledger accounts.
create table if not exists opera.pname (
  pn_account varchar(8) primary key, pn_name varchar(40), pn_addr1 varchar(40), pn_addr2 varchar(40),
  pn_addr3 varchar(40), pn_addr4 varchar(40), pn_pstcode varchar(10), pn_ctry varchar(3), pn_teleno varchar(20),
  pn_faxno varchar(20), pn_email varchar(60), pn_currbal numeric(14,2) default 0, pn_fcurr varchar(3),
  pn_dormant boolean default false
);
-- Currencies (system), warehouses, product categories (stock profiles).
create table if not exists opera.zcurr (
  zc_code varchar(3) primary key, zc_desc varchar(30), zc_rate numeric(14,6) default 1, zc_dps integer default 2
);
create table if not exists opera.cwhse (cw_code varchar(4) primary key, cw_desc varchar(40));
create table if not exists opera.cprof (cp_catag varchar(10) primary key, cp_desc varchar(40));
-- Stock items, with their supplier, and their levels per warehouse.
create table if not exists opera.cname (
  cn_ref varchar(20) primary key, cn_desc varchar(40), cn_catag varchar(10), cn_sell numeric(14,4) default 0,
  cn_cost numeric(14,4) default 0, cn_anal varchar(4), cn_defwh varchar(4), cn_instock numeric(14,4) default 0,
  cn_alloc numeric(14,4) default 0, cn_saleord numeric(14,4) default 0, cn_freest numeric(14,4) default 0,
  cn_supp varchar(8), cn_supref varchar(20), cn_supcost numeric(14,4) default 0, cn_dormant boolean default false,
  cn_discgrp varchar(4)
);
create table if not exists opera.cstwh (
  cs_ref varchar(20), cs_whar varchar(4), cs_instock numeric(14,4) default 0, cs_alloc numeric(14,4) default 0,
  cs_saleord numeric(14,4) default 0, cs_freest numeric(14,4) default 0, primary key (cs_ref, cs_whar)
);
-- Quantity discounts (a customer's or discount group's breaks on a stock item) and price lists.
create table if not exists opera.cdisc (
  cd_group varchar(8), cd_ref varchar(20), cd_type varchar(1) default 'G', cd_desc varchar(40),
  cd_qty1 numeric(14,4), cd_disc1 numeric(6,2), cd_qty2 numeric(14,4), cd_disc2 numeric(6,2),
  cd_qty3 numeric(14,4), cd_disc3 numeric(6,2), primary key (cd_group, cd_ref)
);
-- The CRM's price lists carry the catalogue code of the import that wrote them (018's price list item performs
-- catalogue priority checks on its target's cataloguecode column).
alter table dba.pricelist add column if not exists cataloguecode varchar(30);
create table if not exists opera.cprice (
  cp_list varchar(8), cp_ref varchar(20), cp_desc varchar(40), cp_fcurr varchar(3), cp_price numeric(14,4),
  primary key (cp_list, cp_ref)
);
-- VAT codes per country type and transaction type, and VAT countries.
create table if not exists opera.ztax (
  tx_code varchar(2), tx_ctrytyp varchar(1), tx_trantyp varchar(1), tx_desc varchar(30),
  tx_rate1 numeric(6,3) default 0, tx_rate2 numeric(6,3) default 0, tx_rate2dy date,
  primary key (tx_code, tx_ctrytyp, tx_trantyp)
);
create table if not exists opera.vcntry (
  vt_country varchar(3) primary key, vt_desc varchar(40), vt_home boolean default false,
  vt_member boolean default false, vt_vatregd boolean default false
);
-- Sales documents (order, invoice, credit; ih_docstat O/I/C) and their lines, with payments against invoices.
create table if not exists opera.ihead (
  ih_doc varchar(10) primary key, ih_docstat varchar(1), ih_account varchar(8), ih_name varchar(40),
  ih_custref varchar(20), ih_date date, ih_orddate date, ih_invoice varchar(10), ih_invdate date, ih_credit varchar(10),
  ih_credate date, ih_deldate date, ih_delname varchar(40), ih_delad1 varchar(40), ih_delad2 varchar(40),
  ih_delad3 varchar(40), ih_delad4 varchar(40), ih_exvat bigint default 0, ih_vat bigint default 0,
  ih_fcurr varchar(3), ih_fcdec integer default 2, ih_fcval bigint default 0, ih_fcvat bigint default 0,
  ih_paid date
);
create table if not exists opera.itran (
  it_doc varchar(10), it_recno integer, it_stock varchar(20), it_desc varchar(40), it_quan numeric(14,4) default 0,
  it_qtyallc numeric(14,4) default 0, it_price bigint default 0, it_exvat bigint default 0, it_vat bigint default 0,
  it_cost bigint default 0, it_vattyp varchar(2), it_status varchar(1), primary key (it_doc, it_recno)
);
-- Purchase orders (ph_status O open, C completed) and their lines.
create table if not exists opera.dohead (
  ph_order varchar(10) primary key, ph_account varchar(8), ph_date date, ph_deldate date, ph_status varchar(1)
);
create table if not exists opera.doline (
  pl_order varchar(10), pl_recno integer, pl_ref varchar(20), pl_desc varchar(40), pl_whar varchar(4),
  pl_quan numeric(14,4) default 0, pl_recvd numeric(14,4) default 0, pl_price numeric(14,4) default 0,
  primary key (pl_order, pl_recno)
);
-- Invoicing parameters: the next document numbers (IncrementManager, the connection check).
create table if not exists opera.iparm (
  ip_key varchar(4) primary key, ip_docno varchar(10), ip_orderno varchar(10), ip_invno varchar(10),
  ip_credno varchar(10), ip_delivry varchar(10), ip_forceal boolean default false, ip_forward boolean default false
);
-- The CRM's copy of Opera's nominal transactions (ntran), per operating company: the Nominal item's reports are built
-- on it (opco and the columns OperaNominal lists; id is Opera's row id).
create schema if not exists zaccounts;
create table if not exists zaccounts.opera_ntran (
  opco varchar(30), nt_acnt varchar(8), nt_cntr varchar(4), nt_type varchar(2), nt_subt varchar(2), nt_jrnl integer,
  nt_ref varchar(20), nt_inp varchar(20), nt_trtype varchar(1), nt_cmnt varchar(60), nt_trnref varchar(60),
  nt_entr date, nt_value numeric(17,2), nt_year integer, nt_period integer, nt_rvrse integer, nt_prevyr integer,
  nt_consol integer, nt_fcurr varchar(3), nt_fvalue numeric(17,2), nt_fcrate numeric(14,6), nt_fcmult integer,
  nt_fcdec integer, nt_srcco varchar(1), nt_cdesc varchar(60), id integer, nt_project varchar(20), nt_job varchar(20),
  nt_posttyp varchar(1), nt_pstgrp integer, nt_pstid varchar(40), nt_srcnlid integer, nt_recurr integer,
  nt_perpost integer, nt_rectify integer, nt_recjrnl integer, nt_vatanal integer, nt_distrib integer,
  primary key (opco, id)
);
