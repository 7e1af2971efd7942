/*
 * Chooses the glyph and brush shown in the status popup. The weather icon comes from a numeric
 * result of the current hypothesis, and the validation icon comes from a flag. Brushes are read
 * from application resources by key.
 */
using Welvovo.Model.Entity;
using Welvovo.Model.STATUTREM;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Media;

namespace TortaTix.Wpf.Helpers.STATUTREM
{
    public static class StatutRemPopupMeteoHelper
    {
        public static void GetPictoMeteo(Situation situationEnCours, out string pictoMeteo, out SolidColorBrush colorPictoMeteo)
        {
            // Reads rubrique 543838 of the first result of the current hypothesis and converts its
            // text to a number.
            double typeTempsLibre = ConversionHelper.ConvertStringToDouble(situationEnCours.HypotheseEnCours.ResultatHypothese.First().Rubrique.FirstOrDefault(rub => rub.Id == 543838).Valeur);

            pictoMeteo = string.Empty;
            // Defaults used when the number has no entry below: no glyph and the PictoSoleil
            // brush.
            colorPictoMeteo = (SolidColorBrush)Application.Current.Resources["PictoSoleil"];

            Dictionary<double, (string icon, SolidColorBrush color)> meteos = new Dictionary<double, (string icon, SolidColorBrush color)>
            {
                { 1, ("\uE28F", (SolidColorBrush)Application.Current.Resources["PictoSoleil"]) },
                { 2, ("\uF0C2", (SolidColorBrush)Application.Current.Resources["PictoNuage"]) },
                { 3, ("\uF763", (SolidColorBrush)Application.Current.Resources["PictoEclaircies"]) },
                { 4, ("\uF76C", (SolidColorBrush)Application.Current.Resources["PictoOrageux"]) }
            };

            // Keys must match exactly: 2 gives the PictoNuage brush and its glyph, while 2.5 or 0
            // keep the defaults.
            if (meteos.TryGetValue(typeTempsLibre, out var meteo))
            {
                pictoMeteo = meteo.icon;
                colorPictoMeteo = meteo.color;
            }
        }

        public static void SetPictoValidation(bool isValid, out string picto, out SolidColorBrush color)
        {
            if (isValid)
            {
                picto = "\uF058";
                color = (SolidColorBrush)Application.Current.Resources["SousTitrePopup"];
            }
            else
            {
                picto = "\uF06A";
                color = (SolidColorBrush)Application.Current.Resources["PictoOrageux"];
            }
        }
    }
}
