-- Tables that 026's DataWindow objects and embedded SQL read.
create table if not exists dba.system_comaddinregister (
  developerid varchar(64),
  addinid varchar(64),
  description varchar(128),
  primary key (developerid, addinid)
);
create table if not exists dba.contact (
  contno integer,
  divno integer,
  addrno integer,
  title varchar(30),
  forename varchar(60),
  surname varchar(60),
  salutation varchar(60),
  prefdname varchar(60),
  jobtitle varchar(60),
  department varchar(60),
  rolecd varchar(30),
  email varchar(128),
  primephone varchar(40),
  primefax varchar(40),
  secretaryname varchar(60),
  secretaryphone varchar(40),
  secretaryemail varchar(128),
  source varchar(30),
  spokecd varchar(30),
  spokedate date,
  spoketime time,
  createdate timestamp,
  lastmemodt timestamp,
  memolines integer,
  mailflag varchar(1),
  emailflag varchar(1),
  faxflag varchar(1),
  swapmailfg varchar(1),
  statusflag varchar(1),
  primary key (contno)
);
create table if not exists dba.contact_xtra (
  contno integer,
  interests varchar(255),
  birthday date,
  primary key (contno)
);
create table if not exists dba.addphone (
  addphoneid integer,
  contno integer,
  compno integer,
  typecd varchar(30),
  description varchar(60),
  phone varchar(60),
  statusflag varchar(1),
  primary key (addphoneid)
);
create table if not exists dba.spokehistory (
  spokehistoryid integer,
  spokestart timestamp,
  spokefinish timestamp,
  spokeuser varchar(30),
  spokecode varchar(30),
  contno integer,
  leadno integer,
  probno integer,
  primary key (spokehistoryid)
);
create table if not exists dba.contactrecall (
  contno integer,
  recalldate date,
  recalluser varchar(30),
  recalltime time,
  primary key (contno)
);
create table if not exists dba.spoke (
  spokecd varchar(30),
  spokedesc varchar(128),
  primary key (spokecd)
);
create table if not exists dba.notepad (
  noteid integer,
  objecttype varchar(30),
  objectid integer,
  contno integer,
  divno integer,
  spokehistoryid integer,
  usercode varchar(30),
  notedatetime timestamp,
  notetext text,
  statusflag varchar(1),
  primary key (noteid)
);
create table if not exists dba.division (
  divno integer,
  divname varchar(128),
  opcompany varchar(30),
  compno integer,
  addrno integer,
  fcurrcode varchar(10),
  statusflag varchar(1),
  primary key (divno)
);
create table if not exists dba.license (
  customerid integer,
  licensekey varchar(255),
  failoverkey varchar(255),
  license1 varchar(64),
  license2 varchar(64),
  license3 varchar(64),
  license4 varchar(64),
  primary key (customerid)
);
create table if not exists dba.licenserenewal (
  customerid integer,
  currentrequest varchar(255),
  nextrequest varchar(255),
  primary key (customerid)
);
create table if not exists dba.company (
  compno integer,
  compname varchar(128),
  comptypecd varchar(30),
  owner varchar(30),
  addrno integer,
  statusflag varchar(1),
  primary key (compno)
);
create table if not exists dba.company_xtra (
  compno integer,
  notes varchar(255),
  primary key (compno)
);
create table if not exists dba.address (
  addrno integer,
  compno integer,
  address1 varchar(128),
  address2 varchar(128),
  address3 varchar(128),
  address4 varchar(128),
  postcode varchar(20),
  country varchar(60),
  statusflag varchar(1),
  primary key (addrno)
);
create table if not exists dba.recentobjects (
  usercode varchar(30),
  objecttype varchar(30),
  objectid varchar(64),
  lastaccessed timestamp,
  primary key (usercode, objecttype, objectid)
);
create table if not exists dba.lead (
  leadno integer,
  contno integer,
  divno integer,
  description varchar(255),
  leadsttscd varchar(30),
  lsttsdtlcd varchar(30),
  statusflag varchar(1),
  primary key (leadno)
);
create table if not exists dba.lead_xtra (
  leadno integer,
  notes varchar(255),
  primary key (leadno)
);
create table if not exists dba.recall (
  leadno integer,
  recalldate date,
  recalluser varchar(30),
  recalltime time,
  primary key (leadno)
);
create table if not exists dba.job (
  jobid integer,
  contno integer,
  description varchar(255),
  statusflag varchar(1),
  primary key (jobid)
);
create table if not exists dba.job_xtra (
  jobid integer,
  notes varchar(255),
  primary key (jobid)
);
create table if not exists dba.contract (
  contractid integer,
  contno integer,
  compno integer,
  description varchar(255),
  startdate date,
  enddate date,
  statusflag varchar(1),
  primary key (contractid)
);
create table if not exists dba.contract_xtra (
  contractid integer,
  notes varchar(255),
  primary key (contractid)
);
create table if not exists dba.problem (
  probno integer,
  contno integer,
  divno integer,
  leadno integer,
  description varchar(255),
  probsttscd varchar(30),
  psttsdtlcd varchar(30),
  statusflag varchar(1),
  primary key (probno)
);
create table if not exists dba.problem_xtra (
  probno integer,
  notes varchar(255),
  primary key (probno)
);
create table if not exists dba.problemrecall (
  probno integer,
  recalldate date,
  recalluser varchar(30),
  recalltime time,
  primary key (probno)
);
create table if not exists dba.document (
  documentno integer,
  originaldoc integer,
  usercode varchar(30),
  contno integer,
  divno integer,
  leadno integer,
  probno integer,
  quoteno integer,
  description varchar(255),
  filename varchar(255),
  statusflag varchar(1),
  primary key (documentno)
);
create table if not exists dba.document_xtra (
  documentno integer,
  notes varchar(255),
  primary key (documentno)
);
create table if not exists dba.proditem (
  opco_code varchar(30),
  prodref varchar(40),
  proddesc varchar(255),
  prodcateg varchar(30),
  prodsell integer,
  prodcost integer,
  vatcode varchar(10),
  selldecimals integer,
  costdecimals integer,
  qtydecimal integer,
  unitdescription varchar(30),
  stocked varchar(1),
  statusflag varchar(1),
  primary key (opco_code, prodref)
);
create table if not exists dba.sledger (
  opco varchar(30),
  sledgerid varchar(30),
  name varchar(128),
  address1 varchar(128),
  address2 varchar(128),
  address3 varchar(128),
  address4 varchar(128),
  postcode varchar(20),
  country varchar(60),
  countrycode varchar(10),
  vatregcode varchar(30),
  taxcode varchar(10),
  pricelist varchar(30),
  discountgroup varchar(30),
  defaultwarehouse varchar(30),
  tempaccount varchar(1),
  ismodelaccount varchar(1),
  statusflag varchar(1),
  primary key (opco, sledgerid)
);
create table if not exists dba.campaign (
  campaignid integer,
  description varchar(255),
  manager varchar(30),
  totalbudget numeric(18,2),
  statusflag varchar(1),
  primary key (campaignid)
);
create table if not exists dba.campaign_xtra (
  campaignid integer,
  notes varchar(255),
  primary key (campaignid)
);
create table if not exists dba.division_xtra (
  divno integer,
  notes varchar(255),
  primary key (divno)
);
