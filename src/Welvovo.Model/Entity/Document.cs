/*
 * Records a document file kept for a client, optionally tied to a study or a hypothesis, with its
 * creation date and its type.
 */
using System;
using System.ComponentModel.DataAnnotations.Schema;
using Welvovo.FontWelvovo;

namespace Welvovo.Model.Entity
{
    public class Document
    {
        public long Id { get; set; }
        public string NomDocument { get; set; }

        /// <summary>
        /// Keeps the text after the last backslash, so "dossier\\bilan.pdf" gives "bilan.pdf"; with
        /// no backslash, LastIndexOf returns -1 and the whole name is kept.
        /// </summary>
        [NotMapped]
        public string NomDocumentSimple => NomDocument.Substring(NomDocument.LastIndexOf("\\") + 1);

        public DateTime DateCreation { get; set; }
        public long? IdEtude { get; set; }
        public int IdClient { get; set; }
        public long? IdHypothese { get; set; }

        public virtual Client IdClientNavigation { get; set; }
        public virtual Etude IdEtudeNavigation { get; set; }
        public virtual Hypothese IdHypotheseNavigation { get; set; }

        [NotMapped]
        public ETypesDeDocument TypesDeDocument { get; set; }
        /// <summary>
        /// The stored form of TypesDeDocument: reading casts the enum to its int and writing casts
        /// the int back, so both properties always agree.
        /// </summary>
        public int? TypeDoc
        {
            get => (int?)TypesDeDocument;
            set => TypesDeDocument = value.HasValue ? (ETypesDeDocument)value.Value : default(ETypesDeDocument);
        }

        [NotMapped]
        public FontWelvovoIconEnum FontWelvovoIcon { get; set; }

    }
}
