/*
 * Text box that checks its content as a phone number or an e-mail address when it loses focus. On
 * failure it turns tb's border red, and on success it restores the border brush captured at
 * construction.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Globalization;

namespace Welvovo.Controls.Base.ControlesUtilisateur
{
    /// <summary>
    /// Logique d'interaction pour TextBoxChoice.xaml
    /// </summary>
    public partial class TextBoxChoice : TextBox
    {
        public enum EType
        {
            Phone,
            Mail
        }

        public EType Type { get; set; }

        public Brush BorderBrushInitial { get; set; }


        public TextBoxChoice()
        {
            this.InitializeComponent();
            // Captured once, after the XAML has applied its styles, and reused as the brush for
            // valid input.
            BorderBrushInitial = this.BorderBrush;
        }

        public void VerifyType()
        {
            switch (this.Type)
            {
                case EType.Phone:
                    this.TestPhone();
                    break;
                case EType.Mail:
                    this.TestMail();
                    break;
                default:
                    break;
            }
        }

        private void TestMail()
        {
            string texte = tb.Text.Trim();

            // Empty or blank text leaves the border unchanged here, whereas the phone check marks
            // blank text red.
            if (!string.IsNullOrEmpty(texte))
            {
                int arobase = texte.IndexOf("@");
                int pointRetour = arobase == -1 ? -1 : texte.IndexOf(".", arobase);

                if (arobase == -1 || arobase == 0 || pointRetour == -1 || pointRetour == 0 || arobase > pointRetour)
                {
                    tb.BorderBrush = Brushes.Red;
                }
                else
                {
                    tb.BorderBrush = this.BorderBrushInitial;
                }
            }
        }

        private void TestPhone()
        {
            string texte = tb.Text.Trim();
            long result;

            // The input needs exactly ten characters after trimming, and they must all be
            // digits. So "0612345678" passes, while "06 12 34 56" fails on length.
            if (texte.Length != 10 || !long.TryParse(texte, NumberStyles.None, CultureInfo.InvariantCulture, out result))
            {
                tb.BorderBrush = Brushes.Red;
            }
            else
            {
                tb.BorderBrush = this.BorderBrushInitial;
            }
        }

        private void tb_LostFocus(object sender, RoutedEventArgs e)
        {
            VerifyType();
        }
    }
}
