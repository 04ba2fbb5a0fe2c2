-- Tables that 026's DataWindow objects and embedded SQL read (plainest form; written by pb026).
create table if not exists dba.system_comaddinregister (
  developerid varchar(64),
  addinid varchar(64),
  description varchar(128),
  primary key (developerid, addinid)
);
