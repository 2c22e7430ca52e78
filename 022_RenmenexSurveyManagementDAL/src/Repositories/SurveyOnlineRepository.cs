/*
 * Reads the published (online) copy of a survey: the survey row, its structures, root and child
 * questions, answers, answer values, texts, images, dependencies and contact-field mappings. Each
 * static method opens its own SurveyEntities instance, runs one read procedure and disposes the
 * instance once the rows have been copied out. No method here writes, and nothing is kept between
 * calls. A caller usually walks the tree from the survey down to structures, questions, children
 * and answers, but the code does not force any order.
 */
using System;
using System.Collections.Generic;
using System.Linq;


namespace  Renmenex.SurveyManagement.DAL.Repositories
{
    public class SurveyOnlineRepository
    {
       
        /// <summary>
        /// Single throws when the id matches no row or more than one row. The contact-mapping loads
        /// at the end return null in the no-row case instead.
        /// </summary>
        public static udsp_SURVEY_SurveyOnline_Result GetSurveyOnlineById(int id, int languageId)
        {
            using (SurveyEntities surveyEntities = new SurveyEntities())
            {
                return surveyEntities.udsp_SURVEY_GetSurveyOnlineById(id, languageId).Single();
            }
        }
        public static List<udsp_SURVEY_StructureOnline_Result> GetStructureOnlineBySurveyOnline(int surveyId, int languageId)
        {
            using (SurveyEntities surveyEntities = new SurveyEntities())
            {
                return surveyEntities.udsp_SURVEY_GetStructureOnlineBySurveyOnline(surveyId, languageId).ToList();
            }
        }
        /// <summary>
        /// This returns only the top-level questions of a structure. Their sub-questions come from
        /// GetQuestionOnlineByParent, one parent at a time.
        /// </summary>
        public static List<udsp_SURVEY_QuestionOnline_Result> GetRootQuestionOnlineByStructureOnline(int structureId, int languageId)
        {
            using (SurveyEntities surveyEntities = new SurveyEntities())
            {
                return surveyEntities.udsp_SURVEY_GetRootQuestionOnlineByStructureOnline(structureId, languageId).ToList();
            }
        }
        public static List<udsp_SURVEY_AnswerOnline_Result> GetAnswersOnlineByQuestionOnline(int questionId, int languageId)
        {
            using (SurveyEntities surveyEntities = new SurveyEntities())
            {
                return surveyEntities.udsp_SURVEY_GetAnswersOnlineByQuestionOnline(questionId, languageId).ToList();
            }
        }
        /// <summary>
        /// A caller needing the whole tree calls this again for each returned question. An empty
        /// list marks a leaf.
        /// </summary>
        public static List<udsp_SURVEY_QuestionOnline_Result> GetQuestionOnlineByParent(int parentQuestionId, int languageId)
        {
            using (SurveyEntities surveyEntities = new SurveyEntities())
            {
                return surveyEntities.udsp_SURVEY_GetQuestionOnlineByParent(parentQuestionId, languageId).ToList();
            }
        }

        /// <summary>
        /// The rows are copied into a list before the instance is disposed, and only then passed to
        /// the SurveyStructureTexts constructor, so the wrapper never holds an open query.
        /// </summary>
        public static SurveyStructureTexts LoadStructureTextOnline(int structureOnlineId, int languageId) 
        {
            using (SurveyEntities surveyEntities = new SurveyEntities())
            {
                return new SurveyStructureTexts(surveyEntities.udsp_SURVEY_GetStructureTextOnline(structureOnlineId, languageId).ToList());
            }
        }

        /// <summary>
        /// This uses the same pattern as LoadStructureTextOnline, with image rows given to
        /// SurveyStructureImages.
        /// </summary>
        public static SurveyStructureImages LoadStructureImageOnline(int structureOnlineId, int languageId)
        {
            using (SurveyEntities surveyEntities = new SurveyEntities())
            {
                return new SurveyStructureImages(surveyEntities.udsp_SURVEY_GetStructureImageOnline(structureOnlineId, languageId).ToList());
            }
        }


        public static List<udsp_SURVEY_AnswerValueOnline_Result> GetAnswerValueOnlineByAnswerOnline(int answerId, int languageId)
        {
            using (SurveyEntities surveyEntities = new SurveyEntities())
            {
                return surveyEntities.udsp_SURVEY_GetAnswerValueOnlineByAnswerOnline(answerId, languageId).ToList();
            }
        }
        /// <summary>
        /// The structure-level and question-level dependency reads below use two different
        /// procedures, each with its own result type.
        /// </summary>
        public static List<udsp_SURVEY_StructureOnlineDependency_Result> GetQuestionOnlineOnWhichStructureOnlineDepends(int structureId, int languageId)
        {
            using (SurveyEntities surveyEntities = new SurveyEntities())
            {
                return surveyEntities.udsp_SURVEY_GetQuestionOnlineOnWhichStructureOnlineDepends(structureId, languageId).ToList();
            }
        }
        public static List<udsp_SURVEY_GetQuestionOnlineOnWhichCurrentQuestionOnlineDepends_Result> GetQuestionOnlineOnWhichCurrentQuestionOnlineDepends(int questionId, int languageId)
        {
            using (SurveyEntities surveyEntities = new SurveyEntities())
            {
                return surveyEntities.udsp_SURVEY_GetQuestionOnlineOnWhichCurrentQuestionOnlineDepends(questionId, languageId).ToList();
            }
        }
     

        /// <summary>
        /// One procedure serves both structures and questions. The flag is true when the id is a
        /// structure id, as here, and false for a question id, as in LoadQuestionDependencies.
        /// Passing the wrong kind of id with a flag would mix up the two.
        /// </summary>
        public static List<udsp_SURVEY_DependencyAndGroup_Result> LoadStructureDependencies(int structureId)
        {
            using (SurveyEntities _entities = new SurveyEntities())
            {
                return _entities.udsp_SURVEY_GetAllDependencyAndGroupOnlineByParentGroup(structureId, true).ToList();
            }
        }
        public static List<udsp_SURVEY_DependencyAndGroup_Result> LoadQuestionDependencies(int questionId)
        {
            using (SurveyEntities _entities = new SurveyEntities())
            {
                return _entities.udsp_SURVEY_GetAllDependencyAndGroupOnlineByParentGroup(questionId, false).ToList();
            }
        }


        /// <summary>
        /// FirstOrDefault returns null when the question and answer pair has no contact mapping.
        /// </summary>
        public static udsp_SURVEY_QuestionAnswerContactFieldOnline LoadQuestionAnswerContactMapping(int questionId, int answerId, int languageId)
        {
            using (SurveyEntities _entities = new SurveyEntities())
            {
                return _entities.udsp_SURVEY_GetQuestionAnswerContactFieldOnline(questionId, answerId, languageId).FirstOrDefault();
            }
        }

        /// <summary>
        /// This returns null when no row exists. It has the same shape as the editable version in
        /// QuestionRepository, but it reads the online procedure.
        /// </summary>
        public static udsp_SURVEY_QuestionContactFieldOnline LoadQuestionContactMapping(int questionId, int languageId)
        {
            using (SurveyEntities _entities = new SurveyEntities())
            {
                return _entities.udsp_SURVEY_GetQuestionContactFieldOnline(questionId, languageId).FirstOrDefault();
            }
        }

    }
}
