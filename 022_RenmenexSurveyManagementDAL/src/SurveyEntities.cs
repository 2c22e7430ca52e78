// SurveyEntities: the Entity Framework 6 context of the survey database. Its methods are the
// function imports of the survey procedures: each calls its procedure by name and maps the rows
// by column name onto the result class (a procedure without rows gives the rows affected).
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.Entity;
using System.Data.Entity.Core.Objects;
using System.Data.Entity.Infrastructure;
using System.Data.Entity.SqlServer;
using System.Data.SqlClient;
using System.Linq;

namespace Renmenex.SurveyManagement.DAL
{
    public partial class SurveyEntities : DbContext
    {
        /// <summary>
        /// A static constructor runs once per application domain, before the first instance is
        /// created, so every SurveyEntities instance sees the initializer setting made here.
        /// </summary>
        static SurveyEntities()
        {
            // The procedures are the schema: no database creation or migration check at start.
            Database.SetInitializer<SurveyEntities>(null);
        }

        /// <summary>
        /// The "name=" form makes Entity Framework look up a connection string called
        /// SurveyEntities in the application's configuration. If that entry is missing,
        /// construction throws instead of falling back to a database name chosen by convention.
        /// </summary>
        public SurveyEntities() : base("name=SurveyEntities") { }

        /// <summary>
        /// Each wrapper passes its arguments through P, so a C# argument name becomes the SQL
        /// parameter name with an "@" added. A null argument is sent as SQL NULL rather than being
        /// left out, so any default the procedure declares for that parameter is not used.
        /// </summary>
        public virtual List<udsp_SURVEY_Survey_Result> udsp_SURVEY_GetAllSurvey(int? languageId)
            => Query<udsp_SURVEY_Survey_Result>("udsp_SURVEY_GetAllSurvey", P("languageId", languageId));

        /// <summary>
        /// Query reads every row the procedure returns into the list, so a procedure that returns
        /// no row gives an empty list, not null. A null surveyName or templatePath is sent as NULL.
        /// </summary>
        public virtual List<udsp_SURVEY_InsertSurvey_Result> udsp_SURVEY_InsertSurvey(string surveyName, int? languageId, int? userId, string templatePath)
            => Query<udsp_SURVEY_InsertSurvey_Result>("udsp_SURVEY_InsertSurvey", P("surveyName", surveyName), P("languageId", languageId), P("userId", userId), P("templatePath", templatePath));

        /// <summary>
        /// Execute returns ExecuteNonQuery's count as the procedure reports it. When the procedure
        /// turns row counts off, the number is -1 even if rows changed, so the value only shows
        /// success if the procedure reports counts.
        /// </summary>
        public virtual int udsp_SURVEY_UpdateSurvey(int? id, string surveyName, int? languageId, int? userId, string templatePath)
            => Execute("udsp_SURVEY_UpdateSurvey", P("id", id), P("surveyName", surveyName), P("languageId", languageId), P("userId", userId), P("templatePath", templatePath));

        /// <summary>
        /// Nothing here checks the returned count, so a call for an id that matches no row still
        /// returns normally. A caller that needs to know must test the number itself.
        /// </summary>
        public virtual int udsp_SURVEY_DeleteSurvey(int? id, int? userId)
            => Execute("udsp_SURVEY_DeleteSurvey", P("id", id), P("userId", userId));

        public virtual int udsp_SURVEY_MoveQuestionToQuestion(int? questionId, int? parentQuestionId, int? userId, int? position)
            => Execute("udsp_SURVEY_MoveQuestionToQuestion", P("questionId", questionId), P("parentQuestionId", parentQuestionId), P("userId", userId), P("position", position));

        public virtual int udsp_SURVEY_MoveQuestionToStructure(int? questionId, int? structureId, int? userId, int? position)
            => Execute("udsp_SURVEY_MoveQuestionToStructure", P("questionId", questionId), P("structureId", structureId), P("userId", userId), P("position", position));

        /// <summary>
        /// All five values go to the procedure unchanged. Nothing here checks that
        /// currentQuestionId and questionId differ or that position is in range.
        /// </summary>
        public virtual int udsp_SURVEY_MoveAnswerToQuestion(int? answerId, int? currentQuestionId, int? questionId, int? userId, int? position)
            => Execute("udsp_SURVEY_MoveAnswerToQuestion", P("answerId", answerId), P("currentQuestionId", currentQuestionId), P("questionId", questionId), P("userId", userId), P("position", position));

        /// <summary>
        /// The result is a list even though the lookup is by id. A missing id gives an empty list,
        /// and choosing which row to use is left to the caller.
        /// </summary>
        public virtual List<udsp_SURVEY_Survey_Result> udsp_SURVEY_GetSurveyById(int? id, int? languageId)
            => Query<udsp_SURVEY_Survey_Result>("udsp_SURVEY_GetSurveyById", P("id", id), P("languageId", languageId));

        /// <summary>
        /// Because T is int?, Map reads only the first column of each row and ignores any others. A
        /// NULL in that column stays null in the list, and other values are converted to int.
        /// </summary>
        public virtual List<int?> udsp_SURVEY_GenerateSurveyOnline(int? id, int? userId)
            => Query<int?>("udsp_SURVEY_GenerateSurveyOnline", P("id", id), P("userId", userId));

        public virtual List<udsp_SURVEY_SurveySettings_Result> udsp_SURVEY_GetSurveySettings(int? surveyId, int? languageId)
            => Query<udsp_SURVEY_SurveySettings_Result>("udsp_SURVEY_GetSurveySettings", P("surveyId", surveyId), P("languageId", languageId));

        public virtual int udsp_SURVEY_UpdateSurveySettings(int? surveyId, int? languageId, int? settingId, string value, int? userId)
            => Execute("udsp_SURVEY_UpdateSurveySettings", P("surveyId", surveyId), P("languageId", languageId), P("settingId", settingId), P("value", value), P("userId", userId));

        /// <summary>
        /// SqlParameter infers its SQL type from the value, so a non-null byte goes out as tinyint
        /// while int values go out as int.
        /// </summary>
        public virtual List<int?> udsp_SURVEY_InsertDependencyGroup(int? parentId, byte? groupTypeId)
            => Query<int?>("udsp_SURVEY_InsertDependencyGroup", P("parentId", parentId), P("groupTypeId", groupTypeId));

        public virtual List<int?> udsp_SURVEY_InsertDependency(int? questionId, int? answerId, int? dependencyGroupId)
            => Query<int?>("udsp_SURVEY_InsertDependency", P("questionId", questionId), P("answerId", answerId), P("dependencyGroupId", dependencyGroupId));

        /// <summary>
        /// With no parameters the params array is empty, so Run adds nothing to the command and the
        /// procedure is called bare.
        /// </summary>
        public virtual List<udsp_SURVEY_GroupType_Result> udsp_SURVEY_GetAllGroupType()
            => Query<udsp_SURVEY_GroupType_Result>("udsp_SURVEY_GetAllGroupType");

        public virtual int udsp_SURVEY_UpdateDependency(int? id, int? questionId, int? answerId, int? userId)
            => Execute("udsp_SURVEY_UpdateDependency", P("id", id), P("questionId", questionId), P("answerId", answerId), P("userId", userId));

        public virtual int udsp_SURVEY_UpdateDependencyGroup(int? id, byte? groupTypeId, int? userId)
            => Execute("udsp_SURVEY_UpdateDependencyGroup", P("id", id), P("groupTypeId", groupTypeId), P("userId", userId));

        public virtual int udsp_SURVEY_DeleteDependency(int? id, int? userId)
            => Execute("udsp_SURVEY_DeleteDependency", P("id", id), P("userId", userId));

        public virtual int udsp_SURVEY_DeleteDependencyGroup(int? id, int? userId)
            => Execute("udsp_SURVEY_DeleteDependencyGroup", P("id", id), P("userId", userId));

        public virtual List<udsp_SURVEY_Structure_Result> udsp_SURVEY_GetStructureBySurvey(int? surveyId, int? languageId)
            => Query<udsp_SURVEY_Structure_Result>("udsp_SURVEY_GetStructureBySurvey", P("surveyId", surveyId), P("languageId", languageId));

        public virtual List<udsp_SURVEY_Structure_Result> udsp_SURVEY_GetStructureById(int? structureId, int? languageId)
            => Query<udsp_SURVEY_Structure_Result>("udsp_SURVEY_GetStructureById", P("structureId", structureId), P("languageId", languageId));

        /// <summary>
        /// The list holds the first column of each returned row. A null position or path is passed
        /// as NULL, not as 0 or an empty string.
        /// </summary>
        public virtual List<int?> udsp_SURVEY_InsertStructure(int? surveyId, int? languageId, string structureName, int? userId, string templatePath, string imageFolderPath, int? position)
            => Query<int?>("udsp_SURVEY_InsertStructure", P("surveyId", surveyId), P("languageId", languageId), P("structureName", structureName), P("userId", userId), P("templatePath", templatePath), P("imageFolderPath", imageFolderPath), P("position", position));

        public virtual int udsp_SURVEY_UpdateStructure(int? id, int? languageId, string structureName, int? userId, string templatePath, string imageFolderPath, int? position)
            => Execute("udsp_SURVEY_UpdateStructure", P("id", id), P("languageId", languageId), P("structureName", structureName), P("userId", userId), P("templatePath", templatePath), P("imageFolderPath", imageFolderPath), P("position", position));

        public virtual int udsp_SURVEY_DeleteStructure(int? id, int? userId)
            => Execute("udsp_SURVEY_DeleteStructure", P("id", id), P("userId", userId));

        public virtual int udsp_SURVEY_ReorderStructurePosition(int? structureId, int? newPosition, int? userId)
            => Execute("udsp_SURVEY_ReorderStructurePosition", P("structureId", structureId), P("newPosition", newPosition), P("userId", userId));

        /// <summary>
        /// A bool value is inferred as a bit parameter, so true and false arrive as 1 and 0, and a
        /// null isStructure arrives as NULL.
        /// </summary>
        public virtual List<udsp_SURVEY_DependencyAndGroup_Result> udsp_SURVEY_GetAllDependencyAndGroupByParentGroup(int? parentId, bool? isStructure)
            => Query<udsp_SURVEY_DependencyAndGroup_Result>("udsp_SURVEY_GetAllDependencyAndGroupByParentGroup", P("parentId", parentId), P("isStructure", isStructure));

        public virtual List<int?> udsp_SURVEY_InsertRootDependencyGroup(int? parentId, byte? groupTypeId, bool? isStructure)
            => Query<int?>("udsp_SURVEY_InsertRootDependencyGroup", P("parentId", parentId), P("groupTypeId", groupTypeId), P("isStructure", isStructure));

        public virtual List<udsp_SURVEY_StructureText_Result> udsp_SURVEY_GetStructureTextByStructure(int? structureId, int? languageId)
            => Query<udsp_SURVEY_StructureText_Result>("udsp_SURVEY_GetStructureTextByStructure", P("structureId", structureId), P("languageId", languageId));

        public virtual int udsp_SURVEY_UpdateStructureText(int? id, int? languageId, string name, int? userId, string value)
            => Execute("udsp_SURVEY_UpdateStructureText", P("id", id), P("languageId", languageId), P("name", name), P("userId", userId), P("value", value));

        public virtual List<int?> udsp_SURVEY_InsertStructureText(int? structureId, int? languageId, string name, int? userId, string value)
            => Query<int?>("udsp_SURVEY_InsertStructureText", P("structureId", structureId), P("languageId", languageId), P("name", name), P("userId", userId), P("value", value));

        public virtual List<udsp_SURVEY_StructureImage_Result> udsp_SURVEY_GetStructureImageByStructure(int? structureId, int? languageId)
            => Query<udsp_SURVEY_StructureImage_Result>("udsp_SURVEY_GetStructureImageByStructure", P("structureId", structureId), P("languageId", languageId));

        public virtual List<int?> udsp_SURVEY_InsertStructureImage(int? structureId, int? languageId, string name, string description, string fileName, int? userId)
            => Query<int?>("udsp_SURVEY_InsertStructureImage", P("structureId", structureId), P("languageId", languageId), P("name", name), P("description", description), P("fileName", fileName), P("userId", userId));

        public virtual int udsp_SURVEY_UpdateStructureImage(int? id, int? languageId, string name, string description, string fileName, int? userId)
            => Execute("udsp_SURVEY_UpdateStructureImage", P("id", id), P("languageId", languageId), P("name", name), P("description", description), P("fileName", fileName), P("userId", userId));

        public virtual int udsp_SURVEY_DeleteStructureText(int? id, int? userId)
            => Execute("udsp_SURVEY_DeleteStructureText", P("id", id), P("userId", userId));

        public virtual int udsp_SURVEY_DeleteStructureImage(int? id, int? userId)
            => Execute("udsp_SURVEY_DeleteStructureImage", P("id", id), P("userId", userId));

        public virtual List<udsp_SURVEY_StructureImage_Result> udsp_SURVEY_GetStructureImageById(int? id, int? languageId)
            => Query<udsp_SURVEY_StructureImage_Result>("udsp_SURVEY_GetStructureImageById", P("id", id), P("languageId", languageId));

        public virtual List<udsp_SURVEY_Question_Result> udsp_SURVEY_GetRootQuestionByStructure(int? structureId, int? languageId)
            => Query<udsp_SURVEY_Question_Result>("udsp_SURVEY_GetRootQuestionByStructure", P("structureId", structureId), P("languageId", languageId));

        public virtual List<udsp_SURVEY_Question_Result> udsp_SURVEY_GetQuestionByParent(int? parentId, int? languageId)
            => Query<udsp_SURVEY_Question_Result>("udsp_SURVEY_GetQuestionByParent", P("parentId", parentId), P("languageId", languageId));

        /// <summary>
        /// SqlClient binds stored-procedure parameters by name, so the order of these eleven P
        /// calls does not have to match the order the procedure declares them in. Each name must
        /// match one of the procedure's parameters, though.
        /// </summary>
        public virtual List<int?> udsp_SURVEY_InsertQuestion(int? structureId, int? parentId, int? languageId, string questionName, bool? calculateAnswerAverage, bool? isContactInfo, string comment, string header, int? userId, int? questionTypeId, int? position)
            => Query<int?>("udsp_SURVEY_InsertQuestion", P("structureId", structureId), P("parentId", parentId), P("languageId", languageId), P("questionName", questionName), P("calculateAnswerAverage", calculateAnswerAverage), P("isContactInfo", isContactInfo), P("comment", comment), P("header", header), P("userId", userId), P("questionTypeId", questionTypeId), P("position", position));

        public virtual int udsp_SURVEY_UpdateQuestion(int? id, int? languageId, string questionName, bool? calculateAnswerAverage, bool? isContactInfo, string comment, string header, int? userId, int? questionTypeId, int? position)
            => Execute("udsp_SURVEY_UpdateQuestion", P("id", id), P("languageId", languageId), P("questionName", questionName), P("calculateAnswerAverage", calculateAnswerAverage), P("isContactInfo", isContactInfo), P("comment", comment), P("header", header), P("userId", userId), P("questionTypeId", questionTypeId), P("position", position));

        /// <summary>
        /// answerIds is forwarded as one string parameter. Nothing here splits, trims or checks it,
        /// so its format is whatever the procedure expects.
        /// </summary>
        public virtual int udsp_SURVEY_AssignAnswersToQuestion(int? questionId, string answerIds, int? userId, int? position)
            => Execute("udsp_SURVEY_AssignAnswersToQuestion", P("questionId", questionId), P("answerIds", answerIds), P("userId", userId), P("position", position));

        public virtual int udsp_SURVEY_DeleteQuestionAnswer(int? questionId, int? answerId, int? userId)
            => Execute("udsp_SURVEY_DeleteQuestionAnswer", P("questionId", questionId), P("answerId", answerId), P("userId", userId));

        public virtual int udsp_SURVEY_DeleteQuestion(int? questionId, int? userId)
            => Execute("udsp_SURVEY_DeleteQuestion", P("questionId", questionId), P("userId", userId));

        public virtual List<udsp_SURVEY_QuestionType_Result> udsp_SURVEY_GetQuestionType(int? languageId)
            => Query<udsp_SURVEY_QuestionType_Result>("udsp_SURVEY_GetQuestionType", P("languageId", languageId));

        public virtual int udsp_SURVEY_ReorderQuestionPosition(int? questionId, int? newPosition, int? userId)
            => Execute("udsp_SURVEY_ReorderQuestionPosition", P("questionId", questionId), P("newPosition", newPosition), P("userId", userId));

        /// <summary>
        /// Result classes without the _Result suffix are filled the same way: each column is
        /// matched to a public writable property by name, ignoring case.
        /// </summary>
        public virtual List<udsp_SURVEY_QuestionContactField> udsp_SURVEY_GetQuestionContactField(int? questionId, int? languageId)
            => Query<udsp_SURVEY_QuestionContactField>("udsp_SURVEY_GetQuestionContactField", P("questionId", questionId), P("languageId", languageId));

        public virtual int udsp_SURVEY_SaveQuestionContactField(int? questionId, int? languageId, string contactFieldName, bool? isMandatory, string validationMessage, int? userId)
            => Execute("udsp_SURVEY_SaveQuestionContactField", P("questionId", questionId), P("languageId", languageId), P("contactFieldName", contactFieldName), P("isMandatory", isMandatory), P("validationMessage", validationMessage), P("userId", userId));

        public virtual List<udsp_SURVEY_QuestionAnswerContactField> udsp_SURVEY_GetQuestionAnswerContactField(int? questionId, int? answerId, int? languageId)
            => Query<udsp_SURVEY_QuestionAnswerContactField>("udsp_SURVEY_GetQuestionAnswerContactField", P("questionId", questionId), P("answerId", answerId), P("languageId", languageId));

        public virtual int udsp_SURVEY_SaveQuestionAnswerContactField(int? questionId, int? answerId, int? languageId, string contactFieldName, bool? isMandatory, int? fieldType, string validationMessage, int? userId)
            => Execute("udsp_SURVEY_SaveQuestionAnswerContactField", P("questionId", questionId), P("answerId", answerId), P("languageId", languageId), P("contactFieldName", contactFieldName), P("isMandatory", isMandatory), P("fieldType", fieldType), P("validationMessage", validationMessage), P("userId", userId));

        public virtual List<udsp_SURVEY_Answer_Result> udsp_SURVEY_GetAnswersByQuestion(int? questionId, int? languageId)
            => Query<udsp_SURVEY_Answer_Result>("udsp_SURVEY_GetAnswersByQuestion", P("questionId", questionId), P("languageId", languageId));

        /// <summary>
        /// totalAnswer is an ObjectParameter, so Run sends it as an input-output parameter named
        /// "@" plus its Name. Its Value is set only after the reader has been read and disposed
        /// inside Query, which is when SqlClient makes output values available. For example, new
        /// ObjectParameter("totalAnswer", typeof(int)) holds the count after the call, or null if
        /// the procedure sets none.
        /// </summary>
        public virtual List<udsp_SURVEY_AnswerBase_Result> udsp_SURVEY_GetAnswersNotAssignToQuestion(ObjectParameter totalAnswer, int? questionId, int? languageId, string answerName, int? answerType, int? sortColumn, bool? isAscending, int? pageIndex, int? pageSize)
            => Query<udsp_SURVEY_AnswerBase_Result>("udsp_SURVEY_GetAnswersNotAssignToQuestion", totalAnswer, P("questionId", questionId), P("languageId", languageId), P("answerName", answerName), P("answerType", answerType), P("sortColumn", sortColumn), P("isAscending", isAscending), P("pageIndex", pageIndex), P("pageSize", pageSize));

        public virtual List<udsp_SURVEY_AnswerType_Result> udsp_SURVEY_GetAnswerType(int? languageId)
            => Query<udsp_SURVEY_AnswerType_Result>("udsp_SURVEY_GetAnswerType", P("languageId", languageId));

        public virtual int udsp_SURVEY_UpdateAnswer(int? surveyId, int? id, int? answerTypeId, string answerName, string value, int? languageId, int? userId)
            => Execute("udsp_SURVEY_UpdateAnswer", P("surveyId", surveyId), P("id", id), P("answerTypeId", answerTypeId), P("answerName", answerName), P("value", value), P("languageId", languageId), P("userId", userId));

        public virtual List<int?> udsp_SURVEY_InsertAnswer(int? surveyId, int? answerTypeId, string answerName, string value, int? languageId, int? userId)
            => Query<int?>("udsp_SURVEY_InsertAnswer", P("surveyId", surveyId), P("answerTypeId", answerTypeId), P("answerName", answerName), P("value", value), P("languageId", languageId), P("userId", userId));

        public virtual int udsp_SURVEY_DeleteAnswer(int? id, int? userId)
            => Execute("udsp_SURVEY_DeleteAnswer", P("id", id), P("userId", userId));

        /// <summary>
        /// The same output mechanism applies here: the ObjectParameter's Name must equal the
        /// procedure's parameter name without the "@". Paging values pass through unchecked.
        /// </summary>
        public virtual List<udsp_SURVEY_AnswerValue_Result> udsp_SURVEY_GetAnswerValueByAnswer(ObjectParameter totalAnswerValue, int? surveyId, int? answerId, int? languageId, int? pageIndex, int? pageSize)
            => Query<udsp_SURVEY_AnswerValue_Result>("udsp_SURVEY_GetAnswerValueByAnswer", totalAnswerValue, P("surveyId", surveyId), P("answerId", answerId), P("languageId", languageId), P("pageIndex", pageIndex), P("pageSize", pageSize));

        public virtual int udsp_SURVEY_UpdateAnswerValue(int? surveyId, int? id, int? languageId, string answerValue, string answerText, int? userId, int? position)
            => Execute("udsp_SURVEY_UpdateAnswerValue", P("surveyId", surveyId), P("id", id), P("languageId", languageId), P("answerValue", answerValue), P("answerText", answerText), P("userId", userId), P("position", position));

        public virtual List<int?> udsp_SURVEY_InsertAnswerValue(int? surveyId, int? answerId, int? languageId, string answerValue, string answerText, int? userId, int? position)
            => Query<int?>("udsp_SURVEY_InsertAnswerValue", P("surveyId", surveyId), P("answerId", answerId), P("languageId", languageId), P("answerValue", answerValue), P("answerText", answerText), P("userId", userId), P("position", position));

        public virtual int udsp_SURVEY_DeleteAnswerValue(int? id, int? userId)
            => Execute("udsp_SURVEY_DeleteAnswerValue", P("id", id), P("userId", userId));

        public virtual int udsp_SURVEY_ReorderQuestionAnswerPosition(int? questionId, int? answerId, int? newPosition, int? userId)
            => Execute("udsp_SURVEY_ReorderQuestionAnswerPosition", P("questionId", questionId), P("answerId", answerId), P("newPosition", newPosition), P("userId", userId));

        /// <summary>
        /// Online lookups follow the same pattern: rows are mapped by column name, and the list is
        /// empty if nothing matches.
        /// </summary>
        public virtual List<udsp_SURVEY_SurveyOnline_Result> udsp_SURVEY_GetSurveyOnlineById(int? id, int? languageId)
            => Query<udsp_SURVEY_SurveyOnline_Result>("udsp_SURVEY_GetSurveyOnlineById", P("id", id), P("languageId", languageId));

        public virtual List<udsp_SURVEY_StructureOnline_Result> udsp_SURVEY_GetStructureOnlineBySurveyOnline(int? surveyOnlineId, int? languageId)
            => Query<udsp_SURVEY_StructureOnline_Result>("udsp_SURVEY_GetStructureOnlineBySurveyOnline", P("surveyOnlineId", surveyOnlineId), P("languageId", languageId));

        public virtual List<udsp_SURVEY_QuestionOnline_Result> udsp_SURVEY_GetRootQuestionOnlineByStructureOnline(int? structureOnlineId, int? languageId)
            => Query<udsp_SURVEY_QuestionOnline_Result>("udsp_SURVEY_GetRootQuestionOnlineByStructureOnline", P("structureOnlineId", structureOnlineId), P("languageId", languageId));

        public virtual List<udsp_SURVEY_AnswerOnline_Result> udsp_SURVEY_GetAnswersOnlineByQuestionOnline(int? questionOnlineId, int? languageId)
            => Query<udsp_SURVEY_AnswerOnline_Result>("udsp_SURVEY_GetAnswersOnlineByQuestionOnline", P("questionOnlineId", questionOnlineId), P("languageId", languageId));

        public virtual List<udsp_SURVEY_QuestionOnline_Result> udsp_SURVEY_GetQuestionOnlineByParent(int? parentId, int? languageId)
            => Query<udsp_SURVEY_QuestionOnline_Result>("udsp_SURVEY_GetQuestionOnlineByParent", P("parentId", parentId), P("languageId", languageId));

        /// <summary>
        /// This call shares its result class with the structure text lookup. Columns are matched by
        /// name and unmatched properties keep their defaults, so differences between the two
        /// procedures' columns never cause an error here.
        /// </summary>
        public virtual List<udsp_SURVEY_StructureText_Result> udsp_SURVEY_GetStructureTextOnline(int? structureOnlineId, int? languageId)
            => Query<udsp_SURVEY_StructureText_Result>("udsp_SURVEY_GetStructureTextOnline", P("structureOnlineId", structureOnlineId), P("languageId", languageId));

        public virtual List<udsp_SURVEY_StructureImage_Result> udsp_SURVEY_GetStructureImageOnline(int? structureOnlineId, int? languageId)
            => Query<udsp_SURVEY_StructureImage_Result>("udsp_SURVEY_GetStructureImageOnline", P("structureOnlineId", structureOnlineId), P("languageId", languageId));

        public virtual List<udsp_SURVEY_AnswerValueOnline_Result> udsp_SURVEY_GetAnswerValueOnlineByAnswerOnline(int? answerOnlineId, int? languageId)
            => Query<udsp_SURVEY_AnswerValueOnline_Result>("udsp_SURVEY_GetAnswerValueOnlineByAnswerOnline", P("answerOnlineId", answerOnlineId), P("languageId", languageId));

        public virtual List<udsp_SURVEY_StructureOnlineDependency_Result> udsp_SURVEY_GetQuestionOnlineOnWhichStructureOnlineDepends(int? structureOnlineId, int? languageId)
            => Query<udsp_SURVEY_StructureOnlineDependency_Result>("udsp_SURVEY_GetQuestionOnlineOnWhichStructureOnlineDepends", P("structureOnlineId", structureOnlineId), P("languageId", languageId));

        public virtual List<udsp_SURVEY_GetQuestionOnlineOnWhichCurrentQuestionOnlineDepends_Result> udsp_SURVEY_GetQuestionOnlineOnWhichCurrentQuestionOnlineDepends(int? questionOnlineId, int? languageId)
            => Query<udsp_SURVEY_GetQuestionOnlineOnWhichCurrentQuestionOnlineDepends_Result>("udsp_SURVEY_GetQuestionOnlineOnWhichCurrentQuestionOnlineDepends", P("questionOnlineId", questionOnlineId), P("languageId", languageId));

        public virtual List<udsp_SURVEY_DependencyAndGroup_Result> udsp_SURVEY_GetAllDependencyAndGroupOnlineByParentGroup(int? parentId, bool? isStructure)
            => Query<udsp_SURVEY_DependencyAndGroup_Result>("udsp_SURVEY_GetAllDependencyAndGroupOnlineByParentGroup", P("parentId", parentId), P("isStructure", isStructure));

        public virtual List<udsp_SURVEY_QuestionAnswerContactFieldOnline> udsp_SURVEY_GetQuestionAnswerContactFieldOnline(int? questionOnlineId, int? answerOnlineId, int? languageId)
            => Query<udsp_SURVEY_QuestionAnswerContactFieldOnline>("udsp_SURVEY_GetQuestionAnswerContactFieldOnline", P("questionOnlineId", questionOnlineId), P("answerOnlineId", answerOnlineId), P("languageId", languageId));

        public virtual List<udsp_SURVEY_QuestionContactFieldOnline> udsp_SURVEY_GetQuestionContactFieldOnline(int? questionOnlineId, int? languageId)
            => Query<udsp_SURVEY_QuestionContactFieldOnline>("udsp_SURVEY_GetQuestionContactFieldOnline", P("questionOnlineId", questionOnlineId), P("languageId", languageId));

        /// <summary>
        /// strWhere and sortBy are sent as ordinary string parameter values. This method does not
        /// build any SQL text from them.
        /// </summary>
        public virtual List<udsp_SURVEY_Select_ListBaseSurvey_Backend_Result> udsp_SURVEY_Select_ListBaseSurvey_Backend(int? surveyId, int? languageId, int? pageIndex, int? pageSize, bool? sortDirection, string sortBy, string strWhere)
            => Query<udsp_SURVEY_Select_ListBaseSurvey_Backend_Result>("udsp_SURVEY_Select_ListBaseSurvey_Backend", P("surveyId", surveyId), P("languageId", languageId), P("pageIndex", pageIndex), P("pageSize", pageSize), P("sortDirection", sortDirection), P("sortBy", sortBy), P("strWhere", strWhere));

        /// <summary>
        /// A non-null DateTime is inferred as a SQL datetime parameter, so values before the year
        /// 1753 fail when the command runs. The id lists are passed as single strings.
        /// </summary>
        public virtual List<udsp_SURVEY_ReportSurveyByOnlineRange_Result> udsp_SURVEY_ReportSurveyByOnlineRange(string surveyOnlineIds, string progressStateIds, int? languageId, DateTime? dateFrom, DateTime? dateTo)
            => Query<udsp_SURVEY_ReportSurveyByOnlineRange_Result>("udsp_SURVEY_ReportSurveyByOnlineRange", P("surveyOnlineIds", surveyOnlineIds), P("progressStateIds", progressStateIds), P("languageId", languageId), P("dateFrom", dateFrom), P("dateTo", dateTo));

        public virtual List<udsp_SURVEY_ReportSurveyByContact_Result> udsp_SURVEY_ReportSurveyByContact(int? summaryId, int? languageId, DateTime? dateFrom, DateTime? dateTo)
            => Query<udsp_SURVEY_ReportSurveyByContact_Result>("udsp_SURVEY_ReportSurveyByContact", P("summaryId", summaryId), P("languageId", languageId), P("dateFrom", dateFrom), P("dateTo", dateTo));

        public virtual List<udsp_SURVEY_GetSurveyNameBySummary_Result> udsp_SURVEY_GetSurveyNameBySummary(int? summaryId, int? languageId)
            => Query<udsp_SURVEY_GetSurveyNameBySummary_Result>("udsp_SURVEY_GetSurveyNameBySummary", P("summaryId", summaryId), P("languageId", languageId));

        public virtual List<udsp_SURVEY_GetSurveySummary_Backend_Result> udsp_SURVEY_GetSurveySummary_Backend(int? summaryId)
            => Query<udsp_SURVEY_GetSurveySummary_Backend_Result>("udsp_SURVEY_GetSurveySummary_Backend", P("summaryId", summaryId));

        public virtual List<udsp_SURVEY_GetSurveyOnlineByIDs_Result> udsp_SURVEY_GetSurveyOnlineByIDs(string surveyOnlineIds)
            => Query<udsp_SURVEY_GetSurveyOnlineByIDs_Result>("udsp_SURVEY_GetSurveyOnlineByIDs", P("surveyOnlineIds", surveyOnlineIds));

        public virtual List<udsp_SURVEY_Select_ListProgressStateWithIDs_Result> udsp_SURVEY_Select_ListProgressStateWithIDs(string progressStateIds, int? languageId)
            => Query<udsp_SURVEY_Select_ListProgressStateWithIDs_Result>("udsp_SURVEY_Select_ListProgressStateWithIDs", P("progressStateIds", progressStateIds), P("languageId", languageId));

        public virtual List<udsp_SURVEY_SurveyDateLineChart_Result> udsp_SURVEY_SurveyDateLineChart(int? surveyId, DateTime? dateFrom, DateTime? dateTo, int? languageId)
            => Query<udsp_SURVEY_SurveyDateLineChart_Result>("udsp_SURVEY_SurveyDateLineChart", P("surveyId", surveyId), P("dateFrom", dateFrom), P("dateTo", dateTo), P("languageId", languageId));

        public virtual List<udsp_SURVEY_CalcPaticipationBySurveyOnlineId_Result> udsp_SURVEY_CalcPaticipationBySurveyOnlineId(string surveyOnlineIds, string progressStateIds, DateTime? dateFrom, DateTime? dateTo)
            => Query<udsp_SURVEY_CalcPaticipationBySurveyOnlineId_Result>("udsp_SURVEY_CalcPaticipationBySurveyOnlineId", P("surveyOnlineIds", surveyOnlineIds), P("progressStateIds", progressStateIds), P("dateFrom", dateFrom), P("dateTo", dateTo));

        public virtual List<udsp_SURVEY_Select_DdlSurveyOnline_WithDate_Backend_Result> udsp_SURVEY_Select_DdlSurveyOnline_WithDate_Backend(DateTime? dateFrom, DateTime? dateTo, int? surveyId)
            => Query<udsp_SURVEY_Select_DdlSurveyOnline_WithDate_Backend_Result>("udsp_SURVEY_Select_DdlSurveyOnline_WithDate_Backend", P("dateFrom", dateFrom), P("dateTo", dateTo), P("surveyId", surveyId));

        public virtual List<udsp_SURVEY_ReportSurveyBySurveyOnline_Result> udsp_SURVEY_ReportSurveyBySurveyOnline(int? surveyOnlineId, int? languageId)
            => Query<udsp_SURVEY_ReportSurveyBySurveyOnline_Result>("udsp_SURVEY_ReportSurveyBySurveyOnline", P("surveyOnlineId", surveyOnlineId), P("languageId", languageId));

        public virtual List<udsp_SURVEY_GetContactInfosBySurveyOnline_Result> udsp_SURVEY_GetContactInfosBySurveyOnline(int? surveyOnlineId, int? languageId)
            => Query<udsp_SURVEY_GetContactInfosBySurveyOnline_Result>("udsp_SURVEY_GetContactInfosBySurveyOnline", P("surveyOnlineId", surveyOnlineId), P("languageId", languageId));

        public virtual List<udsp_SURVEY_GetContactInfoBySummary_Result> udsp_SURVEY_GetContactInfoBySummary(int? summaryId, int? languageId)
            => Query<udsp_SURVEY_GetContactInfoBySummary_Result>("udsp_SURVEY_GetContactInfoBySummary", P("summaryId", summaryId), P("languageId", languageId));

        public virtual List<udsp_SURVEY_Select_ListProgressState_Backend_Result> udsp_SURVEY_Select_ListProgressState_Backend(int? languageId)
            => Query<udsp_SURVEY_Select_ListProgressState_Backend_Result>("udsp_SURVEY_Select_ListProgressState_Backend", P("languageId", languageId));

        /// <summary>
        /// The method keeps only the first column of the first row. Both an empty result and a NULL
        /// value become 0. For example, rows (3),(5) give 3, and no rows gives 0.
        /// </summary>
        public virtual int GetImageLanguageTypeBySurveyId(int surveyId)
            => Query<int?>("udsp_SURVEY_GetImageLanguageTypeBySurveyId", P("surveyId", surveyId)).FirstOrDefault() ?? 0;

        /// <summary>
        /// The parameter's SQL type is inferred from the runtime type of value: int gives int,
        /// string gives nvarchar, bool gives bit and DateTime gives datetime. A null becomes
        /// DBNull.Value, because a parameter whose value is a C# null would not be sent at all.
        /// </summary>
        private static SqlParameter P(string name, object value)
            => new SqlParameter("@" + name, value ?? DBNull.Value);

        /// <summary>
        /// The lambda writes the count into the captured local variable. If the command throws, the
        /// exception propagates out of Run and the return statement is never reached.
        /// </summary>
        private int Execute(string procedure, params object[] parameters)
        {
            int affected = 0;
            Run(procedure, parameters, cmd => affected = cmd.ExecuteNonQuery());
            return affected;
        }

        /// <summary>
        /// Every row is read into memory before returning, so the reader and command are finished
        /// with by the time callers see the list.
        /// </summary>
        private List<T> Query<T>(string procedure, params object[] parameters)
        {
            var rows = new List<T>();
            Run(procedure, parameters, cmd =>
            {
                // Disposing the reader inside the action closes it before Run copies output
                // parameters back. SqlClient fills output values only after the reader is closed.
                using (DbDataReader reader = cmd.ExecuteReader())
                    while (reader.Read()) rows.Add(Map<T>(reader));
            });
            return rows;
        }

        /// <summary>Calls the procedure; an ObjectParameter is an OUTPUT parameter and gets its value back.</summary>
        private void Run(string procedure, object[] parameters, Action<DbCommand> action)
        {
            // The command uses the context's own connection, so it goes to the same database as
            // the rest of the context.
            DbConnection connection = Database.Connection;
            // The connection is opened only if it is not already open, and only a connection
            // opened here is closed at the end. A caller that opened the connection beforehand
            // keeps it open across several calls.
            bool opened = connection.State != ConnectionState.Open;
            if (opened) connection.Open();
            try
            {
                using (DbCommand cmd = connection.CreateCommand())
                {
                    cmd.CommandText = procedure;
                    cmd.CommandType = CommandType.StoredProcedure;
                    // Database.CommandTimeout is copied only when set. Otherwise the command keeps
                    // its provider default, which is 30 seconds for SqlCommand.
                    if (Database.CommandTimeout.HasValue) cmd.CommandTimeout = Database.CommandTimeout.Value;
                    var outputs = new List<KeyValuePair<ObjectParameter, SqlParameter>>();
                    // Any value that is not an ObjectParameter is added to the command as it is.
                    // It must be a parameter object the SQL Server collection accepts, such as
                    // those P creates, or Add throws.
                    foreach (object parameter in parameters)
                    {
                        var output = parameter as ObjectParameter;
                        if (output == null) { cmd.Parameters.Add(parameter); continue; }
                        // A Size of -1 means the maximum length. An output parameter of variable
                        // length needs a size, or SqlClient rejects it before execution.
                        var sqlParameter = new SqlParameter("@" + output.Name, output.Value ?? DBNull.Value) { Direction = ParameterDirection.InputOutput, Size = -1 };
                        // Only int is given an explicit SQL type. Any other type is inferred from
                        // the incoming value, and a null input leaves the default nvarchar type in
                        // place.
                        if (output.ParameterType == typeof(int)) sqlParameter.SqlDbType = SqlDbType.Int;
                        cmd.Parameters.Add(sqlParameter);
                        outputs.Add(new KeyValuePair<ObjectParameter, SqlParameter>(output, sqlParameter));
                    }
                    // The action runs the command: ExecuteNonQuery for Execute, or a full read for
                    // Query. Output values are read back only after it returns.
                    action(cmd);
                    // A DBNull output becomes null. Any other value is converted to the
                    // ObjectParameter's declared type; for example, an int column value 42 is
                    // stored as the int 42.
                    foreach (var output in outputs)
                        output.Key.Value = output.Value.Value == DBNull.Value ? null : Convert.ChangeType(output.Value.Value, output.Key.ParameterType);
                }
            }
            finally
            {
                // Because this is in finally, a connection opened here is closed even when the
                // command or the mapping throws.
                if (opened) connection.Close();
            }
        }

        /// <summary>
        /// Map turns one reader row into a T. Scalar types take only column 0. Class types get one
        /// property set per column whose name matches.
        /// </summary>
        private static T Map<T>(DbDataReader reader)
        {
            // Unwrapping Nullable lets int? take the scalar path just as int does.
            Type type = Nullable.GetUnderlyingType(typeof(T)) ?? typeof(T);
            // The scalar path covers primitives such as int, bool and byte, plus string, decimal
            // and DateTime. Only the first column is read, and later columns are ignored.
            if (type.IsPrimitive || type == typeof(string) || type == typeof(decimal) || type == typeof(DateTime))
                return (T)ToType(reader.GetValue(0), typeof(T));
            // T needs a public parameterless constructor; otherwise Activator throws
            // MissingMethodException for each call that returns rows.
            T row = Activator.CreateInstance<T>();
            for (int i = 0; i < reader.FieldCount; i++)
            {
                // The property lookup ignores case, so a column named "surveyname" fills a
                // property SurveyName. If a result has two columns with the same name, the later
                // column's value is the one kept.
                var property = typeof(T).GetProperty(reader.GetName(i), System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.IgnoreCase);
                // A column with no matching property, or with a read-only property, is skipped
                // silently. A property with no matching column keeps the value the constructor
                // gave it.
                if (property == null || !property.CanWrite) continue;
                // The conversion is done against the property's declared type, so a NULL column
                // value sets 0 on an int property but null on an int? property.
                property.SetValue(row, ToType(reader.GetValue(i), property.PropertyType));
            }
            return row;
        }

        private static object ToType(object value, Type declared)
        {
            // This is null when the declared type is not a Nullable, which lets the next line tell
            // int apart from int?.
            Type type = Nullable.GetUnderlyingType(declared);
            // For a NULL value, a non-nullable value type gets its default (int gives 0, bool
            // gives false). Reference types and Nullable types get null.
            if (value == null || value == DBNull.Value) return declared.IsValueType && type == null ? Activator.CreateInstance(declared) : null;
            type = type ?? declared;
            // A value whose runtime type already fits, for example an int read for an int
            // property, is returned without any conversion.
            if (type.IsInstanceOfType(value)) return value;
            // Guid is handled on its own because Convert.ChangeType cannot produce a Guid. The
            // value's text form is parsed instead.
            if (type == typeof(Guid)) return new Guid(value.ToString());
            // The string "1" gives true without reaching bool.Parse, because || short-circuits.
            // Any other text must parse as a boolean word, such as "True" or "false".
            if (type == typeof(bool) && value is string) return value.ToString() == "1" || bool.Parse(value.ToString());
            // Invariant culture keeps number parsing the same on every machine: "2.5" converts to
            // 2.5 whatever the thread's culture is. Numbers are rounded to even, so decimal 2.5
            // converts to int 2 and 3.5 to 4. A value too large for the target type, such as long
            // 3000000000 into int, throws OverflowException.
            return Convert.ChangeType(value, type, System.Globalization.CultureInfo.InvariantCulture);
        }
    }

    /// <summary>SQL Server provider for the context, and its manifest taken as 2008 without asking the server.</summary>
    public class SurveyDbConfiguration : DbConfiguration
    {
        /// <summary>
        /// Entity Framework picks up this class because it derives from DbConfiguration and is in
        /// the context's assembly. The settings apply before the first context is used.
        /// </summary>
        public SurveyDbConfiguration()
        {
            // The SQL Server provider is registered under its invariant name, so connection
            // strings for that provider resolve to it without any configuration-file entry.
            SetProviderServices(SqlProviderServices.ProviderInvariantName, SqlProviderServices.Instance);
            SetManifestTokenResolver(new ManifestToken());
        }

        private class ManifestToken : IManifestTokenResolver
        {
            /// <summary>
            /// The connection argument is ignored, so every connection gets the same token whatever
            /// server it points to, and no round trip is made to read the server version.
            /// </summary>
            public string ResolveManifestToken(DbConnection connection) => "2008";
        }
    }
}
