/*
 * Builds the Entity Framework Core model for the advisory database in a single OnModelCreating
 * override. Each modelBuilder.Entity block sets a table's key and says which key values are
 * generated on insert. Blocks also give column names and declared types, and define the
 * one-to-many links with their constraint names. EF Core runs this override once, when it first
 * needs the model for this context type, and caches the result for later context instances. The
 * blocks can come in any order because EF resolves keys and links only after the method returns;
 * AdresseClient, for example, points at Villes before the Villes key is declared further down.
 */
using Welvovo.Model.DocumentModels;
using Microsoft.EntityFrameworkCore;
using Microsoft.EntityFrameworkCore.Metadata;

namespace Welvovo.Model.Entity
{
    public partial class BaseWelvovoContext : DbContext
    {
        /// <summary>
        /// Anything not set here falls back to EF Core conventions, so properties and links that
        /// are left out keep their default table, column and key names.
        /// </summary>
        protected override void OnModelCreating(ModelBuilder modelBuilder)
        {
            // Client address, with two many-to-one links: many addresses can point at one town and
            // at one client.
            modelBuilder.Entity<AdresseClient>(entity =>
            {
                // Id is filled in when the row is inserted. A new address left with the default Id
                // gets its number at save time, and the entity carries that number afterwards.
                entity.Property(e => e.Id).ValueGeneratedOnAdd();

                // The declared type is passed to the schema as written, with no length, so this
                // mapping puts no size limit on the field.
                entity.Property(e => e.Champ1).HasColumnType("varchar");

                // CodeInseeVille holds the town's key. The principal side is Villes, whose key is
                // CodeInsee (set in the Villes block below), so the two values must match for the
                // address to reach its town. The town's AdresseClient collection lists every
                // address pointing at it.
                entity.HasOne(d => d.Ville)
                    .WithMany(p => p.AdresseClient)
                    .HasForeignKey(d => d.CodeInseeVille)
                    .HasConstraintName("ForeignKey_AdresseClient_Ville");

                // ClientId links the address to its client, and the client's AdresseClient
                // collection is the other side, so one client can have many addresses.
                entity.HasOne(d => d.Client)
                    .WithMany(p => p.AdresseClient)
                    .HasForeignKey(d => d.ClientId)
                    .HasConstraintName("ForeignKey_AdresseClient_Client");
            });

            // Document-tree items get an Id key generated on insert. ItemsUser rows below refer to
            // this key through IdItemTreeView.
            modelBuilder.Entity<ItemTreeViewGenerationDocument>(entity =>
            {
                entity.Property(e => e.Id).ValueGeneratedOnAdd();
                entity.HasKey(obj => obj.Id);
            });

            // The three-part key lets the same user and item appear once per IdHypothese. For
            // example, (user 4, item 12, "H1") and (4, 12, "H2") are two rows, while a second (4,
            // 12, "H1") is a duplicate key. All three parts are key columns, so none may be null.
            // Only IdUser and IdItemTreeView get links here; IdHypothese does not.
            modelBuilder.Entity<ItemsUser>(entity =>
            {
                // Primary Key
                entity.HasKey(obj => new
                {
                    obj.IdUser,
                    obj.IdItemTreeView,
                    obj.IdHypothese
                });

                // User
                {
                    // IdUser is both part of the key and the link to the user, and the user's
                    // ItemsUser collection gathers these rows.
                    entity.HasOne(e => e.IdUserNavigation)
                    .WithMany(p => p.ItemsUser)
                    .HasForeignKey(d => d.IdUser)
                    .HasConstraintName("ForeignKey_ItemsUser_User");
                }

                // ItemTreeViewGenerationDocument
                {
                    // IdItemTreeView points at ItemTreeViewGenerationDocument.Id, so a tree item's
                    // ItemsUser collection lists each user-and-hypothesis row that refers to it.
                    entity.HasOne(e => e.IdItemTreeViewNavigation)
                    .WithMany(p => p.ItemsUser)
                    .HasForeignKey(d => d.IdItemTreeView)
                    .HasConstraintName("ForeignKey_ItemsUser_ItemTreeViewGenerationDocument");
                }
            });
            // Question category with an Id generated on insert. IdParent is given as the foreign
            // key to the parent reached through IdParentNavigation, whose CategorieQuestions
            // collection is the inverse.
            modelBuilder.Entity<CategorieQuestion>(entity =>
            {
                entity.Property(e => e.Id).ValueGeneratedOnAdd();
                entity.HasOne(d => d.IdParentNavigation)
                    .WithMany(p => p.CategorieQuestions)
                    .HasForeignKey("IdParent")
                    .HasConstraintName("ForeignKey_CategorieQuestion_CategorieQuestion");
            });

            // Validation condition attached to a question. CodeQuestion holds the question's Code,
            // which is the caller-supplied key set in the Question block below.
            modelBuilder.Entity<ConditionValidationQuestion>(entity =>
            {
                entity.Property(e => e.Id).ValueGeneratedOnAdd();

                entity.HasOne(d => d.CodeQuestionNavigation)
                    .WithMany(p => p.ConditionValidationQuestion)
                    .HasForeignKey(d => d.CodeQuestion)
                    .HasConstraintName("ForeignKey_ConditionValidationQuestion_Question");
            });

            // Screen entry that ties a screen code to a category, a validation condition and a
            // question.
            modelBuilder.Entity<EcranQuestions>(entity =>
            {
                // Code is the key. It is generated on insert even though it is not named Id,
                // because the next call asks for that.
                entity.HasKey(e => e.Code);

                entity.Property(e => e.Code).ValueGeneratedOnAdd();

                // CodeEcran becomes a NOT NULL column, so the database refuses a row saved without
                // it.
                entity.Property(e => e.CodeEcran).IsRequired();

                // CodeCategorie is the foreign key behind CodeCategorieNavigation, and the
                // category's EcranQuestions collection is the inverse.
                entity.HasOne(d => d.CodeCategorieNavigation)
                    .WithMany(p => p.EcranQuestions)
                    .HasForeignKey(d => d.CodeCategorie)
                    .HasConstraintName("ForeignKey_EcranQuestions_SousCategorieQuestion");

                entity.HasOne(d => d.CodeCategorieNavigation)
                    .WithMany(p => p.EcranQuestions)
                    .HasForeignKey(d => d.CodeCategorie)
                    .HasConstraintName("ForeignKey_EcranQuestions_CategorieQuestion");

                // CodeConditionValidation refers to a ConditionValidationQuestion row, and that
                // condition's EcranQuestions collection lists the screen entries that use it.
                entity.HasOne(d => d.CodeConditionValidationNavigation)
                    .WithMany(p => p.EcranQuestions)
                    .HasForeignKey(d => d.CodeConditionValidation)
                    .HasConstraintName("ForeignKey_EcranQuestions_ConditionValidationQuestion");

                // CodeQuestion refers to Question.Code, so a question used on several screens
                // lists all of those entries in its EcranQuestions collection.
                entity.HasOne(d => d.CodeQuestionNavigation)
                    .WithMany(p => p.EcranQuestions)
                    .HasForeignKey(d => d.CodeQuestion)
                    .HasConstraintName("ForeignKey_EcranQuestions_Question");
            });
            // Software entry owned by a user. Its Id key is generated on insert, and IdUtilisateur
            // links it to the user whose Logiciel collection holds it.
            modelBuilder.Entity<Logiciel>(entity =>
            {
                entity.HasKey(log => log.Id);
                entity.Property(log => log.Id).ValueGeneratedOnAdd();
                entity.HasOne(log => log.IdUtilisateurNavigation)
                    .WithMany(user => user.Logiciel)
                    .HasForeignKey(d => d.IdUtilisateur)
                    .HasConstraintName("ForeignKey_Logiciel_Utilisateur");
            });
            // Question is keyed by Code, which is never generated, so every new question must
            // carry its own code. Adding two questions with the same code to one context fails,
            // because the change tracker cannot hold two entities with one key.
            modelBuilder.Entity<Question>(entity =>
            {
                entity.HasKey(e => e.Code);

                entity.Property(e => e.Code).ValueGeneratedNever();
            });

            // Search-table header: one row per search code, carrying a label, up to ten reference
            // labels and their types.
            modelBuilder.Entity<RechercheEntete>(entity =>
            {
                // ReCode is the key and is not generated (see the property settings below), so
                // callers supply it.
                entity.HasKey(e => e.ReCode);

                // A unique index with a fixed name is also declared on the key column. Its name
                // appears in the schema as given.
                entity.HasIndex(e => e.ReCode)
                    .HasName("RechercheEntete_UQ__RechercheEntete__11158940")
                    .IsUnique();

                // Each property is mapped to an RE_-prefixed column name. The declared type
                // strings go into the schema exactly as written, spaces included.
                entity.Property(e => e.ReCode)
                    .HasColumnName("RE_Code")
                    .HasColumnType("varchar ( 50 )")
                    .ValueGeneratedNever();

                entity.Property(e => e.ReLibelle)
                    .HasColumnName("RE_Libelle")
                    .HasColumnType("varchar ( 150 )");

                // The ten reference labels are each declared varchar ( 50 ). They are listed 1,
                // 10, 2 … 9 in text order, and that order has no effect on the table.
                entity.Property(e => e.ReRef1)
                    .HasColumnName("RE_ref1")
                    .HasColumnType("varchar ( 50 )");

                entity.Property(e => e.ReRef10)
                    .HasColumnName("RE_ref10")
                    .HasColumnType("varchar ( 50 )");

                entity.Property(e => e.ReRef2)
                    .HasColumnName("RE_ref2")
                    .HasColumnType("varchar ( 50 )");

                entity.Property(e => e.ReRef3)
                    .HasColumnName("RE_ref3")
                    .HasColumnType("varchar ( 50 )");

                entity.Property(e => e.ReRef4)
                    .HasColumnName("RE_ref4")
                    .HasColumnType("varchar ( 50 )");

                entity.Property(e => e.ReRef5)
                    .HasColumnName("RE_ref5")
                    .HasColumnType("varchar ( 50 )");

                entity.Property(e => e.ReRef6)
                    .HasColumnName("RE_ref6")
                    .HasColumnType("varchar ( 50 )");

                entity.Property(e => e.ReRef7)
                    .HasColumnName("RE_ref7")
                    .HasColumnType("varchar ( 50 )");

                entity.Property(e => e.ReRef8)
                    .HasColumnName("RE_ref8")
                    .HasColumnType("varchar ( 50 )");

                entity.Property(e => e.ReRef9)
                    .HasColumnName("RE_ref9")
                    .HasColumnType("varchar ( 50 )");

                // The value type and the type columns get only a column name, so their store type
                // follows from each property's CLR type under the provider's conventions.
                entity.Property(e => e.ReTypeValeur).HasColumnName("RE_typeValeur");

                entity.Property(e => e.ReTyperef1).HasColumnName("RE_typeref1");

                entity.Property(e => e.ReTyperef10).HasColumnName("RE_typeref10");

                entity.Property(e => e.ReTyperef2).HasColumnName("RE_typeref2");

                entity.Property(e => e.ReTyperef3).HasColumnName("RE_typeref3");

                entity.Property(e => e.ReTyperef4).HasColumnName("RE_typeref4");

                entity.Property(e => e.ReTyperef5).HasColumnName("RE_typeref5");

                entity.Property(e => e.ReTyperef6).HasColumnName("RE_typeref6");

                entity.Property(e => e.ReTyperef7).HasColumnName("RE_typeref7");

                entity.Property(e => e.ReTyperef8).HasColumnName("RE_typeref8");

                entity.Property(e => e.ReTyperef9).HasColumnName("RE_typeref9");
            });

            // Search-table values: each row is one combination of up to ten values under a search
            // code, together with a label and a result value.
            modelBuilder.Entity<RechercheValeurs>(entity =>
            {
                // The key spans the code and all ten values, so two rows are distinct only if at
                // least one of these eleven columns differs. For example, ("T", "1", "A", …) and
                // ("T", "2", "A", …) are separate rows, while a copy that changes only RvLibelle
                // or RvValeur is a duplicate key. Key parts cannot be null in EF Core, so every
                // one of the ten value columns needs a value in each row.
                entity.HasKey(e => new
                {
                    e.RvCode,
                    e.RvValeur1,
                    e.RvValeur2,
                    e.RvValeur3,
                    e.RvValeur4,
                    e.RvValeur5,
                    e.RvValeur6,
                    e.RvValeur7,
                    e.RvValeur8,
                    e.RvValeur9,
                    e.RvValeur10
                });

                entity.Property(e => e.RvCode)
                    .HasColumnName("RV_Code")
                    .HasColumnType("varchar ( 50 )");

                // Each of the ten value columns is declared varchar ( 10 ), narrower than the 50
                // given to the code and to the result value.
                entity.Property(e => e.RvValeur1)
                    .HasColumnName("RV_Valeur1")
                    .HasColumnType("varchar ( 10 )");

                entity.Property(e => e.RvValeur2)
                    .HasColumnName("RV_Valeur2")
                    .HasColumnType("varchar ( 10 )");

                entity.Property(e => e.RvValeur3)
                    .HasColumnName("RV_Valeur3")
                    .HasColumnType("varchar ( 10 )");

                entity.Property(e => e.RvValeur4)
                    .HasColumnName("RV_Valeur4")
                    .HasColumnType("varchar ( 10 )");

                entity.Property(e => e.RvValeur5)
                    .HasColumnName("RV_Valeur5")
                    .HasColumnType("varchar ( 10 )");

                entity.Property(e => e.RvValeur6)
                    .HasColumnName("RV_Valeur6")
                    .HasColumnType("varchar ( 10 )");

                entity.Property(e => e.RvValeur7)
                    .HasColumnName("RV_Valeur7")
                    .HasColumnType("varchar ( 10 )");

                entity.Property(e => e.RvValeur8)
                    .HasColumnName("RV_Valeur8")
                    .HasColumnType("varchar ( 10 )");

                entity.Property(e => e.RvValeur9)
                    .HasColumnName("RV_Valeur9")
                    .HasColumnType("varchar ( 10 )");

                entity.Property(e => e.RvValeur10)
                    .HasColumnName("RV_Valeur10")
                    .HasColumnType("varchar ( 10 )");

                // The label gets the widest declared type here, 150, the same as the header's
                // RE_Libelle.
                entity.Property(e => e.RvLibelle)
                    .HasColumnName("RV_Libelle")
                    .HasColumnType("varchar ( 150 )");

                entity.Property(e => e.RvValeur)
                    .HasColumnName("RV_Valeur")
                    .HasColumnType("varchar ( 50 )");
            });
            // Regime and RelationClient keep conventional names and links; the only setting for
            // each is that Id is generated on insert.
            modelBuilder.Entity<Regime>(entity =>
            {
                entity.Property(e => e.Id).ValueGeneratedOnAdd();
            });
            modelBuilder.Entity<RelationClient>(entity =>
            {
                entity.Property(e => e.Id).ValueGeneratedOnAdd();
            });

            // Answer keyed by a caller-supplied Code, set up the same way as Question.
            modelBuilder.Entity<Reponse>(entity =>
            {
                entity.HasKey(e => e.Code);

                entity.Property(e => e.Code).ValueGeneratedNever();

                // QuestionCode holds the owning question's Code, and the question's Reponse
                // collection lists its answers.
                entity.HasOne(d => d.QuestionNavigation)
                    .WithMany(p => p.Reponse)
                    .HasForeignKey(d => d.QuestionCode)
                    .HasConstraintName("FK_Reponse_Question");
            });
            // Answer set for one simulation hypothesis: each row holds fifteen answer codes and
            // fifteen calculated fields.
            modelBuilder.Entity<ReponseHypothese>(entity =>
            {
                entity.HasKey(e => e.Code);

                // Code maps to column RH_Code, declared varchar with a maximum of 50 characters.
                entity.Property(e => e.Code)
                    .HasColumnName("RH_Code")
                    .HasColumnType("varchar")
                    .HasMaxLength(50);

                // These calls only register CalculChamp1 to CalculChamp15 as mapped properties, so
                // they keep default column names, unlike the RH_ names given to the other columns.
                entity.Property(e => e.CalculChamp1);
                entity.Property(e => e.CalculChamp2);
                entity.Property(e => e.CalculChamp3);
                entity.Property(e => e.CalculChamp4);
                entity.Property(e => e.CalculChamp5);
                entity.Property(e => e.CalculChamp6);
                entity.Property(e => e.CalculChamp7);
                entity.Property(e => e.CalculChamp8);
                entity.Property(e => e.CalculChamp9);
                entity.Property(e => e.CalculChamp10);
                entity.Property(e => e.CalculChamp11);
                entity.Property(e => e.CalculChamp12);
                entity.Property(e => e.CalculChamp13);
                entity.Property(e => e.CalculChamp14);
                entity.Property(e => e.CalculChamp15);

                // CodeHypothese is renamed but stays a plain column; no link to ResultatHypothese
                // or any other table is configured in this block.
                entity.Property(e => e.CodeHypothese).HasColumnName("RH_codeHypothese");

                // CodeReponse and CodeReponse1 to CodeReponse15 each map to the RH_codeReponse
                // column with the same suffix. The 1, 10 … 9 listing order follows text sorting
                // and has no effect.
                entity.Property(e => e.CodeReponse).HasColumnName("RH_codeReponse");

                entity.Property(e => e.CodeReponse1).HasColumnName("RH_codeReponse1");

                entity.Property(e => e.CodeReponse10).HasColumnName("RH_codeReponse10");

                entity.Property(e => e.CodeReponse11).HasColumnName("RH_codeReponse11");

                entity.Property(e => e.CodeReponse12).HasColumnName("RH_codeReponse12");

                entity.Property(e => e.CodeReponse13).HasColumnName("RH_codeReponse13");

                entity.Property(e => e.CodeReponse14).HasColumnName("RH_codeReponse14");

                entity.Property(e => e.CodeReponse15).HasColumnName("RH_codeReponse15");

                entity.Property(e => e.CodeReponse2).HasColumnName("RH_codeReponse2");

                entity.Property(e => e.CodeReponse3).HasColumnName("RH_codeReponse3");

                entity.Property(e => e.CodeReponse4).HasColumnName("RH_codeReponse4");

                entity.Property(e => e.CodeReponse5).HasColumnName("RH_codeReponse5");

                entity.Property(e => e.CodeReponse6).HasColumnName("RH_codeReponse6");

                entity.Property(e => e.CodeReponse7).HasColumnName("RH_codeReponse7");

                entity.Property(e => e.CodeReponse8).HasColumnName("RH_codeReponse8");

                entity.Property(e => e.CodeReponse9).HasColumnName("RH_codeReponse9");
            });

            // Result of one hypothesis, keyed by CodeHypothese, so there is at most one result row
            // per hypothesis code.
            modelBuilder.Entity<ResultatHypothese>(entity =>
            {
                entity.HasKey(e => e.CodeHypothese);

                // The key column is RE_codeHypothese, declared varchar with a maximum of 50.
                entity.Property(e => e.CodeHypothese)
                    .HasColumnName("RE_codeHypothese")
                    .HasColumnType("varchar")
                    .HasMaxLength(50);

                // Every other column gets an RE_ name and a maximum length of 45. The same limit
                // applies alike to result fields, answer codes, child counts and the total.
                entity.Property(e => e.Champ1)
                    .HasColumnName("RE_champ1")
                    .HasMaxLength(45);

                entity.Property(e => e.Champ10)
                    .HasColumnName("RE_champ10")
                    .HasMaxLength(45);

                entity.Property(e => e.Champ11)
                    .HasColumnName("RE_champ11")
                    .HasMaxLength(45);

                entity.Property(e => e.Champ12)
                    .HasColumnName("RE_champ12")
                    .HasMaxLength(45);

                entity.Property(e => e.Champ13)
                    .HasColumnName("RE_champ13")
                    .HasMaxLength(45);

                entity.Property(e => e.Champ14)
                    .HasColumnName("RE_champ14")
                    .HasMaxLength(45);

                entity.Property(e => e.Champ15)
                    .HasColumnName("RE_champ15")
                    .HasMaxLength(45);

                entity.Property(e => e.Champ2)
                    .HasColumnName("RE_champ2")
                    .HasMaxLength(45);

                entity.Property(e => e.Champ3)
                    .HasColumnName("RE_champ3")
                    .HasMaxLength(45);

                entity.Property(e => e.Champ4)
                    .HasColumnName("RE_champ4")
                    .HasMaxLength(45);

                entity.Property(e => e.Champ5)
                    .HasColumnName("RE_champ5")
                    .HasMaxLength(45);

                entity.Property(e => e.Champ6)
                    .HasColumnName("RE_champ6")
                    .HasMaxLength(45);

                entity.Property(e => e.Champ7)
                    .HasColumnName("RE_champ7")
                    .HasMaxLength(45);

                entity.Property(e => e.Champ8)
                    .HasColumnName("RE_champ8")
                    .HasMaxLength(45);

                entity.Property(e => e.Champ9)
                    .HasColumnName("RE_champ9")
                    .HasMaxLength(45);

                entity.Property(e => e.CodeReponse1)
                    .HasColumnName("RE_codeReponse1")
                    .HasMaxLength(45);

                entity.Property(e => e.CodeReponse10)
                    .HasColumnName("RE_codeReponse10")
                    .HasMaxLength(45);

                entity.Property(e => e.CodeReponse11)
                    .HasColumnName("RE_codeReponse11")
                    .HasMaxLength(45);

                entity.Property(e => e.CodeReponse12)
                    .HasColumnName("RE_codeReponse12")
                    .HasMaxLength(45);

                entity.Property(e => e.CodeReponse13)
                    .HasColumnName("RE_codeReponse13")
                    .HasMaxLength(45);

                entity.Property(e => e.CodeReponse14)
                    .HasColumnName("RE_codeReponse14")
                    .HasMaxLength(45);

                entity.Property(e => e.CodeReponse15)
                    .HasColumnName("RE_codeReponse15")
                    .HasMaxLength(45);

                entity.Property(e => e.CodeReponse2)
                    .HasColumnName("RE_codeReponse2")
                    .HasMaxLength(45);

                entity.Property(e => e.CodeReponse3)
                    .HasColumnName("RE_codeReponse3")
                    .HasMaxLength(45);

                entity.Property(e => e.CodeReponse4)
                    .HasColumnName("RE_codeReponse4")
                    .HasMaxLength(45);

                entity.Property(e => e.CodeReponse5)
                    .HasColumnName("RE_codeReponse5")
                    .HasMaxLength(45);

                entity.Property(e => e.CodeReponse6)
                    .HasColumnName("RE_codeReponse6")
                    .HasMaxLength(45);

                entity.Property(e => e.CodeReponse7)
                    .HasColumnName("RE_codeReponse7")
                    .HasMaxLength(45);

                entity.Property(e => e.CodeReponse8)
                    .HasColumnName("RE_codeReponse8")
                    .HasMaxLength(45);

                entity.Property(e => e.CodeReponse9)
                    .HasColumnName("RE_codeReponse9")
                    .HasMaxLength(45);

                // The age-band counts overlap (4a10 alongside 4a5 and 6a10), and each is stored as
                // its own column; none is derived from another by this mapping.
                entity.Property(e => e.NbEnfants)
                    .HasColumnName("RE_nbEnfants")
                    .HasMaxLength(45);

                entity.Property(e => e.NbEnfants0a1)
                    .HasColumnName("RE_nbEnfants0a1")
                    .HasMaxLength(45);

                entity.Property(e => e.NbEnfants11a15)
                    .HasColumnName("RE_nbEnfants11a15")
                    .HasMaxLength(45);

                entity.Property(e => e.NbEnfants16a18)
                    .HasColumnName("RE_nbEnfants16a18")
                    .HasMaxLength(45);

                entity.Property(e => e.NbEnfants19a20)
                    .HasColumnName("RE_nbEnfants19a20")
                    .HasMaxLength(45);

                entity.Property(e => e.NbEnfants2a3)
                    .HasColumnName("RE_nbEnfants2a3")
                    .HasMaxLength(45);

                entity.Property(e => e.NbEnfants4a10)
                    .HasColumnName("RE_nbEnfants4a10")
                    .HasMaxLength(45);

                entity.Property(e => e.NbEnfants4a5)
                    .HasColumnName("RE_nbEnfants4a5")
                    .HasMaxLength(45);

                entity.Property(e => e.NbEnfants6a10)
                    .HasColumnName("RE_nbEnfants6a10")
                    .HasMaxLength(45);

                entity.Property(e => e.Total)
                    .HasColumnName("RE_total")
                    .HasMaxLength(45);
            });

            // Answer-list type keyed by Code, which callers supply because it is never generated.
            // Libelle is declared varchar without a length.
            modelBuilder.Entity<TypeReponseListes>(entity =>
            {
                entity.HasKey(e => e.Code);

                entity.Property(e => e.Code).ValueGeneratedNever();

                entity.Property(e => e.Libelle).HasColumnType("varchar");
            });
            // Town table: CodeInsee is the key, and the primary-key constraint is named PK_Ville.
            // AdresseClient.CodeInseeVille refers to this key.
            modelBuilder.Entity<Villes>()
               .HasKey(e => e.CodeInsee)
               .HasName("PK_Ville");

            // Questionnaire, QuestionQuestionnaire, Choice and QuestionChoice each get an Id
            // generated on insert; their relationships come from conventions only.
            modelBuilder.Entity<Questionnaire>(entity =>
            {
                entity.Property(e => e.Id).ValueGeneratedOnAdd();
            });
            modelBuilder.Entity<QuestionQuestionnaire>(entity =>
            {
                entity.Property(e => e.Id).ValueGeneratedOnAdd();
            });
            modelBuilder.Entity<Choice>(entity =>
            {
                entity.Property(e => e.Id).ValueGeneratedOnAdd();
            });
            modelBuilder.Entity<QuestionChoice>(entity =>
            {
                entity.Property(e => e.Id).ValueGeneratedOnAdd();
            });
            
            // Legal form keyed by Code in column FJ_code, with three links that point back into
            // the same table.
            modelBuilder.Entity<FormeJuridique>(entity =>
            {
                entity.HasKey(e => e.Code);

                entity.Property(e => e.Code)
                    .HasColumnName("FJ_code")
                    .HasColumnType("varchar");

                // Fj_commun is given only its FJ_commun column name, so its type follows
                // conventions.
                entity.Property(e => e.Fj_commun).HasColumnName("FJ_commun");

                // CodeFj_Rc names another legal form: if form A stores B's code there, A appears
                // in B's InverseFJ_RCNavigation. Each of the three self-links has its own
                // navigation pair, which is what lets EF tell the three relationships apart.
                entity.HasOne(d => d.FJ_RCNavigation)
                    .WithMany(p => p.InverseFJ_RCNavigation)
                    .HasForeignKey(d => d.CodeFj_Rc)
                    .HasConstraintName("FK_FormeJuridique_FormeJuridique");

                // CodeFj_Tns1 and CodeFj_Tns2 work the same way as CodeFj_Rc, with constraint
                // names ending in 1 and 2 and their own inverse collections.
                entity.HasOne(d => d.FJ_TNS1Navigation)
                    .WithMany(p => p.InverseFJ_TNS1Navigation)
                    .HasForeignKey(d => d.CodeFj_Tns1)
                    .HasConstraintName("FK_FormeJuridique_FormeJuridique1");

                entity.HasOne(d => d.FJ_TNS2Navigation)
                    .WithMany(p => p.InverseFJ_TNS2Navigation)
                    .HasForeignKey(d => d.CodeFj_Tns2)
                    .HasConstraintName("FK_FormeJuridique_FormeJuridique2");
            });
            // Link table between legal forms and answer-list types. The pair is the key, so each
            // form lists each type at most once, and neither part may be null.
            modelBuilder.Entity<FormeJuridiqueTypeReponsesList>(entity =>
            {
                entity.HasKey(e => new {e.CodeFormeJuridique, e.CodeTypeReponseListe});

                // The first key part is declared varchar, like FJ_code, and the second is declared
                // int.
                entity.Property(e => e.CodeFormeJuridique).HasColumnType("varchar");

                entity.Property(e => e.CodeTypeReponseListe).HasColumnType("int");
            });
            // Specificity with an Id generated on insert and a named, non-unique index on
            // CodeFormeJuridique. No link is configured in this block, so several specificities
            // may share one legal-form code.
            modelBuilder.Entity<Specificite>(entity =>
            {
                entity.HasIndex(e => e.CodeFormeJuridique)
                    .HasName("FK_Specificite_FormeJuridique_idx");

                entity.Property(e => e.Id).ValueGeneratedOnAdd();

                entity.Property(e => e.Code).HasColumnType("varchar");

                entity.Property(e => e.CodeFormeJuridique).HasColumnType("varchar");

                entity.Property(e => e.Libelle).HasColumnType("varchar");
            });
            // Join between specificities and legal forms, keyed by Code in column SPE_Code, so
            // each row has its own code rather than a pair key.
            modelBuilder.Entity<SpecificitesParFormeJuridique>(entity =>
            {
                entity.HasKey(e => e.Code);

                entity.Property(e => e.Code)
                    .HasColumnName("SPE_Code")
                    .HasColumnType("varchar");

                // CodeSpecificite refers to the specificity, and that specificity's
                // SpecificitesParFormeJuridique collection lists its rows across legal forms.
                entity.HasOne(d => d.CodeSpecificiteNavigation)
                    .WithMany(p => p.SpecificitesParFormeJuridique)
                    .HasForeignKey(d => d.CodeSpecificite)
                    .HasConstraintName("FK_SpecificitesParFormeJuridique_Specificite");

                // FormeJuridiqueFJ_CODE holds a legal form's Code (the FJ_code key above), so each
                // legal form's SpecificitesParFormeJuridique collection lists its specificities.
                entity.HasOne(d => d.FormeJuridiqueFJ_CODENavigation)
                    .WithMany(p => p.SpecificitesParFormeJuridique)
                    .HasForeignKey(d => d.FormeJuridiqueFJ_CODE)
                    .HasConstraintName("FK_SpecificitesParFormeJuridique_FormeJuridique");
            });
            // OptionSimulationEtude through PointRevenuDisponible: each block only makes Id
            // generated on insert and leaves table names, keys and links to conventions.
            modelBuilder.Entity<OptionSimulationEtude>(entity =>
            {
                entity.Property(e => e.Id).ValueGeneratedOnAdd();
            });
            modelBuilder.Entity<ValeurLigne>(entity =>
            {
                entity.Property(e => e.Id).ValueGeneratedOnAdd();
            });
            modelBuilder.Entity<ElementLigne>(entity =>
            {
                entity.Property(e => e.Id).ValueGeneratedOnAdd();
            });
            modelBuilder.Entity<TableauRapport>(entity =>
            {
                entity.Property(e => e.Id).ValueGeneratedOnAdd();
            });
            modelBuilder.Entity<StepItemCoche>(entity =>
            {
                entity.Property(e => e.Id).ValueGeneratedOnAdd();
            });
            modelBuilder.Entity<PointOptimum>(entity =>
            {
                entity.Property(e => e.Id).ValueGeneratedOnAdd();
            });
            modelBuilder.Entity<PointRevenuDisponible>(entity =>
            {
                // This is the last configured entity. Once the method returns, EF builds the model
                // and checks that every link above points at a defined key.
                entity.Property(e => e.Id).ValueGeneratedOnAdd();
            });
        }
    }
}
