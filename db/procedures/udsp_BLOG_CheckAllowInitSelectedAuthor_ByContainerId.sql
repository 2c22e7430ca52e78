-- udsp_BLOG_CheckAllowInitSelectedAuthor_ByContainerId(@AuthorContainerId, @BlogPageClassId): 005 Author.MaskBox: whether the
-- current contact's author may be preselected, as the caller's comment has it: the number of blog pages (class
-- @BlogPageClassId) directly above the author's part whose state is approved or online (relation status 2 or 3).
SELECT COUNT(*) FROM OBJ_RELATIONS r INNER JOIN OBJ p ON p.obj_id = r.parent_obj_id AND p.obj_class_id = @BlogPageClassId
INNER JOIN OBJ_RELATIONS pr ON pr.child_obj_id = p.obj_id AND pr.type = 1 AND pr.status IN (2, 3)
WHERE r.child_obj_id = @AuthorContainerId AND r.type = 1 AND r.status <> 9;
