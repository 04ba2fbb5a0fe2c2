-- The shell's dialogs for the frame program (028): problem and lead status change (the status sequences the
-- dialogs offer, their detail codes, and the action logs 026's n_intdata_pactnlog / n_intdata_lactnlog write),
-- relationship types (SelectRelationshipType). The VAT codes, warehouses and model accounts are in vatrate,
-- warehouse and sledger.
create table if not exists dba.probstts (
  probsttscd varchar(30) primary key,
  description varchar(60)
);
create table if not exists dba.psttsseq (
  fromsttscd varchar(30) not null,
  tosttscd varchar(30) not null,
  hook varchar(60),
  primary key (fromsttscd, tosttscd)
);
create table if not exists dba.psttsdtl (
  probsttscd varchar(30) not null,
  psttsdtlcd varchar(30) not null,
  description varchar(60),
  primary key (probsttscd, psttsdtlcd)
);
create table if not exists dba.pactnlog (
  pactionno integer primary key,
  probno integer,
  fromstatus varchar(30),
  tostatus varchar(30),
  tosttsdtl varchar(30),
  "user" varchar(30),
  actiondate timestamp default current_timestamp
);
create table if not exists dba.leadstts (
  leadsttscd varchar(30) primary key,
  description varchar(60)
);
create table if not exists dba.lsttsseq (
  fromsttscd varchar(30) not null,
  tosttscd varchar(30) not null,
  hook varchar(60),
  primary key (fromsttscd, tosttscd)
);
create table if not exists dba.lsttsdtl (
  leadsttscd varchar(30) not null,
  lsttsdtlcd varchar(30) not null,
  description varchar(60),
  primary key (leadsttscd, lsttsdtlcd)
);
create table if not exists dba.lactnlog (
  lactionno integer primary key,
  leadno integer,
  fromstatus varchar(30),
  tostatus varchar(30),
  tosttsdtl varchar(30),
  "user" varchar(30),
  actiondate timestamp default current_timestamp
);
create table if not exists dba.relationshiptype (
  relationship_code varchar(30) not null,
  from_object_type varchar(30) not null,
  to_object_type varchar(30) not null,
  description varchar(60),
  primary key (relationship_code, from_object_type)
);
insert into dba.system_increments (incrementname, lastvalue) values ('pactnlog', 0), ('lactnlog', 0)
  on conflict do nothing;
