CREATE TABLE [Dealers] (
  [DealerID] INTEGER PRIMARY KEY AUTOINCREMENT,
  [Name] TEXT,
  [Sequence] INTEGER
);

CREATE TABLE [Cars] (
  [CarID] INTEGER PRIMARY KEY AUTOINCREMENT,
  [DealerID] INTEGER REFERENCES [Dealers] ([DealerID]),
  [Name] TEXT,
  [ParentID] INTEGER,
  [Sequence] INTEGER
);

INSERT INTO [Dealers] ([DealerID], [Name], [Sequence]) VALUES (1, 'City Motors', 0);
INSERT INTO [Dealers] ([DealerID], [Name], [Sequence]) VALUES (2, 'Hillside Autos', 1);
INSERT INTO [Dealers] ([DealerID], [Name], [Sequence]) VALUES (3, 'Harbour Cars', 2);

INSERT INTO [Cars] ([CarID], [DealerID], [Name], [ParentID], [Sequence]) VALUES (1, 1, 'Sedan', -1, 0);
INSERT INTO [Cars] ([CarID], [DealerID], [Name], [ParentID], [Sequence]) VALUES (2, 1, 'Coupe', -1, 1);
INSERT INTO [Cars] ([CarID], [DealerID], [Name], [ParentID], [Sequence]) VALUES (3, 1, 'Wagon', -1, 2);
INSERT INTO [Cars] ([CarID], [DealerID], [Name], [ParentID], [Sequence]) VALUES (4, 1, 'Sedan LX', 1, 0);
INSERT INTO [Cars] ([CarID], [DealerID], [Name], [ParentID], [Sequence]) VALUES (5, 1, 'Sedan GT', 1, 1);
INSERT INTO [Cars] ([CarID], [DealerID], [Name], [ParentID], [Sequence]) VALUES (6, 2, 'Pickup', -1, 0);
INSERT INTO [Cars] ([CarID], [DealerID], [Name], [ParentID], [Sequence]) VALUES (7, 2, 'Van', -1, 1);
INSERT INTO [Cars] ([CarID], [DealerID], [Name], [ParentID], [Sequence]) VALUES (8, 2, 'Roadster', -1, 2);
INSERT INTO [Cars] ([CarID], [DealerID], [Name], [ParentID], [Sequence]) VALUES (9, 2, 'Van Camper', 7, 0);
INSERT INTO [Cars] ([CarID], [DealerID], [Name], [ParentID], [Sequence]) VALUES (10, 3, 'Hatchback', -1, 0);
INSERT INTO [Cars] ([CarID], [DealerID], [Name], [ParentID], [Sequence]) VALUES (11, 3, 'Estate', -1, 1);
