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
alter table dba.proditem add column if not exists obsolete smallint default 0;

create or replace view dba.productitems as
  select opco_code as operatingcompanycode, prodref as productitemid, cataloguecode, proddesc as description,
         prodcateg as categoryid, templateprodref as templateproductitemid, altref1 as alternatereference1, barcode,
         defaultwarehouse, statusflag, memo as internalnotes, obsolete,
         prodsell / power(10::numeric, coalesce(selldecimals, 0)) as decimalsellingprice,
         prodcost / power(10::numeric, coalesce(costdecimals, 0)) as decimalcostprice
    from dba.proditem;

create or replace view dba.salesledgers as
  select opco as operatingcompanycode, sledgerid as salesledgerid, name, address1 as addressline1,
         address2 as addressline2, address3 as addressline3, address4 as addressline4, postcode, country, countrycode,
         vatregcode as vatregistrationcode, taxcode, pricelist, discountgroup, defaultwarehouse as defaultwarehouseid,
         tempaccount, modifiedoffline, ismodelaccount, compoundoveralldiscount, overalldiscount, settlementdiscount1,
         settlementdiscount2, settlementdays1, settlementdays2, closed, onstop, balance, creditlimit, currencycode,
         telephone, fax, email, modelaccountused, pricebandid
    from dba.sledger;

create or replace view dba.quotes as
  select quoteno as quoteid, opco_code as operatingcompanycode, contno as contactid, divno as divisionid,
         customerorderref, value, statusflag, targetledger, pluginonhold
    from dba.quotehdr;
