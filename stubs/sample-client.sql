-- Stand-in for a tester's client file: builds a small SQLite database with the tables and columns that src/frmMain.vb reads.
-- Make it with: sqlite3 sample.client < stubs/sample-client.sql
CREATE TABLE Tree (TREK_1_ID INTEGER, TRE_ParentId INTEGER, TRE_ElementType INTEGER, TRE_ShortName TEXT, TRE_Name TEXT,
  TRE_Value1 TEXT, TRE_Value2 TEXT, TRE_Value3 TEXT, TRE_Value4 TEXT, TRE_Value5 TEXT, TRE_Value6 TEXT, TRE_Value8 TEXT,
  TRE_Value12 TEXT, TRE_Value13 TEXT, TRE_Value14 TEXT, TRE_Value15 TEXT, TRE_Value16 TEXT);
CREATE TABLE Config (CON_Key TEXT, CON_Value TEXT);
CREATE TABLE Tests (TESK_1_ID INTEGER, TRE_ID INTEGER, TES_Inspector TEXT, TES_TestList TEXT);
CREATE TABLE ValueVisualInspection (TES_ID INTEGER, VIS_VALUES TEXT, VAL_Verdict INTEGER, VAL_DateTime TEXT);
CREATE TABLE ValueIEC (TES_ID INTEGER, VAL_Verdict INTEGER, VAL_DateTime TEXT);
CREATE TABLE ValueRISO (TES_ID INTEGER, VAL_RISO_RISO TEXT, VAL_RISO_RISO_Limit TEXT, VAL_RISO_Un TEXT, VAL_Verdict INTEGER, VAL_DateTime TEXT);
CREATE TABLE ValueRPE (TES_ID INTEGER, VAL_RPE_RPE TEXT, VAL_RPE_RPE_Limit TEXT, VAL_RPE_In TEXT, VAL_Verdict INTEGER, VAL_DateTime TEXT);
CREATE TABLE ValueIdelta (TES_ID INTEGER, VAL_Idelta_Idelta TEXT, VAL_Idelta_Idelta_Limit TEXT, VAL_Verdict INTEGER, VAL_DateTime TEXT);
CREATE TABLE ValueRCD (TES_ID INTEGER, VAL_RCD_taSinPositive1x TEXT, VAL_RCD_taSinNegative1x TEXT, VAL_RCD_Idn TEXT, VAL_Verdict INTEGER, VAL_DateTime TEXT);
CREATE TABLE ValueISUB (TES_ID INTEGER, VAL_ISUB_ISUB TEXT, VAL_ISUB_ISUB_Limit TEXT, VAL_Verdict INTEGER, VAL_DateTime TEXT);
CREATE TABLE ValuePower (TES_ID INTEGER, VAL_S TEXT, VAL_U TEXT, VAL_Verdict INTEGER, VAL_DateTime TEXT);
CREATE TABLE ValueIClamp (TES_ID INTEGER, VAL_IClamp TEXT, VAL_IClamp_Limit TEXT, VAL_Verdict INTEGER, VAL_DateTime TEXT);
CREATE TABLE ValueIt (TES_ID INTEGER, VAL_It_It TEXT, VAL_It_It_Limit TEXT, VAL_Verdict INTEGER, VAL_DateTime TEXT);

-- The customer (parent -1), three locations nested Main Site > Floor 1 > Kitchen, and four appliances (type 2).
INSERT INTO Tree (TREK_1_ID, TRE_ParentId, TRE_ElementType, TRE_ShortName, TRE_Value1, TRE_Value2, TRE_Value3, TRE_Value4, TRE_Value5, TRE_Value6)
  VALUES (1, -1, 0, 'Acme, "Widgets" Ltd', '1 High Street', 'Floor 2, Unit 5', 'Leeds' || char(13, 10) || 'LS1 1AA', '0113 496 0000', 'office@acme.example', 'Jo Bloggs');
INSERT INTO Tree (TREK_1_ID, TRE_ParentId, TRE_ElementType, TRE_ShortName) VALUES (2, 1, 1, 'Main Site'), (3, 2, 1, 'Floor 1'), (4, 3, 1, 'Kitchen');
INSERT INTO Tree (TREK_1_ID, TRE_ParentId, TRE_ElementType, TRE_ShortName, TRE_Name, TRE_Value2, TRE_Value3, TRE_Value4, TRE_Value6, TRE_Value8, TRE_Value12, TRE_Value13)
  VALUES (10, 4, 2, 'A001', 'Kettle, "white"', 'sn-123', 'Breville', 'vkj142', 'I', '12', '2026-01-10', 'Staff room'),
         (11, 4, 2, 'A002', 'Toaster', '', '', '', 'I', '12', '', ''),
         (12, 1, 2, 'A003', 'Desk lamp', '', 'Anglepoise', '', 'II', '24', '2026-01-12', ''),
         (13, 2, 2, 'A004', 'Fan heater', '', '', '', 'I', '12', '2026-01-15', '');
INSERT INTO Config VALUES ('Language', 'en'), ('MeterSerialNumber', 'M-12345');

-- Appliance 10 has two tests by two engineers, appliance 11 none, appliance 12 a second and appliance 13 one with no result rows.
INSERT INTO Tests VALUES (100, 10, 'joe', 'ValueVisualInspection;ValueRPE;ValueRISO;ValueRCD'), (101, 10, 'ann', 'ValueIdelta;ValuePower;ValueIClamp'),
  (102, 12, 'Bob', 'ValueVisualInspection;ValueIEC;ValueISUB;ValueIt'), (104, 12, 'Bob', 'ValueIEC'), (103, 13, 'ann', 'ValueIEC');
INSERT INTO ValueVisualInspection VALUES
  (100, '1' || char(2) || '0' || char(2) || '-1' || char(2) || '1' || char(2) || '1' || char(2) || 'Cracked case, "taped"', -1, '2026-03-02 09:00'),
  (102, 'all ok', 1, '2026-04-01 08:00');
INSERT INTO ValueRPE VALUES (100, '126.4 mΩ', '0.30 Ω', '200 mA', 1, '2026-03-02 09:01');
INSERT INTO ValueRISO VALUES (100, '>299 MΩ', '1.00 MΩ', '500 V', 1, '2026-03-02 09:02');
INSERT INTO ValueRCD VALUES (100, '18.4 ms', '25 ms', '30 mA', 0, '2026-03-02 09:03');
INSERT INTO ValueIdelta VALUES (101, '0.25 mA', '0.75 mA', 1, '2026-03-03 10:00');
INSERT INTO ValuePower VALUES (101, '0.85 kVA', '230 V', 1, '2026-03-03 10:01');
INSERT INTO ValueIClamp VALUES (101, '2.6 mA', '3.5 mA', -1, '2026-03-03 10:02');
INSERT INTO ValueIEC VALUES (102, 1, '2026-04-01 08:01');
INSERT INTO ValueISUB VALUES (102, '0.10 mA', '0.75 mA', 1, '2026-04-01 08:02');
INSERT INTO ValueIt VALUES (102, '0.04 mA', '0.25 mA', 1, '2026-04-01 08:03');
