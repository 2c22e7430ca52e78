-- 024 Renmenex.ContentUpdate.WebServices.Public.Shop: the counter of 005's PersistentIntegers (Id as
-- IntegerDefinition numbers it: 1 the shop's order number) that GetNewOrderNumberHandler hands out and moves on.
CREATE TABLE IF NOT EXISTS PersistentIntegers (Id INT NOT NULL PRIMARY KEY, Value INT NOT NULL DEFAULT 0);
