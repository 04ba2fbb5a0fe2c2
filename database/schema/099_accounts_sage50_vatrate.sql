-- Sage 50's tax codes (T0..T99: description, rate and the date the rate applies from), read by 002's VAT Rates import
-- (VatRatesImportItem, d_accimp_sage_vatrate_source), and the date of a VAT rate that import brings into the CRM.
create table if not exists sage.tax_code (
  code integer primary key,
  description varchar(60),
  rate1 numeric(9,4),
  rate1_date timestamp
);
alter table dba.vatrate add column if not exists rate1date timestamp;
