-- 024's UDF imports (Stock Item / Price Item / Sales Ledger UDF) read the Access table of each mapping
-- (GetScheduleUDFMappingsSQL: acctablename beside acccolumnname) from exchequer's dba.int_udfmapping (098_exchequer.sql).
alter table dba.int_udfmapping add column if not exists acctablename varchar(128);
