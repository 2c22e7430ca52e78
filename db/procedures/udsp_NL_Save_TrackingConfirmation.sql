-- udsp_NL_Save_TrackingConfirmation(@contactid, @confirmation, @trackingtype) (019 NLConfirmation.SaveTracking): the
-- contact agrees (1) to the tracking of its newsletters.
UPDATE NL_CONTACT SET TrackingConfirmation = @confirmation WHERE contact_id = @contactid;
SELECT @confirmation;
