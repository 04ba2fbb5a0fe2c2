-- 023 WOWAnalyticsIntegration links a division to a WOW Analytics lead by its permalink
-- (Division.SetItem("division_wowpermalink"); DivisionList filter "division.wowpermalink in (...)").
alter table dba.division add column if not exists wowpermalink varchar(255);
