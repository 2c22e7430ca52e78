-- udsp_VOTE_DeleteVotesByObject(@contactId, @objId, @isPageObject): 013 PageEditor.DeleteVotes ("delete votes" of an agenda
-- item or of a voting page): the contact's votes on the voting page @objId (@isPageObject 1), or on the questions of the agenda
-- item @objId (the item itself or the objects below it).
DELETE FROM VOTE_Data_Vote
WHERE fk_nl_contact_id = @contactId
  AND ((COALESCE(@isPageObject, 0) IN (1, 'True') AND fk_obj_id_page = @objId)
       OR (COALESCE(@isPageObject, 0) NOT IN (1, 'True')
           AND fk_obj_id_question IN (SELECT @objId UNION SELECT obj_id FROM GetChildObjects(0, @objId) WHERE type = 1)));
