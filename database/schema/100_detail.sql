-- The record detail screens (019 CRM.Detail): the states of a detail's ribbon buttons (BaseDetail's button
-- configuration joins them to dba.system_menubutton by button code; none = the button as it is).
create table if not exists dba.system_menubuttonstate (
  buttoncode varchar(60) not null,
  property varchar(128) not null,
  value varchar(255),
  enabled integer not null default 1,
  visible integer not null default 1
);
-- Campaign activities (a campaign's steps), contract schedules (a contract's visits, each at an address) with
-- their statuses, and inventory items (what a division has, under a contract): their detail screens.
create table if not exists dba.campaignactivity (
  campaignactivityid integer primary key,
  campaignid integer,
  description varchar(128),
  activitytype varchar(30),
  startdate date,
  enddate date,
  statusflag varchar(1) default 'A'
);
create table if not exists dba.contractschedulestatus (
  statuscode varchar(30) primary key,
  description varchar(60),
  statusflag varchar(1)
);
create table if not exists dba.contractschedule (
  scheduleid integer primary key,
  contractid integer,
  mainaddressid integer,
  description varchar(128),
  startdate date,
  actualenddate date,
  statuscode varchar(30)
);
create table if not exists dba.inventory (
  inventoryid integer primary key,
  divno integer,
  description varchar(128),
  serialno varchar(60),
  contractref varchar(30),
  numinstances integer default 1,
  statusflag varchar(1) default 'A'
);
