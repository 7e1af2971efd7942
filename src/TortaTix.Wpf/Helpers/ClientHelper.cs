/*
 * Broadcasts a client-list refresh request and computes an age in whole years from a birth date.
 */
using CommonServiceLocator;
using TortaTix.Wpf.Messages;
using Welvovo.Model;
using Welvovo.Model.Entity;
using CommunityToolkit.Mvvm.Messaging;
using MvvmDialogs;
using System;
using System.Windows;

namespace TortaTix.Wpf.Helpers
{
    public static class ClientHelper
    {
        public static void ListeClientRefresh()
        {
            // Sent as a plain string, so it reaches recipients registered for string messages on
            // the default messenger.
            WeakReferenceMessenger.Default.Send("RefreshClientsAction");
        }

        /// <summary>
        /// Drops one year when the current month and day fall before the birthday: born in month 9,
        /// now month 3 forty years later, gives 39.
        /// </summary>
        public static int GetAge(DateTime dateNaissance)
        {
            int age = 0;

            age = DateTime.Now.Year - dateNaissance.Year;

            if ((DateTime.Now.Month - dateNaissance.Month) < 0
                || (DateTime.Now.Month == dateNaissance.Month && DateTime.Now.Day < dateNaissance.Day))
            {
                age--;
            }

            return age;
        }
    }
}
