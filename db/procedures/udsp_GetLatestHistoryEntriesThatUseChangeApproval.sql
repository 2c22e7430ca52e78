-- udsp_GetLatestHistoryEntriesThatUseChangeApproval (036 Contact.GetLatestHistoryEntriesThatUseChangeApproval, the
-- approval list): the latest history entry of each contact whose latest entry is a change request still waiting.
SELECT h.* FROM _CUB_log_NL_CONTACT h
    INNER JOIN (SELECT fk_contact_id, MAX(version) AS LatestVersion FROM _CUB_log_NL_CONTACT GROUP BY fk_contact_id) l
        ON l.fk_contact_id = h.fk_contact_id AND l.LatestVersion = h.version
WHERE h.IsChangeRequest = 1
ORDER BY h.created DESC;
