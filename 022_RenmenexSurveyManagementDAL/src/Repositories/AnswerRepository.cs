/*
 * Runs the answer and answer-value stored procedures of SurveyEntities. Each method opens its own
 * context, makes its call and disposes the context on return, so no state is shared between calls.
 * Results are turned into lists inside the using block, because a query that is read after
 * disposal would fail. Paged reads return a total through an ObjectParameter, which is filled only
 * after the rows have been read. Inserts return the new id from the one row that the procedure
 * yields.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace Renmenex.SurveyManagement.DAL.Repositories
{
    public class AnswerRepository
    {
        #region Question

        public static List<udsp_SURVEY_Answer_Result> GetAnswersByQuestion(int questionId, int languageId)
        {
            using (var db = new SurveyEntities())
            {
                var result = db.udsp_SURVEY_GetAnswersByQuestion(questionId, languageId);
                return result.ToList();
            }
        }

        /// <summary>
        /// The nullable filter and sort arguments go to the procedure as given, null included. The
        /// call passes answerName before answerType, the reverse of this method's parameter order.
        /// </summary>
        public static List<udsp_SURVEY_AnswerBase_Result> GetAnswersNotAssignToQuestion(int questionId, int languageId, int? answerType, string answerName, int? sortColumn, bool? isAscending, int pageIndex, int pageSize, out int totalAnswer)
        {
            using (var db = new SurveyEntities())
            {
                var outTotalAnswer = new System.Data.Entity.Core.Objects.ObjectParameter("totalAnswer", typeof(int));
                var result = db.udsp_SURVEY_GetAnswersNotAssignToQuestion(outTotalAnswer, questionId, languageId, answerName, answerType, sortColumn, isAscending, pageIndex, pageSize).ToList();
                // This must come after ToList, because the output parameter holds its value only
                // once the rows have been read. The int cast throws if the value is still null.
                totalAnswer = (int)outTotalAnswer.Value;
                return result;
            }
        }

        public static List<udsp_SURVEY_AnswerType_Result> GetAnswersType(int languageId)
        {
            using (var db = new SurveyEntities())
            {
                var result = db.udsp_SURVEY_GetAnswerType(languageId);

                return result.ToList();
            }
        }

        public static void UpdateAnswer(int id, int languageId, udsp_SURVEY_AnswerBase_Result answer, int userID, int surveyId)
        {
            using (var db = new SurveyEntities())
            {
                // answer.Id is not sent, because id picks the row. A null answer throws before any
                // call is made.
                db.udsp_SURVEY_UpdateAnswer(surveyId, id, answer.AnswerTypeId, answer.AnswerName, answer.Value, languageId, userID);
            }
        }

        public static int InsertAnswer(int languageId, udsp_SURVEY_AnswerBase_Result answer, int UserID, int surveyId)
        {
            using (var db = new SurveyEntities())
            {
                // Single throws unless exactly one row comes back, and id.Value throws if that row
                // holds null.
                var id = db.udsp_SURVEY_InsertAnswer(surveyId, answer.AnswerTypeId, answer.AnswerName, answer.Value, languageId, UserID).Single();
                return id.Value;
            }
        }

        public static void DeleteAnswers(List<int> id, int UserID)
        {
            using (var context = new SurveyEntities())
            {
                // Each id gets its own procedure call, and no transaction wraps them. An empty
                // list makes no call. An exception stops the remaining ids, while the earlier
                // calls have already run.
                id.ForEach(i => context.udsp_SURVEY_DeleteAnswer(i, UserID));
            }
        }

        #endregion

        #region AnswerValue

        /// <summary>
        /// The defaults give the first page of 10 rows. totalAnswerValue is read after ToList for
        /// the same reason as in GetAnswersNotAssignToQuestion.
        /// </summary>
        public static List<udsp_SURVEY_AnswerValue_Result> GetAnswerValues(int surveyId, int answerId, int languageId, out int totalAnswerValue, int pageIndex = 0, int pageSize = 10)
        {
            using (var db = new SurveyEntities())
            {
                var outTotalAnswerValue = new System.Data.Entity.Core.Objects.ObjectParameter("totalAnswerValue", typeof(int));
                var result = db.udsp_SURVEY_GetAnswerValueByAnswer(outTotalAnswerValue, surveyId, answerId, languageId, pageIndex, pageSize).ToList();
                totalAnswerValue = (int)outTotalAnswerValue.Value;
                return result;
            }
        }

        public static void UpdateAnswerValue(int id, int languageId, udsp_SURVEY_AnswerValue_Result answerValue, int UserId, int surveyId, int? position = null)
        {
            using (var db = new SurveyEntities())
            {
                db.udsp_SURVEY_UpdateAnswerValue(surveyId, id, languageId, answerValue.AnswerValue, answerValue.AnswerText, UserId, position);
            }
        }

        public static int InsertAnswerValue(int languageId, udsp_SURVEY_AnswerValue_Result answerValue, int userId, int surveyId, int? position = null)
        {
            using (var db = new SurveyEntities())
            {
                // The answer comes from answerValue.AnswerId rather than from a parameter. A null
                // position is passed to the procedure as null.
                var id = db.udsp_SURVEY_InsertAnswerValue(surveyId, answerValue.AnswerId, languageId, answerValue.AnswerValue, answerValue.AnswerText, userId, position).Single();
                return id.Value;
            }
        }

        public static void DeleteAnswerValue(int answerValueId, int UserID)
        {
            using (var db = new SurveyEntities())
            {
                db.udsp_SURVEY_DeleteAnswerValue(answerValueId, UserID);
            }
        }

        #endregion

        public static void ReorderQuestionAnswerPosition(int answerId, int questionId, int newPosition, int UserID)
        {
            using (var db = new SurveyEntities())
            {
                // The procedure takes questionId before answerId, the reverse of this method's
                // parameter order.
                db.udsp_SURVEY_ReorderQuestionAnswerPosition(questionId, answerId, newPosition, UserID);
            }
        }
    }
}
