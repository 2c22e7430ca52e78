-- udsp_GetLatestHistoryEntriesThatUseChangeApproval (036 Contact.GetLatestHistoryEntriesThatUseChangeApproval, the
-- approval list): the latest history entry of each contact whose latest entry is a change request still waiting; a
-- registration's request (PendingNewContacts' list) is none, nor is it once accepted or rejected, nor a deletion request
-- (PendingContactDeletions' list), nor once accepted or denied.
SELECT h.* FROM _CUB_log_NL_CONTACT h
    INNER JOIN (SELECT fk_contact_id, MAX(version) AS LatestVersion FROM _CUB_log_NL_CONTACT GROUP BY fk_contact_id) l
        ON l.fk_contact_id = h.fk_contact_id AND l.LatestVersion = h.version
WHERE h.IsChangeRequest = 1 AND h.fk_contact_id > 0
    AND h.modification_type NOT IN ('NewContactRequest', 'AcceptedNewContact', 'AcceptedNewContactWithManualChanges', 'RejectedNewContact',
        'DeleteContactRequest', 'DeletedDeleteContactRequest')
ORDER BY h.created DESC;
