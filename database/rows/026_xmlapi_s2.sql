-- The rows an installation needs for 026's quotes: the key increments of quote headers and lines.
insert into dba.system_increments values ('quotehdr', '0') on conflict do nothing;
insert into dba.system_increments values ('quotelne.lineid', '0') on conflict do nothing;
