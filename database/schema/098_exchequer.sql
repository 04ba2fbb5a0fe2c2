-- 011 Exchequer: the CRM's copies of Exchequer's job costing (schema zaccounts, read by the job import and the job
-- factory), and SQL Anywhere's catalogue view SYS.SYSCOLUMNS that the job factory reads column defaults from.
create schema if not exists zaccounts authorization dba;
create table if not exists zaccounts.exch_jc_job_type (
  opco_code varchar(30) not null,
  code varchar(10) not null,
  description varchar(60),
  primary key (opco_code, code)
);
create table if not exists zaccounts.exch_jc_job (
  opco_code varchar(30) not null,
  code varchar(10) not null,
  description varchar(60),
  parent_code varchar(10),
  alt_code varchar(30),
  contact varchar(60),
  manager varchar(60),
  completed integer default 0,
  start_date date,
  end_date date,
  revised_end_date date,
  type_code varchar(10),
  type varchar(10) default 'J',
  charge_type integer default 0,
  sor_number varchar(30),
  quoted_price integer,
  quotedcurr varchar(10),
  quotedcurrdec integer,
  qs_code varchar(30),
  status integer default 0,
  cost_centre varchar(10),
  sledger_code varchar(30),
  pledger_code varchar(30),
  udf1 varchar(60), udf2 varchar(60), udf3 varchar(60), udf4 varchar(60), udf5 varchar(60),
  udf6 varchar(60), udf7 varchar(60), udf8 varchar(60), udf9 varchar(60), udf10 varchar(60),
  cataloguecode varchar(30) default 'SYSTEM',
  statusflag varchar(1),
  primary key (opco_code, code)
);
create or replace view sys.syscolumns as
  select c.column_name::varchar as cname,
         case when c.is_nullable = 'YES' then 'Y' else 'N' end::varchar as nulls,
         regexp_replace(c.column_default, '::[a-z ]+$', '')::varchar as default_value,
         upper(c.table_schema)::varchar as creator,
         c.table_name::varchar as tname
  from information_schema.columns c;
