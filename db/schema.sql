-- The reason-text tables. The groups are the point-of-sale's own; the page adds no groups.
CREATE TABLE reasontextgroup (
    ReasonGroupID INT NOT NULL PRIMARY KEY,
    ReasonGroupName VARCHAR(100) NOT NULL
) DEFAULT CHARSET = utf8mb4;

CREATE TABLE reasontext (
    ReasonID INT NOT NULL PRIMARY KEY,
    ReasonGroupID INT NOT NULL,
    ReasonText VARCHAR(255) NOT NULL,
    Ordering INT NOT NULL
) DEFAULT CHARSET = utf8mb4;

INSERT INTO reasontextgroup (ReasonGroupID, ReasonGroupName) VALUES
    (1, 'Void Transaction'),
    (2, 'Void/ Delete Order'),
    (3, 'Reprint Bill'),
    (4, 'Reprint Order'),
    (5, 'Change Table'),
    (6, 'Combine Table'),
    (7, 'Move Order'),
    (8, 'Manual Open Cash Drawer');
