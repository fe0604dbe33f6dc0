-- The tests' own groups and reasons, loaded after db/schema.sql. Each test has a group of its own;
-- groups are listed by ReasonGroupID, so the group of ID n is row n - 1 of the page. ReasonID 900,
-- in group 1, is the highest of the table.
INSERT INTO reasontextgroup (ReasonGroupID, ReasonGroupName) VALUES
    (9, 'Expand Test'), (10, 'Add Test'), (11, 'Edit Test'), (12, 'Delete Test'),
    (13, 'Move Test'), (14, 'Single Test'), (15, 'Empty Test'), (16, 'Empty Text Test'),
    (17, 'Edit Second Test');

INSERT INTO reasontext (ReasonID, ReasonGroupID, ReasonText, Ordering) VALUES
    (900, 1, 'ลูกค้าเปลี่ยนใจ', 1),
    (201, 9, 'Expand second', 2), (202, 9, 'Expand first', 1), (203, 9, 'Expand third', 3),
    (301, 10, 'Add one', 5), (302, 10, 'Add two', 7),
    (401, 11, 'Edit old', 1), (402, 11, 'Edit other', 2), (403, 17, 'Edit second group', 1),
    (501, 12, 'Delete me', 1), (502, 12, 'Delete keep', 2),
    (601, 13, 'Move A', 1), (602, 13, 'Move B', 2), (603, 13, 'Move C', 3),
    (701, 14, 'Single only', 1),
    (801, 16, 'Empty text one', 1);
