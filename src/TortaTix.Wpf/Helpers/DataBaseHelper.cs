using Welvovo.Model.Entity;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data.Common;
using System.Globalization;
using System.Linq;
using Microsoft.EntityFrameworkCore;
using TortaTix.Wpf.Properties;
using System.Resources;

namespace TortaTix.Wpf.Helpers
{
    /// <summary>
    /// Classe static permettant de mettre à jour la base de données du logiciel
    /// </summary>
    public static class DataBaseHelper
    {
        /// <summary>
        /// Méthode permettant de mettre à jour la base de données du logiciel
        /// </summary>
        public static void UpdateDataBase(BaseWelvovoContext context)
        {

            context.Database.OpenConnection();
            DbCommand cmd = context.Database.GetDbConnection().CreateCommand();
            cmd.CommandText = "PRAGMA user_version";
            cmd.Connection.Open();
            int version = Convert.ToInt32(cmd.ExecuteScalar());
            cmd.Connection.Close();

            //##################### ANCIENNE MESURE MANUELLE ####################################
            if (version == 94 || version == 95)
            {
                string request;
                // A database at 94 is first moved to 95 by the _95 script, while one at 95 goes
                // straight to the 96 script below. Example: starting at 94, _95 and then the 96
                // script run, leaving version 96 for the generic loop.
                if (version == 94)
                {
                    using (var transaction = context.Database.BeginTransaction())
                    {
                        try
                        {
                            request = ResourcesMigration._95.ToString();
                            context.Database.ExecuteSqlRaw(request);
                            version = 95;
                            context.Database.ExecuteSqlRaw($"PRAGMA user_version = {version}");
                            transaction.Commit();
                        }
                        catch (Exception ex)
                        {
                            transaction.Rollback();
                            LogHelper.MessageError(ex);
                            // Rethrowing stops the upgrade at the failed step, and the database
                            // keeps its previous version, so the same step runs again on the next
                            // call.
                            throw;
                        }
                    }

                }
                request = Resources._96_prod_95.ToString();
                // If the 96 script is empty, the version stays at 95 and the generic loop
                // continues from there.
                if (!string.IsNullOrEmpty(request))
                {
                    using (var transaction = context.Database.BeginTransaction())
                    {
                        try
                        {
                            context.Database.ExecuteSqlRaw(request);
                            version = 96;
                            context.Database.ExecuteSqlRaw($"PRAGMA user_version = {version}");
                            transaction.Commit();
                        }
                        catch (Exception ex)
                        {
                            transaction.Rollback();
                            LogHelper.MessageError(ex);
                            throw;
                        }
                    }
                }
            }
            //##################################################################################


            var orderedResourcesSet =
         ResourcesMigration.ResourceManager.GetResourceSet(CultureInfo.CurrentUICulture, true, true).OfType<DictionaryEntry>();

            List<DictionaryEntry> orderedResources;
            orderedResources = new List<DictionaryEntry>();
            foreach (DictionaryEntry item in orderedResourcesSet)
            {
                // Resource names are numbers with underscores: _97 becomes " 97", then "97", then
                // 97. A name that is not an integer once its underscores are removed makes
                // Convert.ToInt32 throw and aborts the upgrade.
                int key = Convert.ToInt32(item.Key.ToString().Replace("_", " ").Trim());
                orderedResources.Add(new DictionaryEntry() { Key = key, Value = item.Value });
            }
            // Keys are sorted as integers, not as text, so _100 comes after _99. Update relies on
            // this ascending order.
            orderedResources = orderedResources.OrderBy(obj => obj.Key).ToList();
            if (orderedResources != null && orderedResources.Any())
            {
                // Update is called only when the highest key is above the current version.
                // Example: at version 96 with keys 95 to 98, only 97 and 98 are applied.
                if (version < Convert.ToInt32(orderedResources.Last().Key))
                {
                    Update(context, version, orderedResources);
                }
            }
        }

        /// <summary>
        /// Walks the sorted list and applies each script whose key is above the running version,
        /// advancing that version after each commit. An empty script is skipped and leaves the
        /// version unchanged.
        /// </summary>
        private static void Update(BaseWelvovoContext context, int version, List<DictionaryEntry> orderedResourcesSet)
        {
            foreach (DictionaryEntry item in orderedResourcesSet)
            {
                int key = Convert.ToInt32(item.Key);
                if (version < key)
                {
                    string request = item.Value?.ToString();
                    if (!string.IsNullOrEmpty(request))
                    {
                        using (var transaction = context.Database.BeginTransaction())
                        {
                            try
                            {
                                context.Database.ExecuteSqlRaw(request);
                                version = key;
                                context.Database.ExecuteSqlRaw($"PRAGMA user_version = {version}");
                                transaction.Commit();
                            }
                            catch (Exception ex)
                            {
                                transaction.Rollback();
                                LogHelper.MessageError(ex);
                                throw;
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Méthode permettant de préparer les jeux d'essai de la base de données du logiciel
        /// </summary>
        public static void UpdateDataBaseForTests(BaseWelvovoContext context, bool executeDataTests)
        {
            try
            {

                // The test scripts run in the resource set's enumeration order with no sorting by
                // name, and user_version is never touched.
                if (executeDataTests)
                {
                    ResourceSet resourceSet =
                         ResourcesDataTest.ResourceManager.GetResourceSet(CultureInfo.CurrentUICulture, true, true);
                    if(resourceSet != null)
                    {
                    foreach (DictionaryEntry resourceItem in resourceSet.OfType<DictionaryEntry>())
                    {
                        string request = resourceItem.Value?.ToString();
                        if (!string.IsNullOrEmpty(request))
                        {
                            using (var transaction = context.Database.BeginTransaction())
                            {
                                try
                                {
                                    context.Database.ExecuteSqlRaw(request);
                                    transaction.Commit();
                                }
                                catch (Exception ex)
                                {
                                    transaction.Rollback();
                                    LogHelper.MessageError(ex);
                                    // A failing test script is rolled back and logged, and the
                                    // method then returns without an error. The remaining scripts
                                    // are left unrun.
                                    return;
                                }
                            }
                        }
                    }
                    }
                }
            }
            catch (Exception ex)
            {
                // Any other failure, such as reading the resource set or opening a transaction, is
                // logged as fatal and rethrown.
                LogHelper.MessageFatal(ex);
                throw;
            }

        }
    }
}
