-- Columns the address change dialog writes (028 DialogFactory.LoadAddressChange: Division/B2CAddressChangeController):
-- the fifth address line, and the division's phone and fax.
alter table dba.address add column if not exists address5 varchar(128);
alter table dba.division add column if not exists phone varchar(30);
alter table dba.division add column if not exists fax varchar(30);
