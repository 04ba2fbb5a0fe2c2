-- The CRM shell's ribbon (028 RibbonHelper: d_admin_menutab / d_admin_menugroup / d_admin_menubutton) and its
-- reports menu (012 CacheManager.GetReportsMenuReport: d_list_system_reportsmenu_all, the menu and favourites panels).
-- "user" is '%' for every user or one user id.
create table if not exists dba.system_menutab (
  code varchar(60) primary key,
  text varchar(128),
  sequence integer,
  moduledependency varchar(255) not null default '',
  context varchar(128) not null default '',
  contexttext varchar(128) not null default '',
  "user" varchar(30) not null default '%'
);
create table if not exists dba.system_menugroup (
  code varchar(60) primary key,
  parent varchar(60) not null,
  text varchar(128),
  sequence integer,
  moduledependency varchar(255) not null default '',
  dialogaction varchar(255) not null default '',
  collapseorder varchar(10) not null default '',
  "user" varchar(30) not null default '%'
);
create table if not exists dba.system_menubutton (
  code varchar(60) primary key,
  parent varchar(60) not null,
  text varchar(128),
  sequence integer,
  buttontype integer not null default 0,
  action varchar(255),
  icon varchar(255),
  pbitemname varchar(128) not null default '',
  shortcut varchar(60),
  moduledependency varchar(255) not null default '',
  plugindependency varchar(128) not null default '',
  "user" varchar(30) not null default '%'
);
create table if not exists dba.system_reportsmenu (
  menuitemid varchar(60) primary key,
  parentitem varchar(60),
  displayname varchar(128),
  sequence integer,
  menutype varchar(30),
  reportid varchar(128),
  parameters varchar(255),
  argumentsform varchar(128),
  querymode integer not null default 0,
  systemwindow varchar(128),
  plugindependency varchar(128) not null default '',
  image varchar(255)
);
create table if not exists dba.system_reportsmenufavs (
  menuitemid varchar(60) not null,
  userid varchar(30) not null,
  sequence integer,
  primary key (menuitemid, userid)
);

-- Addresses (028 AddressUtilities): countries for the address dialogs, the quote header's delivery address
-- (DeliveryAddressController's SelectDeliveryDetails / UpdateDeliveryDetails), the division's default delivery
-- location and the operating company's home country.
create table if not exists dba.country (
  countrycode varchar(10) primary key,
  country varchar(60) not null,
  obsolete smallint not null default 0
);
create table if not exists dba.quotehdr (
  quoteno integer primary key,
  contno integer,
  divno integer,
  opco_code varchar(30),
  customerorderref varchar(60),
  deliveryname varchar(128),
  deliveryaddress1 varchar(60), deliveryaddress2 varchar(60), deliveryaddress3 varchar(60),
  deliveryaddress4 varchar(60), deliveryaddress5 varchar(60),
  deliverycountry varchar(60),
  deliverypostcode varchar(20),
  deliverynotes1 varchar(255),
  deliverynotes2 varchar(255)
);
alter table dba.division add column if not exists defaultlocationid integer;
alter table dba.homecurrency add column if not exists country varchar(60);
-- The home currency the installation's SQL (028 SqlExecutionHandler.CreateHomeCurrency / UpdateHomeCurrency) writes.
alter table dba.homecurrency add column if not exists currcode varchar(10);
alter table dba.homecurrency add column if not exists currdesc varchar(60);
alter table dba.homecurrency add column if not exists consolidationrate numeric(18,6);
alter table dba.homecurrency add column if not exists consolidationmult numeric(18,6);

-- The web UI version the database is at (028 HtmlDetailControl: the web detail pages' asset folder).
create or replace function dba.db_webui_version() returns varchar language sql stable as
  $$ select coalesce((select "value" from dba.options where "option" = 'WebUIVersion'), '1.0.0')::varchar $$;

-- Extra columns added to a DataWindow's result (019 DataWindowFactory: d_system_dwcolumn_by_dw); empty unless configured.
create table if not exists dba.system_dwcolumn (
  dwname varchar(128) not null,
  fieldname varchar(128) not null,
  fieldtype varchar(1),
  definition varchar(2000),
  updateable smallint default 0,
  t_name varchar(128),
  c_name varchar(128),
  domain_name varchar(60),
  width integer,
  friendlyname varchar(128),
  primary key (dwname, fieldname)
);

-- The reports a record offers by type (028 BreadcrumbHost: a breadcrumb's menu lists the reports of its record's type,
-- d_list_explorer_reports_all; each report takes the record's id). A folder with a child_list is a folder of folders,
-- not listed there.
create table if not exists dba.system_explorer (
  parenttype varchar(30) not null,
  foldername varchar(128) not null,
  child_list varchar(255) not null default '',
  report varchar(128),
  sequence integer,
  primary key (parenttype, foldername)
);
