-- Access groups
insert into accessgroups (idsequence, description) values
  ('MA', 'Manager'), ('HA', 'Housing Advisor'), ('TA', 'Technical Advisor'), ('AO', 'Administration Officer')
on conflict do nothing;

-- Security: every page the code checks and the frmCase sections; all groups except frmUsers.aspx (MA only)
insert into controls (controlname) values
  ('frmAllCases.aspx'), ('frmByCaseId.aspx'), ('frmCase.aspx'), ('frmClients.aspx'), ('frmSClient.aspx'),
  ('frmImport.aspx'), ('frmExportCases.aspx'), ('frmWorkOffline.aspx'),
  ('frmProfessionals.aspx'), ('frmContractors.aspx'), ('frmGrantOffices.aspx'), ('frmGrantTypes.aspx'),
  ('frmTargetsMet.aspx'), ('frmQSummary.aspx'), ('frmWorkByAreas.aspx'), ('frmGTByAreas.aspx'),
  ('frmContractorWorkload.aspx'), ('frmContractorStage.aspx'), ('frmUsers.aspx'), ('frmReminders.aspx'),
  ('dvReminders'), ('pnlVisitOnGoing'), ('pnlArchitect'), ('pnlContractorEstimates'), ('pnlClientDocumentation'),
  ('pnlFormalApplication'), ('pnlSL21'), ('pnlWorkCompleted'), ('pnlComments')
on conflict do nothing;
insert into controlaccess (controlid, accessgroup)
  select c.controlid, g.idsequence from controls c cross join accessgroups g
  where c.controlname <> 'frmUsers.aspx' or g.idsequence = 'MA'
on conflict do nothing;

-- Case lookups
insert into casestatus (idsequence, status, sortorder) values
  ('N', 'Normal', 1), ('A', 'Attention', 2), ('IA', 'Immediate Attention', 3), ('CL', 'Closed', 4), ('CA', 'Cancelled', 5)
on conflict do nothing;
insert into stages (idsequence, description, accessgroup, sortorder) values
  ('PRELIM', 'Preliminary', 'HA', 1), ('OG', 'Visit on-going', 'HA', 2), ('APP', 'Formal application', 'HA', 3),
  ('APQ', 'Application approved', 'HA', 4), ('SL21', 'SL21 issued', 'TA', 5), ('OS', 'On site', 'TA', 6),
  ('COS', 'Completed on site', 'TA', 7), ('COMP', 'Completed and paid', 'TA', 8)
on conflict do nothing;
insert into reasons (idsequence, description) values
  ('01', 'Client withdrew'), ('02', 'Client deceased'), ('03', 'Client moved'), ('04', 'Not eligible'),
  ('05', 'Works no longer required'), ('06', 'Works done privately'), ('07', 'Other')
on conflict do nothing;
insert into quarters (idsequence, description, monthini, monthend) values
  ('Q1', 'April - June', 4, 6), ('Q2', 'July - September', 7, 9),
  ('Q3', 'October - December', 10, 12), ('Q4', 'January - March', 1, 3)
on conflict do nothing;

-- Professions, contractor locations and warranties
insert into professions (idsequence, description) values
  ('ARCH', 'Architect'), ('OT', 'Occupational Therapist'), ('SURV', 'Surveyor')
on conflict do nothing;
insert into locations (idsequence, description) values
  ('1', 'North'), ('2', 'South'), ('3', 'East'), ('4', 'West'), ('5', 'Central'), ('6', 'All areas')
on conflict do nothing;
insert into warranties (idsequence, description) values
  ('1', 'None'), ('2', '6 months'), ('3', '1 year'), ('4', '2 years'), ('5', '5 years'), ('6', '10 years')
on conflict do nothing;

-- Grant types (threshold in months) and reminders (threshold and TTTRBRT in weeks)
insert into granttypes (granttypeid, description, threshold, addedby) values
  ('DFG', 'DISABLED FACILITIES GRANT', 6, 'SYSTEM'), ('HRA', 'HOME REPAIR ASSISTANCE', 3, 'SYSTEM'),
  ('REN', 'RENOVATION GRANT', 6, 'SYSTEM'), ('MW', 'MINOR WORKS', 2, 'SYSTEM')
on conflict do nothing;
insert into reminders (reminderid, description, threshold, tttrbrt) values
  (1, 'Visit', 4, 1), (2, 'Application', 0, 2), (3, 'SL21', 6, 1), (4, 'Completion', 0, 2)
on conflict do nothing;

-- Client lookups
insert into titles (idsequence, description) values
  ('MR', 'Mr'), ('MRS', 'Mrs'), ('MS', 'Ms'), ('MISS', 'Miss'), ('DR', 'Dr'), ('REV', 'Rev')
on conflict do nothing;
insert into ethnicities (idsequence, description) values
  ('1', 'White British'), ('2', 'White Irish'), ('3', 'White Other'), ('4', 'Mixed'), ('5', 'Asian or Asian British'),
  ('6', 'Black or Black British'), ('7', 'Chinese'), ('8', 'Other ethnic group'), ('9', 'Not stated')
on conflict do nothing;
insert into religions (idsequence, description) values
  ('1', 'Christian'), ('2', 'Buddhist'), ('3', 'Hindu'), ('4', 'Jewish'), ('5', 'Muslim'), ('6', 'Sikh'),
  ('7', 'Other'), ('8', 'None'), ('9', 'Not stated')
on conflict do nothing;
insert into maritalstatuses (idsequence, description) values
  ('1', 'Single'), ('2', 'Married'), ('3', 'Civil partnership'), ('4', 'Divorced'), ('5', 'Separated'), ('6', 'Widowed')
on conflict do nothing;
insert into propertytypes (idsequence, description) values
  ('1', 'Detached house'), ('2', 'Semi-detached house'), ('3', 'Terraced house'), ('4', 'Flat'),
  ('5', 'Bungalow'), ('6', 'Maisonette'), ('7', 'Other')
on conflict do nothing;
insert into tenures (idsequence, description) values
  ('1', 'Owner occupier'), ('2', 'Private tenant'), ('3', 'Council tenant'), ('4', 'Housing association tenant'), ('5', 'Other')
on conflict do nothing;

-- The administrator
insert into users (login, password, name, surname, abbreviation, accessgroup, email, emailnotif, connectoutside, addedby) values
  ('admin', 'TanP{', 'System', 'Administrator', 'ADM', 'MA', '', 'N', 'Y', 'SYSTEM')
on conflict do nothing;
