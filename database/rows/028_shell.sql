-- The installation's ribbon: a Home tab with the record lists (the shell's "system:<object>" actions open them)
-- and the favourites (the first button of the Home tab's second group manages them, the favourites follow it),
-- the panels, and the reports menu with a favourite.
insert into dba.system_menutab (code, text, sequence) values ('HOME', 'Home', 1), ('VIEW', 'View', 2) on conflict do nothing;
insert into dba.system_menugroup (code, parent, text, sequence) values
  ('RECORDS', 'HOME', 'Records', 1),
  ('FAVOURITES', 'HOME', 'Favourites', 2),
  ('PANELS', 'VIEW', 'Panels', 1) on conflict do nothing;
insert into dba.system_menubutton (code, parent, text, sequence, buttontype, action, icon, shortcut) values
  ('NEWRECORD', 'RECORDS', 'New', 0, 0, 'newrecord:record', 'system:Icons\General\New\New.png', ''),
  ('CONTACTS', 'RECORDS', 'Contacts', 1, 0, 'system:contact', 'system:Icons\Objects\Contact\Contact.png', 'ctrl+shift+c'),
  ('DIVISIONS', 'RECORDS', 'Divisions', 2, 0, 'system:division', 'system:Icons\Objects\Division\Division.png', ''),
  ('LEADS', 'RECORDS', 'Leads', 3, 0, 'system:lead', 'system:Icons\Objects\Lead\Lead.png', ''),
  ('PROBLEMS', 'RECORDS', 'Problems', 4, 0, 'system:problem', 'system:Icons\Objects\Problem\Problem.png', ''),
  ('MANAGEFAVOURITES', 'FAVOURITES', 'Manage', 1, 0, 'crmhostform:manage-favourites', 'system:Icons\General\Favourites\Favourites.png', ''),
  ('FAVOURITESPANEL', 'PANELS', 'Favourites', 1, 1, 'crmhostform:dialogaction-favourites', 'system:Icons\General\Favourites\Favourites.png', ''),
  ('TASKSPANEL', 'PANELS', 'Tasks', 2, 1, 'crmhostform:dialogaction-tasks', 'system:Icons\Objects\Task\Task.png', ''),
  ('MENUPANEL', 'PANELS', 'Menu', 3, 1, 'crmhostform:dialogaction-menu', 'system:Icons\General\Menu\Menu.png', '') on conflict do nothing;
insert into dba.system_reportsmenu (menuitemid, parentitem, displayname, sequence, menutype, reportid, image) values
  ('Lists', '', 'Lists', 1, 'heading', '', '\Dev Images\Icons\General\Folder Closed\32\Folder Closed.png'),
  ('ContactList', 'Lists', 'Contact list', 1, 'report', 'd_list_contact', '\Dev Images\Icons\General\Report\32\Report.png'),
  ('DivisionList', 'Lists', 'Division list', 2, 'report', 'd_list_division', '\Dev Images\Icons\General\Report\32\Report.png') on conflict do nothing;
insert into dba.system_reportsmenufavs (menuitemid, userid, sequence) values ('ContactList', 'dba', 1) on conflict do nothing;
insert into dba.country (countrycode, country, obsolete) values ('GB', 'United Kingdom', 0), ('FR', 'France', 0),
  ('DE', 'Germany', 0), ('IE', 'Ireland', 0), ('YU', 'Yugoslavia', 1) on conflict do nothing;
insert into dba.system_explorer (parenttype, foldername, report, sequence) values
  ('contact', 'Leads', 'd_list_contact_leads', 1) on conflict do nothing;
