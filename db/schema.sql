-- Users, access groups and security (pages and frmCase sections per access group)
create table if not exists accessgroups (
  idsequence varchar(2) primary key,
  description varchar(50) not null
);
create table if not exists users (
  userid serial primary key,
  login varchar(30) not null unique,
  password bytea not null default '',
  name varchar(50) not null default '',
  surname varchar(50) not null default '',
  fullname text generated always as (name || ' ' || surname) stored,
  abbreviation varchar(10) not null default '',
  accessgroup varchar(2) not null references accessgroups,
  email varchar(100) not null default '',
  emailnotif char(1) not null default 'N',
  connectoutside char(1) not null default 'N',
  addedby varchar(30), dateadded timestamp not null default now(),
  changedby varchar(30), datechanged timestamp,
  unique (accessgroup, abbreviation)
);
create table if not exists controls (
  controlid serial primary key,
  controlname varchar(100) not null unique
);
create table if not exists controlaccess (
  controlid integer not null references controls on delete cascade,
  accessgroup varchar(2) not null references accessgroups,
  primary key (controlid, accessgroup)
);

-- Case lookups: status, stages, reasons, quarters of the April-March financial year
create table if not exists casestatus (
  idsequence varchar(2) primary key,
  status varchar(50) not null,
  sortorder integer not null default 0
);
create table if not exists stages (
  idsequence varchar(6) primary key,
  description varchar(50) not null,
  accessgroup varchar(2) not null,
  sortorder integer not null default 0
);
create table if not exists reasons (
  idsequence varchar(2) primary key,
  description varchar(100) not null
);
create table if not exists quarters (
  idsequence varchar(2) primary key,
  description varchar(50) not null,
  monthini integer not null,
  monthend integer not null
);

-- Professionals (architects, occupational therapists, ...) and their professions
create table if not exists professions (
  idsequence varchar(10) primary key,
  description varchar(50) not null
);
create table if not exists professionals (
  professionalid serial primary key,
  surname varchar(50) not null default '',
  name varchar(50) not null default '',
  fullname text generated always as (name || ' ' || surname) stored,
  profession varchar(10),
  address varchar(200) not null default '',
  postcode varchar(10) not null default '',
  email varchar(100) not null default '',
  telephone varchar(20) not null default '',
  mobile varchar(20) not null default '',
  addedby varchar(30), dateadded timestamp not null default now(),
  changedby varchar(30), datechanged timestamp
);

-- Contractors with their location and warranty lookups
create table if not exists locations (
  idsequence varchar(10) primary key,
  description varchar(50) not null
);
create table if not exists warranties (
  idsequence varchar(10) primary key,
  description varchar(50) not null
);
create table if not exists contractors (
  contractorid serial primary key,
  companyname varchar(100) not null default '',
  contactname varchar(100) not null default '',
  address varchar(200) not null default '',
  postcode varchar(10) not null default '',
  telephone varchar(20) not null default '',
  mobile varchar(20) not null default '',
  fax varchar(20) not null default '',
  email varchar(100) not null default '',
  location varchar(10),
  warrantyid varchar(10),
  vatreg char(1) not null default 'N',
  vatnumber varchar(20) not null default '',
  valuework numeric(12,2),
  addedby varchar(30), dateadded timestamp not null default now(),
  changedby varchar(30), datechanged timestamp
);

-- Grant offices (key = abbreviation), their HA/TA advisors, and grant types (key = abbreviation)
create table if not exists grantoffices (
  grantofficeid varchar(10) primary key,
  name varchar(100) not null default '',
  address varchar(200) not null default '',
  postcode varchar(10) not null default '',
  addedby varchar(30), dateadded timestamp not null default now(),
  changedby varchar(30), datechanged timestamp
);
create table if not exists grantoffice_advisors (
  grantofficeid varchar(10) not null references grantoffices on update cascade on delete cascade,
  userid integer not null references users,
  accessgroup varchar(2) not null,
  primary key (grantofficeid, userid)
);
create table if not exists granttypes (
  granttypeid varchar(10) primary key,
  description varchar(100) not null default '',
  threshold integer not null default 0,
  addedby varchar(30), dateadded timestamp not null default now(),
  changedby varchar(30), datechanged timestamp
);

-- Reminder settings (1 visit, 2 application, 3 SL21, 4 completion; weeks)
create table if not exists reminders (
  reminderid integer primary key,
  description varchar(50) not null,
  threshold integer not null default 0,
  tttrbrt integer not null default 0,
  datechanged timestamp
);

-- Clients (key = applicant NI number), their lookups, and reserved generated client ids
create table if not exists titles (idsequence varchar(10) primary key, description varchar(50) not null);
create table if not exists ethnicities (idsequence varchar(10) primary key, description varchar(50) not null);
create table if not exists religions (idsequence varchar(10) primary key, description varchar(50) not null);
create table if not exists maritalstatuses (idsequence varchar(10) primary key, description varchar(50) not null);
create table if not exists propertytypes (idsequence varchar(10) primary key, description varchar(50) not null);
create table if not exists tenures (idsequence varchar(10) primary key, description varchar(50) not null);
create table if not exists clients (
  applidn varchar(13) primary key,
  title varchar(10),
  surname varchar(50) not null default '',
  name varchar(50) not null default '',
  gender varchar(1),
  ethnicity varchar(10),
  religion varchar(10),
  maritalstatus varchar(10),
  address varchar(200) not null default '',
  postcode varchar(10) not null default '',
  partidn varchar(13) not null default '',
  mobile varchar(20) not null default '',
  telephone varchar(20) not null default '',
  email varchar(100) not null default '',
  appldob date,
  partdob date,
  pension char(1) not null default 'N',
  pensioncredit char(1) not null default 'N',
  occuppension char(1) not null default 'N',
  incomesupport char(1) not null default 'N',
  otherincome char(1) not null default 'N',
  savings varchar(1),
  savingamount numeric(12,2),
  professionalid integer references professionals,
  ageproperty integer,
  propertytype varchar(10),
  tenure varchar(10),
  mortgage char(1) not null default 'N',
  loftinsulation char(1) not null default 'N',
  otheroccupants char(1) not null default 'N',
  namedeed varchar(100) not null default '',
  whereheld varchar(100) not null default '',
  provetitle char(1) not null default 'N',
  mortconsent char(1) not null default 'N',
  landconsent char(1) not null default 'N',
  tenancyagree char(1) not null default 'N',
  deedorganized varchar(1),
  contactname1 varchar(100) not null default '',
  contactname2 varchar(100) not null default '',
  contactname3 varchar(100) not null default '',
  comments text not null default '',
  addedby varchar(30), dateadded timestamp not null default now(),
  changedby varchar(30), datechanged timestamp
);
create sequence if not exists generatedclientid_seq;
create table if not exists generatedclientids (
  clientid varchar(13) primary key default ('TMP' || lpad(nextval('generatedclientid_seq')::text, 6, '0')),
  dateadded timestamp not null default now()
);

-- Cases (one column per EC_Case field) and their contractor estimates
create sequence if not exists caseid_seq;
create table if not exists cases (
  caseid varchar(10) primary key default lpad(nextval('caseid_seq')::text, 6, '0'),
  applidn varchar(13) references clients on update cascade,
  status varchar(2) not null default 'N' references casestatus,
  reasonid varchar(2),
  stage varchar(6) not null default 'PRELIM' references stages,
  reminder varchar(1) not null default '0',
  granttypeid varchar(10) references granttypes on update cascade,
  grantofficeid varchar(10) references grantoffices on update cascade,
  ha integer references users,
  ogrefsche date,
  ogccontact date,
  ogcvisited date,
  ogamdsche date,
  ogrefnum varchar(20) not null default '',
  ogsimult char(1) not null default 'N',
  ogsgranttypeid varchar(10) references granttypes on update cascade,
  ogsrefnum varchar(20) not null default '',
  professionalid integer references professionals,
  archbcontrol char(1) not null default 'N',
  archspreq date,
  archsprec date,
  archwdreq date,
  archwdrec date,
  cdlandcons char(1) not null default 'N',
  cdlandreq date,
  cdlandrec date,
  cdmortcons char(1) not null default 'N',
  cdmortreq date,
  cdmortrec date,
  cdproof char(1) not null default 'N',
  cdproofreq date,
  cdproofrec date,
  appdate date,
  appaproval date,
  apprevsch date,
  appclientportion numeric(12,2),
  appfoldint numeric(12,2),
  appmoney varchar(1),
  appmoneydesc varchar(200) not null default '',
  appsl20a char(1) not null default 'N',
  appsl20b char(1) not null default 'N',
  appsl20c char(1) not null default 'N',
  appsl20req date,
  appsl20rec date,
  appsl21 date,
  contractorid integer references contractors,
  ta integer references users,
  sl21confassig date,
  sl21onsite date,
  wcbcontrol char(1) not null default 'N',
  wccommcard char(1) not null default 'N',
  wccompcard char(1) not null default 'N',
  wchr7 char(1) not null default 'N',
  wcniceic char(1) not null default 'N',
  wcfinalinv char(1) not null default 'N',
  wcsnag char(1) not null default 'N',
  wcotherdoc char(1) not null default 'N',
  wcdescdoc varchar(200) not null default '',
  wccos date,
  wccomp date,
  wcdaterec date,
  wcovercost numeric(12,2),
  wcgrant numeric(12,2),
  wcsovercost numeric(12,2),
  wcsgrant numeric(12,2),
  canceldate date,
  comments text not null default '',
  addedby varchar(30), dateadded timestamp not null default now(),
  changedby varchar(30), datechanged timestamp
);
create table if not exists coestimates (
  caseid varchar(10) not null references cases on update cascade on delete cascade,
  contractorid integer not null references contractors,
  datereq date,
  daterec date,
  newestimate char(1) not null default 'N',
  primary key (caseid, contractorid)
);

-- Spreadsheet import log: one header per imported file, one row per (error, case)
create table if not exists importlog (
  logimportid serial primary key,
  filename varchar(260) not null default '',
  total integer not null default 0,
  added integer not null default 0,
  updated integer not null default 0,
  failed integer not null default 0,
  userid integer,
  login varchar(30),
  dateimport timestamp not null default now()
);
create table if not exists importlogerrors (
  importerrorid serial primary key,
  logimportid integer not null references importlog on delete cascade,
  errorid integer not null,
  description varchar(200) not null,
  caseid varchar(10) not null default ''
);

-- Case status-change batch process log
create table if not exists batchlog (
  batchid serial primary key,
  runtime timestamp not null default now(),
  caseschanged integer not null default 0
);

-- Case targets: a schedule date given is the target itself; otherwise the start date plus the weeks of
-- reminder 1 (visit) or 3 (SL21), or the months of the longer grant type threshold (application, completion).
-- No start date, no target. case_targets lists the four milestones of every case with their actual dates;
-- a milestone's reminder is raised while it is not done and its target is past or within its TTTRBRT weeks.
create or replace function gt_months(gt varchar, sgt varchar) returns integer language sql stable as
  $$ select coalesce(max(threshold), 0)::integer from granttypes where granttypeid in (gt, sgt) $$;
create or replace function reminder_weeks(id integer) returns integer language sql stable as
  $$ select threshold from reminders where reminderid = id $$;
create or replace function visit_target(contact date, refsch date) returns date language sql stable as
  $$ select case when contact is not null then coalesce(refsch, contact + 7 * reminder_weeks(1)) end $$;
create or replace function application_target(visited date, amdsch date, gt varchar, sgt varchar) returns date language sql stable as
  $$ select case when visited is not null then coalesce(amdsch, (visited + make_interval(months => gt_months(gt, sgt)))::date) end $$;
create or replace function sl21_target(approval date, revsch date) returns date language sql stable as
  $$ select case when approval is not null then coalesce(revsch, approval + 7 * reminder_weeks(3)) end $$;
create or replace function comp_target(approval date, gt varchar, sgt varchar) returns date language sql stable as
  $$ select case when approval is not null then (approval + make_interval(months => gt_months(gt, sgt)))::date end $$;
create or replace view case_targets as
  select c.caseid, r.reminderid, r.description, t.target, t.actual, r.tttrbrt,
    t.actual is null and t.target <= current_date + 7 * r.tttrbrt as raised
  from cases c
  cross join lateral (values
    (1, visit_target(c.ogccontact, c.ogrefsche), c.ogcvisited),
    (2, application_target(c.ogcvisited, c.ogamdsche, c.granttypeid, c.ogsgranttypeid), c.appdate),
    (3, sl21_target(c.appaproval, c.apprevsch), c.appsl21),
    (4, comp_target(c.appaproval, c.granttypeid, c.ogsgranttypeid), c.wccomp)) as t(reminderid, target, actual)
  join reminders r on r.reminderid = t.reminderid;

-- Case status-change process (run daily): every open case (not CL/CA) whose reminder flag is on becomes IA
-- when a milestone's target is past with no actual date, A when one is within its TTTRBRT weeks, N otherwise;
-- the run is logged in batchlog with the number of cases changed, which it returns.
create or replace function case_status_change() returns integer language plpgsql as $$
declare n integer;
begin
  with s as (
    select c.caseid,
      case when bool_or(t.actual is null and t.target < current_date) then 'IA'
           when bool_or(t.raised) then 'A'
           else 'N' end as status
    from cases c join case_targets t on t.caseid = c.caseid
    where c.reminder = '1' and c.status not in ('CL', 'CA')
    group by c.caseid)
  update cases c set status = s.status from s where c.caseid = s.caseid and c.status <> s.status;
  get diagnostics n = row_count;
  insert into batchlog (runtime, caseschanged) values (now(), n);
  return n;
end $$;
