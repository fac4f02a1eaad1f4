-- What ShowDraveTro names: store 23 sending to store 1 on 2017-03-06, series TI, number 25.
INSERT INTO Client VALUES ('Fennoren Retail');

INSERT INTO Store VALUES
    (23, 'Market Road Store', 'Fennoren Fresh', '12 Market Road', 'Near Bus Stand', '', '0471 2345678',
        'Trivandrum', '695001', 'TIN2300001', 'CST2300001', 2, '+330'),
    (1, 'Head Office', '', '1 Main Street', '', '', '', 'Kochi', '682001', 'TIN0100001', '', 2, '+330');

INSERT INTO Options VALUES ('TimeDiff', 0, '+330');

INSERT INTO TransferIn VALUES (23, 1, '2017-03-06', 'TI', 25, '2016-17', 'Returned stock');

INSERT INTO TransferInLine VALUES
    (23, 1, '2017-03-06', 'TI', 25, 1, 'Tablets', 'Acme Pharma', 'Paracetamol 500', 'B1001', 10, 12.50, 15.00),
    (23, 1, '2017-03-06', 'TI', 25, 2, 'Syrups', 'Acme Pharma', 'Cough Syrup 100ml', 'S2002', 4, 45.25, 60.00),
    (23, 1, '2017-03-06', 'TI', 25, 3, 'Tablets', 'Bright Labs', 'Vitamin C 250', 'V3003', 2.5, 8.00, 10.00);
