/*
 * Holds one video entry: id, title, description, video link and date.
 */
using System;

namespace Welvovo.Model.JT
{
    public class JT
    {
        public int Id { get; set; }
        public string Title { get; set; }
        public string Description { get; set; }
        public string VideoLink { get; set; }
        public DateTime Date { get; set; }
    }
}
