/*
 * Two plain data holders with public get/set properties over private fields and no validation.
 * Field describes one field by id, name, label and type. SupportPriority describes a priority with
 * response, feedback and solution times, and pairs each time with a flag saying whether that time
 * is fixed.
 */
using System;

namespace Renmenex.Reporting
{
    /// <summary>
    /// Only Field carries this attribute. SupportPriority does not, so serializers that require it,
    /// such as BinaryFormatter, reject SupportPriority instances.
    /// </summary>
    [Serializable]
    public class Field
    {
        private int mFieldID;
        /// <summary>
        /// Id des Felds
        /// </summary>
        public int FieldID
        {
            set { this.mFieldID = value; }
            get { return this.mFieldID; }
        }

        private string mFieldName;
        /// <summary>
        /// Name des Felds
        /// </summary>
        public string FieldName
        {
            set { this.mFieldName = value; }
            get { return this.mFieldName; }
        }

        private string mFieldLabel;
        /// <summary>
        /// Bezeichnung des Felds
        /// </summary>
        public string FieldLabel
        {
            set { this.mFieldLabel = value; }
            get { return this.mFieldLabel; }
        }

        /// <summary>
        /// Typed as object, so any type descriptor or value can be stored here, and readers must
        /// cast it themselves.
        /// </summary>
        private object mFieldType;
        /// <summary>
        /// Datentyp des Felds
        /// </summary>
        public object FieldType
        {
            set { this.mFieldType = value; }
            get { return this.mFieldType; }
        }
    }

    /// <summary>
    /// The three times are plain ints with no unit given in this class, and nothing links a Fixed
    /// flag to its time, so keeping the two consistent is up to the code that sets them.
    /// </summary>
    public class SupportPriority
    {
        /// <summary>
        /// A new instance holds the zero value of Enums.Priority until PriorityID is set.
        /// </summary>
        private Enums.Priority mPriorityID;
        /// <summary>
        /// Id der Priorität
        /// </summary>
        public Enums.Priority PriorityID
        {
            set { this.mPriorityID = value; }
            get { return this.mPriorityID; }
        }

        private string mPriorityName;
        /// <summary>
        /// Bezeichnung des Felds
        /// </summary>
        public string PriorityName
        {
            set { this.mPriorityName = value; }
            get { return this.mPriorityName; }
        }

        private int mResponseTime;
        /// <summary>
        /// Reaktionszeit des Felds
        /// </summary>
        public int ResponseTime
        {
            set { this.mResponseTime = value; }
            get { return this.mResponseTime; }
        }

        private int mFeedbackTime;
        /// <summary>
        /// Feedbackzeit des Felds
        /// </summary>
        public int FeedbackTime
        {
            set { this.mFeedbackTime = value; }
            get { return this.mFeedbackTime; }
        }

        private int mSolutionTime;
        /// <summary>
        /// Lösungszeit des Felds
        /// </summary>
        public int SolutionTime
        {
            set { this.mSolutionTime = value; }
            get { return this.mSolutionTime; }
        }

        private bool mResponseTimeFixed;
        /// <summary>
        /// Reaktionszeit unveränderbar?
        /// </summary>
        public bool ResponseTimeFixed
        {
            set { this.mResponseTimeFixed = value; }
            get { return this.mResponseTimeFixed; }
        }

        private bool mFeedbackTimeFixed;
        /// <summary>
        /// Feedbackzeit unveränderbar?
        /// </summary>
        public bool FeedbackTimeFixed
        {
            set { this.mFeedbackTimeFixed = value; }
            get { return this.mFeedbackTimeFixed; }
        }

        private bool mSolutionTimeFixed;
        /// <summary>
        /// Lösungszeit unveränderbar?
        /// </summary>
        public bool SolutionTimeFixed
        {
            set { this.mSolutionTimeFixed = value; }
            get { return this.mSolutionTimeFixed; }
        }

    }
}
