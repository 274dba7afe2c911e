-- Creates the table that Customers.map reads, and the role its connection string signs in as.
-- Run as PostgreSQL's superuser: su postgres -c "psql -f examples/customers.sql"
DO $$ BEGIN
    CREATE ROLE samples LOGIN PASSWORD 'samples';
EXCEPTION WHEN duplicate_object THEN NULL;
END $$;
DROP TABLE IF EXISTS customers;
CREATE TABLE customers (
    customerid integer PRIMARY KEY,
    companyname varchar(40) NOT NULL,
    contactname varchar(30),
    country varchar(15)
);
GRANT SELECT ON customers TO samples;
