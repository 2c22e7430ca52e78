/*
 * Holds one credit-card company row as filled in by CCardCompanies.Load.
 */
namespace Renmenex.Shop
{
    public class CCardCompany
	{
		public int ID { get; set; }
		public string CCardCompanyName { get; set; }
        public bool Status { get; set; }
	}
}
