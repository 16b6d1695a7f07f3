-- Sample rows for trying the program and for its tests.
INSERT INTO dRabPozicija VALUES (1, 'Референт');
INSERT INTO dRabPozicija VALUES (2, 'Возач');
INSERT INTO dVraboteni VALUES (1, 'Петар', 'Петровски', 1, 1, 1);
INSERT INTO dVraboteni VALUES (2, 'Марија', 'Стојанова', 1, 2, 2);
INSERT INTO dVraboteni VALUES (3, 'Горан', 'Николов', 2, 1, 1);
INSERT INTO dNacinPresmetka VALUES (1, 'Редовна работа', 'White');
INSERT INTO dNacinPresmetka VALUES (2, 'Прекувремена работа', 'Yellow');
INSERT INTO dNacinPresmetka VALUES (21, 'Годишен одмор', 'Green');
INSERT INTO dNacinPresmetka VALUES (22, 'Платено отсуство', 'LightGreen');
INSERT INTO dNacinPresmetka VALUES (23, 'Неплатено отсуство', 'Gray');
INSERT INTO dNacinPresmetka VALUES (24, 'Боледување', 'Red');
INSERT INTO dNerabotni VALUES (1, '2026-12-08');
INSERT INTO dNerabotni VALUES (2, '2027-01-07');
