-- udsp_SERV_Check_ServiceDefinition(@ServiceDefinitionId, @IpAddress, @FileName, @Email, @URL, @BaseClientId, @UserId, @CheckReturn OUTPUT, @GeneratedLink OUTPUT):
-- a download request of an active service definition, kept under a new hash; the link is the requesting page @URL with that hash.
INSERT INTO SERV_DownloadRequest (fk_ServiceDefinitionId, BaseClientId, Hash, FileName, Email, URL, IpAddress, UserId)
    SELECT ServiceDefinitionId, @BaseClientId, lower(hex(randomblob(16))), @FileName, @Email, @URL, @IpAddress, @UserId
    FROM SERV_ServiceDefinition WHERE ServiceDefinitionId = @ServiceDefinitionId AND Active = 1;
SELECT CASE WHEN changes() > 0 THEN 1 ELSE 0 END AS [@CheckReturn],
    CASE WHEN changes() > 0 THEN @URL || CASE WHEN instr(@URL, '?') > 0 THEN '&' ELSE '?' END || 'hash=' ||
        (SELECT Hash FROM SERV_DownloadRequest WHERE DownloadRequestId = last_insert_rowid()) ELSE '' END AS [@GeneratedLink];
