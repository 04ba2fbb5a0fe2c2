-- Multi-line order entry (028 MultiLineOrderEntrySearchService: CALL dba.api_business_quotehdr_addlines(quoteno, xml)):
-- the lines the user gave quantities in the quote product search, <addlines><line><prodref/><price/><desc/>
-- <extendeddesc/><qty/></line>...</addlines>, added to the quote after its last line. Each line takes its product's
-- defaults and price as a quote line does (dba.sp_calculatedefaults, dba.sp_calculateforcrm); a price, description or
-- extended description given replaces the product's. Returns the number of lines added.
create or replace function dba.api_business_quotehdr_addlines(p_quoteno integer, p_lines text) returns integer
language plpgsql as $$
declare
  h dba.quotehdr; l record; d record; c record; v_ledger varchar; v_lineno numeric; v_raw bigint; n integer := 0;
begin
  select * into h from dba.quotehdr where quotehdr.quoteno = p_quoteno;
  if not found then raise exception 'Quote % not found', p_quoteno; end if;
  select division.oprano into v_ledger from dba.division where division.divno = h.divno;
  select coalesce(max(quotelne.lineno), 0) into v_lineno from dba.quotelne where quotelne.quoteno = p_quoteno;
  for l in select * from xmltable('/addlines/line' passing cast(p_lines as xml) columns prodref varchar path 'prodref',
      qty numeric path 'qty', price numeric path 'price', "desc" varchar path 'desc', extendeddesc varchar path 'extendeddesc') loop
    if not exists (select 1 from dba.proditem where proditem.opco_code = h.opco_code and proditem.prodref = l.prodref) then
      raise exception 'Product % not found in operating company %', l.prodref, h.opco_code;
    end if;
    select * into d from dba.sp_calculatedefaults(p_quoteno, l.prodref);
    select * into c from dba.sp_calculateforcrm(h.opco_code, l.prodref, h.fcurr, l.qty, v_ledger, p_quoteno, d.defaultwarehouse, '', 1, 1);
    v_raw := coalesce(round(l.price * power(10, c.home_selldecimals))::bigint, c.home_price_raw);
    n := n + 1;
    insert into dba.quotelne (lineid, quoteno, lineno, opco_code, cn_ref, "desc", qtlnmemo, qty, qtytype, qtydecimal, qtyfactor,
      allowsplit, stocked, pack, unitdescription, price, selldecimals, fcurrprice, fselldecimals, sellpricetype, costprice,
      costdecimals, purchasecurrency, purchasecost, purchasecostdecimals, discount, useoveralldiscount, usesettlementdiscount,
      taxcode, vatpercent, taxvalue, warehousecode)
    values (dba.getnextprimary('quotelne.lineid'), p_quoteno, v_lineno + n, h.opco_code, l.prodref,
      coalesce(nullif(l."desc", ''), c.linedesc, d.proddesc), coalesce(l.extendeddesc, d.extendeddesc), l.qty, d.qtytype, d.qtydecimal,
      d.qtyfactor, d.allowsplit::varchar, d.stocked::varchar, d.pack, d.unitdescription, v_raw, c.home_selldecimals,
      case when l.price is null then c.foreign_price_raw end, c.foreign_selldecimals, c.pricetype, c.home_cost_raw,
      c.home_costdecimals, d.purchasecurrency, d.purchasecost, d.purchasecostdecimals, c.discount_raw,
      d.allowoveralldiscount::varchar, d.allowsettlementdiscount::varchar, c.taxcode, c.taxrate,
      round(l.qty * v_raw * power(10, 2 - c.home_selldecimals) * (1 - c.discount_raw / 10000) * c.taxrate / 100)::bigint,
      d.defaultwarehouse);
  end loop;
  return n;
end $$;
