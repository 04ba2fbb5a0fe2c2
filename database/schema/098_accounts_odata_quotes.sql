-- The OData API stand-in's Quotes and QuoteLines (replace 097's views) and the sets HomeCurrencies and Countries.
-- The API's quote models read the overall and settlement discount percentages and the scaled quantities as whole
-- numbers (Integer?), so the views give them as integers. A quote's OnHold and Repeat flags are its own columns.
alter table dba.quotehdr add column if not exists onhold smallint not null default 0;
alter table dba.quotehdr add column if not exists repeat smallint not null default 0;
-- The order a quote becomes: its order date (set when the CRM confirms it), due date, status, type, urgency and part
-- delivery (011's and 024's confirmations), and a line's back-to-back flag.
alter table dba.quotehdr add column if not exists orderduedate timestamp;
alter table dba.quotehdr add column if not exists orderdate timestamp;
alter table dba.quotehdr add column if not exists orderstatus varchar(30);
alter table dba.quotehdr add column if not exists ordertype varchar(3);
alter table dba.quotehdr add column if not exists urgent smallint not null default 0;
alter table dba.quotehdr add column if not exists nopartdelivery smallint not null default 0;
alter table dba.quotelne add column if not exists backtoback smallint not null default 0;
drop view if exists dba.quotes;
create view dba.quotes as
  select quoteno as quoteid, opco_code as operatingcompanycode, contno as contactid, divno as divisionid,
         customerorderref as customerorderreference, value, statusflag, targetledger, pluginonhold, statusid, ordernumber,
         salesledgerorderplacedonid, createdby as orderedby, deliveryname, deliveryaddress1 as deliveryaddressline1,
         deliveryaddress2 as deliveryaddressline2, deliveryaddress3 as deliveryaddressline3,
         deliveryaddress4 as deliveryaddressline4, deliveryaddress5 as deliveryaddressline5, deliverypostcode,
         deliverycountry, deliverynotes1, deliverynotes2, quotetype, onhold, repeat, grossvalue, tax,
         orderdate, orderduedate, urgent, nopartdelivery,
         round(overalldiscountpercent)::integer as overalldiscountpercentage, settlementdays1,
         round(settlementdiscountpercent1)::integer as settlementdiscountpercentage1, fcurr as currencycode,
         fdecimals as foreigncurrencydecimals, frate as foreignexchangerate,
         fvalue / power(10::numeric, coalesce(fdecimals, 0)) as decimalforeignnetvalue,
         ftax / power(10::numeric, coalesce(fdecimals, 0)) as decimalforeigntaxvalue
    from dba.quotehdr;
drop view if exists dba.quotelines;
create view dba.quotelines as
  select l.quoteno as quoteid, l.lineid, l.lineno as sequence, l.opco_code as operatingcompanycode,
         l.cn_ref as productitemid, l."desc" as description, l.qtlnmemo as extendeddescription,
         round(l.qty)::bigint as quantity, l.qtytype as quantitytype, l.qtydecimal as quantitydecimals,
         l.qtyfactor as quantityfactor, l.fcurrprice as foreigncurrencyprice, l.fselldecimals as foreignselldecimals,
         l.warehousecode, l.price, l.selldecimals, l.costprice, l.costdecimals, round(l.discount)::integer as discount,
         l.backtoback, coalesce(l.taxvalue, 0) / power(10::numeric, coalesce(q.fdecimals, 0)) as decimaltaxvalue,
         l.qty / power(10::numeric, coalesce(l.qtydecimal, 0)) as decimalquantity, l.taxcode,
         coalesce(l.vatpercent, 0) as vatpercentage, coalesce(l.taxvalue, 0) as taxvalue,
         l.fcurrprice / power(10::numeric, coalesce(l.fselldecimals, 0)) as decimalforeignprice,
         l.costprice / power(10::numeric, coalesce(l.costdecimals, 0)) as decimalcostprice,
         round(l.fcurrprice / power(10::numeric, coalesce(l.fselldecimals, 0)) * l.qty / power(10::numeric, coalesce(l.qtydecimal, 0))
               * (1 - coalesce(l.discount, 0) / 100), coalesce(q.fdecimals, 2)) as decimalforeignnetvalue,
         l.discount as decimaldiscountpercentage, l.statusflag
    from dba.quotelne l join dba.quotehdr q on q.quoteno = l.quoteno;
-- An operating company's home currency (the ISO code of its currency's fcurrency row) and the countries.
create or replace view dba.homecurrencies as
  select h.opco_code as operatingcompanycode, h.opco_desc as description, h.currcode as code,
         h.currdesc as currencydescription, f.isocode, h.country as countrycode
    from dba.homecurrency h left join dba.fcurrency f on f.opco_code = h.opco_code and f.fcurrcode = h.currcode;
create or replace view dba.countries as
  select countrycode, country as countryname, obsolete from dba.country;
-- A product's type (STOCK or PRICE: how 024 stages an order line) beside 097's ProductItems.
create or replace view dba.productitems as
  select opco_code as operatingcompanycode, prodref as productitemid, cataloguecode, proddesc as description,
         prodcateg as categoryid, templateprodref as templateproductitemid, altref1 as alternatereference1, barcode,
         defaultwarehouse, statusflag, memo as internalnotes, obsolete,
         prodsell / power(10::numeric, coalesce(selldecimals, 0)) as decimalsellingprice,
         prodcost / power(10::numeric, coalesce(costdecimals, 0)) as decimalcostprice, department, prodtype as type
    from dba.proditem;
-- System options as the API keeps them (SystemOptions: with their group and descriptions) and per operating company
-- (SystemOptionByOperatingCompanies over dba.options_homecurrency, which admin_get_option reads first).
alter table dba.options add column if not exists "group" varchar(30);
alter table dba.options add column if not exists description varchar(255);
alter table dba.options add column if not exists extendeddescription varchar(1000);
alter table dba.options add column if not exists overridable smallint default 0;
create or replace view dba.systemoptionbyoperatingcompanies as
  select option as optionid, opco_code as operatingcompanycode, value from dba.options_homecurrency;
