-- udsp_Update_Property(@propValueId, @longTextValue, @value, @userId, @objId, @isLongText): writes a property
-- value; a long text goes to LONGTEXT. The object's Caption property is also kept in OBJ.caption, and the
-- object counts as modified.
UPDATE OBJ_PROP_VALUE SET [value] = @value, last_user = COALESCE(@userId, 0), modified = CURRENT_TIMESTAMP
    WHERE obj_prop_value_id = @propValueId;
DELETE FROM LONGTEXT WHERE obj_prop_value_id = @propValueId;
INSERT INTO LONGTEXT (obj_prop_value_id, [value]) SELECT @propValueId, @longTextValue WHERE @isLongText = 1;
UPDATE OBJ SET modified = CURRENT_TIMESTAMP, last_user = COALESCE(@userId, 0),
    caption = CASE WHEN (SELECT f.propertyname FROM OBJ_PROP_VALUE v INNER JOIN OBJ_PROP_FIELD f ON f.obj_prop_field_id = v.obj_prop_field_id
                         WHERE v.obj_prop_value_id = @propValueId) = 'Caption' THEN @value ELSE caption END
    WHERE obj_id = @objId;
