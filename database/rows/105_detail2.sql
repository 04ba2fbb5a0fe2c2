-- A record type's own detail ribbon tab (shown beside "Record" for its window, w_sheet_detail_<type>_365): the detail's
-- actions, which BaseDetail finds by the tab's context (like '%[_]<type>[_]%') and runs by the code after "detail-event:"
-- (ue_changeparent: ChangeParentAction; ue_detailaction_recalculate: RecalculateDetailAction).
insert into dba.system_menutab (code, text, sequence, context, contexttext) values
  ('DIVISIONDETAIL', 'Division', 4, 'w_sheet_detail_division_*', 'Division'),
  ('CONTACTDETAIL', 'Contact', 4, 'w_sheet_detail_contact_*', 'Contact'),
  ('CONTRACTDETAIL', 'Contract', 4, 'w_sheet_detail_contract_*', 'Contract'),
  ('LEADDETAIL', 'Lead', 4, 'w_sheet_detail_lead_*', 'Lead'),
  ('PROBLEMDETAIL', 'Problem', 4, 'w_sheet_detail_problem_*', 'Problem'),
  ('QUOTEDETAIL', 'Quote', 4, 'w_sheet_detail_quote_*', 'Quote'),
  ('DOCUMENTDETAIL', 'Document', 4, 'w_sheet_detail_document_*', 'Document'),
  ('CAMPAIGNACTIVITYDETAIL', 'Campaign Activity', 4, 'w_sheet_detail_campaignactivity_*', 'Campaign Activity')
on conflict do nothing;
insert into dba.system_menugroup (code, parent, text, sequence) values
  ('DIVISIONACTIONS', 'DIVISIONDETAIL', 'Actions', 1),
  ('CONTACTACTIONS', 'CONTACTDETAIL', 'Actions', 1),
  ('CONTRACTACTIONS', 'CONTRACTDETAIL', 'Actions', 1),
  ('LEADACTIONS', 'LEADDETAIL', 'Actions', 1),
  ('PROBLEMACTIONS', 'PROBLEMDETAIL', 'Actions', 1),
  ('QUOTEACTIONS', 'QUOTEDETAIL', 'Actions', 1),
  ('DOCUMENTACTIONS', 'DOCUMENTDETAIL', 'Actions', 1),
  ('CAMPAIGNACTIVITYACTIONS', 'CAMPAIGNACTIVITYDETAIL', 'Actions', 1)
on conflict do nothing;
insert into dba.system_menubutton (code, parent, text, sequence, buttontype, action, icon) values
  ('DIVISIONCHANGEPARENT', 'DIVISIONACTIONS', 'Change Parent', 1, 0, 'detail-event:ue_changeparent', 'system:Icons\General\Report\Report.png'),
  ('CONTACTCHANGEPARENT', 'CONTACTACTIONS', 'Change Parent', 1, 0, 'detail-event:ue_changeparent', 'system:Icons\General\Report\Report.png'),
  ('CONTRACTCHANGEPARENT', 'CONTRACTACTIONS', 'Change Parent', 1, 0, 'detail-event:ue_changeparent', 'system:Icons\General\Report\Report.png'),
  ('LEADCHANGEPARENT', 'LEADACTIONS', 'Change Parent', 1, 0, 'detail-event:ue_changeparent', 'system:Icons\General\Report\Report.png'),
  ('PROBLEMCHANGEPARENT', 'PROBLEMACTIONS', 'Change Parent', 1, 0, 'detail-event:ue_changeparent', 'system:Icons\General\Report\Report.png'),
  ('QUOTECHANGEPARENT', 'QUOTEACTIONS', 'Change Parent', 1, 0, 'detail-event:ue_changeparent', 'system:Icons\General\Report\Report.png'),
  ('DOCUMENTCHANGEPARENT', 'DOCUMENTACTIONS', 'Change Parent', 1, 0, 'detail-event:ue_changeparent', 'system:Icons\General\Report\Report.png'),
  ('CAMPAIGNACTIVITYCHANGEPARENT', 'CAMPAIGNACTIVITYACTIONS', 'Change Parent', 1, 0, 'detail-event:ue_changeparent', 'system:Icons\General\Report\Report.png'),
  ('QUOTERECALCULATE', 'QUOTEACTIONS', 'Recalculate', 2, 0, 'detail-event:ue_detailaction_recalculate', 'system:Icons\General\Report\Report.png')
on conflict do nothing;
