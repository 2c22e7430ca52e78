-- udsp_SERV_Check_DownloadRequest_ByHash(@Hash, @BaseClientId, @IpAddress, @CheckReturn OUTPUT, @UserId, @ReturnUrl OUTPUT):
-- the request of the hash, of the same base client and of an active service: counted, and answered with its file's address.
UPDATE SERV_DownloadRequest SET Downloads = Downloads + 1
WHERE Hash = @Hash AND BaseClientId = @BaseClientId
    AND fk_ServiceDefinitionId IN (SELECT ServiceDefinitionId FROM SERV_ServiceDefinition WHERE Active = 1);
SELECT CASE WHEN changes() > 0 THEN 1 ELSE 0 END AS [@CheckReturn],
    COALESCE((SELECT d.FileRoot || r.FileName FROM SERV_DownloadRequest r JOIN SERV_ServiceDefinition d ON d.ServiceDefinitionId = r.fk_ServiceDefinitionId
        WHERE r.Hash = @Hash AND r.BaseClientId = @BaseClientId AND d.Active = 1), '') AS [@ReturnUrl];
