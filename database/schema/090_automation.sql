-- Automation schedules and their runs (027 ScheduleItem: UPDATE dba.int_schedule SET starttime, endtime;
-- 026 n_intdata_integrationschedulerun: insert into dba.int_message (messageid,scheduleid,runid,messagetype,messagetext)),
-- read by 030 AutomationMonitor's report queries (My/Resources: ScheduleRunSQL, RunSummarySQL).
create table if not exists dba.int_schedule (
  scheduleid integer primary key,
  displayname varchar(128),
  extensionid varchar(128),
  opco_code varchar(30),
  runtype varchar(10),
  interval integer,            -- minutes between runs
  starttime timestamp,
  endtime timestamp,
  obsolete integer default 0
);
create table if not exists dba.int_schedulerun (
  runid integer primary key,
  scheduleid integer not null,
  start timestamp,
  "end" timestamp,
  status char(1),              -- A active, C completed
  machinename varchar(128),
  windowsuser varchar(128),
  automationmanagerversion varchar(30)
);
create table if not exists dba.int_message (
  messageid integer primary key,
  scheduleid integer,
  runid integer,
  messagetype char(1),         -- I info, E error, W warning, S status
  messagetext text
);
