-- Test procedures for Connectivity.Core.Tests (run through SQLScript).
CREATE TABLE CoreTestItem (Id BIGINT NOT NULL PRIMARY KEY, Name VARCHAR(50) NOT NULL);
INSERT INTO CoreTestItem VALUES (1, 'one'), (2, 'two'); INSERT INTO CoreTestItem VALUES (3, 'three');

DELIMITER $$

-- Two result sets, as Director reads them: the ids from p_MinId on, then their names.
CREATE PROCEDURE CoreTest_TwoSets(IN p_MinId BIGINT)
BEGIN
  SELECT Id FROM CoreTestItem WHERE Id >= p_MinId ORDER BY Id;
  SELECT Name FROM CoreTestItem WHERE Id >= p_MinId ORDER BY Id;
END$$

-- An output parameter and a return value.
CREATE PROCEDURE CoreTest_Count(IN p_MinId BIGINT, OUT p_Total INT, OUT p_RETURN_VALUE INT)
BEGIN
  SELECT COUNT(*) INTO p_Total FROM CoreTestItem WHERE Id >= p_MinId;
  SET p_RETURN_VALUE = IF(p_Total > 0, 0, 1);
END$$

-- No parameters: Director runs it from its bare name given as text.
CREATE PROCEDURE CoreTest_All()
BEGIN
  SELECT Id FROM CoreTestItem ORDER BY Id;
END$$

-- Hands back what it was given, to see how the code's values arrive.
CREATE PROCEDURE CoreTest_Echo(IN p_Text VARCHAR(50), IN p_When DATETIME, IN p_Kind CHAR(1), IN p_Class BIGINT, IN p_Flag TINYINT(1))
BEGIN
  SELECT p_Text, p_When, p_Kind, p_Class, p_Flag;
END$$

DELIMITER ;
GO
INSERT INTO CoreTestItem VALUES (4, 'four');
