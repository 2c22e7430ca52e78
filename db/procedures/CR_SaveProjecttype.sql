-- CR_SaveProjecttype(@projecttype_id, @businessunit_id, @projecttype): 001 ProjecttypeAdmin: a project type of a business
-- unit, new or changed.
DELETE FROM CR_PROJECTTYPE WHERE projecttype_id = @projecttype_id;
INSERT INTO CR_PROJECTTYPE (projecttype_id, businessunit_id, projecttype) VALUES (@projecttype_id, @businessunit_id, @projecttype);
