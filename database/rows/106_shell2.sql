-- The telephony and quick e-mail drop-downs (028 RibbonHelper's TelephonyCallList and QuickEmailList, filled from
-- d_list_phonenumbers_tocall and d_list_quickemail when a record's screen is selected). The call list fills the button
-- whose code contains its name on the shown record tab (here the Record tab's "Call"), and adds each number to the
-- button of exactly that name too, keeping that one's first entry: the Home tab's "Call", whose first entry is its
-- drop-down row (parentbutton = its code; parent '' puts it in no group), the dialler.
insert into dba.system_menubutton (code, parent, text, sequence, buttontype, action, icon, parentbutton) values
  ('Telephony Phone Numbers', 'RECORDS', 'Call', 5, 3, '', 'system:Icons\General\Phone\Phone.png', ''),
  ('Telephony Dialler', '', 'Open Dialler', 1, 0, 'crmhostform:tapi-dialler', 'system:Icons\General\Phone\Phone.png', 'Telephony Phone Numbers'),
  ('Record Telephony Phone Numbers', 'RECORDACTIONS', 'Call', 2, 3, '', 'system:Icons\General\Phone\Phone.png', ''),
  ('Quick Email List', 'RECORDACTIONS', 'E-mail', 3, 3, '', 'system:Icons\General\Mail\Mail.png', '') on conflict do nothing;
