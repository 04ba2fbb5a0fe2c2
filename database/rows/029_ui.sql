-- Rows of 019 (WeldaVan.UI): the quote number increment, the object types the record hierarchy joins
insert into dba.system_increments (incrementname, lastvalue) values ('quotehdr', 0) on conflict do nothing;
insert into dba.system_image (imageindex, icon1616) values
  (1, 'system:Icons\Objects\Company\Company.png'), (2, 'system:Icons\Objects\Division\Division.png'),
  (3, 'system:Icons\Objects\Contact\Contact.png'), (4, 'system:Icons\Objects\Quote\Quote.png'),
  (5, 'system:Icons\Objects\Lead\Lead.png'), (6, 'system:Icons\Objects\Problem\Problem.png')
  on conflict do nothing;
insert into dba.system_object (objecttype, tablename, friendlyname, explorerpicture, hierarchysequence) values
  ('company', 'company', 'Company', 1, 1), ('division', 'division', 'Division', 2, 2),
  ('contact', 'contact', 'Contact', 3, 3), ('quote', 'quotehdr', 'Quote', 4, 4),
  ('lead', 'lead', 'Lead', 5, 4), ('problem', 'problem', 'Problem', 6, 4)
  on conflict do nothing;
