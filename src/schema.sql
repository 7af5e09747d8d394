-- The tables that the summary report reads, for the prefix UT_ and the language code _en.
CREATE TABLE UT_Indicator_Classifications_en (IC_NId INT PRIMARY KEY, IC_Parent_NId INT, IC_GId VARCHAR(60),
  IC_Name VARCHAR(255), IC_Global TINYINT, IC_Info TEXT, IC_Type CHAR(2));
CREATE TABLE UT_Indicator_Unit_Subgroup (IUSNId INT PRIMARY KEY, Indicator_NId INT, Unit_NId INT, Subgroup_Val_NId INT);
CREATE TABLE UT_Indicator_Classifications_IUS (IC_NId INT, IUSNId INT);
CREATE TABLE UT_Indicator_en (Indicator_NId INT PRIMARY KEY, Indicator_Name VARCHAR(255));
CREATE TABLE UT_Unit_en (Unit_NId INT PRIMARY KEY, Unit_Name VARCHAR(255));
CREATE TABLE UT_Subgroup_Vals_en (Subgroup_Val_NId INT PRIMARY KEY, Subgroup_Val VARCHAR(255));
