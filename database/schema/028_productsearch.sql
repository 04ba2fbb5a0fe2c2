-- The quote product search's detail pane (019 ProditemForSearchDetail): user-defined tabs of a window and the window's
-- hidden fields per dictionary.
create table if not exists dba.system_usertabs (
  windowname varchar(128) not null,
  tabname varchar(128) not null,
  tabposition numeric(9,2) default 0,
  reportid varchar(128),
  obsolete integer default 0,
  dictionary varchar(30) default 'default',
  primary key (windowname, tabname, dictionary)
);
create table if not exists dba.reqd_fields (
  datawindow varchar(128) not null,
  field varchar(128) not null,
  objecttype varchar(30) not null,
  dictionary varchar(30) default 'default',
  visible integer default 1,
  obsolete integer default 0,
  primary key (datawindow, field, objecttype, dictionary)
);
