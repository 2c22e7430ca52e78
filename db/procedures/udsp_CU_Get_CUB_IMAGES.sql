-- udsp_CU_Get_CUB_IMAGES(@templatepath, @inused, @disabled, @hide, @category_id, @fileName, @fileType, @fromSize, @toSize, @fromDate, @toDate, @PageIndex, @PageSize, @SortExpression, @SortDirection, @RowAffected OUTPUT):
-- 005 CubImage.GetGrid, one page (from 0) of the images of a template path (slashes at either end do not count) that
-- fit the filters that are given (name part, type, size in kb, modified between, category; -1 or NULL: any),
-- sorted by filename, modified, filesize or inused; @RowAffected: how many fit in all.
SELECT * FROM _CUB_IMAGES f
WHERE TRIM(f.templatepath, '/') = TRIM(@templatepath, '/')
  AND (@inused IS NULL OR f.inused = @inused) AND (@disabled IS NULL OR f.disabled = @disabled) AND (@hide IS NULL OR f.Hide = @hide)
  AND (COALESCE(@category_id, -1) <= 0 OR EXISTS (SELECT 1 FROM _CUB_IMAGES_IMAGES_CATEGORIES c WHERE c.fk_CUB_IMAGES_Id = f._CUB_IMAGES_Id AND c.fk_CUB_IMAGES_CATEGORIES_Id = @category_id))
  AND (COALESCE(@fileName, '') = '' OR f.filename LIKE '%' || @fileName || '%' OR f.referFilename LIKE '%' || @fileName || '%')
  AND (COALESCE(@fileType, '') = '' OR f.FileType = @fileType)
  AND (@fromSize IS NULL OR f.filesize >= @fromSize) AND (@toSize IS NULL OR f.filesize <= @toSize)
  AND (@fromDate IS NULL OR f.modified >= @fromDate) AND (@toDate IS NULL OR f.modified <= @toDate)
ORDER BY
  CASE WHEN UPPER(COALESCE(@SortDirection, 'ASC')) = 'DESC' THEN NULL WHEN LOWER(@SortExpression) = 'modified' THEN f.modified WHEN LOWER(@SortExpression) = 'filesize' THEN f.filesize WHEN LOWER(@SortExpression) = 'inused' THEN f.inused ELSE f.filename END ASC,
  CASE WHEN UPPER(COALESCE(@SortDirection, 'ASC')) <> 'DESC' THEN NULL WHEN LOWER(@SortExpression) = 'modified' THEN f.modified WHEN LOWER(@SortExpression) = 'filesize' THEN f.filesize WHEN LOWER(@SortExpression) = 'inused' THEN f.inused ELSE f.filename END DESC,
  f._CUB_IMAGES_Id
LIMIT COALESCE(NULLIF(@PageSize, 0), -1) OFFSET COALESCE(@PageIndex, 0) * COALESCE(NULLIF(@PageSize, 0), 0);
SELECT COUNT(*) AS [@RowAffected] FROM _CUB_IMAGES f
WHERE TRIM(f.templatepath, '/') = TRIM(@templatepath, '/')
  AND (@inused IS NULL OR f.inused = @inused) AND (@disabled IS NULL OR f.disabled = @disabled) AND (@hide IS NULL OR f.Hide = @hide)
  AND (COALESCE(@category_id, -1) <= 0 OR EXISTS (SELECT 1 FROM _CUB_IMAGES_IMAGES_CATEGORIES c WHERE c.fk_CUB_IMAGES_Id = f._CUB_IMAGES_Id AND c.fk_CUB_IMAGES_CATEGORIES_Id = @category_id))
  AND (COALESCE(@fileName, '') = '' OR f.filename LIKE '%' || @fileName || '%' OR f.referFilename LIKE '%' || @fileName || '%')
  AND (COALESCE(@fileType, '') = '' OR f.FileType = @fileType)
  AND (@fromSize IS NULL OR f.filesize >= @fromSize) AND (@toSize IS NULL OR f.filesize <= @toSize)
  AND (@fromDate IS NULL OR f.modified >= @fromDate) AND (@toDate IS NULL OR f.modified <= @toDate);
