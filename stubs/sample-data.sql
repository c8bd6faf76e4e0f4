-- Sample data standing in for what the rest of the inventory program creates. Loading it again resets it.
DELETE FROM shop_data; DELETE FROM staffroleinventory; DELETE FROM programproperty; DELETE FROM documenttype;
DELETE FROM document; DELETE FROM docdetail; DELETE FROM materialgroup; DELETE FROM materialdept;
DELETE FROM materials; DELETE FROM unitlarge; DELETE FROM materialunit;
INSERT INTO shop_data VALUES (1, 'Head office', '127.0.0.1', 'inventory_hq'), (2, 'Branch', '', '');
INSERT INTO staffroleinventory VALUES (2, 1), (2, 2);
INSERT INTO programproperty VALUES (17, 0);
INSERT INTO documenttype VALUES (1, 'Receive', 1, 0), (2, 'Adjust stock down', -1, 0), (12, 'Prefinish', 0, 1), (13, 'Prefinish order amount', 0, 0);
INSERT INTO materialgroup VALUES (1, 'Meat'), (2, 'Vegetables');
INSERT INTO materialdept VALUES (1, 1, 'Pork'), (2, 1, 'Chicken'), (3, 2, 'Leaf'), (4, 2, 'Root');
INSERT INTO materials VALUES (1, 'M001', 'Pork belly', 1, 0), (2, 'M002', 'Pork loin', 1, 0), (3, 'M003', 'Minced pork', 1, 0),
  (4, 'M101', 'Chicken wing', 2, 0), (5, 'V001', 'Cabbage', 3, 1), (6, 'V002', 'Lettuce', 3, 1), (7, 'V101', 'Carrot', 4, 1), (8, 'V102', 'Potato', 4, 0);
INSERT INTO unitlarge VALUES (1, 'Kg'), (2, 'Gram'), (3, 'Piece'), (4, 'Box');
-- Smallest units: grams, and pieces for chicken wings (a box holds 12).
INSERT INTO materialunit VALUES (1, 1, 1, 1000, 120, 1), (1, 2, 1, 1, 0.12, 0), (2, 1, 1, 1000, 150, 1), (3, 1, 1, 1000, 110, 1),
  (4, 3, 1, 1, 8, 1), (4, 4, 1, 12, 90, 0), (5, 1, 1, 1000, 30, 1), (6, 1, 1, 1000, 40, 1), (7, 1, 1, 1000, 25, 1), (8, 1, 1, 1000, 20, 1);
-- 1: approved receipt that makes the stock; 2: adjustment (MovementInStock -1) being edited; 5: receipt being edited;
-- 3: prefinish document with its order-amount document 4.
INSERT INTO document VALUES (1, 1, 1, 1, CURDATE(), 2, 0, 0), (2, 1, 2, 1, CURDATE(), 1, 0, 0), (3, 1, 12, 1, CURDATE(), 1, 0, 0),
  (4, 1, 13, 1, CURDATE(), 1, 3, 1), (5, 1, 1, 1, CURDATE(), 1, 0, 0);
INSERT INTO docdetail VALUES (1, 1, 1, 10, 1, 10000), (1, 1, 2, 4, 1, 4000), (1, 1, 4, 2, 4, 24), (1, 1, 5, 6, 1, 6000), (1, 1, 6, 3, 1, 3000),
  (2, 1, 1, 1.5, 1, 1500), (3, 1, 5, 2, 1, 2000), (4, 1, 5, 2.5, 1, 2500), (5, 1, 1, 1, 1, 1000), (5, 1, 3, 2, 1, 2000);
