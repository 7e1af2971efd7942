/*
 * Opens a modal window showing one report table of a study. The requested table type picks a table
 * from the study's TableauRapports, and some types also reorder its lines by Ordre. Three
 * insurance types instead get a single table built by merging the family, activity and current
 * situation tables under added sub-title lines. When no table is found, a warning notification is
 * shown instead of the window.
 */
using TortaTix.Wpf.Services.Interfaces;
using TortaTix.Wpf.Views.Windows.StatutRem;
using Welvovo.Model.Entity;
using System.Linq;

namespace TortaTix.Wpf.Helpers.STATUTREM
{
    public class StatutRemTableauSynthese
    {
        /// <summary>
        /// Used only to warn that the requested table is missing.
        /// </summary>
        private readonly INotificationService _notificationService;

        /// <summary>
        /// Aide PopupTableau
        /// </summary>
        public StatutRemTableauSynthese(INotificationService notificationService)
        {
            _notificationService = notificationService;
        }

        /// <summary>
        /// Ouverture de la popup tableau selon le type
        /// </summary>
        public void OpenPopupTableau(TypeTableau typeTableau, Etude etude)
        {
            // Declared before the lookup; created only when a table is found.
            TableauRevenuDisponibleWindow popupTableau = null;
            TableauRapport tableau = null;

            switch (typeTableau)
            {
                #region Revenu disponible et charges
                case TypeTableau.RevenuDisponible:
                    tableau = etude.TableauRapports.FirstOrDefault(p => p.TypeTableau == TypeTableau.RevenuDisponible);
                    if (tableau != null)
                        tableau.ElementLignes = tableau.ElementLignes.OrderBy(p => p.Ordre).ToList();
                    break;
                case TypeTableau.ImpotRevenu:
                    tableau = etude.TableauRapports.FirstOrDefault(p => p.TypeTableau == TypeTableau.ImpotRevenu);
                    if (tableau != null)
                        tableau.ElementLignes = tableau.ElementLignes.OrderBy(p => p.Ordre).ToList();
                    break;
                // Charges sociales, prevoyance, career, special regime and contribution tables are
                // shown in their stored order, without sorting.
                case TypeTableau.ChargeSociales:
                    tableau = etude.TableauRapports.FirstOrDefault(p => p.TypeTableau == TypeTableau.ChargeSociales);
                    break;
                #endregion

                #region Retraite complémentaire
                // Any of these three types opens the same merged table.
                case TypeTableau.SituationFamillePrevoyance:
                case TypeTableau.SituationActivitePrevoyance:
                case TypeTableau.SituationActuelle:
                    tableau = FusionTableauPrevoyance(etude);
                    break;
                case TypeTableau.DroitReversionRetraiteComplémentaire:
                    tableau = etude.TableauRapports.FirstOrDefault(p => p.TypeTableau == TypeTableau.DroitReversionRetraiteComplémentaire);
                    if (tableau != null)
                        tableau.ElementLignes = tableau.ElementLignes.OrderBy(p => p.Ordre).ToList();
                    break;
                #endregion

                #region Prévoyance
                case TypeTableau.Prevoyance:
                    tableau = etude.TableauRapports.FirstOrDefault(p => p.TypeTableau == TypeTableau.Prevoyance);
                    break;
                #endregion

                #region Carrière
                case TypeTableau.SituationCarriere:
                    tableau = etude.TableauRapports.FirstOrDefault(p => p.TypeTableau == TypeTableau.SituationCarriere);
                    break;
                case TypeTableau.SituationActuelleRetraiteComplementaire:
                    tableau = etude.TableauRapports.FirstOrDefault(p => p.TypeTableau == TypeTableau.SituationActuelleRetraiteComplementaire);
                    if (tableau != null)
                        tableau.ElementLignes = tableau.ElementLignes.OrderBy(p => p.Ordre).ToList();
                    break;
                case TypeTableau.RegimeSpecialCarriere:
                    tableau = etude.TableauRapports.FirstOrDefault(p => p.TypeTableau == TypeTableau.RegimeSpecialCarriere);
                    break;
                #endregion

                #region Remu
                case TypeTableau.RemunerationBrute:
                    tableau = etude.TableauRapports.FirstOrDefault(p => p.TypeTableau == TypeTableau.RemunerationBrute);
                    if (tableau != null)
                        tableau.ElementLignes = tableau.ElementLignes.OrderBy(p => p.Ordre).ToList();
                    break;
                #endregion

                #region Document
                case TypeTableau.CotisationRetraite:
                    tableau = etude.TableauRapports.FirstOrDefault(p => p.TypeTableau == TypeTableau.CotisationRetraite);
                    break;
                #endregion
            }

            // GenererTableau builds the window content from TableauRapport, so the table must be
            // assigned first; ShowDialog blocks until the window is closed.
            if (tableau is not null)
            {
                popupTableau = new TableauRevenuDisponibleWindow();
                popupTableau.TableauRapport = tableau;
                popupTableau.GenererTableau();
                popupTableau.ShowDialog();
            }
            else
                _notificationService.Show(string.Empty, "Le tableau n'existe pas.", "/TortaTix;component/images/warning.png");
        }

        /// <summary>
        /// Builds a new table from three study tables, each taken in Ordre order. The family table
        /// gets a sub-title inserted as its third line. The activity and current situation tables
        /// each have their first two lines replaced by a sub-title. Returns null when any of the
        /// three tables is missing; each must hold enough lines for these inserts and removals.
        /// </summary>
        private TableauRapport FusionTableauPrevoyance(Etude etude)
        {
            // Its TypeTableau is never set here; only its lines are filled.
            TableauRapport tableau = new TableauRapport();

            // ID 187 : PREVOYANCE - SYNTHESE_INDIVIDUELLE 3
            var tableauPrevoyance = etude.TableauRapports.FirstOrDefault(p => p.TypeTableau == TypeTableau.SituationFamillePrevoyance)?.ElementLignes.OrderBy(p => p.Ordre).ToList();
            if (tableauPrevoyance == null)
                return null;
            ElementLigne ligne0 = new ElementLigne()
            {
                LibelleLigne = "Indemnités journalières",
                TypeLigne = TypeLigneTableau.SousTitreAvecFondColor,
                IconFleche = false,
                EstFondColore = true,
                EstGras = true,
                ValeurLignes = new()
            };

            // Example: lines [a, b, c] become [a, b, title, c].
            tableauPrevoyance.Insert(2, ligne0);
            // AddRange keeps the family lines first, then the invalidity lines, then the death
            // lines.
            tableau.ElementLignes.AddRange(tableauPrevoyance);

            // ID 193 : PREVOYANCE INVALIDITE TS
            // ID 328 : PREVOYANCE INVALIDITE GIR
            // ID 223 : PREVOYANCE INVALIDITE REGIME 2
            // ID 283 : PREVOYANCE INVALIDITE REGIME 2 GIR
            // ID 393 : PREVOYANCE INVALIDITE REGIME 2 TS
            var tableauInvalidite = etude.TableauRapports.FirstOrDefault(p => p.TypeTableau == TypeTableau.SituationActivitePrevoyance)?.ElementLignes.OrderBy(p => p.Ordre).ToList();
            if (tableauInvalidite == null)
                return null;
            ElementLigne ligne1 = new ElementLigne()
            {
                LibelleLigne = "Prestations invalidité",
                TypeLigne = TypeLigneTableau.SousTitreAvecFondColor,
                IconFleche = false,
                EstFondColore = true,
                EstGras = true,
                ValeurLignes = new()
            };

            // Trace: [a, b, c, d] becomes [a, title, b, c, d], then [title, b, c, d] after
            // RemoveAt(0), then [title, c, d] after RemoveAt(1).
            tableauInvalidite.Insert(1, ligne1);
            tableauInvalidite.RemoveAt(0);
            tableauInvalidite.RemoveAt(1);

            tableau.ElementLignes.AddRange(tableauInvalidite);

            // ID 194 : PREVOYANCE - DECES TS
            // ID 199 : PREVOYANCE - DECES 2 TS
            // ID 205 : PREVOYANCE - DECES REGIME 2
            var tableauDeces = etude.TableauRapports.FirstOrDefault(p => p.TypeTableau == TypeTableau.SituationActuelle)?.ElementLignes.OrderBy(p => p.Ordre).ToList();
            if (tableauDeces == null)
                return null;
            ElementLigne ligne2 = new ElementLigne()
            {
                LibelleLigne = "Prestations en cas de décès",
                TypeLigne = TypeLigneTableau.SousTitreAvecFondColor,
                IconFleche = false,
                EstFondColore = true,
                EstGras = true,
                ValeurLignes = new()
            };

            // Same replacement of the first two lines as for the invalidity table.
            tableauDeces.Insert(1, ligne2);
            tableauDeces.RemoveAt(0);
            tableauDeces.RemoveAt(1);

            tableau.ElementLignes.AddRange(tableauDeces);

            // Renumbers Ordre 1, 2, 3 across the merged list so that sorting by Ordre keeps the
            // concatenated order; the lines are the study's own ElementLigne objects, so their
            // Ordre changes there too.
            int i = 1;
            foreach (ElementLigne elementLigne in tableau.ElementLignes)
            {
                elementLigne.Ordre = i;
                i++;
            }

            return tableau;
        }
    }
}
