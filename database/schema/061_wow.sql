-- 023 WOWAnalyticsIntegration: the lists the division dialog offers (company types, operating companies, account
-- managers: WOWIntegration's SqlSyntaxList queries) and the account manager a new division gets.
create table if not exists dba.comptype (
  comptypecd varchar(30) not null,
  description varchar(60),
  obsolete integer default 0,
  primary key (comptypecd)
);
alter table dba.homecurrency add column if not exists obsolete integer default 0;
alter table dba."user" add column if not exists acctmgr integer default 0;
alter table dba."user" add column if not exists sequence integer;
alter table dba.division add column if not exists account_mgr varchar(30);
