-- Stand-in for SQL Server: the two T-SQL pieces that the given SQL uses, made for PostgreSQL.
create function isnull(anycompatible, anycompatible) returns anycompatible language sql immutable as 'select coalesce($1, $2)';
create operator + (leftarg = text, rightarg = text, function = textcat);
