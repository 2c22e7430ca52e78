-- udsp_CU_MakeGrid_Paging_Export(@ListId, @langId, @PageIndex, @PageSize, @SortField, @SortDirection, @RowAffected OUTPUT): 005
-- ObjectSet.GetGridDataExport (ContentImporter's Excel export): the list's grid as udsp_CU_MakeGrid_Paging gives it (header row,
-- entries, @RowAffected), without a search.
EXEC udsp_CU_MakeGrid_Paging @ListId, @langId, @PageIndex, @PageSize, @SortField, @SortDirection, @RowAffected OUTPUT, NULL;
