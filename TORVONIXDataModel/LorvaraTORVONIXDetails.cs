/*
 * Holds free-text report details: client, location, reference, company, comments, preparer,
 * checker and slab reference. Every value starts null unless it is set, and none is validated.
 */
namespace TORVONIXDataModel
{
    public class LorvaraTORVONIXDetails
    {
        public string ClientName { get; set; }
        public string ClientCompany { get; set; }

        public string Location { get; set; }
        public string Reference { get; set; }
        public string CompanyName { get; set; }

        public string Comments { get; set; }
        public string PreparedBy { get; set; }
        public string SlabReference { get; set; }
        public string CheckedBy { get; set; }
    }
}
