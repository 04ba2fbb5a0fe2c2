-- Tables, columns and functions that 026's admin, quote pricing and CMS jobs use.
-- The report definitions admin (d_admin_reportdefs) lists each definition's comment and when it last changed.
alter table dba.system_reportdefs add column if not exists memo varchar(255);
alter table dba.system_reportdefs add column if not exists lastupdatedtimestamp timestamp default current_timestamp;
-- A definition is stored in slices over reportdef..reportdef15 and read back by joining them, so the unused
-- slices hold '' (a null slice would make the whole definition null).
do $$ begin
  for i in 2..15 loop
    execute format('alter table dba.system_reportdefs alter column reportdef%s set default ''''', i);
    execute format('update dba.system_reportdefs set reportdef%s = '''' where reportdef%s is null', i, i);
  end loop;
end $$;

-- SQL Anywhere compares a string with a number as numbers (026's quote save: options."value" = 1).
-- (text, integer), so that a string compared with a literal 'x' stays a string comparison.
create or replace function dba.sa_text_eq_int(text, integer) returns boolean language sql immutable as
  $$ select case when $1 ~ '^\s*-?[0-9]+(\.[0-9]*)?\s*$' then $1::numeric = $2 else false end $$;
do $$ begin
  if not exists (select from pg_operator where oprname = '=' and oprleft = 'text'::regtype and oprright = 'integer'::regtype) then
    create operator dba.= (leftarg = text, rightarg = integer, function = dba.sa_text_eq_int);
  end if;
end $$;

-- Quotes: currencies, the header's and lines' columns, product pricing (price lists, warehouse prices) and VAT.
-- Money columns hold whole numbers scaled by their decimals (12.50 at 2 decimals is 1250); rates are scaled by 10000.
create table if not exists dba.fcurrency (
  opco_code varchar(30),
  fcurrcode varchar(10),
  fcurrdesc varchar(60),
  fcurrrate integer,
  fcurrmult integer,
  fcurrdec integer,
  homecurrency integer default 0,
  fcurrmask varchar(30),
  roundingmethod integer default 1,
  primary key (opco_code, fcurrcode)
);
-- The quote header as 028's schema creates it (schema files load in name order; this one may come first).
create table if not exists dba.quotehdr (
  quoteno integer primary key,
  contno integer,
  divno integer,
  opco_code varchar(30),
  customerorderref varchar(60),
  deliveryname varchar(128),
  deliveryaddress1 varchar(60), deliveryaddress2 varchar(60), deliveryaddress3 varchar(60),
  deliveryaddress4 varchar(60), deliveryaddress5 varchar(60),
  deliverycountry varchar(60),
  deliverypostcode varchar(20),
  deliverynotes1 varchar(255),
  deliverynotes2 varchar(255)
);
alter table dba.homecurrency add column if not exists country varchar(60);
alter table dba.homecurrency add column if not exists currmask varchar(30) default '#,##0.00';
alter table dba.division add column if not exists oprano varchar(30);
alter table dba.sledger add column if not exists compoundoveralldiscount integer;
alter table dba.sledger add column if not exists overalldiscount numeric(9,4);
alter table dba.sledger add column if not exists settlementdiscount1 numeric(9,4);
alter table dba.sledger add column if not exists settlementdiscount2 numeric(9,4);
alter table dba.sledger add column if not exists settlementdays1 integer;
alter table dba.sledger add column if not exists settlementdays2 integer;
alter table dba.proditem add column if not exists memo varchar(2000);
alter table dba.proditem add column if not exists webproddesc varchar(255);
alter table dba.proditem add column if not exists webprodextdesc varchar(2000);
alter table dba.proditem add column if not exists allowsplit varchar(1) default '0';
alter table dba.proditem add column if not exists weballowsplit varchar(1);
alter table dba.proditem add column if not exists qtytype varchar(1) default 'D';
alter table dba.proditem add column if not exists qtyfactor integer default 0;
alter table dba.proditem add column if not exists pack varchar(30);
alter table dba.proditem add column if not exists purchasecurrency varchar(10) default '';
alter table dba.proditem add column if not exists purchasecost integer;
alter table dba.proditem add column if not exists purchasecostdecimals integer;
alter table dba.proditem add column if not exists allowlinediscount varchar(1) default '1';
alter table dba.proditem add column if not exists allowoveralldiscount varchar(1) default '1';
alter table dba.proditem add column if not exists allowsettlementdiscount varchar(1) default '1';
alter table dba.proditem add column if not exists discmat varchar(30);
alter table dba.proditem add column if not exists defaultwarehouse varchar(30);
alter table dba.proditem add column if not exists saleprice integer;
alter table dba.proditem add column if not exists salefrom date;
alter table dba.proditem add column if not exists saleto date;
alter table dba.proditem add column if not exists nextprice integer;
alter table dba.proditem add column if not exists nextpricestart date;
alter table dba.proditem add column if not exists defaultsupersededby varchar(40);
alter table dba.proditem add column if not exists supersededqtyratio numeric(12,4);
alter table dba.proditem add column if not exists supersededqtymultiply integer;
alter table dba.quotehdr add column if not exists quotetype varchar(10);
alter table dba.quotehdr add column if not exists fcurr varchar(10);
alter table dba.quotehdr add column if not exists frate integer;
alter table dba.quotehdr add column if not exists fmult integer;
alter table dba.quotehdr add column if not exists fdecimals integer;
alter table dba.quotehdr add column if not exists compoundoveralldiscount integer;
alter table dba.quotehdr add column if not exists overalldiscountpercent numeric(9,4) default 0;
alter table dba.quotehdr add column if not exists overalldiscountvalue bigint;
alter table dba.quotehdr add column if not exists overalldiscountfvalue bigint;
alter table dba.quotehdr add column if not exists settlementdiscountpercent1 numeric(9,4);
alter table dba.quotehdr add column if not exists settlementdiscountpercent2 numeric(9,4);
alter table dba.quotehdr add column if not exists settlementdays1 integer;
alter table dba.quotehdr add column if not exists settlementdays2 integer;
alter table dba.quotehdr add column if not exists settlementvalue1 bigint;
alter table dba.quotehdr add column if not exists settlementvalue2 bigint;
alter table dba.quotehdr add column if not exists settlementfvalue1 bigint;
alter table dba.quotehdr add column if not exists settlementfvalue2 bigint;
alter table dba.quotehdr add column if not exists "value" bigint;
alter table dba.quotehdr add column if not exists costvalue bigint;
alter table dba.quotehdr add column if not exists fvalue bigint;
alter table dba.quotehdr add column if not exists tax bigint;
alter table dba.quotehdr add column if not exists ftax bigint;
alter table dba.quotehdr add column if not exists grossvalue bigint;
alter table dba.quotehdr add column if not exists fgrossvalue bigint;
alter table dba.quotehdr add column if not exists cardvalue bigint;
alter table dba.quotehdr add column if not exists vatregcode varchar(30);
alter table dba.quotehdr add column if not exists enddate date;
alter table dba.quotehdr add column if not exists ammenddate timestamp;
alter table dba.quotehdr add column if not exists temporder integer default 0;
alter table dba.quotehdr add column if not exists paymentcurrencyiso varchar(10);
alter table dba.quotehdr add column if not exists statusflag varchar(1) default 'A';
create table if not exists dba.quote_xtra (
  quoteno integer primary key
);
create table if not exists dba.quotelne (
  lineid integer primary key,
  quoteno integer,
  lineno numeric(12,4),
  opco_code varchar(30),
  cn_ref varchar(40),
  "desc" varchar(255),
  qtlnmemo varchar(2000),
  qty numeric(14,4) default 1,
  qtytype varchar(1),
  qtydecimal integer,
  qtyfactor integer,
  allowsplit varchar(1),
  stocked varchar(1),
  pack varchar(30),
  unitdescription varchar(30),
  price bigint,
  selldecimals integer,
  fcurrprice bigint,
  fselldecimals integer,
  sellpricetype varchar(1),
  costprice bigint,
  costdecimals integer,
  purchasecurrency varchar(10),
  purchasecost bigint,
  purchasecostdecimals integer,
  discount numeric(9,4) default 0,
  useoveralldiscount varchar(1),
  usesettlementdiscount varchar(1),
  taxcode varchar(10),
  vatpercent numeric(9,4),
  taxvalue bigint,
  warehousecode varchar(30),
  promotionid varchar(30),
  supersededprodref varchar(40),
  thisisagroup varchar(1) default '0',
  pricewithgroupp varchar(1) default '0',
  subtotalgroup varchar(1) default '0',
  newtableforgroup varchar(1) default '0',
  newpageforgroup varchar(1) default '0',
  grouptitle varchar(255),
  statusflag varchar(1) default 'A'
);
create table if not exists dba.costpriceexchangerates (
  opco varchar(30),
  fromcurrency varchar(10),
  tocurrency varchar(10),
  fcurrmult integer,
  fcurrrate numeric(14,6),
  primary key (opco, fromcurrency, tocurrency)
);
create table if not exists dba.quotehdr_costpriceexchangerates (
  quoteno integer,
  fromcurrency varchar(10),
  fcurrmult integer,
  fcurrrate numeric(14,6),
  primary key (quoteno, fromcurrency)
);
create table if not exists dba.stockbywarehouse (
  opco varchar(30),
  stockref varchar(40),
  warehousecode varchar(30),
  sellprice integer,
  costprice integer,
  physicalstock numeric(14,4),
  salesorders numeric(14,4),
  primary key (opco, stockref, warehousecode)
);
create table if not exists dba.pricelist (
  opco_code varchar(30),
  pricelisttype varchar(1),
  sledgerid varchar(30),
  pricelistcode varchar(30),
  prodref varchar(40),
  currencycode varchar(10),
  pricelistdesc varchar(255),
  sellingprice integer,
  selldecimals integer,
  saleprice integer,
  salefrom date,
  saleto date,
  nextprice integer,
  nextpricestart date,
  allowlinediscount varchar(1),
  allowoveralldiscount varchar(1),
  allowsettlementdiscount varchar(1),
  quantity1 integer,
  qtyprice1 integer,
  qtysaleprice1 integer,
  qtynextprice1 integer,
  quantity2 integer,
  qtyprice2 integer,
  qtysaleprice2 integer,
  qtynextprice2 integer,
  quantity3 integer,
  qtyprice3 integer,
  qtysaleprice3 integer,
  qtynextprice3 integer,
  quantity4 integer,
  qtyprice4 integer,
  qtysaleprice4 integer,
  qtynextprice4 integer,
  quantity5 integer,
  qtyprice5 integer,
  qtysaleprice5 integer,
  qtynextprice5 integer,
  quantity6 integer,
  qtyprice6 integer,
  qtysaleprice6 integer,
  qtynextprice6 integer,
  quantity7 integer,
  qtyprice7 integer,
  qtysaleprice7 integer,
  qtynextprice7 integer,
  quantity8 integer,
  qtyprice8 integer,
  qtysaleprice8 integer,
  qtynextprice8 integer,
  quantity9 integer,
  qtyprice9 integer,
  qtysaleprice9 integer,
  qtynextprice9 integer,
  quantity10 integer,
  qtyprice10 integer,
  qtysaleprice10 integer,
  qtynextprice10 integer,
  primary key (opco_code, pricelisttype, sledgerid, pricelistcode, prodref, currencycode)
);
create table if not exists dba.prodcatgpricelist (
  opco varchar(30),
  pricetype varchar(1),
  pricegroup varchar(30),
  prodcateg varchar(30),
  currencycode varchar(10),
  minqty integer,
  qtyprice integer,
  selldecimals integer,
  discount numeric(14,4),
  disctype varchar(1),
  primary key (opco, pricetype, pricegroup, prodcateg, currencycode, minqty)
);

-- VAT: the VAT country of a delivery country (026's given SQL names vatcountry's columns), the rate of a tax code.
create table if not exists dba.vatcountry (
  opco varchar(30),
  countrycode varchar(10),
  isocountry varchar(10),
  primary key (opco, countrycode)
);
create table if not exists dba.vatrate (
  opco_code varchar(30) not null,
  taxcode varchar(10) not null,
  description varchar(60),
  rate numeric(9,4),
  primary key (opco_code, taxcode)
);
-- H(ome) when the country is the opco's own (or none is given), else X (abroad).
create or replace function dba.getsalesvatcountrytype(opco varchar, countrycode varchar) returns varchar language sql stable as $$
  select (case when coalesce($2, '') = '' or exists (select from dba.homecurrency h where h.opco_code = $1 and h.country = $2)
               or not exists (select from dba.homecurrency h where h.opco_code = $1 and coalesce(h.country, '') <> '')
          then 'H' else 'X' end)::varchar
$$;
-- D(omestic) at home; abroad B(usiness) with a VAT registration, else C(onsumer).
create or replace function dba.getsalesvattranstype(vatregcode varchar, countrytype varchar) returns varchar language sql immutable as $$
  select (case when coalesce($2, 'H') = 'H' then 'D' when coalesce(trim($1), '') <> '' then 'B' else 'C' end)::varchar
$$;
-- The rate of the tax code (the same for every country and transaction type).
create or replace function dba.getsalesvatrate(opco varchar, countrytype varchar, transtype varchar, taxcode varchar, ondate date)
returns numeric language sql stable as $$
  select r.rate from dba.vatrate r where r.opco_code = $1 and r.taxcode = $4
$$;
-- Which bespoke pricing functions the database has: one '1'/'0' a function, in the order 026 reads them.
create or replace function dba.detail_pricingfunctions() returns varchar language sql stable as $$
  select string_agg(case when exists (select from pg_proc p join pg_namespace n on n.oid = p.pronamespace
                                       where n.nspname = 'dba' and p.proname = f) then '1' else '0' end, '' order by i)::varchar
    from unnest(array['xp_getcustomprice_before_byprodref', 'xp_getcustomprice_after_byprodref',
                      'xp_getcustomdiscount_before_byprodref', 'xp_getcustomdiscount_after_byprodref']) with ordinality as t(f, i)
$$;

-- Database pricing (system option "use database pricing" = 1): the result sets of the DataWindows d_sp_calculatedefaults
-- (a line's defaults from its product) and d_sp_calculateforcrm (a line's price, discount and tax), priced as 026's own
-- code prices a line: a price list of the customer's ledger (quantity breaks, sale and next prices), else a warehouse
-- price, else the product's own price; the header's overall discount (a percentage) when it applies to each product, as
-- the line's discount in hundredths of a percent (10% is 1000); VAT from the tax tables.
create or replace function dba.sp_calculatedefaults(p_quoteno integer, p_prodref varchar)
returns table (proddesc varchar, extendeddesc varchar, allowsplit integer, qtytype varchar, qtydecimal integer, qtyfactor integer,
  stocked integer, pack varchar, selldecimals integer, costdecimals integer, unitdescription varchar, price bigint, cost bigint,
  purchasecurrency varchar, purchasecostdecimals integer, purchasecost bigint, allowlinediscount integer,
  allowoveralldiscount integer, allowsettlementdiscount integer, defaultwarehouse varchar)
language sql stable as $$
  select coalesce(p.proddesc, '')::varchar, coalesce(p.memo, '')::varchar, coalesce(p.allowsplit, '0')::integer,
         coalesce(p.qtytype, 'D')::varchar, coalesce(p.qtydecimal, 0), coalesce(p.qtyfactor, 0), (coalesce(p.stocked, '0') = '1')::integer,
         coalesce(p.pack, '0')::varchar, coalesce(p.selldecimals, 2), coalesce(p.costdecimals, 2), p.unitdescription::varchar,
         coalesce(p.prodsell, 0)::bigint, coalesce(p.prodcost, 0)::bigint, coalesce(p.purchasecurrency, '')::varchar,
         coalesce(p.purchasecostdecimals, p.costdecimals, 2), coalesce(p.purchasecost, p.prodcost, 0)::bigint,
         coalesce(p.allowlinediscount, '1')::integer, coalesce(p.allowoveralldiscount, '1')::integer,
         coalesce(p.allowsettlementdiscount, '1')::integer, coalesce(p.defaultwarehouse, '')::varchar
    from (select 1) one
    left join dba.quotehdr h on h.quoteno = p_quoteno
    left join dba.proditem p on p.opco_code = h.opco_code and p.prodref = p_prodref and coalesce(trim(p_prodref), '') <> ''
$$;
create or replace function dba.sp_calculateforcrm(p_opco varchar, p_prodref varchar, p_fcurr varchar, p_qty numeric, p_ledger varchar,
  p_quoteno integer, p_warehouse varchar, p_taxcode varchar, p_price integer, p_discount integer)
returns table (home_price_raw bigint, home_selldecimals integer, foreign_price_raw bigint, foreign_selldecimals integer,
  home_cost_raw bigint, home_costdecimals integer, discount_raw numeric, linedesc varchar, pricetype varchar,
  allowlinediscount integer, allowoveralldiscount integer, allowsettlementdiscount integer, taxcode varchar, taxrate numeric,
  taxvalue_raw bigint)
language plpgsql stable as $$
declare
  p dba.proditem; l dba.sledger; pl dba.pricelist; h dba.quotehdr; f dba.fcurrency;
  v_price bigint; v_decs integer; v_cost bigint; v_type varchar := 'L'; v_desc varchar; v_disc numeric := 0;
  v_tax varchar; v_ctype varchar; v_rate numeric; v_w bigint; i integer; q integer; qp bigint;
begin
  select * into p from dba.proditem where proditem.opco_code = p_opco and proditem.prodref = p_prodref;
  if not found then return; end if;
  select * into l from dba.sledger where sledger.opco = p_opco and sledger.sledgerid = p_ledger;
  select * into h from dba.quotehdr where quotehdr.quoteno = p_quoteno;
  v_desc := p.proddesc; v_decs := coalesce(p.selldecimals, 2); v_cost := coalesce(p.prodcost, 0);
  -- the product's price on today's date
  v_price := coalesce(p.prodsell, 0);
  if p.nextpricestart > date '1970-01-01' and current_date >= p.nextpricestart then v_price := p.nextprice; end if;
  if p.salefrom > date '1970-01-01' and current_date between p.salefrom and p.saleto then v_price := p.saleprice; end if;
  -- a warehouse's own prices
  select s.sellprice, s.costprice into v_w, qp from dba.stockbywarehouse s
   where s.opco = p_opco and s.stockref = p_prodref and s.warehousecode = p_warehouse;
  if coalesce(v_w, 0) <> 0 then v_price := v_w; end if;
  if coalesce(qp, 0) <> 0 then v_cost := qp; end if;
  -- the customer's price list (its own account's list first, then the ledger's price list)
  select * into pl from dba.pricelist x
   where x.opco_code = p_opco and x.prodref = p_prodref and (x.sledgerid = p_ledger or x.pricelistcode = coalesce(nullif(trim(l.pricelist), ''), '*'))
     and (x.currencycode = coalesce(p_fcurr, '') or coalesce(p_fcurr, '') = '')
   order by x.sledgerid desc limit 1;
  if found then
    v_type := 'S'; v_price := pl.sellingprice;
    if coalesce(pl.selldecimals, 0) > 0 then v_decs := pl.selldecimals; end if;
    if coalesce(pl.pricelistdesc, '') <> '' then v_desc := pl.pricelistdesc; end if;
    if pl.nextpricestart > date '1970-01-01' and current_date >= pl.nextpricestart then v_price := pl.nextprice; end if;
    if pl.salefrom > date '1970-01-01' and current_date between pl.salefrom and pl.saleto then v_price := pl.saleprice; end if;
    for i in 1..10 loop
      execute format('select ($1).quantity%s, ($1).qtyprice%s', i, i) into q, qp using pl;
      if q is not null and not (q = 0 and qp = 0) and p_qty >= q then v_price := qp; end if;
    end loop;
  end if;
  -- the quote's overall discount when it is applied to each product
  if p_discount = 1 and h.compoundoveralldiscount = 0 and coalesce(p.allowlinediscount, '1') = '1' then
    v_disc := coalesce(h.overalldiscountpercent, 0) * 100;
  end if;
  -- tax: the line's code, else the ledger's, else the product's
  v_tax := coalesce(nullif(trim(p_taxcode), ''), nullif(trim(l.taxcode), ''), p.vatcode);
  v_ctype := dba.getsalesvatcountrytype(p_opco, coalesce(l.countrycode, ''));
  v_rate := coalesce(dba.getsalesvatrate(p_opco, v_ctype, dba.getsalesvattranstype(coalesce(h.vatregcode, l.vatregcode), v_ctype), v_tax, current_date), 0);
  select * into f from dba.fcurrency where fcurrency.opco_code = p_opco and fcurrency.fcurrcode = p_fcurr and coalesce(fcurrency.homecurrency, 0) = 0;
  return query select v_price, v_decs,
    case when f.fcurrcode is null then null::bigint
         else round(v_price * power(10, coalesce(f.fcurrdec, 2) - v_decs)
                    * case when f.fcurrmult = 1 then f.fcurrrate / 10000.0 else 10000.0 / nullif(f.fcurrrate, 0) end)::bigint end,
    coalesce(f.fcurrdec, 2), v_cost, coalesce(p.costdecimals, 2), v_disc, v_desc, v_type,
    coalesce(p.allowlinediscount, '1')::integer, coalesce(p.allowoveralldiscount, '1')::integer,
    coalesce(p.allowsettlementdiscount, '1')::integer, v_tax, v_rate,
    round(p_qty * v_price * power(10, 2 - v_decs) * (1 - v_disc / 10000) * v_rate / 100)::bigint;
end $$;

-- CMS (web shop) sessions: a contact's extranet login, its session rows, open baskets (quotes of temporder 3/100).
create table if not exists dba.contact_extranet (
  contno integer primary key,
  password varchar(128),
  onhold varchar(1) default '0',
  forcepasschange varchar(1) default '0',
  authoritylevel numeric(9,2) default 0,
  "comment" varchar(255) default ''
);
create table if not exists dba.contact_e_sessions (
  contno integer primary key,
  sessionid varchar(128),
  lastaction timestamp,
  timeout integer,
  impersonator integer,
  sessionxml text
);
alter table dba.division add column if not exists usesharedbaskets varchar(1) default '0';
alter table dba."user" add column if not exists contno integer;
alter table dba."user" add column if not exists epros_login varchar(1) default '0';
alter table dba.quotehdr add column if not exists sessionid varchar(128);
alter table dba.quotehdr add column if not exists createdcontact integer;
alter table dba.quotehdr add column if not exists createdby varchar(30);
alter table dba.quotehdr add column if not exists domaincode varchar(60);
alter table dba.quotehdr add column if not exists ipaddress varchar(60);
alter table dba.quotehdr add column if not exists websitedomain varchar(255);
-- The stored form of an extranet password: its SHA-256, hex.
create or replace function dba.e_hash_contact_extranet_password(password varchar) returns varchar language sql immutable as $$
  select encode(sha256(convert_to(coalesce($1, ''), 'UTF8')), 'hex')::varchar
$$;
-- An option's value for an operating company, else the general one (SQL Anywhere's dba.admin_get_option).
create or replace function dba.admin_get_option(optionname varchar, opco varchar, userid varchar default null) returns varchar
language sql stable as $$
  select coalesce((select o."value" from dba.options_homecurrency o where lower(o."option") = lower($1) and o.opco_code = $2),
                  (select o."value" from dba.options o where lower(o."option") = lower($1)))::varchar
$$;

-- Product categories, product groups and the products in a group.
create table if not exists dba.prodcatg (
  opco_code varchar(30) not null,
  prodcateg varchar(30) not null,
  categdesc varchar(128),
  cataloguecode varchar(30),
  sequence integer,
  webcatalog integer default 0,
  obsolete integer default 0,
  primary key (opco_code, prodcateg)
);
create table if not exists dba.proditemgroup (
  groupcode varchar(30),
  opco_code varchar(30),
  description varchar(255),
  primary key (groupcode, opco_code)
);
create table if not exists dba.proditemgrouping (
  groupcode varchar(30),
  opco_code varchar(30),
  prodref varchar(40),
  sequence integer default 0,
  primary key (groupcode, opco_code, prodref)
);

-- 006's Quote.CalculateLinePrices: products put in dba.sp_calculate_temp (in its own transaction, rolled back after),
-- priced by dba.sp_calculate for a loaded quote (as d_sp_calculateforcrm prices a line), read back as decimals.
create table if not exists dba.sp_calculate_temp (
  opco_code varchar(30),
  prodref varchar(40),
  qty numeric(14,4),
  price numeric(18,6),
  discount numeric(9,4),
  cost numeric(18,6),
  listdesc varchar(255),
  pricetype varchar(1),
  currencycode varchar(10),
  taxcode varchar(10),
  taxvalue numeric(18,6),
  taxrate numeric(9,4)
);
create or replace function dba.sp_calculate(p_opco varchar, p_ledger varchar, p_fcurr varchar, p_quoteno varchar,
  p_price integer, p_discount integer) returns void language plpgsql as $$
declare
  t record; r record; v_ledger varchar; v_fcurr varchar;
begin
  select coalesce(nullif(p_ledger, ''), d.oprano), coalesce(nullif(p_fcurr, ''), h.fcurr, '') into v_ledger, v_fcurr
    from dba.quotehdr h left join dba.division d on d.divno = h.divno where h.quoteno = p_quoteno::integer;
  for t in select ctid, * from dba.sp_calculate_temp where sp_calculate_temp.opco_code = p_opco loop
    select * into r from dba.sp_calculateforcrm(p_opco, t.prodref, v_fcurr, t.qty, v_ledger, p_quoteno::integer, '', '', p_price, p_discount);
    if found then
      update dba.sp_calculate_temp set price = r.home_price_raw / power(10, r.home_selldecimals), discount = r.discount_raw / 100,
        cost = r.home_cost_raw / power(10, r.home_costdecimals), listdesc = r.linedesc, pricetype = r.pricetype,
        currencycode = coalesce(nullif(v_fcurr, ''), (select f.fcurrcode from dba.fcurrency f where f.opco_code = p_opco and f.homecurrency = 1 limit 1)),
        taxcode = r.taxcode, taxvalue = r.taxvalue_raw / 100.0, taxrate = r.taxrate
       where ctid = t.ctid;
    end if;
  end loop;
end $$;

-- Columns 019's lead and division detail screens set on 026's detail DataWindows (ui019's request).
alter table dba.lead add column if not exists salesperson varchar(30);
alter table dba.lead add column if not exists createdby varchar(30);
alter table dba.division add column if not exists account_mgr varchar(30);
