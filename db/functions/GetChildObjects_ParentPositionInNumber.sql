-- GetChildObjects_ParentPositionInNumber(@include_self, @obj_id): 005 ObjAdmin.GetChildrenObjectTable (copying a
-- subtree): GetChildObjects' rows, with the position of each parent's relation as parentPosition.
SELECT * FROM GetChildObjects(@include_self, @obj_id)
