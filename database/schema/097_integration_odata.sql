-- 027 and the accounting plug-ins: the OData API's ProductItems, SalesLedgers and Quotes sets (stubs/WeldaVan.ODataApi),
-- plain updatable views over the CRM tables whose columns carry the entities' property names, as 092's sets (the
-- decimal prices are the stored integer prices over their decimals, read-only).
-- A ledger changed offline is flagged until the accounts system has taken it (SalesLedgerFactory); a quote whose
-- order confirmation failed in the CRM core is put on hold by the plug-in ("COREFAILURE: <message id>").
alter table dba.sledger add column if not exists modifiedoffline smallint default 0;
-- What the plug-ins' sales ledger push reads besides (024 SalesLedgerHelper, 002's customer push).
alter table dba.sledger add column if not exists currencycode varchar(10);
alter table dba.sledger add column if not exists telephone varchar(30);
alter table dba.sledger add column if not exists fax varchar(30);
alter table dba.sledger add column if not exists email varchar(255);
alter table dba.sledger add column if not exists modelaccountused varchar(30);
alter table dba.sledger add column if not exists pricebandid integer;
alter table dba.quotehdr add column if not exists pluginonhold varchar(255);
-- An order confirmation's status, the accounts system's order number and the ledger the order went on (002's
-- Confirm Offline Orders patches them).
alter table dba.quotehdr add column if not exists statusid integer not null default 0;
alter table dba.quotehdr add column if not exists ordernumber varchar(20);
alter table dba.quotehdr add column if not exists salesledgerorderplacedonid varchar(30);
alter table dba.proditem add column if not exists obsolete smallint default 0;
alter table dba.proditem add column if not exists department varchar(10); -- as 098_exchequer.sql has it (loads after)

create or replace view dba.productitems as
  select opco_code as operatingcompanycode, prodref as productitemid, cataloguecode, proddesc as description,
         prodcateg as categoryid, templateprodref as templateproductitemid, altref1 as alternatereference1, barcode,
         defaultwarehouse, statusflag, memo as internalnotes, obsolete,
         prodsell / power(10::numeric, coalesce(selldecimals, 0)) as decimalsellingprice,
         prodcost / power(10::numeric, coalesce(costdecimals, 0)) as decimalcostprice, department
    from dba.proditem;

create or replace view dba.salesledgers as
  select opco as operatingcompanycode, sledgerid as salesledgerid, name, address1 as addressline1,
         address2 as addressline2, address3 as addressline3, address4 as addressline4, postcode, country, countrycode,
         vatregcode as vatregistrationcode, taxcode, pricelist, discountgroup, defaultwarehouse as defaultwarehouseid,
         tempaccount, modifiedoffline, ismodelaccount, compoundoveralldiscount, overalldiscount, settlementdiscount1,
         settlementdiscount2, settlementdays1, settlementdays2, closed, onstop, balance, creditlimit, currencycode,
         telephone, fax, email, modelaccountused, pricebandid
    from dba.sledger;

drop view if exists dba.quotes;
create view dba.quotes as
  select quoteno as quoteid, opco_code as operatingcompanycode, contno as contactid, divno as divisionid,
         customerorderref as customerorderreference, value, statusflag, targetledger, pluginonhold, statusid, ordernumber,
         salesledgerorderplacedonid, createdby as orderedby, deliveryname, deliveryaddress1 as deliveryaddressline1,
         deliveryaddress2 as deliveryaddressline2, deliveryaddress3 as deliveryaddressline3,
         deliveryaddress4 as deliveryaddressline4, deliverypostcode, deliverynotes1, deliverynotes2,
         overalldiscountpercent as overalldiscountpercentage, settlementdays1,
         settlementdiscountpercent1 as settlementdiscountpercentage1, fcurr as currencycode,
         fdecimals as foreigncurrencydecimals, frate as foreignexchangerate,
         fvalue / power(10::numeric, coalesce(fdecimals, 0)) as decimalforeignnetvalue,
         ftax / power(10::numeric, coalesce(fdecimals, 0)) as decimalforeigntaxvalue
    from dba.quotehdr;

-- What a quote's $expand reaches (read-only): its contact, division, their addresses, its currency, its lines.
create or replace view dba.contacts as
  select contno as contactid, divno as divisionid, addrno as addressid, title, forename, surname, email from dba.contact;
create or replace view dba.divisions as
  select divno as divisionid, divname as name, opcompany as operatingcompanycode, addrno as addressid,
         oprano as salesledgerid from dba.division;
create or replace view dba.addresses as
  select addrno as addressid, address1 as addressline1, address2 as addressline2, address3 as addressline3,
         address4 as addressline4, address5 as addressline5, postcode, country from dba.address;
create or replace view dba.currencies as
  select opco_code as operatingcompanycode, fcurrcode as currencycode, fcurrdesc as description, fcurrdec as decimals,
         isocode, isocode as accountsid from dba.fcurrency;
create or replace view dba.quotelines as
  select l.quoteno as quoteid, l.lineid, l.lineno as sequence, l.opco_code as operatingcompanycode,
         l.cn_ref as productitemid, l."desc" as description, l.qtlnmemo as extendeddescription,
         l.qty / power(10::numeric, coalesce(l.qtydecimal, 0)) as decimalquantity, l.taxcode,
         coalesce(l.vatpercent, 0) as vatpercentage, coalesce(l.taxvalue, 0) as taxvalue,
         l.fcurrprice / power(10::numeric, coalesce(l.fselldecimals, 0)) as decimalforeignprice,
         round(l.fcurrprice / power(10::numeric, coalesce(l.fselldecimals, 0)) * l.qty / power(10::numeric, coalesce(l.qtydecimal, 0))
               * (1 - coalesce(l.discount, 0) / 100), coalesce(q.fdecimals, 2)) as decimalforeignnetvalue,
         l.discount as decimaldiscountpercentage, l.statusflag
    from dba.quotelne l join dba.quotehdr q on q.quoteno = l.quoteno;

-- The API's Quotes(id)/GetExpectedLedger(): the ledger the user chose for the quote (quotehdr.targetledger, 019's quote
-- detail), else its division's sales ledger (026's quote loads division.oprano as its default ledger).
create or replace function dba.quote_expectedledger(p_quoteno integer) returns varchar language sql stable as $$
  select coalesce(nullif(trim(q.targetledger), ''), d.oprano)
    from dba.quotehdr q left join dba.division d on d.divno = q.divno where q.quoteno = p_quoteno $$;

-- The API's ProductItems/GetPrices() discount of a product on a quote: the quantity-break discount of the product's
-- discount matrix (proditem.discmat, else the product) for the ledger's discount group (dba.discmatrix, type 'G': the
-- highest break whose quantity is reached) plus the ledger's overall discount.
create or replace function dba.quote_productdiscount(p_quoteno integer, p_prodref varchar, p_quantity numeric) returns numeric
language sql stable as $$
  select coalesce((select b.discount
                     from dba.quotehdr q
                     join dba.sledger s on s.opco = q.opco_code and s.sledgerid = dba.quote_expectedledger(q.quoteno)
                     join dba.proditem p on p.opco_code = q.opco_code and p.prodref = p_prodref
                     join dba.discmatrix m on m.opco = q.opco_code and m.discountgroup = s.discountgroup and m.discounttype = 'G'
                                          and m.discountmatrix = coalesce(nullif(p.discmat, ''), p.prodref)
                     cross join lateral unnest(array[m.quantity1, m.quantity2, m.quantity3, m.quantity4, m.quantity5, m.quantity6,
                                                     m.quantity7, m.quantity8, m.quantity9, m.quantity10],
                                               array[m.qtydiscount1, m.qtydiscount2, m.qtydiscount3, m.qtydiscount4, m.qtydiscount5,
                                                     m.qtydiscount6, m.qtydiscount7, m.qtydiscount8, m.qtydiscount9, m.qtydiscount10])
                                  with ordinality as b(quantity, discount, n)
                    where q.quoteno = p_quoteno and b.quantity > 0 and b.quantity <= p_quantity
                    order by b.n desc limit 1), 0)
       + coalesce((select s.overalldiscount from dba.quotehdr q
                     join dba.sledger s on s.opco = q.opco_code and s.sledgerid = dba.quote_expectedledger(q.quoteno)
                    where q.quoteno = p_quoteno), 0) $$;
