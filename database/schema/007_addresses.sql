-- 007 EvtaRo: a division's delivery locations (CrmAddressHelper.GetDeliveryLocationAddress, d_detail_deliverylocations).
create table if not exists dba.deliverylocations (
  locationid integer primary key,
  divno integer,
  locationname varchar(60),
  locationdescription varchar(128),
  locaddress1 varchar(60), locaddress2 varchar(60), locaddress3 varchar(60), locaddress4 varchar(60), locaddress5 varchar(60),
  country varchar(60),
  postcode varchar(20)
);
