-- Access Dimensions stand-in (schema dbo), what 024 writes into it: stock records and their price records
-- (AA_STK_RECORD_INSERT_EDIT_S, AA_STK_PRICES_EDIT_S), sales ledger accounts (AA_SL_ACCOUNT_INSERT_EDIT_S) and
-- card receipts staged in sl_trn_temp and posted by aa_process_sl_trn_temp_s. SQL Server's procedures are
-- functions here; 024's AccessConnection rewrites EXEC into a call: positional arguments in one text array (the
-- order the procedure declares them), named ones by name, all as text. A procedure's error is raised.
-- An operating company's Access connection names this database with search path dbo:
--   DSN=WeldaVanCRM;UID=<access user>;PWD=sql;ConnSettings={set search_path to dbo,dba,public}
create schema if not exists dbo;
create table if not exists dbo.stk_stock (
  stkcode varchar(15) primary key,
  stk_description varchar(50),
  stk_sort_key varchar(18), stk_sort_key1 varchar(30), stk_sort_key2 varchar(30), stk_sort_key3 varchar(30),
  stk_bin_number varchar(15),
  stk_notes text,
  stk_sell_price numeric(14,4),
  stk_cost_price numeric(14,4),
  stk_barcode varchar(30),
  stk_do_not_use smallint default 0,
  stk_warranty_code varchar(20),
  stk_warranty_tracked smallint default 0,
  stk_user_created varchar(8),
  stk_user_modified varchar(8)
);
create table if not exists dbo.prc_price_recs (
  prcode varchar(15),
  prc_price_line integer,
  prc_sell_price numeric(14,4),
  prc_sop_analysis varchar(25),
  prc_pop_analysis varchar(25),
  primary key (prcode, prc_price_line)
);
-- Analysis codes: type S(ales), B(ank) or D.
create table if not exists dbo.sl_analysis (
  sacode varchar(25) primary key,
  sadescription varchar(60),
  satype_s_b_d char(1)
);
create table if not exists dbo.sl_accounts (
  cucode varchar(10) primary key,
  cuname varchar(60),
  cusort varchar(18), cuuser1 varchar(30), cuuser2 varchar(30), cuuser3 varchar(30),
  cucontact varchar(40), cusalute varchar(40),
  cu_tax_code varchar(10),
  cu_credit_limit double precision default 0,
  cu_currency_code varchar(10),
  cu_on_stop smallint default 0,
  cu_do_not_use smallint default 0,
  cu_balance numeric(14,2) default 0
);
create table if not exists dbo.sl_trn_temp (
  sl_tran_id varchar(20),
  sl_detail_line_no integer,
  sl_status_temp integer default 0,
  sl_user_id varchar(8),
  sl_transaction_type varchar(3),
  sl_customer_code varchar(10),
  sl_subledger_code varchar(10),
  sl_tran_reference varchar(30),
  sl_batch_reference varchar(30),
  sl_tran_description varchar(60),
  sl_detail_home_value numeric(14,2),
  sl_detail_description varchar(240),
  sl_archive_flag integer,
  sl_note text,
  sl_tran_date timestamp,
  sl_detail_analysis_code varchar(25),
  sl_currencycode varchar(10),
  primary key (sl_tran_id, sl_detail_line_no)
);
-- Posted sales ledger transactions (a receipt lowers the account's balance).
create table if not exists dbo.sl_transactions (
  st_primary serial primary key,
  st_copycust varchar(10),
  st_trantype varchar(3),
  st_header_ref varchar(30),
  st_batch_ref varchar(30),
  st_description varchar(60),
  st_trandate timestamp,
  st_gross numeric(14,2),
  st_bank_code varchar(25),
  st_currencycode varchar(10),
  st_user varchar(8)
);

-- AA_STK_RECORD_INSERT_EDIT_S: args in the procedure's order (default_string, insert_flag, validate_only, user_id,
-- stock_code, sa_template, description, ... sort = 14, user1..3 = 15..17, bin = 20, notes = 21, sell_price = 30,
-- cost_price = 31, barcode = 60, excludefromlists = 74, warrantytracked = 75, warrantycode = 76). insert_flag 1
-- adds the record and its first price line, 0 edits it (values not given are kept); validate_only 1 writes nothing.
create or replace function dbo.aa_stk_record_insert_edit_s(args text[]) returns integer language plpgsql as $$
declare
  code text := nullif(trim(args[5]), '');
  found_it boolean;
begin
  if code is null then raise exception 'A stock code must be given'; end if;
  select exists (select 1 from dbo.stk_stock where stkcode = code) into found_it;
  if args[2] = '1' and found_it then raise exception 'Stock code % already exists', code; end if;
  if coalesce(args[2], '0') <> '1' and not found_it then raise exception 'Stock code % does not exist', code; end if;
  if args[3] = '1' then return 0; end if;
  if args[2] = '1' then
    insert into dbo.stk_stock (stkcode, stk_description, stk_sort_key, stk_sort_key1, stk_sort_key2, stk_sort_key3,
      stk_bin_number, stk_notes, stk_sell_price, stk_cost_price, stk_barcode, stk_do_not_use, stk_warranty_tracked,
      stk_warranty_code, stk_user_created)
    values (code, args[7], args[14], args[15], args[16], args[17], args[20], args[21], args[30]::numeric,
      args[31]::numeric, args[60], coalesce(args[74]::smallint, 0), coalesce(args[75]::smallint, 0), args[76], args[4]);
    insert into dbo.prc_price_recs (prcode, prc_price_line, prc_sell_price) values (code, 1, args[30]::numeric);
  else
    update dbo.stk_stock set stk_description = coalesce(args[7], stk_description),
      stk_sort_key = coalesce(args[14], stk_sort_key), stk_sort_key1 = coalesce(args[15], stk_sort_key1),
      stk_sort_key2 = coalesce(args[16], stk_sort_key2), stk_sort_key3 = coalesce(args[17], stk_sort_key3),
      stk_bin_number = coalesce(args[20], stk_bin_number), stk_notes = coalesce(args[21], stk_notes),
      stk_sell_price = coalesce(args[30]::numeric, stk_sell_price), stk_cost_price = coalesce(args[31]::numeric, stk_cost_price),
      stk_barcode = coalesce(args[60], stk_barcode), stk_do_not_use = coalesce(args[74]::smallint, stk_do_not_use),
      stk_warranty_tracked = coalesce(args[75]::smallint, stk_warranty_tracked),
      stk_warranty_code = coalesce(args[76], stk_warranty_code), stk_user_modified = args[4]
     where stkcode = code;
    update dbo.prc_price_recs set prc_sell_price = coalesce(args[30]::numeric, prc_sell_price) where prcode = code and prc_price_line = 1;
  end if;
  return 0;
end $$;

-- AA_STK_PRICES_EDIT_S: the sales (S) or purchase (B) analysis code of a stock record's price line.
create or replace function dbo.aa_stk_prices_edit_s(ps_user_id text, ps_stock_code text, ps_type text, ps_analysis text,
  ps_price_line text default '1') returns integer language plpgsql as $$
begin
  if ps_type = 'S' then
    update dbo.prc_price_recs set prc_sop_analysis = ps_analysis where prcode = ps_stock_code and prc_price_line = ps_price_line::integer;
  elsif ps_type = 'B' then
    update dbo.prc_price_recs set prc_pop_analysis = ps_analysis where prcode = ps_stock_code and prc_price_line = ps_price_line::integer;
  else
    raise exception 'Unknown price type %', ps_type;
  end if;
  if not found then raise exception 'Price line % of stock code % does not exist', ps_price_line, ps_stock_code; end if;
  return 0;
end $$;

-- aa_process_sl_trn_temp_s: the staged lines of one transaction (sl_tran_id = ps_trn_temp_id); status 1 validates
-- them (account, bank analysis code), 2 also posts them (a PAY lowers the account's balance) and clears them.
create or replace function dbo.aa_process_sl_trn_temp_s(ps_user_id text, ps_trn_temp_id text, ps_proccess_status text)
  returns integer language plpgsql as $$
declare
  t dbo.sl_trn_temp%rowtype;
  n integer := 0;
begin
  for t in select * from dbo.sl_trn_temp where sl_tran_id = ps_trn_temp_id and sl_status_temp = 0 order by sl_detail_line_no loop
    n := n + 1;
    if not exists (select 1 from dbo.sl_accounts where cucode = t.sl_customer_code) then
      raise exception 'Account % does not exist', t.sl_customer_code;
    end if;
    if t.sl_transaction_type = 'PAY' and not exists (select 1 from dbo.sl_analysis where sacode = t.sl_detail_analysis_code and satype_s_b_d = 'B') then
      raise exception 'Bank % does not exist', t.sl_detail_analysis_code;
    end if;
    if ps_proccess_status = '2' then
      insert into dbo.sl_transactions (st_copycust, st_trantype, st_header_ref, st_batch_ref, st_description, st_trandate,
        st_gross, st_bank_code, st_currencycode, st_user)
      values (t.sl_customer_code, t.sl_transaction_type, t.sl_tran_reference, t.sl_batch_reference, t.sl_tran_description,
        t.sl_tran_date, t.sl_detail_home_value, t.sl_detail_analysis_code, t.sl_currencycode, ps_user_id);
      update dbo.sl_accounts set cu_balance = cu_balance
        + case when t.sl_transaction_type = 'PAY' then -t.sl_detail_home_value else t.sl_detail_home_value end
       where cucode = t.sl_customer_code;
    end if;
  end loop;
  if n = 0 then raise exception 'No staged transaction %', ps_trn_temp_id; end if;
  if ps_proccess_status = '2' then delete from dbo.sl_trn_temp where sl_tran_id = ps_trn_temp_id; end if;
  return 0;
end $$;

-- The CRM's card payment receipts and the bank (general ledger) code of each payment type and currency
-- (OData PaymentReceipts, PaymentTypeCurrencies); a currency's ISO code (OData ForeignCurrencies).
create table if not exists dba.paymentreceipt (
  paymentid integer primary key,
  opco_code varchar(30),
  sledgerid varchar(30),
  quoteno integer,
  typeid varchar(30),
  isocurrency varchar(3),
  value numeric(14,2),
  glcode varchar(30),
  receiptref varchar(30),
  cardtransref varchar(60),
  cardtransdate timestamp,
  status integer default 0
);
create table if not exists dba.paymenttypecurrency (
  typecode varchar(30),
  opco_code varchar(30),
  fcurrcode varchar(10),
  glcode varchar(30),
  primary key (typecode, opco_code, fcurrcode)
);
alter table dba.fcurrency add column if not exists isocode varchar(3);
create or replace view dba.paymentreceipts as
  select paymentid, opco_code as operatingcompanycode, sledgerid as salesledgerid, quoteno as quoteid, typeid,
         isocurrency, value, glcode as generalledgercode, receiptref as receipttransactionreference,
         cardtransref as cardtransactionref, cardtransdate as cardtransactiondate, status
    from dba.paymentreceipt;
create or replace view dba.paymenttypecurrencies as
  select typecode, opco_code as operatingcompanycode, fcurrcode as currencycode, glcode as generalledgercode
    from dba.paymenttypecurrency;
create or replace view dba.foreigncurrencies as
  select opco_code as operatingcompanycode, fcurrcode as currencycode, fcurrdesc as description, fcurrdec as decimals,
         isocode, homecurrency
    from dba.fcurrency;

-- Sales ledger accounts as AA_SL_ACCOUNT_INSERT_EDIT_S writes them; the company's home country (sys_datainfo) and the
-- countries with their EC flag and trade defaults (sys_country).
alter table dbo.sl_accounts add column if not exists cuaddress text;
alter table dbo.sl_accounts add column if not exists cu_address_user1 varchar(60);
alter table dbo.sl_accounts add column if not exists cu_address_user2 varchar(60);
alter table dbo.sl_accounts add column if not exists cupostcode varchar(20);
alter table dbo.sl_accounts add column if not exists cu_country varchar(60);
alter table dbo.sl_accounts add column if not exists cuphone varchar(30);
alter table dbo.sl_accounts add column if not exists cufax varchar(30);
alter table dbo.sl_accounts add column if not exists cuemail varchar(255);
alter table dbo.sl_accounts add column if not exists cu_export_code char(1);
alter table dbo.sl_accounts add column if not exists cu_vat_reg_no varchar(30);
alter table dbo.sl_accounts add column if not exists cu_country_code varchar(10);
alter table dbo.sl_accounts add column if not exists cu_ec_delivery varchar(10);
alter table dbo.sl_accounts add column if not exists cu_ec_trn_nature varchar(10);
alter table dbo.sl_accounts add column if not exists cu_ec_trn_mode varchar(10);
alter table dbo.sl_accounts add column if not exists cu_price_key integer;
alter table dbo.sl_accounts add column if not exists cu_user_created varchar(8);
alter table dbo.sl_accounts add column if not exists cu_user_modified varchar(8);
create table if not exists dbo.sys_datainfo (
  home_country varchar(10)
);
create table if not exists dbo.sys_country (
  co_code varchar(10) primary key,
  co_name varchar(60),
  co_ec_flag smallint default 0,
  co_del_terms varchar(10),
  co_trn_nature varchar(10),
  co_trnsprt_mode varchar(10)
);

-- AA_SL_ACCOUNT_INSERT_EDIT_S: args in the procedure's order (default_string, insert_flag, user_id, account,
-- account_type, name, address, address_user1, address_user2, postcode, phone, fax, mobile_number, email,
-- internet_address, currency_code = 16, any_currency, export_code = 18, analysis, tax_code = 20, bank_analysis,
-- vat_reg_no = 22, country_code = 23, ec_delivery, ec_trn_nature, ec_trn_mode = 26, ..., on_stop = 30, ...,
-- price_key = 32, ..., credit_limit = 35, ..., sort = 47, user1..3 = 48..50, ..., contact = 53, ..., salute = 58);
-- @PS_Country by name. insert_flag 1 adds the account, 0 edits it.
create or replace function dbo.aa_sl_account_insert_edit_s(args text[], ps_country text default null) returns integer
  language plpgsql as $$
declare
  code text := nullif(trim(args[4]), '');
  found_it boolean;
begin
  if code is null then raise exception 'An account code must be given'; end if;
  select exists (select 1 from dbo.sl_accounts where cucode = code) into found_it;
  if args[2] = '1' and found_it then raise exception 'Account % already exists', code; end if;
  if coalesce(args[2], '0') <> '1' and not found_it then raise exception 'Account % does not exist', code; end if;
  if args[2] = '1' then
    insert into dbo.sl_accounts (cucode, cu_user_created) values (code, args[3]);
  end if;
  update dbo.sl_accounts set cuname = args[6], cuaddress = args[7], cu_address_user1 = args[8], cu_address_user2 = args[9],
    cupostcode = args[10], cuphone = args[11], cufax = args[12], cuemail = args[14], cu_currency_code = args[16],
    cu_export_code = args[18], cu_tax_code = args[20], cu_vat_reg_no = args[22], cu_country_code = nullif(args[23], ''),
    cu_ec_delivery = args[24], cu_ec_trn_nature = args[25], cu_ec_trn_mode = args[26],
    cu_on_stop = coalesce(nullif(args[30], '')::smallint, 0), cu_price_key = nullif(args[32], '')::integer,
    cu_credit_limit = coalesce(nullif(args[35], '')::double precision, 0), cusort = args[47], cuuser1 = args[48],
    cuuser2 = args[49], cuuser3 = args[50], cucontact = args[53], cusalute = args[58], cu_country = ps_country,
    cu_user_modified = case when args[2] = '1' then cu_user_modified else args[3] end
   where cucode = code;
  return 0;
end $$;

-- A stock record's physical and allocated quantities (024's Stock Levels).
alter table dbo.stk_stock add column if not exists stk_physical numeric(14,4) default 0;
alter table dbo.stk_stock add column if not exists stk_allocated numeric(14,4) default 0;

-- Supplier accounts (024's Purchase Ledger) and stock categories (Product Categories).
create table if not exists dbo.pl_accounts (
  sucode varchar(10) primary key,
  suname varchar(60),
  suaddress text,
  supostcode varchar(20),
  suphone varchar(30),
  sufax varchar(30),
  suemail varchar(255),
  su_currency_code varchar(10),
  su_do_not_use smallint default 0
);
create table if not exists dbo.stk_category (
  cat_code varchar(30) primary key,
  cat_description varchar(60)
);

-- The contacts of customer and supplier accounts (024's missing customer/supplier imports make CRM contacts of them).
create table if not exists dbo.sl_contacts (
  cucode varchar(10) not null,
  contact_id integer not null,
  address_id varchar(30),
  title varchar(20), forename varchar(60), surname varchar(60), salutation varchar(60), jobtitle varchar(60),
  email varchar(255), mobile varchar(30), do_not_email smallint default 0,
  primary key (cucode, contact_id)
);
create table if not exists dbo.pl_contacts (
  sucode varchar(10) not null,
  contact_id integer not null,
  address_id varchar(30),
  title varchar(20), forename varchar(60), surname varchar(60), salutation varchar(60), jobtitle varchar(60),
  email varchar(255), mobile varchar(30), do_not_email smallint default 0,
  primary key (sucode, contact_id)
);
-- A delivery location taken from an accounts system: its operating company, ledger, the accounts system's address id
-- (024's missing customers link contacts to it; the delivery address sync keeps it), and whether it is obsolete.
alter table dba.deliverylocations add column if not exists opco varchar(30);
alter table dba.deliverylocations add column if not exists sledgerid varchar(30);
alter table dba.deliverylocations add column if not exists accountsid varchar(30);
alter table dba.deliverylocations add column if not exists obsolete integer default 0;
-- A stock record's category (024's Stock Items); a CRM product's type, private memo and web catalogue flag.
alter table dbo.stk_stock add column if not exists stk_category varchar(30);
alter table dba.proditem add column if not exists prodtype varchar(10);
alter table dba.proditem add column if not exists privatememo text;
alter table dba.proditem add column if not exists webcatalog varchar(1) default '0';
-- The delivery addresses of customer accounts (024's Delivery Address Sync).
create table if not exists dbo.sl_addresses (
  ad_acc_code varchar(10) not null,
  ad_code varchar(30) not null,
  ad_name varchar(128),
  ad_address text,
  ad_postcode varchar(20),
  ad_country varchar(60),
  primary key (ad_acc_code, ad_code)
);
-- A price record's product text and notes (024's Price Items).
alter table dbo.prc_price_recs add column if not exists pr_text text;
alter table dbo.prc_price_recs add column if not exists pr_notes text;
