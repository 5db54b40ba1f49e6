-- One table per supported controller version, named <controller type>_<MMmmrr> (GetControllerSupportingTablesList).
CREATE TABLE [2_010000] (table_name TEXT(255));
CREATE TABLE [3_010000] (table_name TEXT(255));
CREATE TABLE [4_010000] (table_name TEXT(255));
CREATE TABLE [5_010000] (table_name TEXT(255));
CREATE TABLE [8_010000] (table_name TEXT(255));
CREATE TABLE [23_010000] (table_name TEXT(255));
CREATE TABLE [28_010000] (table_name TEXT(255));
CREATE TABLE [30_010000] (table_name TEXT(255));
CREATE TABLE [31_010000] (table_name TEXT(255));
CREATE TABLE [61_010000] (table_name TEXT(255));
-- The tables of a controller type uploaded to the sensors database (frmSensorsDBSetting), none for the RSC2 scales.
CREATE TABLE [RSC2B_SensorsTable] (table_name TEXT(255), UploadTable BIT, TableOrder INTEGER, TableSensorNames TEXT(255));
CREATE TABLE [RSC2BRE_SensorsTable] (table_name TEXT(255), UploadTable BIT, TableOrder INTEGER, TableSensorNames TEXT(255));
CREATE TABLE [RSC2T_SensorsTable] (table_name TEXT(255), UploadTable BIT, TableOrder INTEGER, TableSensorNames TEXT(255));
-- The Platinum house's control tables that hold sensors' settings, none uploaded until chosen.
CREATE TABLE [PLATINUM_PLUS_SensorsTable] (table_name TEXT(255), UploadTable BIT, TableOrder INTEGER, TableSensorNames TEXT(255));
INSERT INTO [PLATINUM_PLUS_SensorsTable] (table_name, UploadTable, TableOrder, TableSensorNames) VALUES ('Temperature Curve', 0, 1, 'Temperature');
INSERT INTO [PLATINUM_PLUS_SensorsTable] (table_name, UploadTable, TableOrder, TableSensorNames) VALUES ('Humidity Treatment', 0, 2, 'Humidity');
INSERT INTO [PLATINUM_PLUS_SensorsTable] (table_name, UploadTable, TableOrder, TableSensorNames) VALUES ('Static Pressure', 0, 3, 'Pressure');
