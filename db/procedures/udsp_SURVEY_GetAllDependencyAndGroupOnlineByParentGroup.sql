-- udsp_SURVEY_GetAllDependencyAndGroupOnlineByParentGroup(@parentId, @isStructure): the dependency tree of a published page (isStructure 1) or question, as udsp_SURVEY_GetAllDependencyAndGroupByParentGroup gives it. (031/022 survey editor)
EXEC udsp_SURVEY_GetAllDependencyAndGroupByParentGroup @parentId, @isStructure;
