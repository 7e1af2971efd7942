/*
 * Builds the HTML table of contents of a study report as one string, choosing the listed sections
 * from two flags of the study: whether the simulation is complete and whether it includes a
 * comparison. A fixed introduction group always opens the markup and a fixed conclusion group
 * always closes it. Between them, at most one of six branches appends one or two mission blocks
 * and then a block of intermediate-calculation details, so the flags decide both which sections
 * appear and how many numbered entries the reader sees.
 */
using System.Text;
using Welvovo.Model;
using Welvovo.Model.STATUTREM;
using Newtonsoft.Json.Linq;

namespace TortaTix.Wpf.Services.Implementations
{
	/// <summary>
	/// Has no fields, so the result depends only on the study passed in and one instance can serve
	/// any number of calls.
	/// </summary>
	internal class SommaireService
	{
		/// <summary>
		/// Reads only EstSimulationComplete and EstAvecComparaison and tests them with == true and
		/// == false, so the branches run from most to least specific: each pair of checks on both
		/// flags comes before the check on EstSimulationComplete alone, which would otherwise take
		/// every case where it is true or false. A value that is neither true nor false falls past
		/// those tests; if EstSimulationComplete is such a value, no branch runs and the result
		/// holds only the introduction and conclusion groups.
		/// </summary>
		public string GenererSommaire(EtudeSrem etudeSrem)
		{
			// Every fragment goes into this one builder and is concatenated once, by ToString at
			// the end.
			var sb = new StringBuilder();
			// Numbers the entries 1, 2, 3... in the order they are appended.
			var compteur = 1;

			// The table heading sits before and outside every som2 group.
			sb.Append("<div class=\"playfair maj som1 mauto\" > Sommaire</div>");
			// Each group is a som2 div opened here and closed by its own </div> before the next
			// one starts, so all groups end up as siblings; an extra or missing </div> in any
			// branch would nest the groups that follow.
			sb.Append("<div class=\"som2 mauto\">");
			sb.Append("<div class=\"got300 titre - som - 2 maj b20\">Introduction</div>");
			// Every entry shares one shape: a som3 div holding a number span with the snumber
			// class and then a span with the title. These two introduction entries appear in every
			// report whatever the flags.
			sb.Append($"<div class=\"source200 som3\" ><span class=\"source500 snumber\">{compteur++}</span><span>Introduction de l'étude</span></div>");
			sb.Append($"<div class=\"source200 som3\" ><span class=\"source500 snumber\">{compteur++}</span><span>Synthèse de l'étude</span></div>");
		  sb.Append("</div>");
			// An empty div placed between the introduction group and whichever blocks the flags
			// select.
			sb.Append("<div class=\"som - background\"></div>");

			//génération MISSION 1
			if (etudeSrem.EstSimulationComplete == true && etudeSrem.EstAvecComparaison == true)
			{
				// Complete simulation with comparison: two mission blocks whose titles carry the
				// Mission 1 and Mission 2 prefixes, and the full seven-entry details list. The
				// prefixes appear only in this branch and the incomplete-with-comparison one, the
				// two branches that list both missions.
				sb.Append("<div class=\"som2 mauto\">");
				sb.Append("<div class=\"got300 titre-som-2 maj b20\">Mission 1 - Analyse et optimisation <br>de la situation actuelle</div>");
				sb.Append($"<div class=\"source200 som3\"><span class=\"source500 snumber\">{compteur++}</span><span>Méthode de raisonnement</span></div>");
				// Only this branch lists the remuneration optimisation strategy; the other
				// first-mission lists put the impacts entry in this second place.
				sb.Append($"<div class=\"source200 som3\"><span class=\"source500 snumber\">{compteur++}</span><span>Stratégie d’optimisation de rémunération</span></div>");
				sb.Append($"<div class=\"source200 som3\"><span class=\"source500 snumber\">{compteur++}</span><span>Analyse de votre stratégie</span></div>");
				sb.Append($"<div class=\"source200 som3\"><span class=\"source500 snumber\">{compteur++}</span><span>Évolution du revenu disponible</span></div>");
				// Here the first mission ends with the benefits summary, while the benefits
				// comparison is listed under the second mission.
				sb.Append($"<div class=\"source200 som3\"><span class=\"source500 snumber\">{compteur++}</span><span>Résumé de vos prestations sociales</span></div>");
				sb.Append("</div>");

				//génération MISSION 2
				sb.Append("<div class=\"som2 mauto\">");
				// Three entries: status choice, disposable income, and the benefits comparison by
				// remuneration strategy.
				sb.Append("<div class=\"got300 titre-som-2 maj b20\">Mission 2 - Comparaison du statut <br>actuel avec 1 ou 2 autre(s) statut(s)</div>");
				sb.Append($"<div class=\"source200 som3\"><span class=\"source500 snumber\">{compteur++}</span><span>Choix de statut : Salarié ou TNS ?</span></div>");
				sb.Append($"<div class=\"source200 som3\"><span class=\"source500 snumber\">{compteur++}</span><span>Calcul des revenus disponible</span></div>");
				sb.Append($"<div class=\"source200 som3\"><span class=\"source500 snumber\">{compteur++}</span><span>Comparaison des prestations sociales selon les stratégies de rémunération</span></div>");
				sb.Append("</div>");
				
				//génération DETAILS
				sb.Append("<div class=\"som2 mauto\">");
				// Seven entries in a fixed order: income tax, dividend check, contributions for
				// the current and optimised situations, for compared statuses 1 and 2, and company
				// cost. Worked count: 2 introduction + 5 + 3 mission + 7 detail entries gives 17
				// numbered entries, the longest table any branch produces.
				sb.Append("<div class=\"got300 titre-som-2 maj b20\">Détails des calculs intermédiaires</div>");
				// The income-tax entry, with sRemSimComplet on both its spans, is listed only in
				// the three branches where EstSimulationComplete is true.
				sb.Append($"<div class=\"source200 som3\"><span class=\"source500 snumber sRemSimComplet\">{compteur++}</span><span class=\"sRemSimComplet\">Calcul de l’impôt sur le revenu du dirigeant</span></div>");
				sb.Append($"<div class=\"source200 som3\"><span class=\"source500 snumber\">{compteur++}</span><span>Contrôle de l’intégration des dividendes dans l’assiette sociale</span></div>");
				sb.Append($"<div class=\"source200 som3\"><span class=\"source500 snumber\">{compteur++}</span><span>Cotisations sociales obligatoires / Statut actuel - Situation actuelle</span></div>");
				sb.Append($"<div class=\"source200 som3\"><span class=\"source500 snumber\">{compteur++}</span><span>Cotisations sociales obligatoires / Statut actuel - Situation optimisée</span></div>");
				sb.Append($"<div class=\"source200 som3\"><span class=\"source500 snumber\">{compteur++}</span><span>Cotisations sociales obligatoires / Statut comparé 1</span></div>");
				sb.Append($"<div class=\"source200 som3\"><span class=\"source500 snumber\">{compteur++}</span><span>Cotisations sociales obligatoires / Statut comparé 2</span></div>");
				// Company cost closes the details list in every branch.
				sb.Append($"<div class=\"source200 som3\"><span class=\"source500 snumber\">{compteur++}</span><span>Calcul du coût entreprise</span></div>");
				sb.Append("</div>");
			}
			else if (etudeSrem.EstSimulationComplete == true && etudeSrem.EstAvecComparaison == false)
			{
				//MISSION 1
				sb.Append("<div class=\"som2 mauto\">");
				// Complete simulation without comparison: one unprefixed analysis block of five
				// entries and no second mission, yet the details list still carries both
				// compared-status entries, 2 + 5 + 7 = 14 numbered entries in all.
				sb.Append("<div class=\"got300 titre-som-2 maj b20\">Analyse et optimisation <br>de la situation actuelle</div>");
				sb.Append($"<div class=\"source200 som3\"><span class=\"source500 snumber\">{compteur++}</span><span>Méthode de raisonnement</span></div>");
				sb.Append($"<div class=\"source200 som3\"><span class=\"source500 snumber\">{compteur++}</span><span>Impacts d'un changement de statut et/ou d'une stratégie de rémunération sur les prestations sociales</span></div>");
				sb.Append($"<div class=\"source200 som3\"><span class=\"source500 snumber\">{compteur++}</span><span>Analyse de votre stratégie</span></div>");
				sb.Append($"<div class=\"source200 som3\"><span class=\"source500 snumber\">{compteur++}</span><span>Évolution du revenu disponible</span></div>");
				// This list ends with the benefits comparison and has no benefits summary entry.
				sb.Append($"<div class=\"source200 som3\"><span class=\"source500 snumber\">{compteur++}</span><span>Comparaison des prestations sociales selon les stratégies de rémunération</span></div>");
				sb.Append("</div>");

				//DETAILS
				sb.Append("<div class=\"som2 mauto\">");
				// Same seven details entries, in the same order, as the first branch.
				sb.Append("<div class=\"got300 titre-som-2 maj b20\">Détails des calculs intermédiaires</div>");
				sb.Append($"<div class=\"source200 som3\"><span class=\"source500 snumber sRemSimComplet\">{compteur++}</span><span class=\"sRemSimComplet\">Calcul de l’impôt sur le revenu du dirigeant</span></div>");
				sb.Append($"<div class=\"source200 som3\"><span class=\"source500 snumber\">{compteur++}</span><span>Contrôle de l’intégration des dividendes dans l’assiette sociale</span></div>");
				sb.Append($"<div class=\"source200 som3\"><span class=\"source500 snumber\">{compteur++}</span><span>Cotisations sociales obligatoires / Statut actuel - Situation actuelle</span></div>");
				sb.Append($"<div class=\"source200 som3\"><span class=\"source500 snumber\">{compteur++}</span><span>Cotisations sociales obligatoires / Statut actuel - Situation optimisée</span></div>");
				sb.Append($"<div class=\"source200 som3\"><span class=\"source500 snumber\">{compteur++}</span><span>Cotisations sociales obligatoires / Statut comparé 1</span></div>");
				sb.Append($"<div class=\"source200 som3\"><span class=\"source500 snumber\">{compteur++}</span><span>Cotisations sociales obligatoires / Statut comparé 2</span></div>");
				sb.Append($"<div class=\"source200 som3\"><span class=\"source500 snumber\">{compteur++}</span><span>Calcul du coût entreprise</span></div>");
				sb.Append("</div>");

			}
			else if (etudeSrem.EstSimulationComplete == true)
			{
				//génération MISSION 2
				sb.Append("<div class=\"som2 mauto\">");
				// Reached only when EstSimulationComplete is true and EstAvecComparaison is
				// neither true nor false: a single unprefixed comparison block that opens with the
				// impacts entry, then six details entries, 2 + 4 + 6 = 12 in all.
				sb.Append("<div class=\"got300 titre-som-2 maj b20\">Comparaison du statut <br>actuel avec 1 ou 2 autre(s) statut(s)</div>");
				sb.Append($"<div class=\"source200 som3\"><span class=\"source500 snumber\">{compteur++}</span><span>Impacts d'un changement de statut et/ou d'une stratégie de rémunération sur les prestations sociales</span></div>");
				sb.Append($"<div class=\"source200 som3\"><span class=\"source500 snumber\">{compteur++}</span><span>Choix de statut : Salarié ou TNS ?</span></div>");
				sb.Append($"<div class=\"source200 som3\"><span class=\"source500 snumber\">{compteur++}</span><span>Calcul des revenus disponible</span></div>");
				sb.Append($"<div class=\"source200 som3\"><span class=\"source500 snumber\">{compteur++}</span><span>Comparaison des prestations sociales selon les stratégies de rémunération</span></div>");
				sb.Append("</div>");

				////génération DETAILS
				sb.Append("<div class=\"som2 mauto\">");
				sb.Append("<div class=\"got300 titre-som-2 maj b20\">Détails des calculs intermédiaires</div>");
				// Still listed here because EstSimulationComplete is true.
				sb.Append($"<div class=\"source200 som3\"><span class=\"source500 snumber sRemSimComplet\">{compteur++}</span><span class=\"sRemSimComplet\">Calcul de l’impôt sur le revenu du dirigeant</span></div>");
				sb.Append($"<div class=\"source200 som3\"><span class=\"source500 snumber\">{compteur++}</span><span>Contrôle de l’intégration des dividendes dans l’assiette sociale</span></div>");
				sb.Append($"<div class=\"source200 som3\"><span class=\"source500 snumber\">{compteur++}</span><span>Cotisations sociales obligatoires / Statut actuel - Situation actuelle</span></div>");
				// No optimised-situation contributions entry in this branch or the last one, the
				// two branches that list no analysis block.
				sb.Append($"<div class=\"source200 som3\"><span class=\"source500 snumber\">{compteur++}</span><span>Cotisations sociales obligatoires / Statut comparé 1</span></div>");
				sb.Append($"<div class=\"source200 som3\"><span class=\"source500 snumber\">{compteur++}</span><span>Cotisations sociales obligatoires / Statut comparé 2</span></div>");
				sb.Append($"<div class=\"source200 som3\"><span class=\"source500 snumber\">{compteur++}</span><span>Calcul du coût entreprise</span></div>");
				sb.Append("</div>");
			}
			else if (etudeSrem.EstSimulationComplete == false && etudeSrem.EstAvecComparaison == true)
			{
				//génération MISSION 1
				sb.Append("<div class=\"som2 mauto\">");
				// Incomplete simulation with comparison: the same three blocks and prefixes as the
				// first branch, except that the first mission carries the impacts entry and the
				// details list has no income-tax entry, so 2 + 5 + 3 + 6 = 16 numbered entries.
				sb.Append("<div class=\"got300 titre-som-2 maj b20\">Mission 1 - Analyse et optimisation <br>de la situation actuelle</div>");
				sb.Append($"<div class=\"source200 som3\"><span class=\"source500 snumber\">{compteur++}</span><span>Méthode de raisonnement</span></div>");
				sb.Append($"<div class=\"source200 som3\"><span class=\"source500 snumber\">{compteur++}</span><span>Impacts d'un changement de statut et/ou d'une stratégie de rémunération sur les prestations sociales</span></div>");
				sb.Append($"<div class=\"source200 som3\"><span class=\"source500 snumber\">{compteur++}</span><span>Analyse de votre stratégie</span></div>");
				sb.Append($"<div class=\"source200 som3\"><span class=\"source500 snumber\">{compteur++}</span><span>Évolution du revenu disponible</span></div>");
				// The benefits summary ends the first mission, as in the first branch, with the
				// comparison kept under the second mission.
				sb.Append($"<div class=\"source200 som3\"><span class=\"source500 snumber\">{compteur++}</span><span>Résumé de vos prestations sociales</span></div>");
				sb.Append("</div>");

				//génération MISSION 2
				sb.Append("<div class=\"som2 mauto\">");
				sb.Append("<div class=\"got300 titre-som-2 maj b20\">Mission 2 - Comparaison du statut <br>actuel avec 1 ou 2 autre(s) statut(s)</div>");
				sb.Append($"<div class=\"source200 som3\"><span class=\"source500 snumber\">{compteur++}</span><span>Choix de statut : Salarié ou TNS ?</span></div>");
				sb.Append($"<div class=\"source200 som3\"><span class=\"source500 snumber\">{compteur++}</span><span>Calcul des revenus disponible</span></div>");
				sb.Append($"<div class=\"source200 som3\"><span class=\"source500 snumber\">{compteur++}</span><span>Comparaison des prestations sociales selon les stratégies de rémunération</span></div>");
				sb.Append("</div>");

				//génération DETAILS
				sb.Append("<div class=\"som2 mauto\">");
				sb.Append("<div class=\"got300 titre-som-2 maj b20\">Détails des calculs intermédiaires</div>");
				// When EstSimulationComplete is false the details start at the dividend check; the
				// income-tax entry is never listed in these branches.
				sb.Append($"<div class=\"source200 som3\"><span class=\"source500 snumber\">{compteur++}</span><span>Contrôle de l’intégration des dividendes dans l’assiette sociale</span></div>");
				sb.Append($"<div class=\"source200 som3\"><span class=\"source500 snumber\">{compteur++}</span><span>Cotisations sociales obligatoires / Statut actuel - Situation actuelle</span></div>");
				sb.Append($"<div class=\"source200 som3\"><span class=\"source500 snumber\">{compteur++}</span><span>Cotisations sociales obligatoires / Statut actuel - Situation optimisée</span></div>");
				sb.Append($"<div class=\"source200 som3\"><span class=\"source500 snumber\">{compteur++}</span><span>Cotisations sociales obligatoires / Statut comparé 1</span></div>");
				sb.Append($"<div class=\"source200 som3\"><span class=\"source500 snumber\">{compteur++}</span><span>Cotisations sociales obligatoires / Statut comparé 2</span></div>");
				sb.Append($"<div class=\"source200 som3\"><span class=\"source500 snumber\">{compteur++}</span><span>Calcul du coût entreprise</span></div>");
				sb.Append("</div>");
			}
			else if (etudeSrem.EstSimulationComplete == false && etudeSrem.EstAvecComparaison == false)
			{
				//MISSION 1
				sb.Append("<div class=\"som2 mauto\">");
				// Both flags false: a single unprefixed block of six entries, the only list that
				// holds both the benefits summary and the benefits comparison.
				sb.Append("<div class=\"got300 titre-som-2 maj b20\">Analyse et optimisation <br>de la situation actuelle</div>");
				sb.Append($"<div class=\"source200 som3\"><span class=\"source500 snumber\">{compteur++}</span><span>Méthode de raisonnement</span></div>");
				sb.Append($"<div class=\"source200 som3\"><span class=\"source500 snumber\">{compteur++}</span><span>Impacts d'un changement de statut et/ou d'une stratégie de rémunération sur les prestations sociales</span></div>");
				sb.Append($"<div class=\"source200 som3\"><span class=\"source500 snumber\">{compteur++}</span><span>Analyse de votre stratégie</span></div>");
				sb.Append($"<div class=\"source200 som3\"><span class=\"source500 snumber\">{compteur++}</span><span>Évolution du revenu disponible</span></div>");
				sb.Append($"<div class=\"source200 som3\"><span class=\"source500 snumber\">{compteur++}</span><span>Résumé de vos prestations sociales</span></div>");
				sb.Append($"<div class=\"source200 som3\"><span class=\"source500 snumber\">{compteur++}</span><span>Comparaison des prestations sociales selon les stratégies de rémunération</span></div>");
				sb.Append("</div>");

				//DETAILS
				sb.Append("<div class=\"som2 mauto\">");
				// Only four details entries, 2 + 6 + 4 = 12 in all; this is the only branch
				// without either compared-status entry.
				sb.Append("<div class=\"got300 titre-som-2 maj b20\">Détails des calculs intermédiaires</div>");
				sb.Append($"<div class=\"source200 som3\"><span class=\"source500 snumber\">{compteur++}</span><span>Contrôle de l’intégration des dividendes dans l’assiette sociale</span></div>");
				sb.Append($"<div class=\"source200 som3\"><span class=\"source500 snumber\">{compteur++}</span><span>Cotisations sociales obligatoires / Statut actuel - Situation actuelle</span></div>");
				sb.Append($"<div class=\"source200 som3\"><span class=\"source500 snumber\">{compteur++}</span><span>Cotisations sociales obligatoires / Statut actuel - Situation optimisée</span></div>");
				sb.Append($"<div class=\"source200 som3\"><span class=\"source500 snumber\">{compteur++}</span><span>Calcul du coût entreprise</span></div>");
				sb.Append("</div>");
			}
			else if (etudeSrem.EstSimulationComplete == false)
			{
				//génération MISSION 2
				sb.Append("<div class=\"som2 mauto\">");
				// Reached only when EstSimulationComplete is false and EstAvecComparaison is
				// neither true nor false: the same comparison block as the third branch, followed
				// by five details entries, 2 + 4 + 5 = 11, the shortest table any branch produces.
				sb.Append("<div class=\"got300 titre-som-2 maj b20\">Comparaison du statut <br>actuel avec 1 ou 2 autre(s) statut(s)</div>");
				sb.Append($"<div class=\"source200 som3\"><span class=\"source500 snumber\">{compteur++}</span><span>Impacts d'un changement de statut et/ou d'une stratégie de rémunération sur les prestations sociales</span></div>");
				sb.Append($"<div class=\"source200 som3\"><span class=\"source500 snumber\">{compteur++}</span><span>Choix de statut : Salarié ou TNS ?</span></div>");
				sb.Append($"<div class=\"source200 som3\"><span class=\"source500 snumber\">{compteur++}</span><span>Calcul des revenus disponible</span></div>");
				sb.Append($"<div class=\"source200 som3\"><span class=\"source500 snumber\">{compteur++}</span><span>Comparaison des prestations sociales selon les stratégies de rémunération</span></div>");
				sb.Append("</div>");

				//génération DETAILS
				sb.Append("<div class=\"som2 mauto\">");
				sb.Append("<div class=\"got300 titre-som-2 maj b20\">Détails des calculs intermédiaires</div>");
				sb.Append($"<div class=\"source200 som3\"><span class=\"source500 snumber\">{compteur++}</span><span>Contrôle de l’intégration des dividendes dans l’assiette sociale</span></div>");
				sb.Append($"<div class=\"source200 som3\"><span class=\"source500 snumber\">{compteur++}</span><span>Cotisations sociales obligatoires / Statut actuel - Situation actuelle</span></div>");
				sb.Append($"<div class=\"source200 som3\"><span class=\"source500 snumber\">{compteur++}</span><span>Cotisations sociales obligatoires / Statut comparé 1</span></div>");
				sb.Append($"<div class=\"source200 som3\"><span class=\"source500 snumber\">{compteur++}</span><span>Cotisations sociales obligatoires / Statut comparé 2</span></div>");
				sb.Append($"<div class=\"source200 som3\"><span class=\"source500 snumber\">{compteur++}</span><span>Calcul du coût entreprise</span></div>");
				sb.Append("</div>");
			}

			// The conclusion group is appended after whichever branch ran, or straight after the
			// introduction when none did; its heading has no numbered entries beneath it.
			sb.Append("<div class=\"som2 mauto\">");
			sb.Append("<div class=\"got300 titre-som-2 maj\" > Conclusion</div>");
			sb.Append("</div>");

			// The result is a run of sibling divs with no enclosing element.
			return sb.ToString();
		}
	}
}
