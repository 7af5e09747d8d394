-- Small data for the tests and the example, on the schema in src/schema.sql.
INSERT INTO UT_Indicator_Classifications_en (IC_NId, IC_Parent_NId, IC_Name, IC_Info, IC_Type) VALUES
  (1, -1, 'Health', NULL, 'SC'), (2, -1, 'Education', NULL, 'SC'),
  (10, 1, 'Child Health', NULL, 'SC'), (11, 1, 'Nutrition', NULL, 'SC'), (12, 2, 'Literacy', NULL, 'SC'),
  (20, 10, 'Immunization', NULL, 'SC'),
  (30, -1, 'End Poverty', NULL, 'GL'),
  (40, -1, 'Water', NULL, 'TH'), (41, -1, 'Water Supply', NULL, 'TH'),
  (50, -1, 'National', NULL, 'SR'), (51, 50, 'Survey 2020', 'Household survey', 'SR'),
  (52, 50, 'Census 2010', NULL, 'SR'), (53, 50, 'Registry', '  ', 'SR');
INSERT INTO UT_Indicator_en VALUES (1, 'DTP3 coverage'), (2, 'Underweight'), (3, 'Life expectancy'), (4, 'Poverty rate');
INSERT INTO UT_Unit_en VALUES (1, 'Percent'), (2, 'Years');
INSERT INTO UT_Subgroup_Vals_en VALUES (1, 'Total'), (2, 'Female');
INSERT INTO UT_Indicator_Unit_Subgroup VALUES (1, 1, 1, 1), (2, 2, 1, 2), (3, 3, 2, 1), (4, 4, 1, 1);
INSERT INTO UT_Indicator_Classifications_IUS VALUES (20, 1), (11, 2), (1, 3), (30, 4);
