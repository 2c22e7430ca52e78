-- udsp_Get_NL_InvestorType(@fk_language_id): the investor types in a language (001's standard.aspx, tab InvestorType).
SELECT investorType_Id AS ID, investorType AS name, status FROM NL_INVESTORTYPE WHERE fk_language_id = @fk_language_id ORDER BY investorType_Id;
