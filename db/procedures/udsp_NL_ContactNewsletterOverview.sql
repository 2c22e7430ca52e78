-- udsp_NL_ContactNewsletterOverview(@contact, @type, @PageIndex, @PageSize, @SortExpression, @SortDirection, @RowAffected OUTPUT)
-- 001 NewsletterOverview with CU setting ContactActivityNewsletterOverview 1: the rows of NL_ContactNewsletterOverview,
-- page @PageIndex (from 0) of @PageSize, sorted by the column @SortExpression (else created), @SortDirection ASC or DESC;
-- @RowAffected all the rows.
WITH o AS (SELECT delivery_id, newsletter_id, language_id, groupNum, titel, outbox, created, open_date, status, errormessage, type, click FROM udvw_NL_ContactNewsletterOverview
    WHERE contact_id = @contact AND (@type = -1 OR @type = type))
SELECT * FROM o
ORDER BY CASE WHEN UPPER(@SortDirection) = 'DESC' THEN NULL ELSE CASE LOWER(@SortExpression) WHEN 'delivery_id' THEN delivery_id
        WHEN 'newsletter_id' THEN newsletter_id WHEN 'titel' THEN titel WHEN 'outbox' THEN outbox WHEN 'open_date' THEN open_date
        WHEN 'status' THEN status WHEN 'click' THEN click WHEN 'errormessage' THEN errormessage ELSE created END END,
    CASE WHEN UPPER(@SortDirection) = 'DESC' THEN CASE LOWER(@SortExpression) WHEN 'delivery_id' THEN delivery_id
        WHEN 'newsletter_id' THEN newsletter_id WHEN 'titel' THEN titel WHEN 'outbox' THEN outbox WHEN 'open_date' THEN open_date
        WHEN 'status' THEN status WHEN 'click' THEN click WHEN 'errormessage' THEN errormessage ELSE created END END DESC, delivery_id
LIMIT @PageSize OFFSET @PageIndex * @PageSize;
SELECT COUNT(*) AS [@RowAffected] FROM udvw_NL_ContactNewsletterOverview WHERE contact_id = @contact AND (@type = -1 OR @type = type);
