-- udfn_SplitStringList(@list, @delimiter): the items of a delimited list, one row each in the column Value, trimmed,
-- empty items left out (036 ContactLogDataAccess: the topics a registration waiting for approval asks for, by CROSS APPLY).
WITH RECURSIVE f_args AS (SELECT @list AS list, @delimiter AS d),
split(Value, rest) AS (
    SELECT NULL, list || d FROM f_args WHERE list IS NOT NULL
    UNION ALL
    SELECT trim(substr(rest, 1, instr(rest, f_args.d) - 1)), substr(rest, instr(rest, f_args.d) + length(f_args.d))
    FROM split, f_args WHERE rest <> '')
SELECT Value FROM split WHERE Value <> ''
