-- Rows the tests expect: items 1-24 alternate "Old chart"/"Old map", 25 is O'Brien's; two user areas.
TRUNCATE items, user_areas;
INSERT INTO items ("IDC", "CONTEXT", "THUMBNAIL", "TITLE", "PROVIDER", "PROJECT", ro_from, ro_to)
SELECT i, 'item/' || i, 'thumb/' || i || '.png',
       CASE WHEN i % 2 = 0 THEN 'Old map ' ELSE 'Old chart ' END || i,
       CASE WHEN i % 2 = 0 THEN 'Library' ELSE 'Archive' END,
       chr(97 + i % 3), 1800 + 5 * i, 1810 + 5 * i
FROM generate_series(1, 24) AS i;
INSERT INTO items VALUES (25, 'item/25', 'thumb/25.png', 'Harbour chart by O''Brien', 'Museum', NULL, 'a', 1990, 2000);
INSERT INTO user_areas VALUES (1, 'area/1', 'thumb/a1.png', 'Alice area', NULL, 'alice', 'c1'),
    (2, 'area/2', 'thumb/a2.png', 'Bob area', NULL, 'bob', 'c1');
