-- udsp_NL_Newsletter_CheckAndDelete(@pNewsletterID, @pDeleteMode): 013 page.aspx's newsletter delete (005
-- Newsletter.DeleteNewsletter): 0 where no delivery names the newsletter (not sent), so the page deletes it; else the
-- number of its deliveries, with which delete mode 1 keeps the newsletter and mode 2 takes it offline.
SELECT COUNT(*) FROM NL_DELIVERY WHERE newsletter_id = @pNewsletterID OR fk_obj_id = @pNewsletterID;
