-- The XML API's division and contact objects (006 XmlApi DivisionBudget/List, DivisionCostCentre/List,
-- ContactAuthorisation/List, ContactSpendLimit/List, DivisionProductGrouping/List through 026's n_intdata_*/n_intlist_*):
-- their keys (is_primarykeyfield, the load arguments) and the division or contact they belong to.
create table if not exists dba.divisionbudget (
  budgetid integer primary key,
  divno integer
);
create table if not exists dba.divcostcentre (
  divno integer not null,
  costcentrecode varchar(30) not null,
  primary key (divno, costcentrecode)
);
create table if not exists dba.contactauthorisation (
  limitid integer primary key,
  contno integer
);
create table if not exists dba.contactspendlimit (
  limitid integer primary key,
  contno integer
);
create table if not exists dba.divproditemgrouping (
  divno integer not null,
  groupcode varchar(30) not null,
  opco_code varchar(30) not null,
  prodref varchar(40) not null,
  primary key (divno, groupcode, opco_code, prodref)
);
-- 026 n_intdata_discmatrix.getdiscount (a quote line's discount): the flat discount and the chained discounts.
alter table dba.discmatrix add column if not exists discount numeric(8,4);
alter table dba.discmatrix add column if not exists chaineddiscount1 numeric(8,4);
alter table dba.discmatrix add column if not exists chaineddiscount2 numeric(8,4);
alter table dba.discmatrix add column if not exists chaineddiscount3 numeric(8,4);
