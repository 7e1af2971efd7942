/*
 * Holds one span of a client's career under one Regime: its start and end dates and a count of
 * quarters.
 */
using System;

namespace Welvovo.Model.Entity
{
    public class CarrierePeriode
    {
        #region Public Properties

        public int IdClient { get; set; }

        public int NbTrimestres { get; set; }

        public Regime Regime { get; set; }

        public DateTime DateDebut { get; set; }

        public DateTime DateFin { get; set; }

        #endregion Public Properties
    }
}
