/*
 * Extends a study with four situations: current, optimised, compared, and compared-optimised. None
 * of them is mapped to the database, and each starts as an empty Situation.
 * ConvertiEtudeEnEtudeSREM builds a new EtudeSrem from a plain Etude. It copies the stored fields,
 * then places each hypothesis into the situation matching its type.
 */
using System.ComponentModel.DataAnnotations.Schema;
using System.Linq;
using Welvovo.Model.Entity;
using static Welvovo.Model.Entity.ResultatStatutRem;

namespace Welvovo.Model.STATUTREM
{
	public class EtudeSrem : Etude
    {
	    [NotMapped]
	    public Situation SituationActuelle { get; set; } = new Situation();

	    [NotMapped]
	    public Situation SituationOptimisee { get; set; } = new Situation();

	    [NotMapped]
	    public Situation SituationComparee { get; set; } = new Situation();

	    [NotMapped]
	    public Situation SituationCompareeOptimisee { get; set; } = new Situation();

	    private bool? _EstAvecComparaison;

		/// <summary>
		/// The setter always raises PropertyChanged, even when the value is unchanged.
		/// </summary>
		[NotMapped]
	    public bool? EstAvecComparaison
	    {
		    get => _EstAvecComparaison;
		    set
		    {
			    _EstAvecComparaison = value;
			    NotifyPropertyChanged(nameof(EstAvecComparaison));
		    }
	    }

	    /// <summary>
	    /// Works only on its argument and ignores the instance it is called on; a null study gives
	    /// null. Collections and navigation objects are copied by reference, so both objects share
	    /// them.
	    /// </summary>
	    public EtudeSrem ConvertiEtudeEnEtudeSREM(Entity.Etude etude)
        {
	        EtudeSrem etudeSREM = null;
	        if (etude != null)
	        {
		        etudeSREM = new EtudeSrem
		        {
			        Id = etude.Id,
			        Mission = etude.Mission,
			        MissionId = etude.MissionId,
			        Reponses = etude.Reponses,
			        Libelle = etude.Libelle,
			        IdClient = etude.IdClient,
			        IdClientNavigation = etude.IdClientNavigation,
			        IdUtilisateur = etude.IdUtilisateur,
			        IdUtilisateurModification = etude.IdUtilisateurModification,
			        IdUtilisateurModificationNavigation = etude.IdUtilisateurModificationNavigation,
			        IdUtilisateurNavigation = etude.IdUtilisateurNavigation,
			        DateModification = etude.DateModification,
			        EstBrancheMSA = etude.EstBrancheMSA,
			        EstSimulationComplete = etude.EstSimulationComplete,
			        MontantEnveloppeInconnu = etude.MontantEnveloppeInconnu,
			        MontantEnveloppeConnu = etude.MontantEnveloppeConnu,
			        ContrainteRemuneration = etude.ContrainteRemuneration,
			        RemunerationLibre = etude.RemunerationLibre,
			        DernierEcransSauvegarder = etude.DernierEcransSauvegarder,
			        TableauRapports = etude.TableauRapports,
			        MontantPass = etude.MontantPass,
			        Hypothese = etude.Hypothese
		        };
		        // Hypotheses are visited in ascending Id order, and each match replaces the
		        // situation. If two ACTUELLE hypotheses have Ids 4 and 7, SituationActuelle ends
		        // up holding 7. Other type values leave their default Situation.
		        foreach (var hypo in etude.Hypothese.OrderBy(p => p.Id).ToList())
		        {
			        switch (hypo.TypeSituation)
			        {
				        case ETypesSituation.ACTUELLE:
					        etudeSREM.SituationActuelle = new Situation
					        {
						        HypotheseEnCours = hypo
					        };
					        break;
				        case ETypesSituation.OPTIMISEE:
					        etudeSREM.SituationOptimisee = new Situation
					        {
						        HypotheseEnCours = hypo
					        };
					        break;
				        case ETypesSituation.COMPAREE:
					        // Only a COMPAREE hypothesis sets the flag; with none,
					        // EstAvecComparaison stays null even if a COMPAREEOPTIMISEE one
					        // exists.
					        etudeSREM.EstAvecComparaison = true;
					        etudeSREM.SituationComparee = new Situation
					        {
						        HypotheseEnCours = hypo
					        };
					        break;
				        case ETypesSituation.COMPAREEOPTIMISEE:
					        etudeSREM.SituationCompareeOptimisee = new Situation
					        {
						        HypotheseEnCours = hypo
					        };
					        break;
			        }
		        }
	        }

	        return etudeSREM;
        }
    }
}
