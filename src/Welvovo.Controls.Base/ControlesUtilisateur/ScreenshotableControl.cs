/*
 * Base user control that renders itself into a PNG when its GenerateScreenShot flag turns true and
 * keeps the encoder in Graph_ScreenShot. If a save path is set, it also writes the image to disk.
 * Static lists of questions, answers and rubrics are shared by every instance. Two static lookups
 * return a label or a value from those lists by number, or an empty string when nothing matches.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Media.Imaging;

namespace Welvovo.Controls.Base.ControlesUtilisateur
{
    /// <summary>
    /// Un contrôle qui peut faire un ScreenShot
    /// Balise de déclaration dans le constructeur de toutes les classes découlant de ce contrôle :    this.DataContext = this
    /// </summary>
    public class ScreenshotableControl : UserControl
    {
        public const string ItemPropertyName = "Item";
        public const string SavePathScreenShotPropertyName = "SavePathScreenShot";
        public const string Graph_ScreenShotPropertyName = "Graph_ScreenShot";
        public const string GenerateScreenShotPropertyName = "GenerateScreenShot";

        /// <summary>
        /// Holds any object a derived control wants to show, and nothing in this class reads it.
        /// </summary>
        public static readonly DependencyProperty ItemProperty =
          DependencyProperty.Register(ItemPropertyName, typeof(object), typeof(ScreenshotableControl), new UIPropertyMetadata());

        public static readonly DependencyProperty SavePathScreenShotProperty =
          DependencyProperty.Register(SavePathScreenShotPropertyName, typeof(string), typeof(ScreenshotableControl), new UIPropertyMetadata(string.Empty));

        public static readonly DependencyProperty Graph_ScreenShotProperty =
            DependencyProperty.Register(Graph_ScreenShotPropertyName, typeof(PngBitmapEncoder), typeof(ScreenshotableControl), new UIPropertyMetadata());

        /// <summary>
        /// Setting this to true starts the capture, and setting it back to false does nothing.
        /// Because the callback fires only on a change of value, the flag must return to false
        /// before a second capture can be triggered.
        /// </summary>
        public static readonly DependencyProperty GenerateScreenShotProperty =
            DependencyProperty.Register(GenerateScreenShotPropertyName, typeof(bool), typeof(ScreenshotableControl), new PropertyMetadata(false, new PropertyChangedCallback(GetScreenShot)));

        #region ListeQuestion

        /// <summary>
        /// Static, so one list serves every instance. It is read by GetQuestion for Libelle lookups
        /// and must be assigned first, because Any on a null list throws.
        /// </summary>
        public static List<Model.Entity.Question> ListeQuestion { get; set; }

        #endregion


        #region ListeReponse

        /// <summary>
        /// Read by GetQuestion for Valeur lookups, matched on CodeQuestion. Like ListeQuestion, it
        /// must be assigned before use.
        /// </summary>
        public static List<Welvovo.Model.Entity.Reponse> ListeReponse { get; set; }

        #endregion

        #region RubriqueHypothese

        /// <summary>
        /// Read by GetRubrique, matched on Id, and must be assigned before any call to it.
        /// </summary>
        public static List<Model.Entity.Rubrique> RubriqueHypothese { get; set; }

        #endregion


        public object Item
        {
            get { return GetValue(ItemProperty); }
            set { SetValue(ItemProperty, value); }
        }

        public string SavePathScreenShot
        {
            get { return (string)GetValue(SavePathScreenShotProperty); }
            set { SetValue(SavePathScreenShotProperty, value); }
        }

        public PngBitmapEncoder Graph_ScreenShot
        {
            get { return (PngBitmapEncoder)GetValue(Graph_ScreenShotProperty); }
            set { SetValue(Graph_ScreenShotProperty, value); }
        }

        public bool GenerateScreenShot
        {
            get { return (bool)GetValue(GenerateScreenShotProperty); }
            set { SetValue(GenerateScreenShotProperty, value); }
        }

        #region StaticMethod

        /// <summary>
        /// La condition est effectué quand la valeur du PropertyChangedEvent vient de changer (l'élèment doit implanter un attibut GenerateScreenShotPropertyName
        /// </summary>
        private static void GetScreenShot(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            if (Convert.ToBoolean(e.NewValue) == true)
            {
                ScreenshotableControl control = d as ScreenshotableControl;

                if (control == null)
                {
                    return;
                }

                Rect bounds = VisualTreeHelper.GetDescendantBounds(control);
                if ((int)(control.ActualWidth) < 1 || (int)(control.ActualHeight) < 1)
                {
                    return;
                }
                // The pixel size is the layout size truncated to whole pixels at 96 DPI, so 200.7
                // by 100.2 gives a 200 by 100 bitmap.
                RenderTargetBitmap rtb = new RenderTargetBitmap((int)(control.ActualWidth), (int)(control.ActualHeight), 96, 96, PixelFormats.Pbgra32);
                DrawingVisual dv = new DrawingVisual();
                using (DrawingContext ctx = dv.RenderOpen())
                {
                    // Drawing the control through a VisualBrush into a separate visual puts it at
                    // the bitmap's origin, whatever its position in its parent. The rectangle
                    // takes the size of the control's descendant bounds.
                    VisualBrush vb = new VisualBrush(control);
                    ctx.DrawRectangle(vb, null, new Rect(new Point(), bounds.Size));
                }

                rtb.Render(dv);
                // A new encoder is created on every capture, so the property holds only the latest
                // frame.
                control.Graph_ScreenShot = new PngBitmapEncoder();
                control.Graph_ScreenShot.Frames.Add(BitmapFrame.Create(rtb));
                if (!string.IsNullOrEmpty(control.SavePathScreenShot))
                {
                    // The target file's parent folder is created if it is missing. Any existing
                    // file is removed before the new PNG is written.
                    string directoryName = new FileInfo(control.SavePathScreenShot).Directory.FullName;

                    if (!Directory.Exists(directoryName))
                    {
                        Directory.CreateDirectory(directoryName);
                    }
                    if (File.Exists(control.SavePathScreenShot))
                    {
                        File.Delete(control.SavePathScreenShot);
                    }
                    using (FileStream stream = new FileStream(control.SavePathScreenShot, FileMode.Create))
                    {
                        control.Graph_ScreenShot.Save(stream);
                    }
                }
            }
        }

        /// <summary>
        /// Récupère la question liée au numéro passé en paramètre
        /// </summary>
        public static string GetQuestion(int numQuestion, ETypeResult typeResult)
        {
            // Valeur returns the answer text for a question number, and Libelle returns the
            // question wording. For example, numQuestion 12 with Valeur returns the first answer
            // whose CodeQuestion is 12, or "" if there is none.
            switch (typeResult)
            {
                case ETypeResult.Valeur:
                    if (ListeReponse.Any(rep => rep.CodeQuestion == numQuestion))
                    {
                        return ListeReponse.First(rep => rep.CodeQuestion == numQuestion).Valeur;
                    }
                    return "";
                case ETypeResult.Libelle:
                    if (ListeQuestion.Any(quest => quest.Code == numQuestion))
                    {
                        return ListeQuestion.First(quest => quest.Code == numQuestion).Libelle;
                    }
                    return "";
                default:
                    return "";
            }
        }


        
        public static string GetRubrique(int numRubrique, ETypeResult typeResult)
        {
            // Checking for the Id first lets both branches call First without throwing on a
            // missing Id. With duplicate Ids, the first one in list order wins.
            if(!RubriqueHypothese.Any(obj=>obj.Id==numRubrique))
            {
                return "";
            }
            switch (typeResult)
            {
                case ETypeResult.Valeur:
                  return RubriqueHypothese.First(obj => obj.Id == numRubrique).Valeur;
                case ETypeResult.Libelle:
                    return RubriqueHypothese.First(obj => obj.Id == numRubrique).Libelle;
                default:
                    return "";
            }
        }

        #endregion
    }
}
