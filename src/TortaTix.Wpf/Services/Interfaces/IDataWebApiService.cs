/*
 * Exposes read-only reference tables for the calculations: int-keyed revalued ceilings,
 * coefficients and quarter-validation values; departure months keyed by int tuples; a notation
 * value; and a minimum base. The future quarter-validation value exists both as a single double
 * and as an int-keyed dictionary.
 */
using Welvovo.Model.Entity;
using System;
using System.Collections.Generic;

namespace TortaTix.Wpf.Services.Interfaces
{
    public interface IDataWebApiService
    {
        Dictionary<int, double> PlafondsRevenusRevalorises { get; }
        Dictionary<int, double> CoefficientsRevalorisationRevenus { get; }
        Dictionary<int, double> ValeursValidationTrimestreCotise { get; }
        double ValeurValidationTrimestreCotiseFutur { get; }
        Dictionary<int, double> ValeursValidationTrimestreCotiseFutur { get; }
        Dictionary<Tuple<int, int, int>, int> NombresMoisDepartRetraiteLegale { get; }
        Dictionary<Tuple<int, int>, int> NombresMoisDepartRetraiteTauxPlein { get; }
        int donneeNotation { get; }
        double AssietteMinimale { get; }

    }
}
