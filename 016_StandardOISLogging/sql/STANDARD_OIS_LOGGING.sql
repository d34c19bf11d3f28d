-- Standard OIS Logging schema: the logging table and the three procedures the activities call
-- (MariaDB form, as the SQL Server stand-in runs it). Each procedure returns the entries it
-- touched, one row each, as the single string column the activities split on ';':
-- OISLoggingID;Requires_Restart;Start_DateTime;LastUpdate_DateTime;End_DateTime;Status;Stage;
-- Policy_Name;JobID;Custom_Field_01;Custom_Field_02;Custom_Field_03;Custom_Field_04
CREATE TABLE IF NOT EXISTS STANDARD_OIS_LOGGING (
  OISLoggingID INT AUTO_INCREMENT PRIMARY KEY,
  Requires_Restart BOOLEAN NOT NULL DEFAULT FALSE,
  Start_DateTime DATETIME NOT NULL,
  LastUpdate_DateTime DATETIME NOT NULL,
  End_DateTime DATETIME NULL,
  Status VARCHAR(50) NOT NULL,
  Stage VARCHAR(50) NOT NULL DEFAULT '',
  Policy_Name VARCHAR(200) NOT NULL DEFAULT '',
  JobID VARCHAR(400) NOT NULL DEFAULT '',
  Custom_Field_01 VARCHAR(400) NOT NULL DEFAULT '',
  Custom_Field_02 VARCHAR(400) NOT NULL DEFAULT '',
  Custom_Field_03 VARCHAR(400) NOT NULL DEFAULT '',
  Custom_Field_04 VARCHAR(400) NOT NULL DEFAULT ''
);

CREATE OR REPLACE VIEW STANDARD_OIS_LOGGING_ROWS AS
  SELECT l.OISLoggingID, l.Requires_Restart,
    CONCAT_WS(';', l.OISLoggingID, l.Requires_Restart, l.Start_DateTime, l.LastUpdate_DateTime,
      IFNULL(l.End_DateTime, ''), l.Status, l.Stage, l.Policy_Name, l.JobID,
      l.Custom_Field_01, l.Custom_Field_02, l.Custom_Field_03, l.Custom_Field_04) AS LogData
  FROM STANDARD_OIS_LOGGING l;

DELIMITER //
DROP PROCEDURE IF EXISTS sp_STANDARD_OIS_LOGGING_Insert //
CREATE PROCEDURE sp_STANDARD_OIS_LOGGING_Insert(IN Status VARCHAR(50), IN Stage VARCHAR(50),
  IN PolicyName VARCHAR(200), IN JobID VARCHAR(400), IN CustomField01 VARCHAR(400),
  IN CustomField02 VARCHAR(400), IN CustomField03 VARCHAR(400), IN CustomField04 VARCHAR(400))
BEGIN
  INSERT INTO STANDARD_OIS_LOGGING (Start_DateTime, LastUpdate_DateTime, Status, Stage, Policy_Name,
      JobID, Custom_Field_01, Custom_Field_02, Custom_Field_03, Custom_Field_04)
    VALUES (NOW(), NOW(), Status, IFNULL(Stage, ''), IFNULL(PolicyName, ''), IFNULL(JobID, ''),
      IFNULL(CustomField01, ''), IFNULL(CustomField02, ''), IFNULL(CustomField03, ''), IFNULL(CustomField04, ''));
  SELECT r.LogData FROM STANDARD_OIS_LOGGING_ROWS r WHERE r.OISLoggingID = LAST_INSERT_ID();
END //

-- Empty inputs keep the stored value; End = 1 sets the end time.
DROP PROCEDURE IF EXISTS sp_STANDARD_OIS_LOGGING_Update //
CREATE PROCEDURE sp_STANDARD_OIS_LOGGING_Update(IN OISLoggingID INT, IN Status VARCHAR(50),
  IN Stage VARCHAR(50), IN PolicyName VARCHAR(200), IN JobID VARCHAR(400), IN CustomField01 VARCHAR(400),
  IN CustomField02 VARCHAR(400), IN CustomField03 VARCHAR(400), IN CustomField04 VARCHAR(400),
  IN RequiresRestart BOOLEAN, IN `End` BOOLEAN)
BEGIN
  UPDATE STANDARD_OIS_LOGGING l SET l.Status = Status, l.LastUpdate_DateTime = NOW(),
      l.Stage = IF(IFNULL(Stage, '') = '', l.Stage, Stage),
      l.Policy_Name = IF(IFNULL(PolicyName, '') = '', l.Policy_Name, PolicyName),
      l.JobID = IF(IFNULL(JobID, '') = '', l.JobID, JobID),
      l.Custom_Field_01 = IF(IFNULL(CustomField01, '') = '', l.Custom_Field_01, CustomField01),
      l.Custom_Field_02 = IF(IFNULL(CustomField02, '') = '', l.Custom_Field_02, CustomField02),
      l.Custom_Field_03 = IF(IFNULL(CustomField03, '') = '', l.Custom_Field_03, CustomField03),
      l.Custom_Field_04 = IF(IFNULL(CustomField04, '') = '', l.Custom_Field_04, CustomField04),
      l.Requires_Restart = IFNULL(RequiresRestart, FALSE),
      l.End_DateTime = IF(`End`, NOW(), l.End_DateTime)
    WHERE l.OISLoggingID = OISLoggingID;
  SELECT r.LogData FROM STANDARD_OIS_LOGGING_ROWS r WHERE r.OISLoggingID = OISLoggingID;
END //

-- RequiresRestart = 1: only entries flagged for restart; otherwise every entry.
DROP PROCEDURE IF EXISTS sp_STANDARD_OIS_LOGGING_Select //
CREATE PROCEDURE sp_STANDARD_OIS_LOGGING_Select(IN RequiresRestart BOOLEAN)
BEGIN
  SELECT r.LogData FROM STANDARD_OIS_LOGGING_ROWS r
    WHERE IFNULL(RequiresRestart, FALSE) = FALSE OR r.Requires_Restart = TRUE ORDER BY r.OISLoggingID;
END //
DELIMITER ;
