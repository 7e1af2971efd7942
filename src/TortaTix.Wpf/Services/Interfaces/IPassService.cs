using Welvovo.Model;
using System.Collections.Generic;

namespace TortaTix.Wpf.Services.Interfaces
{
    /// <summary>
    /// Interface du service de pass
    /// </summary>
    public interface IPassService
    {
        /// <summary>
        /// Liste des PASS
        /// </summary>
        List<Pass> LesPASS { get; }

        /// <summary>
        /// Methode permettant de charger les PASS
        /// </summary>
        void GetListPass();

        /// <summary>
        /// Methode permettant d'obtenir le PASS pour une année
        /// </summary>
        /// <param name="annee">L'année du PASS</param>
        Pass GetPass(int annee);
    }
}
