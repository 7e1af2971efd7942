using System;

namespace TortaTix.Wpf.Services.Interfaces
{
    /// <summary>
    /// Signale l'ouverture (true) et la fermeture (false) d'une boîte de message.
    /// </summary>
    public static class IDialogServiceExtension
    {
        public static event Action<bool> MessageBoxDisplayed;

        public static void OnMessageBoxDisplayed(bool isDisplayed) => MessageBoxDisplayed?.Invoke(isDisplayed);
    }
}
