CREATE PROCEDURE spr_TrainingRequirements AS RETURN;
