-- The key increment of the CRM's delivery locations (024's Delivery Address Sync numbers the locations it adds).
insert into dba.system_increments (incrementname, lastvalue) values ('deliverylocations.locationid', 0) on conflict do nothing;
