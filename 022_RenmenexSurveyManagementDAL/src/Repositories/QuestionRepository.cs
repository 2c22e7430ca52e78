/*
 * Wraps the database procedures that read and change survey questions, their answer links, their
 * dependency groups and their contact-field mappings. Every method is static and opens its own
 * SurveyEntities instance in a using block, calls one procedure and disposes the instance before
 * returning. Nothing is shared between calls, so callers can use the methods in any order, and
 * each call stands on its own with no transaction between calls. Reads are turned into lists or
 * single objects while the instance is still open. Writes either return nothing or return the new
 * row's id.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace  Renmenex.SurveyManagement.DAL.Repositories
{
    public class QuestionRepository
    {
        
        /// <summary>
        /// ToList runs the procedure and copies its rows before the using block disposes the
        /// instance, so callers get a list that no longer depends on the database connection.
        /// </summary>
        public static List<udsp_SURVEY_Question_Result>  GetRootQuestionByStructure(int structureId, int languageId)
        {
            using (SurveyEntities _entities = new SurveyEntities())
            {
                return _entities.udsp_SURVEY_GetRootQuestionByStructure(structureId, languageId).ToList();
            }
        }
        public static List<udsp_SURVEY_Question_Result> GetQuestionByParent(int parentId, int languageId)
        {
            using (SurveyEntities _entities = new SurveyEntities())
            {
                return _entities.udsp_SURVEY_GetQuestionByParent(parentId, languageId).ToList();
            }
        }
        /// <summary>
        /// Single throws unless the procedure yields exactly one value, and Value then throws if
        /// that value is null, so the caller gets either a real new id or an exception.
        /// </summary>
        public static int InsertQuestion(int languageId, udsp_SURVEY_Question_Result question, int userID)
        {
            using (SurveyEntities _entities = new SurveyEntities())
            {
                // The structure, parent, type and position all come from the passed question
                // object, but the language and user are separate arguments.
                int? newQuestion = _entities.udsp_SURVEY_InsertQuestion(question.structureId, question.parentId, languageId,
                    question.QuestionName, question.CalculateAnswerAverage, question.IsContactInfo, question.Comment, question.Header, userID,
                    question.QuestionTypeId, question.Position).Single();
                return newQuestion.Value;
            }
        }
        /// <summary>
        /// Only the text, flag, type and position fields are sent, keyed by id rather than by a
        /// field of question. Its structureId and parentId are ignored here, and moving a question
        /// goes through SurveyRepository.MoveQuestionToQuestion or MoveQuestionToStructure instead.
        /// </summary>
        public static void UpdateQuestion(int id, int languageId, udsp_SURVEY_Question_Result question, int userID)
        {
            using (SurveyEntities _entities = new SurveyEntities())
            {
                _entities.udsp_SURVEY_UpdateQuestion(id, languageId, question.QuestionName, question.CalculateAnswerAverage,
                 question.IsContactInfo, question.Comment, question.Header, userID, question.QuestionTypeId, question.Position);
            }
        }

        /// <summary>
        /// The ids are sent as one comma-separated string: [3, 7, 12] becomes "3,7,12", and an
        /// empty list becomes an empty string. A null list throws before the procedure is called.
        /// </summary>
        public static void AssignAnswersToQuestion(int questionId, List<int> answerIds, int userId, int? position = null)
        {
            using (SurveyEntities _entities = new SurveyEntities())
            {
                _entities.udsp_SURVEY_AssignAnswersToQuestion(questionId, string.Join(",",answerIds.ToArray()), userId, position);
            }
        }

        public static void RemoveAnswerFromQuestion(int questionId, int answerId, int userId)
        {
            using (SurveyEntities _entities = new SurveyEntities())
            {
                _entities.udsp_SURVEY_DeleteQuestionAnswer(questionId, answerId, userId);
            }
        }

        public static void DeleteQuestion(int questionId, int userId)
        {
            using (SurveyEntities _entities = new SurveyEntities())
            {
                _entities.udsp_SURVEY_DeleteQuestion(questionId, userId);
            }
        }

        public static List<udsp_SURVEY_QuestionType_Result> GetAllQuestionTypes(int languageId)
        {
            using (SurveyEntities _entities = new SurveyEntities())
            {
                return _entities.udsp_SURVEY_GetQuestionType(languageId).ToList();
            }
        }

        public static void ReorderQuestionPosition(int questionId, int newPosition, int UserID)
        {
            using (SurveyEntities _entities = new SurveyEntities())
            {
                _entities.udsp_SURVEY_ReorderQuestionPosition(questionId, newPosition, UserID);
            }
        }

        /// <summary>
        /// The trailing false is the same flag that LoadDependencies passes with a question id.
        /// SurveyOnlineRepository passes true to its matching procedure when it gives a structure
        /// id.
        /// </summary>
        public static int CreateRootDependencyGroup(int questionId, byte GroupTypeID)
        {
            using (SurveyEntities _entities = new SurveyEntities())
            {
                // As in InsertQuestion, a missing or null id ends in an exception from Single or
                // Value rather than a zero.
                int? newGroupId= _entities.udsp_SURVEY_InsertRootDependencyGroup(questionId, GroupTypeID, false).Single();
                return newGroupId.Value;
            }
        }
        public static List<udsp_SURVEY_DependencyAndGroup_Result> LoadDependencies(int questionId)
        {
            using (SurveyEntities _entities = new SurveyEntities())
            {
                return _entities.udsp_SURVEY_GetAllDependencyAndGroupByParentGroup(questionId, false).ToList();
            }
        }

        /// <summary>
        /// FirstOrDefault returns null when no mapping row exists, so callers must handle a
        /// question without a contact field.
        /// </summary>
        public static udsp_SURVEY_QuestionContactField LoadQuestionContactMapping(int questionId, int languageId)
        {
            using (SurveyEntities _entities = new SurveyEntities())
            {
                return _entities.udsp_SURVEY_GetQuestionContactField(questionId, languageId).FirstOrDefault();
            }
        }
        /// <summary>
        /// contactField must not be null, because its properties are read to build the call.
        /// </summary>
        public static void SaveQuestionContactMapping(int questionId, int languageId, udsp_SURVEY_QuestionContactField contactField, int UserID)
        {
            using (SurveyEntities _entities = new SurveyEntities())
            {
                 _entities.udsp_SURVEY_SaveQuestionContactField(questionId, languageId, contactField.ContactFieldName,
                	contactField.IsMandatory, contactField.ValidationMessage, UserID);
            }
        }
        public static udsp_SURVEY_QuestionAnswerContactField LoadQuestionAnswerContactMapping(int questionId, int answerId, int languageId)
        {
            using (SurveyEntities _entities = new SurveyEntities())
            {
                return _entities.udsp_SURVEY_GetQuestionAnswerContactField(questionId, answerId, languageId).FirstOrDefault();
            }
        }
        /// <summary>
        /// This sends the same values as SaveQuestionContactMapping, plus the answer id and the
        /// FieldType of contactField.
        /// </summary>
        public static void SaveQuestionAnswerContactMapping(int questionId, int answerId, int languageId, udsp_SURVEY_QuestionAnswerContactField contactField, int UserID)
        {
            using (SurveyEntities _entities = new SurveyEntities())
            {
                _entities.udsp_SURVEY_SaveQuestionAnswerContactField(questionId, answerId,languageId, contactField.ContactFieldName, 
                contactField.IsMandatory,contactField.FieldType,contactField.ValidationMessage , UserID);
            }
        }

    }
}
