-- Many rows, so that a conversion runs long enough to be cancelled.
CREATE TABLE SpeedDialNumbers (speed_dial_number_id LONG PRIMARY KEY);
WITH RECURSIVE n(i) AS (SELECT 1 UNION ALL SELECT i + 1 FROM n WHERE i < 3000)
INSERT INTO SpeedDialNumbers SELECT i FROM n;
