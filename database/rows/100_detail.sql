-- The detail screens' ribbon tab: shown for every record window (w_sheet_detail_<type>); Save sends the frame
-- the PowerBuilder sheet's pfc_save.
insert into dba.system_menutab (code, text, sequence, context, contexttext) values ('RECORD', 'Record', 3, 'w_sheet_detail_*', 'Record') on conflict do nothing;
insert into dba.system_menugroup (code, parent, text, sequence) values ('RECORDACTIONS', 'RECORD', 'Record', 1) on conflict do nothing;
insert into dba.system_menubutton (code, parent, text, sequence, buttontype, action, icon, shortcut) values
  ('SAVERECORD', 'RECORDACTIONS', 'Save', 1, 0, 'sendmessage:pfc_save', 'system:Icons\General\Save\Save.png', 'ctrl+s') on conflict do nothing;
