-- The CRM's tables by owner and name (028 HtmlDetailControl joins each record type's table to it for the
-- web detail's names and icons; 019 BaseDetail caches it with the detail definitions).
create table if not exists dba.system_tabledef (
  tableowner varchar(30) not null default 'dba',
  tablename varchar(128) not null,
  primary key (tableowner, tablename)
);
insert into dba.system_tabledef (tableowner, tablename) values
  ('dba', 'company'), ('dba', 'division'), ('dba', 'contact'), ('dba', 'quotehdr'), ('dba', 'lead'), ('dba', 'problem')
on conflict do nothing;
