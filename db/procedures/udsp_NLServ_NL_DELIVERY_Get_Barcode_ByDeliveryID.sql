-- udsp_NLServ_NL_DELIVERY_Get_Barcode_ByDeliveryID(@deliveryID, @contactID) (019 NewsletterArchivePage, pdf.aspx): the
-- barcode of a recipient of a delivery, its delivery contact id in ten digits (040 prints it as Interleaved 2 of 5).
SELECT printf('%010d', delivery_contact_id) FROM NL_DELIVERY_CONTACT WHERE fk_delivery_id = @deliveryID AND fk_contact_id = @contactID;
