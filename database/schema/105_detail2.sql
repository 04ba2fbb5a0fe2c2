-- The detail screens' ribbon actions (019 BaseDetail's custom actions): quote statuses (RecalculateDetailAction reads
-- allowedit of the quote's status: blank or YES = anyone may edit, ADMIN/DBA = administrators only, else no one), a
-- quote's recalculation and a record's change of parent (ChangeParentAction: CALL dba.changeparent_<detail>(objectid,
-- parent type, parent id)).
create table if not exists dba.quotestatus (
  quotestatuscode integer primary key,
  description varchar(60),
  allowedit varchar(10)
);
-- Every line of the quote priced again from its product (as a line added to the quote is priced), then the header's
-- totals (in hundredths) summed from the lines. Returns the quote number.
create or replace function dba.api_business_quotehdr_recalculate(p_quoteno varchar) returns integer
language plpgsql as $$
declare
  h dba.quotehdr; q record; c record; v_ledger varchar;
begin
  select * into h from dba.quotehdr where quotehdr.quoteno = p_quoteno::integer;
  if not found then raise exception 'Quote % not found', p_quoteno; end if;
  select division.oprano into v_ledger from dba.division where division.divno = h.divno;
  for q in select * from dba.quotelne where quotelne.quoteno = h.quoteno and coalesce(trim(quotelne.cn_ref), '') <> '' loop
    select * into c from dba.sp_calculateforcrm(h.opco_code, q.cn_ref, h.fcurr, q.qty, v_ledger, h.quoteno, q.warehousecode, '', 1, 1);
    update dba.quotelne set price = c.home_price_raw, selldecimals = c.home_selldecimals, fcurrprice = c.foreign_price_raw,
      fselldecimals = c.foreign_selldecimals, sellpricetype = c.pricetype, costprice = c.home_cost_raw,
      costdecimals = c.home_costdecimals, discount = c.discount_raw, taxcode = c.taxcode, vatpercent = c.taxrate,
      taxvalue = round(q.qty * c.home_price_raw * power(10, 2 - c.home_selldecimals) * (1 - c.discount_raw / 10000) * c.taxrate / 100)::bigint
     where quotelne.lineid = q.lineid;
  end loop;
  update dba.quotehdr set value = t.value, costvalue = t.costvalue, tax = t.tax, grossvalue = t.value + t.tax, ammenddate = current_date
    from (select coalesce(round(sum(l.qty * l.price * power(10, 2 - coalesce(l.selldecimals, 2)) * (1 - coalesce(l.discount, 0) / 10000))), 0)::bigint as value,
                 coalesce(round(sum(l.qty * l.costprice * power(10, 2 - coalesce(l.costdecimals, 2)))), 0)::bigint as costvalue,
                 coalesce(sum(l.taxvalue), 0)::bigint as tax
            from dba.quotelne l where l.quoteno = h.quoteno and l.price is not null) t
   where quotehdr.quoteno = h.quoteno;
  return h.quoteno;
end $$;
-- A record moved under another parent: its parent's key and the keys that come with that parent (a contact's division,
-- a problem's lead ...); keys below the new parent are cleared.
create or replace function dba.changeparent_division(p_objectid varchar, p_parenttype varchar, p_parentid varchar) returns void
language sql as $$
  update dba.division set compno = p_parentid::integer where divno = p_objectid::integer;
$$;
create or replace function dba.changeparent_contact(p_objectid varchar, p_parenttype varchar, p_parentid varchar) returns void
language sql as $$
  update dba.contact set divno = p_parentid::integer where contno = p_objectid::integer;
$$;
create or replace function dba.changeparent_contract(p_objectid varchar, p_parenttype varchar, p_parentid varchar) returns void
language sql as $$
  update dba.contract set compno = (select d.compno from dba.division d where d.divno = p_parentid::integer), contno = null
   where contractid = p_objectid::integer;
$$;
create or replace function dba.changeparent_lead(p_objectid varchar, p_parenttype varchar, p_parentid varchar) returns void
language sql as $$
  update dba.lead set divno = case p_parenttype when 'contact' then (select c.divno from dba.contact c where c.contno = p_parentid::integer) else p_parentid::integer end,
    contno = case p_parenttype when 'contact' then p_parentid::integer end
   where leadno = p_objectid::integer;
$$;
create or replace function dba.changeparent_problem(p_objectid varchar, p_parenttype varchar, p_parentid varchar) returns void
language sql as $$
  update dba.problem set divno = p.divno, contno = p.contno, leadno = p.leadno
    from (select case p_parenttype when 'division' then p_parentid::integer when 'contact' then c.divno else l.divno end as divno,
                 case p_parenttype when 'contact' then p_parentid::integer when 'lead' then l.contno end as contno,
                 case p_parenttype when 'lead' then p_parentid::integer end as leadno
            from (select 1) one left join dba.contact c on p_parenttype = 'contact' and c.contno = p_parentid::integer
            left join dba.lead l on p_parenttype = 'lead' and l.leadno = p_parentid::integer) p
   where probno = p_objectid::integer;
$$;
create or replace function dba.changeparent_quote(p_objectid varchar, p_parenttype varchar, p_parentid varchar) returns void
language sql as $$
  update dba.quotehdr set divno = p.divno, contno = p.contno, leadno = p.leadno, probno = p.probno
    from (select case p_parenttype when 'division' then p_parentid::integer when 'contact' then c.divno when 'lead' then l.divno else r.divno end as divno,
                 case p_parenttype when 'contact' then p_parentid::integer when 'lead' then l.contno when 'problem' then r.contno end as contno,
                 case p_parenttype when 'lead' then p_parentid::integer when 'problem' then r.leadno end as leadno,
                 case p_parenttype when 'problem' then p_parentid::integer end as probno
            from (select 1) one left join dba.contact c on p_parenttype = 'contact' and c.contno = p_parentid::integer
            left join dba.lead l on p_parenttype = 'lead' and l.leadno = p_parentid::integer
            left join dba.problem r on p_parenttype = 'problem' and r.probno = p_parentid::integer) p
   where quoteno = p_objectid::integer;
$$;
create or replace function dba.changeparent_document(p_objectid varchar, p_parenttype varchar, p_parentid varchar) returns void
language sql as $$
  update dba.document set divno = p.divno, contno = p.contno, leadno = p.leadno, probno = p.probno, quoteno = p.quoteno
    from (select case p_parenttype when 'division' then p_parentid::integer when 'contact' then c.divno when 'lead' then l.divno when 'problem' then r.divno else q.divno end as divno,
                 case p_parenttype when 'contact' then p_parentid::integer when 'lead' then l.contno when 'problem' then r.contno when 'quote' then q.contno end as contno,
                 case p_parenttype when 'lead' then p_parentid::integer when 'problem' then r.leadno when 'quote' then q.leadno end as leadno,
                 case p_parenttype when 'problem' then p_parentid::integer when 'quote' then q.probno end as probno,
                 case p_parenttype when 'quote' then p_parentid::integer end as quoteno
            from (select 1) one left join dba.contact c on p_parenttype = 'contact' and c.contno = p_parentid::integer
            left join dba.lead l on p_parenttype = 'lead' and l.leadno = p_parentid::integer
            left join dba.problem r on p_parenttype = 'problem' and r.probno = p_parentid::integer
            left join dba.quotehdr q on p_parenttype = 'quote' and q.quoteno = p_parentid::integer) p
   where documentno = p_objectid::integer;
$$;
create or replace function dba.changeparent_campaignactivity(p_objectid varchar, p_parenttype varchar, p_parentid varchar) returns void
language sql as $$
  update dba.campaignactivity set campaignid = p_parentid::integer where campaignactivityid = p_objectid::integer;
$$;
-- A detail window's extra tabs (019 BaseDetail.GetXtraTabItems through its string dsl_list_usertabs_by_user): what
-- each tab shows (reportid: its report) and how it creates and saves its rows.
alter table dba.system_usertabs add column if not exists createobjecttype varchar(30);
alter table dba.system_usertabs add column if not exists filter varchar(255);
alter table dba.system_usertabs add column if not exists incrementfields varchar(255);
alter table dba.system_usertabs add column if not exists pkcolumns varchar(255);
alter table dba.system_usertabs add column if not exists plugindependency varchar(128);
alter table dba.system_usertabs add column if not exists tabtype varchar(30);
alter table dba.system_usertabs add column if not exists updatetable varchar(128);
