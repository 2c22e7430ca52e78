-- udsp_CU_ChangeOrderStatus(@Id, @status, @UserID) (025 Order.ChangeOrderStatus with a user): sets one order's status.
UPDATE SHOP_ORDER SET status = @status WHERE order_id = @Id;
