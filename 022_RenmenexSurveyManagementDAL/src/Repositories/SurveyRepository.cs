/*
 * Wraps the procedures that load and change whole surveys, move questions and answers between
 * parents, publish a survey online, edit its settings and maintain dependency groups and
 * dependencies. Each static method creates and disposes its own SurveyEntities instance around one
 * procedure call, except UpdateSurveySettings, which makes one call per setting on a single
 * instance. Methods that create rows return the new id, taken with Single or FirstOrDefault and
 * then Value. A null or missing id therefore surfaces as an exception, not as a default number. No
 * state is kept between calls.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace  Renmenex.SurveyManagement.DAL.Repositories
{
    public class SurveyRepository
    {
       
        public static List<udsp_SURVEY_Survey_Result> LoadSurveys(int languageId)
        {
            using (SurveyEntities _entities = new SurveyEntities())
            {
                return _entities.udsp_SURVEY_GetAllSurvey(languageId).ToList();
            }
        }

        /// <summary>
        /// This returns the whole result row from the insert procedure, not just an id. Single
        /// throws unless exactly one row comes back.
        /// </summary>
        public static udsp_SURVEY_InsertSurvey_Result InsertSurvey(int languageId, udsp_SURVEY_Survey_Result survey, int userID)
        {
            using (SurveyEntities _entities = new SurveyEntities())
            {
                return _entities.udsp_SURVEY_InsertSurvey(survey.SurveyName, languageId, userID, survey.TemplatePath).Single();
            }
        }
        public static void UpdateSurvey(int id, int languageId, udsp_SURVEY_Survey_Result survey, int userID)
        {
            using (SurveyEntities _entities = new SurveyEntities())
            {
                _entities.udsp_SURVEY_UpdateSurvey(id, survey.SurveyName, languageId, userID, survey.TemplatePath);
            }
        }

        public static void DeleteSurvey(int id, int userId)
        {
            using (SurveyEntities _entities = new SurveyEntities())
            {
                _entities.udsp_SURVEY_DeleteSurvey(id, userId);
            }
        }

        /// <summary>
        /// The method takes position before UserID, but the procedure gets UserID before position,
        /// so any change to this call must keep that swap.
        /// </summary>
        public static void MoveQuestionToQuestion(int questionId, int parentQuestionId, int? position, int UserID)
        {
            using (SurveyEntities _entities = new SurveyEntities())
            {
                _entities.udsp_SURVEY_MoveQuestionToQuestion(questionId, parentQuestionId, UserID, position);
            }
        }

        /// <summary>
        /// The argument order is swapped in the same way as in MoveQuestionToQuestion. A null
        /// position is passed through to the procedure unchanged.
        /// </summary>
        public static void MoveQuestionToStructure(int questionId, int structureId, int? position, int UserID)
        {
            using (SurveyEntities _entities = new SurveyEntities())
            {
                _entities.udsp_SURVEY_MoveQuestionToStructure(questionId, structureId, UserID, position);
            }
        }

        /// <summary>
        /// Both the current and the target question ids are sent, so the caller must know where the
        /// answer sits now.
        /// </summary>
        public static void MoveAnswerToQuestion(int answerId, int currentQuestionId, int questionId, int userId , int? position=null)
        {
            using (SurveyEntities _entities = new SurveyEntities())
            {
                _entities.udsp_SURVEY_MoveAnswerToQuestion(answerId, currentQuestionId, questionId, userId, position);
            }
        }

        public static udsp_SURVEY_Survey_Result LoadSurvey(int id, int languageId)
        {
            using (SurveyEntities _entities = new SurveyEntities())
            {
                return _entities.udsp_SURVEY_GetSurveyById(id, languageId).Single();
            }
        }
    
        /// <summary>
        /// FirstOrDefault yields null when no row comes back, and Value then throws
        /// InvalidOperationException. So this method returns an id or throws, never zero.
        /// </summary>
        public static int GenerateSurveyOnline(int id, int UserID)
        {
            using (SurveyEntities _entities = new SurveyEntities())
            {
                int? newSurveyId = _entities.udsp_SURVEY_GenerateSurveyOnline(id, UserID).FirstOrDefault();
                return newSurveyId.Value;
            }
        }

        public static List<udsp_SURVEY_SurveySettings_Result> GetSurveySettings(int surveyId, int languageId)
        {
            using (SurveyEntities _entities = new SurveyEntities())
            {
                return _entities.udsp_SURVEY_GetSurveySettings(surveyId, languageId).ToList();
            }
        }
        /// <summary>
        /// Each setting makes its own procedure call on the shared instance, using only its Id and
        /// Value. An empty list makes no call, and an exception partway through stops the loop, so
        /// later settings are not sent.
        /// </summary>
        public static void UpdateSurveySettings(int surveyId, int languageId, List<udsp_SURVEY_SurveySettings_Result> settings, int UserID)
        {
            using (SurveyEntities _entities = new SurveyEntities())
            {
                foreach(udsp_SURVEY_SurveySettings_Result setting in settings)
                _entities.udsp_SURVEY_UpdateSurveySettings(surveyId, languageId,setting.Id,setting.Value, UserID);
            }
        }

        /// <summary>
        /// This takes a parent id where CreateRootDependencyGroup in QuestionRepository takes a
        /// question id. Both return the new group's id through Single and Value.
        /// </summary>
        public static int CreateDependencyGroup(int parentId, byte GroupTypeId)
        {
            using (SurveyEntities _entities = new SurveyEntities())
            {
                int? dependencyId= _entities.udsp_SURVEY_InsertDependencyGroup(parentId, GroupTypeId).Single();
                return dependencyId.Value;
            }

        }

        /// <summary>
        /// The parameters are reordered for the procedure, which gets the question, then the
        /// answer, then the group id.
        /// </summary>
        public static int AddNewDependency(int dependencyGroupId, int questionId, int answerId)
        {
            using (SurveyEntities _entities = new SurveyEntities())
            {
                int? newDependencyId = _entities.udsp_SURVEY_InsertDependency(questionId, answerId, dependencyGroupId).Single();
                return newDependencyId.Value;
            }
        }

        public static List<udsp_SURVEY_GroupType_Result> LoadDependencyGroupTypes()
        {
            using (SurveyEntities _entities = new SurveyEntities())
            {
                return _entities.udsp_SURVEY_GetAllGroupType().ToList();
            }
        }

        public static void UpdateDependency(int Id, int questionId, int answerId, int userId)
        {
            using (SurveyEntities _entities = new SurveyEntities())
            {
                _entities.udsp_SURVEY_UpdateDependency(Id, questionId, answerId, userId);
            }
        }

        public static void UpdateDependencyGroup(int Id, byte GroupTypeId, int userId)
        {
            using (SurveyEntities _entities = new SurveyEntities())
            {
                _entities.udsp_SURVEY_UpdateDependencyGroup(Id, GroupTypeId, userId);
            }
        }

        public static void DeleteDependency(int id, int userId)
        {
            using (SurveyEntities _entities = new SurveyEntities())
            {
                _entities.udsp_SURVEY_DeleteDependency(id,userId);
            }
        }

        public static void DeleteDependencyGroup(int id, int userId)
        {
            using (SurveyEntities _entities = new SurveyEntities())
            {
                _entities.udsp_SURVEY_DeleteDependencyGroup( id, userId);
            }
        }

        public static int GetImageLanguageTypeBySurveyId(int surveyId)
        {
            using (SurveyEntities _entities = new SurveyEntities())
            {
                // The value is returned directly, without ToList or Single.
                return _entities.GetImageLanguageTypeBySurveyId(surveyId);
            }
        }
    }
}
