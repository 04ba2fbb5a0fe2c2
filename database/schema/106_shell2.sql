-- A drop-down button's entries (028 RibbonHelper.GetDropDownButtonItems): the rows whose parentbutton is the code of
-- the drop-down button they belong to; '' for a button of a group.
alter table dba.system_menubutton add column if not exists parentbutton varchar(60) not null default '';
