-- The Telephony tab: the telephony actions that 028 CRM.ProcessAction carries out ("tapi:"): the call history report,
-- and answer, hang up and configure, which go to the telephony plug-in's events. (The Home tab keeps two groups: the
-- shell rebuilds its favourites after them.)
insert into dba.system_menutab (code, text, sequence) values ('TELEPHONY', 'Telephony', 3) on conflict do nothing;
insert into dba.system_menugroup (code, parent, text, sequence) values ('TELEPHONY', 'TELEPHONY', 'Telephony', 1) on conflict do nothing;
insert into dba.system_menubutton (code, parent, text, sequence, buttontype, action, icon, parentbutton) values
  ('Telephony Call History', 'TELEPHONY', 'Call History', 1, 0, 'tapi:callhistory', 'system:Icons\General\Phone\Phone.png', ''),
  ('Telephony Answer', 'TELEPHONY', 'Answer', 2, 0, 'tapi:answer', 'system:Icons\General\Phone\Phone.png', ''),
  ('Telephony Hang Up', 'TELEPHONY', 'Hang Up', 3, 0, 'tapi:hangup', 'system:Icons\General\Phone\Phone.png', ''),
  ('Telephony Configure', 'TELEPHONY', 'Configure', 4, 0, 'tapi:configure', 'system:Icons\General\Phone\Phone.png', '') on conflict do nothing;
