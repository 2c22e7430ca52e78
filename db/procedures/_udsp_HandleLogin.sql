-- _udsp_HandleLogin(@aLoginUserName, @aLoginUserPassword, @aLoginUserEmail, @aCategoryId, @aLoginUserHostAddress, @aBypassPassword, @aLoginCheckCategoryFormId)
-- 047 CUSessionState.__Login: the active contact (status below 9, as CUSessionState.UserStatus reads it) with this
-- username or e-mail and password (no password with @aBypassPassword), subscribed to a topic of category
-- @aCategoryId where one is given; one row of the User* columns, none when the login is wrong. Category and
-- category topic ids as "#1#3#". The form's lock-out is NL_Save_Contact_LoginForm's.
SELECT c.contact_id AS UserId, c.fk_language_id AS UserLanguageId,
    (SELECT s.salutation FROM NL_SALUTATION s WHERE s.salutation_id = c.fk_salutation_id AND s.fk_language_id = c.fk_language_id) AS UserSalutation,
    c.firstname AS UserFirstName, c.surname AS UserLastName, c.email AS UserEmail, c.username AS UserName,
    c.fk_contacttype_id AS UserContactTypeId, c.fk_salutation_id AS UserSalutationId, c.fk_salutationLong_id AS UserSalutationLongId,
    c.fk_title_id AS UserTitleId, c.middlename AS UserMiddleName, c.address_1 AS UserAdress1, c.postbox AS UserPostbox,
    c.postalcode AS UserPostalCode, c.city AS UserCity, c.region AS UserRegion, c.fk_region_id AS UserRegionId,
    c.district AS UserDistrict, c.fk_district_id AS UserDistrictId,
    CASE WHEN c.countrycode GLOB '[0-9]*' THEN CAST(c.countrycode AS INT) END AS UserCountryCode,
    c.date_of_birth AS UserDateOfBirth, c.fk_sex_id AS UserSexId, c.code AS UserCode, c.phone AS UserPhone,
    c.subscriber_date AS UserSubscriberDate,
    (SELECT MAX(l.last_login) FROM NL_CONTACT_LOGINFORM l WHERE l.fk_contact_id = c.contact_id) AS UserLastLoginDate,
    (SELECT '#' || group_concat(x.id, '#') || '#' FROM (SELECT DISTINCT t.fk_categories_id AS id
        FROM NL_CONTACT_CATEGORIES_TOPICS ct INNER JOIN NL_CATEGORIES_TOPICS t ON t.categories_topics_id = ct.fk_categories_topics_id
        WHERE ct.fk_contact_id = c.contact_id AND ct.checked = 1) x) AS UserTopicsIds,
    (SELECT '#' || group_concat(ct.fk_categories_topics_id, '#') || '#' FROM NL_CONTACT_CATEGORIES_TOPICS ct
        WHERE ct.fk_contact_id = c.contact_id AND ct.checked = 1) AS UserCategoryTopicIds,
    NULL AS AccountPaymentStatus, NULL AS AccountDatePaidTo, NULL AS CompanyId, c.company AS CompanyName, NULL AS UserRightId
FROM NL_CONTACT c
WHERE ((IFNULL(@aLoginUserName, '') <> '' AND c.username = @aLoginUserName COLLATE NOCASE)
        OR (IFNULL(@aLoginUserEmail, '') <> '' AND c.email = @aLoginUserEmail))
    AND (IFNULL(@aBypassPassword, 0) = 1 OR c.password = @aLoginUserPassword)
    AND c.fk_contactstatus_id < 9
    AND (IFNULL(@aCategoryId, 0) <= 0 OR EXISTS (SELECT 1 FROM NL_CONTACT_CATEGORIES_TOPICS ct
        INNER JOIN NL_CATEGORIES_TOPICS t ON t.categories_topics_id = ct.fk_categories_topics_id
        WHERE ct.fk_contact_id = c.contact_id AND ct.checked = 1 AND t.fk_categories_id = @aCategoryId))
LIMIT 1;
