-- Tables of 019 (WeldaVan.UI): the grid layouts users save (column widths, order, visibility, sort)
create table if not exists dba.system_dwlayout (
  dwname varchar(128) not null,
  actiontype varchar(30) not null,
  objectname varchar(128) not null,
  propertyname varchar(128) not null,
  propertyvalue varchar(2000),
  dictionary varchar(60) not null default 'default',
  usercode varchar(30) not null,
  context varchar(128) not null default '',
  primary key (dwname, actiontype, objectname, propertyname, dictionary, usercode, context)
);

-- Document types (templates of letters, e-mails and faxes) and their groups, offered by 019's DocumentTypeSelection
create table if not exists dba.doctypegroup (
  docgroupcd varchar(30) primary key,
  docgroupdesc varchar(128)
);
create table if not exists dba.doctype (
  doctypecd varchar(30) primary key,
  typedesc varchar(128),
  docgroupcd varchar(30) references dba.doctypegroup (docgroupcd),
  email smallint not null default 0,
  texttemplate smallint not null default 0
);
