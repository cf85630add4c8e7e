CREATE PROCEDURE spr_PlannedInstructors AS RETURN;
