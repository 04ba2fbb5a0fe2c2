-- The Opera accounts database that 028's OperaHelper reads a sales ledger account's notes from (table sname, reached
-- through a named connection): the stand-in holds the account and its notes in schema opera.
create schema if not exists opera authorization dba;
create table if not exists opera.sname (
  sn_account varchar(8) primary key,
  sn_name varchar(40),
  sn_memo text
);
