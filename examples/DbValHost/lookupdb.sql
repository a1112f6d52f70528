-- The example lookup table of the database validation host (examples/DbValHost), loaded into PostgreSQL database
-- lookupdb by .ci/run: one row per customer id, two customers named Miller.
DROP TABLE IF EXISTS customers;
CREATE TABLE customers(id integer PRIMARY KEY, name varchar(40), city varchar(40), balance numeric(10,2), joined date);
INSERT INTO customers VALUES
  (1001, 'Miller', 'Berlin', 1234.50, '2019-03-01'),
  (1002, 'Schmidt', 'Hamburg', 0, '2020-11-15'),
  (1003, 'Miller', 'Munich', 87.25, '2021-07-04'),
  (1004, 'Weber', NULL, NULL, NULL);
-- A table outside the public schema, which a schema restriction (ACConfig DBValRestrictions) hides.
DROP SCHEMA IF EXISTS archive CASCADE;
CREATE SCHEMA archive;
CREATE TABLE archive.customers2018(id integer PRIMARY KEY, name varchar(40));
