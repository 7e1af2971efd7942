/*
 * Product record with an array wrapper. date_entered is not nullable, so an unset value reads as
 * DateTime.MinValue.
 */
using System;

namespace TelviVelRaldavia.Model
{
    public class ProductRecords
    {
        public string id { get; set; }
        public string name { get; set; }
        public bool active { get; set; }
        public DateTime date_entered { get; set; }
        public string category_name { get; set; }
    }

    public class ObjectProductModel
    {
        public ProductRecords[] records { get; set; }
    }
}
