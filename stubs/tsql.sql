-- Stand-in for SQL Server (see SqlServerStandIn.vb): the T-SQL types, functions and operators that the
-- report pages' SQL uses, made for PostgreSQL. Loaded before db/schema.sql.

-- DATETIME
Create Domain datetime As timestamp(3);

-- ISNULL(a, b), typed as SQL Server types it: the result has the type of a, and b is made that type.
Create Function isnull(text, text) Returns text Language sql Immutable As 'Select coalesce($1, $2)';
Create Function isnull(text, numeric) Returns text Language sql Immutable As 'Select coalesce($1, $2::text)';
Create Function isnull(numeric, numeric) Returns numeric Language sql Immutable As 'Select coalesce($1, $2)';
Create Function isnull(integer, integer) Returns integer Language sql Immutable As 'Select coalesce($1, $2)';
Create Function isnull(bigint, bigint) Returns bigint Language sql Immutable As 'Select coalesce($1, $2)';
Create Function isnull(timestamp, timestamp) Returns timestamp Language sql Immutable As 'Select coalesce($1, $2)';

-- STR(n): n rounded to a whole number, right-aligned in 10 characters.
Create Function str(double precision) Returns text Language sql Immutable As 'Select lpad(round($1)::bigint::text, 10)';

-- text + text joins strings (NULL when either is NULL).
Create Operator + (Leftarg = text, Rightarg = text, Function = textcat);
