-- 027 (integration framework): automation schedules, their runs, messages and item settings as the OData API
-- serves them (AutomationSchedules, AutomationScheduleRuns, AutomationMessages, AutomationScheduleSettings).
-- The schedules, runs and messages live in 030's tables (090_automation.sql); the entity sets are plain updatable
-- views over them named after the sets, whose columns carry the entities' property names. New ids come from
-- sequences (the API hands them out on POST). A schedule's start and end are times of day (ScheduleItem.Save writes
-- them as 'HH:mm'; 030 reads them as TimeSpans).
drop view if exists dba.automationschedules;
alter table dba.int_schedule alter column starttime type time using starttime::time;
alter table dba.int_schedule alter column endtime type time using endtime::time;
alter table dba.int_schedule add column if not exists runonmonday smallint default 0;
alter table dba.int_schedule add column if not exists runontuesday smallint default 0;
alter table dba.int_schedule add column if not exists runonwednesday smallint default 0;
alter table dba.int_schedule add column if not exists runonthursday smallint default 0;
alter table dba.int_schedule add column if not exists runonfriday smallint default 0;
alter table dba.int_schedule add column if not exists runonsaturday smallint default 0;
alter table dba.int_schedule add column if not exists runonsunday smallint default 0;
alter table dba.int_message add column if not exists importitem varchar(255);
alter table dba.int_message add column if not exists entitytype varchar(60);
alter table dba.int_message add column if not exists entityid varchar(60);
create sequence if not exists dba.int_schedule_seq;
create sequence if not exists dba.int_schedulerun_seq;
create sequence if not exists dba.int_message_seq;

create or replace view dba.automationschedules as
  select scheduleid, displayname, opco_code as operatingcompanycode, extensionid, runtype, starttime, endtime, interval,
         runonmonday, runontuesday, runonwednesday, runonthursday, runonfriday, runonsaturday, runonsunday, obsolete
    from dba.int_schedule;
alter view dba.automationschedules alter column scheduleid set default nextval('dba.int_schedule_seq');
alter view dba.automationschedules alter column obsolete set default 0;
alter view dba.automationschedules alter column interval set default 0;

create or replace view dba.automationscheduleruns as
  select runid as schedulerunid, scheduleid, start, "end", status, machinename, windowsuser, automationmanagerversion
    from dba.int_schedulerun;
alter view dba.automationscheduleruns alter column schedulerunid set default nextval('dba.int_schedulerun_seq');

create or replace view dba.automationmessages as
  select messageid, scheduleid, runid as schedulerunid, messagetype as type, messagetext as text, importitem, entitytype, entityid
    from dba.int_message;
alter view dba.automationmessages alter column messageid set default nextval('dba.int_message_seq');

-- A schedule item's settings (027 SettingsProfile: section = the batch item's class, name = the setting).
create table if not exists dba.automationschedulesettings (
  scheduleid integer not null,
  section varchar(128) not null,
  name varchar(128) not null,
  value varchar(2000),
  primary key (scheduleid, section, name)
);

-- Batch items a schedule leaves out (027 ScheduleItem, d_list_int_excludedbatchitems): "<assembly>.<title>".
create table if not exists dba.int_excludedbatchitem (
  scheduleid integer not null,
  name varchar(255) not null,
  primary key (scheduleid, name)
);
