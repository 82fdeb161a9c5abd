-- Test data: two transfer documents (901-1, 902-1) and a batch document (903-1) with two products.
-- Amounts in small units (g, ml); 1000 small units make one large unit.
REPLACE INTO inventory VALUES (901, 'Test HQ'), (902, 'Test Branch');
REPLACE INTO staffroleinventory VALUES (2, 901), (2, 902);
REPLACE INTO materialgroup VALUES (901, 'Dry Goods'), (902, 'Dairy'), (903, 'Bakery');
REPLACE INTO materialdept VALUES (901, 'Flour'), (902, 'Sugar'), (903, 'Milk'), (904, 'Bread');
REPLACE INTO materials VALUES
  (901, 'T001', 'Bread Flour', 901, 901, 'Bag', 1000),
  (902, 'T002', 'Cake Flour', 901, 901, 'Bag', 1000),
  (903, 'T003', 'White Sugar', 901, 902, 'Bag', 1000),
  (904, 'T004', 'Fresh Milk', 902, 903, 'Bottle', 1000),
  (910, 'T010', 'White Bread', 903, 904, 'Loaf', 1),
  (911, 'T011', 'Milk Bun', 903, 904, 'Piece', 1);
REPLACE INTO document VALUES (901, 1, 1002, 901), (902, 1, 1002, 902), (903, 1, 5, 901);
DELETE FROM docdetail WHERE DocumentID IN (901, 902, 903);
INSERT INTO docdetail VALUES
  (901, 1, 901, 1500000), (901, 1, 903, 500), (901, 1, 904, 2000),
  (902, 1, 901, 2500000), (902, 1, 902, 750),
  (903, 1, 910, 20), (903, 1, 911, 10);
REPLACE INTO standardrecipe VALUES (910, 901, 500), (910, 903, 20), (911, 901, 300), (911, 904, 100);
