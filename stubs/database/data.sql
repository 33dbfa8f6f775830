-- Sample data for the stand-in point-of-sale database. User password: 1234 (Crypto.EncryptText).
INSERT INTO GoodsGroups (ID, Code, Name) VALUES (1, '001', 'All'), (2, '002', 'Drinks'), (3, '002001', 'Coffee'),
  (4, '003', 'Food'), (5, '004', 'Empty');
INSERT INTO Goods (ID, Name, GroupID, PriceOut1, PriceOut2, PriceOut3, PriceOut4, PriceOut5, PriceOut6, PriceOut7,
  PriceOut8, PriceOut9, PriceOut10, Catalog3) VALUES
  (1, 'Water', 2, 1.00, 1.20, 1.10, 1.00, 1.00, 1.00, 1.00, 1.00, 1.00, 1.00, '1'),
  (2, 'Cola', 2, 2.00, 2.50, 2.30, 2.00, 2.00, 2.00, 2.00, 2.00, 2.00, 2.00, '1'),
  (3, 'Espresso', 3, 1.50, 1.80, 1.70, 1.50, 1.50, 1.50, 1.50, 1.50, 1.50, 1.50, '1'),
  (4, 'Sandwich', 4, 3.00, 3.50, 3.20, 3.00, 3.00, 3.00, 3.00, 3.00, 3.00, 3.00, '1'),
  (5, 'Old beer', 2, 2.00, 2.00, 2.00, 2.00, 2.00, 2.00, 2.00, 2.00, 2.00, 2.00, '0'),
  (6, 'Free tea', 3, 0, 0, 0, 0, 0, 0, 0, 0, 0, 0, '1');
INSERT INTO Partners (ID, Company, PriceGroup, Discount) VALUES (1, 'Guest', 1, 0), (2, 'VIP Club', 2, 10);
INSERT INTO Objects (ID, Name) VALUES (1, 'Table 1'), (2, 'Table 2'), (101, 'Table 101');
INSERT INTO Users (ID, Name, Password) VALUES (1, 'Waiter', 'O+fq/lyk/GXupjcXEBtoJA==');
