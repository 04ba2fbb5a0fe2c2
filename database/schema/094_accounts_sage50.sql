-- Stand-in for Sage 50's data as its ODBC driver shows it (002): tables of schema sage in the CRM database, reached
-- through the operating company's module connection (a named connection "ConnectString='DSN=...'" as Sage's was).
create schema if not exists sage;
-- Currencies: number, code, name, symbol and exchange rate.
create table if not exists sage.currency (
  number integer primary key,
  code varchar(3) not null,
  name varchar(30),
  symbol varchar(4),
  exchange_rate numeric(14,6) default 0
);
-- Contacts of a customer account (Sage's customer contacts): account, name, telephone, e-mail.
create table if not exists sage.customer_contact (
  account_ref varchar(8) not null,
  contact_name varchar(60) not null,
  telephone varchar(30),
  e_mail varchar(255),
  primary key (account_ref, contact_name)
);
