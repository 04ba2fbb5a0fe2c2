-- The installation's ribbon: a Home tab with the record lists (the shell's "system:<object>" actions open them)
-- and the panels, and the reports menu with a favourite.
insert into dba.system_menutab (code, text, sequence) values ('HOME', 'Home', 1), ('VIEW', 'View', 2) on conflict do nothing;
insert into dba.system_menugroup (code, parent, text, sequence) values
  ('RECORDS', 'HOME', 'Records', 1),
  ('PANELS', 'VIEW', 'Panels', 1) on conflict do nothing;
insert into dba.system_menubutton (code, parent, text, sequence, buttontype, action, icon, shortcut) values
  ('CONTACTS', 'RECORDS', 'Contacts', 1, 0, 'system:contact', 'system:Icons\General\Contacts\Contact.png', 'ctrl+shift+c'),
  ('DIVISIONS', 'RECORDS', 'Divisions', 2, 0, 'system:division', 'system:Icons\General\Contacts\Division.png', ''),
  ('LEADS', 'RECORDS', 'Leads', 3, 0, 'system:lead', 'system:Icons\General\Leads\Lead.png', ''),
  ('PROBLEMS', 'RECORDS', 'Problems', 4, 0, 'system:problem', 'system:Icons\General\Problems\Problem.png', ''),
  ('FAVOURITESPANEL', 'PANELS', 'Favourites', 1, 1, 'crmhostform:dialogaction-favourites', 'system:Icons\General\Favourites\Favourite.png', ''),
  ('TASKSPANEL', 'PANELS', 'Tasks', 2, 1, 'crmhostform:dialogaction-tasks', 'system:Icons\General\Tasks\Task.png', ''),
  ('MENUPANEL', 'PANELS', 'Menu', 3, 1, 'crmhostform:dialogaction-menu', 'system:Icons\General\Menu\Menu.png', '') on conflict do nothing;
insert into dba.system_reportsmenu (menuitemid, parentitem, displayname, sequence, menutype, reportid) values
  ('Lists', '', 'Lists', 1, 'heading', ''),
  ('ContactList', 'Lists', 'Contact list', 1, 'report', 'd_list_contact'),
  ('DivisionList', 'Lists', 'Division list', 2, 'report', 'd_list_division') on conflict do nothing;
insert into dba.system_reportsmenufavs (menuitemid, userid, sequence) values ('ContactList', 'dba', 1) on conflict do nothing;
insert into dba.country (countrycode, country, obsolete) values ('GB', 'United Kingdom', 0), ('FR', 'France', 0),
  ('DE', 'Germany', 0), ('IE', 'Ireland', 0), ('YU', 'Yugoslavia', 1) on conflict do nothing;
