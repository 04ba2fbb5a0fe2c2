-- 012 BrileTro exports the report definitions to the user's report library with the connection each report uses
-- and whether it needs recent history (DataWindowManager.CheckReportDefs, d_list_reportdefs_bycache).
alter table dba.system_reportdefs add column if not exists connection_name varchar(128);
alter table dba.system_reportdefs add column if not exists requiresrecenthistory smallint default 0;
