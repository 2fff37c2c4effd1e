CREATE TABLE authors (au_id varchar(11), au_lname varchar(40), au_fname varchar(20));
CREATE TABLE titleauthor (au_id varchar(11), title_id varchar(6));
CREATE TABLE titles (title_id varchar(6), title varchar(80));
INSERT INTO authors VALUES ('101-01-0001', 'Harrow', 'Ada'), ('102-02-0002', 'Pike', 'Tom'), ('103-03-0003', 'Quill', 'Mara');
INSERT INTO titles VALUES ('BK1001', 'Rivers of the North'), ('BK1002', 'Salt and Stone'), ('BK1003', 'The Quiet Harbour');
INSERT INTO titleauthor VALUES ('101-01-0001', 'BK1001'), ('101-01-0001', 'BK1002'), ('102-02-0002', 'BK1002'), ('102-02-0002', 'BK1003'), ('103-03-0003', 'BK1003');
