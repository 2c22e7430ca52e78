/*
 * Plain data holder for one daily interval row: ID, description, language and an on/off status
 * flag.
 */
namespace Renmenex.Contact
{
    /// <summary>
    /// Description of DailyInterval.
    /// </summary>
    public class DailyInterval
    {
        public int ID { get; set; }

        public string Description { get; set; }

        public int Language { get; set; }

        public bool Status { get; set; }

        public DailyInterval()
        {
        }
    }
}
