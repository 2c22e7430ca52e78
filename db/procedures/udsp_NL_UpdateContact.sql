-- udsp_NL_UpdateContact (036 Contact.Update, the parameters of Contact.fillParams and @contact_id): writes the contact back.
UPDATE NL_CONTACT SET fk_title_id = @fk_title_id, firstname = @firstname, surname = @surname, fk_salutation_id = 
@fk_salutation_id, address_1 = @address_1, address_2 = @address_2, postbox = @postbox, postalcode = @postalcode, 
city = @city, region = @region, countrycode = @countrycode, email = @email, date_of_birth = NULLIF(@date_of_birth, ''), 
fk_sex_id = @fk_sex_id, fk_maritalstatus_id = @fk_maritalstatus_id, fk_language_id = @fk_language_id, password = 
@password, phone = @phone, phone_company = @phone_company, fax = @fax, mobile = @mobile, web = @web, company = 
@company, company_formation = @company_formation, fk_position_id = @fk_position_id, fk_job_id = @fk_job_id, 
fk_branch_id = @fk_branch_id, fk_departement_id = @fk_departement_id, fk_employee_id = @fk_employee_id, 
fk_contactstatus_id = @fk_contactstatus_id, fk_mailformat_id = @fk_mailformat_id, fk_last_user_id = 
@fk_last_user_id, bounce_counter = @bounce_counter, comment = @comment, source = @source, fk_contacttype_id = 
@fk_contacttype_id, test_recipient = COALESCE(@test_recipient, test_recipient), code = @code, middlename = @middlename, job_position = 
@job_position, job = @job, branch = @branch, departement = @departement, employee = @employee, phone3 = @phone3, 
phone4 = @phone4, phone5 = @phone5, email2 = @email2, web2 = @web2, supplement1 = @supplement1, supplement2 = 
@supplement2, supplement3 = @supplement3, supplement4 = @supplement4, supplement5 = @supplement5, fk_supplement1_id 
= @fk_supplement1_id, fk_supplement2_id = @fk_supplement2_id, fk_supplement3_id = @fk_supplement3_id, 
fk_supplement4_id = @fk_supplement4_id, fk_region_id = @fk_region_id, district = @district, fk_district_id = 
@fk_district_id, username = @username, partner = COALESCE(@partner, partner), status_change_date = @status_change_date, IP = @IP, 
fk_salutationLong_id = @fk_salutationLong_id, fk_InvestorType_Id = @fk_InvestorType_Id, InvestorType = 
@InvestorType, 
    FamiliarSalutation = COALESCE(@FamiliarSalutation, FamiliarSalutation), TrackingConfirmation = COALESCE(@TrackingConfirmation, TrackingConfirmation),
    last_user_date = CURRENT_TIMESTAMP
WHERE contact_id = @contact_id;
