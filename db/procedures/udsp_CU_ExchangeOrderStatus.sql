-- udsp_CU_ExchangeOrderStatus(@statusBefore, @statusAfter, @UserID) (025 Order.ExchangeOrderStatus): moves every order
-- of one status to another.
UPDATE SHOP_ORDER SET status = @statusAfter WHERE status = @statusBefore;
