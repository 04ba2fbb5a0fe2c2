-- 025 JaldaVex (profiling): the profiles the profile manager creates and renames.
create table if not exists dba.profilingprofile (
  proid integer primary key,
  name varchar(128)
);
insert into dba.system_increments (incrementname, lastvalue)
  select 'profilingprofile.proid', 0
  where not exists (select 1 from dba.system_increments where lower(incrementname) = 'profilingprofile.proid');
